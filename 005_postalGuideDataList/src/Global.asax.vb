''' <summary>
''' Application-level event handlers for the web application: the constructor runs the designer
''' setup, which only creates an empty components container, and the application, session, request,
''' authentication, error and session-end handlers all have empty bodies, so no state is set up or
''' shared here and every request runs with the framework's default behaviour.
''' </summary>
Public Class [Global]
    Inherits System.Web.HttpApplication

#Region " コンポーネント デザイナ コード "

    Public Sub New()
        MyBase.New()

        'この呼び出しは、コンポーネント デザイナで必要です。
        InitializeComponent()

    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは、コンポーネント デザイナで必要です。
    'コンポーネント デザイナを使用して変更できます。
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' アプリケーションが起動されたときに発生

    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' セッションが起動されたときに発生

    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 各要求の冒頭で発生

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' セキュリティを使用する場合、認証が試行された場合に発生

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' エラー異常の発生時に発生

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' セッションが終了したときに発生

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' アプリケーションが終了したときに発生

    End Sub

End Class
