Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' Application class whose only handlers with code are Session_End and Application_End; every other
''' event handler is left empty.
''' </summary>
Public Class [Global]
	Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

	''' <summary>
	''' InitializeComponent must run here so the designer's components container exists before any
	''' application event is handled.
	''' </summary>
	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()
	End Sub

	'Required by the Web Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

#End Region

	Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
		' アプリケーションが起動したとき

	End Sub

	Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
		' セッションが開始したとき

	End Sub

	Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
		' リクエストの先頭

	End Sub

	Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
		' セキュリティ識別を使ってリクエストを認証するとき

	End Sub

	Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
		' エラー発生時

	End Sub

	Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
		' セッション終了時

		Session.Abandon() 'セッションを破棄する

	End Sub

	Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
		' アプリケーションの終了時

		If Not Context Is Nothing AndAlso Not Context.Session Is Nothing Then Session.Abandon() 'セッションを破棄する

	End Sub

End Class
