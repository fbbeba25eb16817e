' Shows an editable employee phone list in a grid and reports three identities for the request:
' the ASP.NET user, the Windows account the thread runs as, and the login SQL Server sees.
' BindGrid reloads the Employees rows on first load and after every edit, update or cancel
' command. The command handlers move the grid's EditItemIndex, and update also sends the edited
' values to the UpdateEmployee stored procedure before rebinding. Both connections use Windows
' authentication, so the Windows account in effect decides the SQL login shown.
Imports System.Data.SqlClient

Public Class phonelist
    Inherits System.Web.UI.Page

    Protected WithEvents grdPhoneList As System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Assigned only in the update handler, which creates a new connection on each update.
    ''' </summary>
    Dim oConnection As SqlConnection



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

    Protected WithEvents lblASPLogin As System.Web.UI.WebControls.Label

    Protected WithEvents lblWindowsLogin As System.Web.UI.WebControls.Label

    Protected WithEvents lblWindowsRole As System.Web.UI.WebControls.Label

    Protected WithEvents lblSQLLogin As System.Web.UI.WebControls.Label


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' On postback the labels keep their text through view state, and the command handlers do
        ' their own rebinding.
        If Not Page.IsPostBack Then
            BindGrid()
            lblASPLogin.Text = User.Identity.Name
            ' This can differ from the ASP.NET user name above, depending on whether the request
            ' runs impersonated.
            lblWindowsLogin.Text = System.Security.Principal.WindowsIdentity.GetCurrent().Name
            lblSQLLogin.Text = GetSQLLogin()
        End If
    End Sub

    ''' <summary>
    ''' Asks the server for system_user over a trusted connection, giving the login that SQL Server
    ''' mapped the current Windows account to. Using closes the connection even if the query throws.
    ''' </summary>
    Private Function GetSQLLogin() As String
        Dim sCon As String = "Data Source=localhost;" & _
                                 "Initial Catalog=Master;" & _
                                 "Trusted_Connection=yes;"

        Dim sSQL As String = "Select system_user"


        Using objConnection As New SqlConnection(sCon)
            objConnection.Open()
            Dim oCommand As New SqlCommand(sSQL, objConnection)
            GetSQLLogin = CStr(oCommand.ExecuteScalar())
        End Using
    End Function

    Public Sub BindGrid()

        Dim sSQL As String = "" & _
                                          "Select EmployeeID, LastName, " & _
                                          "FirstName, HomePhone as Phone" & _
                                          " From Employees Order By LastName"

        Dim sCon As String = "SERVER=localhost;" & _
                                                      "Trusted_Connection=Yes;" & _
                                                      "DATABASE=Northwind"

        ' Fill opens and closes the connection itself, so no explicit Open is needed here.
        Dim oAdapter As New SqlDataAdapter(sSQL, sCon)
        Dim oDataset As New DataSet

        oAdapter.Fill(oDataset, "Employees")

        ' With no DataMember set, the grid binds to the DataSet's first table, here the single
        ' "Employees" table.
        grdPhoneList.DataSource = oDataset
        grdPhoneList.DataBind()

    End Sub

    Private Sub grdPhoneList_EditCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdPhoneList.EditCommand
        ' Rebinding is needed so the chosen row renders as textboxes.
        grdPhoneList.EditItemIndex = e.Item.ItemIndex
        BindGrid()
    End Sub

    Private Sub grdPhoneList_UpdateCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdPhoneList.UpdateCommand
        oConnection = New SqlConnection("SERVER=localhost;Trusted_Connection=Yes;DATABASE=Northwind")
        Dim oCmd As SqlCommand = New SqlCommand("UpdateEmployee", oConnection)

        ' The cell indices follow the grid's column layout. Cell 1 holds the ID as plain text, and
        ' cells 2 to 4 each hold one TextBox while in edit mode. For example, a cell 1 text of "5"
        ' becomes 5 in @EmployeeID.
        Dim txtFirstName As System.Web.UI.WebControls.TextBox = CType(e.Item.Cells(2).Controls(0), System.Web.UI.WebControls.TextBox)
        Dim txtLastName As System.Web.UI.WebControls.TextBox = CType(e.Item.Cells(3).Controls(0), System.Web.UI.WebControls.TextBox)
        Dim txtPhone As System.Web.UI.WebControls.TextBox = CType(e.Item.Cells(4).Controls(0), System.Web.UI.WebControls.TextBox)

        Trace.Write("FirstName " & txtFirstName.Text)
        Trace.Write("LastName " & txtLastName.Text)
        Trace.Write("HomePhone " & txtPhone.Text)

        oCmd.CommandType = CommandType.StoredProcedure
        Dim oParam As SqlParameter
        oParam = oCmd.Parameters.Add("@FirstName", SqlDbType.VarChar, 50)
        oParam.Direction = ParameterDirection.Input
        oParam.Value = txtFirstName.Text

        oParam = oCmd.Parameters.Add("@LastName", SqlDbType.VarChar, 50)
        oParam.Direction = ParameterDirection.Input
        oParam.Value = txtLastName.Text

        oParam = oCmd.Parameters.Add("@HomePhone", SqlDbType.VarChar, 50)
        oParam.Direction = ParameterDirection.Input
        oParam.Value = txtPhone.Text

        oParam = oCmd.Parameters.Add("@EmployeeID", SqlDbType.Int)
        oParam.Direction = ParameterDirection.Input
        oParam.Value = CInt(e.Item.Cells(1).Text)

        ' If the procedure throws, Finally still closes the connection, but the grid stays in edit
        ' mode and is not rebound.
        oConnection.Open()
        Try
            oCmd.ExecuteNonQuery()
        Finally
            oConnection.Close()
        End Try

        ' -1 takes the grid out of edit mode before the reload shows the saved values.
        grdPhoneList.EditItemIndex = -1

        BindGrid()
    End Sub

    Private Sub grdPhoneList_CancelCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdPhoneList.CancelCommand

        ' Discards the edits by rebinding from the database with no row in edit mode.
        grdPhoneList.EditItemIndex = -1
        BindGrid()
    End Sub

    Private Sub grdPhoneList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdPhoneList.SelectedIndexChanged

    End Sub
End Class
