Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' Application class. Apart from designer setup, it only exposes the per-request authentication
''' hook.
''' </summary>
Public Class [Global]
	Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

	'Required by the Component Designer
	Private components As System.ComponentModel.Container

	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

#End Region

	''' <summary>
	''' Runs on every request. The handler is empty, so the principal set by forms authentication
	''' stays unchanged.
	''' </summary>
	Public Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
		'Fires upon attempting to authenticate the user
		'What usually happens in a global.asax authentication event is that you 
		'would /should pull the UserRoles from the database,
		'putting them in an Application key or Application variable.
		'Then on every AuthenticateRequest pull the Roles from the application key 
		'and rebuild the WindowsPrincipal object.
	End Sub


End Class
