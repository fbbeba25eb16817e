Public Class [Global]
        Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

        'Required by the Component Designer.  Do not remove.
        Private components As System.ComponentModel.Container

        Public Sub New()
            MyBase.New()

            'This call is required by the Component Designer.
            InitializeComponent()
        End Sub

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            components = New System.ComponentModel.Container()
        End Sub

#End Region

        ''' <summary>
        ''' ASP.NET binds these handlers by name, so renaming them silently stops them from running.
        ''' </summary>
        Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
            ' Fires at the beginning of each request
        End Sub

        Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
            ' Fires upon attempting to authenticate the user
        End Sub

        Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
            ' Fires when an error occurs
        End Sub

    End Class
