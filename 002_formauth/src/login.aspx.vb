Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web.Security

''' <summary>
''' Sign-in page. Credentials are checked by FormsAuthentication.Authenticate against the
''' credentials in the application's forms authentication configuration, not against the database.
''' </summary>
Public Class login
	Inherits System.Web.UI.Page
	Protected WithEvents hEmployees As System.Web.UI.WebControls.HyperLink
	Protected WithEvents txtUserName As System.Web.UI.WebControls.TextBox
	Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
	Protected WithEvents cmdSignIn As System.Web.UI.WebControls.Button
	Protected WithEvents chkPersist As System.Web.UI.WebControls.CheckBox
	Protected WithEvents lblUser As System.Web.UI.WebControls.Label
	Protected WithEvents lblRole As System.Web.UI.WebControls.Label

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

    Protected WithEvents lblMessage As System.Web.UI.WebControls.Label
    Protected WithEvents hSignOut As System.Web.UI.WebControls.LinkButton

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    ''' <summary>
    ''' When Authenticate returns False, nothing else happens: no message is set and the page simply
    ''' re-renders.
    ''' </summary>
    Private Sub cmdSignIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSignIn.Click

        'UserName and password are being passed so you can look them up elsewhere
        'like a SQL server database
        'However, before you do that, you should consider using Windows NT Authentication.
        'this is more efficient and you don't have to store and pass around a username and password

        If FormsAuthentication.Authenticate(txtUserName.Text, txtPassword.Text) Then
            'this call takes the UserName string (can be anything) and a boolean value
            'that determines whether the cookie can be stored on the user's machine. 
            'If "False" is passed for the persist parameter then the cookie goes in memory
            'and is lost when the user quits the browser. If "True" is passed, the
            'cookie is sent to the user for storage on the user's hard drive

            'the cookie value (the user name in this case) must evaluate to a valid string so you probably don't
            'want to use a GUID here - a .Identity.Name works well unless the user is anonymous
            FormsAuthentication.RedirectFromLoginPage(txtUserName.Text, chkPersist.Checked)


        End If

    End Sub

    ''' <summary>
    ''' Returns the Role from the Logins row that matches both user name and password, or "invalid".
    ''' Null arguments are sent as empty strings.
    ''' </summary>
    Public Function GetUserRole(ByVal sUserName As String, ByVal sPassword As String) As String

        'connection to the SQL server
        Dim strConnect As String = "Data Source=localhost;Initial Catalog=Northwind;UID=sa;PWD=;"
        Dim objCon As New SqlConnection(strConnect)
        objCon.Open()

        'SQL statement to run
        Dim strSQL As String = "Select Role FROM Logins WHERE UserName = @UserName and Password = @Password"

        Dim objCmd As New SqlCommand(strSQL, objCon)
        objCmd.Parameters.AddWithValue("@UserName", If(sUserName, String.Empty))
        objCmd.Parameters.AddWithValue("@Password", If(sPassword, String.Empty))
        ' ExecuteScalar gives Nothing when no row matches, and CStr keeps it as Nothing.
        Dim sRole As String = CStr(objCmd.ExecuteScalar())
        objCon.Close()

        ' In Visual Basic, Nothing = "" is True, so both "no matching row" and "empty role" return
        ' "invalid".
        If sRole = "" Then
            Return "invalid"
        Else
            Return sRole
        End If

    End Function


    ''' <summary>
    ''' SignOut must run before Redirect, because Response.Redirect ends the request and any later
    ''' code would not run.
    ''' </summary>
    Private Sub hSignOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hSignOut.Click
        FormsAuthentication.SignOut()
        Response.Redirect("default.aspx")
    End Sub

End Class
