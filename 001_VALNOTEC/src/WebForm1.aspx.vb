Imports System.Web
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Diagnostics

Public Class WebForm1
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Calling this native function needs unmanaged code permission, which is what the PInvoke
    ''' check depends on.
    ''' </summary>
    Public Declare Auto Function GetTickCount Lib "kernel32" () As Integer

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lblPInvoke As System.Web.UI.WebControls.Label
    Protected WithEvents lblAccessRootConfig As System.Web.UI.WebControls.Label
    Protected WithEvents lblAccessLocalFile As System.Web.UI.WebControls.Label
    Protected WithEvents lblEventLog As System.Web.UI.WebControls.Label
    Protected WithEvents lblIsoStorage As System.Web.UI.WebControls.Label
    Protected WithEvents lblSQL As System.Web.UI.WebControls.Label
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Put user code to initialize the page here
    End Sub

    ''' <summary>
    ''' Each check catches its own exceptions, so one failure never stops the checks after it.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        'Test PInvoke
        Me.lblPInvoke.Text = "Allowed"
        ' The label starts as Allowed and is overwritten only if the native call throws for any
        ' reason.
        Try
            PInvoke()
        Catch ex As Exception
            Me.lblPInvoke.Text = "Not Allowed"
        End Try

        'Test local file access to root config
        Me.lblAccessRootConfig.Text = AccessRootConfig()

        'Test local file access
        Me.lblAccessLocalFile.Text = AccessLocalFile()

        'Test SQL access
        Me.lblSQL.Text = SQL()

        'Test read event log
        Me.lblEventLog.Text = ReadEventLog()

        'Test Isolated Storage file access
        Me.lblIsoStorage.Text = WriteIsoFile()

    End Sub

    Private Sub PInvoke()
        GetTickCount()
    End Sub

    Private Function AccessRootConfig() As String

        Dim srReader As StreamReader
        Dim sContent As String

        Try
            ' Opening with ReadWrite needs write permission too, so read-only access still reports
            ' Not Allowed.
            srReader = New StreamReader(File.Open("C:\inetpub\wwwroot\web.config", FileMode.Open, FileAccess.ReadWrite))
            sContent = srReader.ReadToEnd()
            srReader.Close()
        Catch ex As Exception
            Return "Not Allowed"
        End Try
        Return "Allowed"
    End Function


    Private Function AccessLocalFile() As String

        Dim srReader As StreamReader
        Dim sContent As String

        Try
            ' MapPath resolves the name relative to the current request's folder.
            srReader = New StreamReader(File.Open(MapPath("WebForm1.aspx"), FileMode.Open, FileAccess.Read))
            sContent = srReader.ReadToEnd()
            srReader.Close()
        Catch ex As Exception
            Return "Not Allowed"
        End Try
        Return "Allowed"
    End Function

    Private Function ReadEventLog() As String

        Try
            Dim eventLogger As New EventLog
            eventLogger.Source = "Application"
            ' An empty Application log makes Entries(0) throw, which also reports Not Allowed.
            Dim content As String = eventLogger.Entries(0).Message
        Catch ex As Exception
            Return "Not Allowed"
        End Try
        Return "Allowed"

    End Function

    Private Function WriteIsoFile()
        Try
            Dim isoTestFile As IsolatedStorageFileStream
            Dim file As IsolatedStorageFile
            ' Passing Nothing for both evidence types uses the current domain's and assembly's
            ' identity for the store.
            file = IsolatedStorageFile.GetStore(IsolatedStorageScope.User Or IsolatedStorageScope.Domain Or IsolatedStorageScope.Assembly, Nothing, Nothing)
            ' Append creates the file when it is missing, and adds another line on every click.
            isoTestFile = New IsolatedStorageFileStream("temp.xml", FileMode.Append, FileAccess.Write, file)
            Dim swIsoFile As New StreamWriter(isoTestFile)
            swIsoFile.WriteLine("This is a test")
            swIsoFile.Close()
            isoTestFile.Close()
            file.Close()
        Catch
            Return "Not Allowed"
        End Try
        Return "Allowed"

    End Function

    Private Function SQL()

        Try
            Dim sSQL As String = "select * from products"
            Dim connToNw As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("Northwind").ConnectionString)
            Dim da As New SqlDataAdapter(sSQL, connToNw)

            Dim dtsNw As New DataSet

            ' Fill opens the closed connection itself, so a refused connection or query throws
            ' here.
            da.Fill(dtsNw)
        Catch ex As Exception
            Return "Not Allowed"
        End Try
        Return "Allowed"
    End Function
End Class
