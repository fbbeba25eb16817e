Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.ComponentModel

Imports System.Web.Security


''' <summary>
''' Admin page that lists employees in a grid and saves edited rows through the UpdateEmployee
''' stored procedure.
''' </summary>
Public Class phonelist
	Inherits System.Web.UI.Page
	Dim oConnection As SqlConnection
	Protected WithEvents lblSQLLogin As System.Web.UI.WebControls.Label
	Protected WithEvents hlSignout As System.Web.UI.WebControls.LinkButton
	Protected WithEvents lblUserName As System.Web.UI.WebControls.Label
	Protected WithEvents lblUserRole As System.Web.UI.WebControls.Label

	Protected WithEvents grdPhoneList As System.Web.UI.WebControls.DataGrid

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	''' <summary>
	''' Binding only on the first request lets postbacks keep the grid from view state. Rebinding
	''' here would replace the posted text box values before UpdateCommand reads them.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Put user code to initialize the page here
		If Page.IsPostBack <> True Then
			BindGrid()
			lblUserName.Text = User.Identity.Name
			lblSQLLogin.Text = GetSQLLogin(User.Identity.Name)
		End If
	End Sub

	''' <summary>
	''' Connects to master as the given user with an empty password and returns the login name the
	''' server reports. A null user name becomes an empty string.
	''' </summary>
	Private Function GetSQLLogin(ByVal UserName As String) As String
		Dim builder As New SqlConnectionStringBuilder()
		builder.DataSource = "localhost"
		builder.InitialCatalog = "Master"
		builder.UserID = If(UserName, String.Empty)
		builder.Password = ""
		Dim strConnect As String = builder.ConnectionString
		Dim ssql As String = "Select system_user"

		Using objCon As New SqlConnection(strConnect)
			objCon.Open()

			Dim objCmd As New SqlCommand(ssql, objCon)
			Return CStr(objCmd.ExecuteScalar())
		End Using

	End Function

	''' <summary>
	''' SignOut must run before Redirect. The path is relative because this page sits under admin.
	''' </summary>
	Private Sub hlSignout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hlSignout.Click
		
		FormsAuthentication.SignOut()
		Response.Redirect("../default.aspx")
		
	End Sub

	Public Sub BindGrid()

		' Rows are sorted by last name. HomePhone is exposed as Phone.
		Dim strSQL As String = "Select EmployeeID, LastName, FirstName, HomePhone as Phone " & _
							   "From Employees " & _
							   "Order By LastName"

		Dim strConnect As String = System.Configuration.ConfigurationManager.ConnectionStrings("Northwind").ConnectionString
		Dim daMyCommand As New SqlDataAdapter(strSQL, strConnect)

		Dim dsMyDataSet As New DataSet
		' The adapter opens and closes the connection itself during Fill.
		daMyCommand.Fill(dsMyDataSet, "Employees")

		grdPhoneList.DataSource = dsMyDataSet
		grdPhoneList.DataBind()

	End Sub

	''' <summary>
	''' A new EditItemIndex only shows after the rebind, which renders that row with text boxes.
	''' </summary>
	Private Sub grdPhoneList_EditCommand(ByVal source As Object, _
		   ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) _
		   Handles grdPhoneList.EditCommand

		'update the index of the item being edited
		grdPhoneList.EditItemIndex = e.Item.ItemIndex

		' Rebind to grid
		BindGrid()

	End Sub

	Private Sub grdPhoneList_UpdateCommand(ByVal source As Object, _
	  ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) _
	  Handles grdPhoneList.UpdateCommand

		oConnection = New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("Northwind").ConnectionString)

		Dim oCommand As New SqlCommand("UpdateEmployee", oConnection)

		'Need to use a template column to create the textbox that can be accessible
		Dim FirstNameTextBox As TextBox = CType(e.Item.Cells(2).Controls(0), TextBox)
		Dim LastNameTextBox As TextBox = CType(e.Item.Cells(3).Controls(0), TextBox)
		Dim HomePhoneTextBox As TextBox = CType(e.Item.Cells(4).Controls(0), TextBox)

		' Trace output appears only when page tracing is enabled.
		Trace.Write("FirstName " & FirstNameTextBox.Text)
		Trace.Write("LastName " & LastNameTextBox.Text)
		Trace.Write("HomePhone " & HomePhoneTextBox.Text)

		'define a parameter object
		Dim oParameter As SqlParameter

		'define the type of command
		oCommand.CommandType = CommandType.StoredProcedure

		'For each parameter object you create, set the name, type, size, direction and value
		'Then add it to the collection

		'Create an INPUT parameter for the stored procedure
		oParameter = oCommand.Parameters.Add("@FirstName", SqlDbType.VarChar, 50)
		' With Size set to 50, longer text is cut to 50 characters before it reaches the
		' procedure.
		oParameter.Direction = ParameterDirection.Input
		oParameter.Value = FirstNameTextBox.Text

		oParameter = oCommand.Parameters.Add("@LastName", SqlDbType.VarChar, 50)
		oParameter.Direction = ParameterDirection.Input
		oParameter.Value = LastNameTextBox.Text

		oParameter = oCommand.Parameters.Add("@HomePhone", SqlDbType.VarChar, 50)
		oParameter.Direction = ParameterDirection.Input
		oParameter.Value = HomePhoneTextBox.Text

		oParameter = oCommand.Parameters.Add("@EmployeeID", SqlDbType.Int)
		oParameter.Direction = ParameterDirection.Input
		oParameter.Value = CInt(e.Item.Cells(1).Text)

		oConnection.Open()
		Try
			oCommand.ExecuteNonQuery()
		Finally
			oConnection.Close()
		End Try

		' Exit Edit mode
		grdPhoneList.EditItemIndex = -1

		' Rebind to grid
		BindGrid()


	End Sub

	''' <summary>
	''' Typed values are discarded. Rebinding reloads the row from the database.
	''' </summary>
	Private Sub grdPhoneList_CancelCommand(ByVal source As Object, _
   ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) _
   Handles grdPhoneList.CancelCommand

		' Exit Edit Mode
		grdPhoneList.EditItemIndex = -1

		' Rebind to grid
		BindGrid()

	End Sub
End Class
