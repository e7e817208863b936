' Handles application and session lifecycle events for the web application. Every handler except
' Session_End and Application_End is empty, and those two only abandon the current session.
Imports System.Web
Imports System.Web.SessionState

Public Class [Global]
    Inherits System.Web.HttpApplication

#Region " コンポーネント デザイナで生成されたコード "

    Public Sub New()
        MyBase.New()

        'この呼び出しはコンポーネント デザイナで必要です。
        InitializeComponent()

    End Sub

    'メモ: 以下のプロシージャは、コンポーネント デザイナで必要です。
    'コンポーネント デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' アプリケーションが起動されるとき発生します。

    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' セッションが起動されるとき発生します

    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 各リクエストの開始時に発生します

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' セキュリティを試みるときに使用します

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' エラーが発生するときに発生します

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' セッションの終わりに発生します
        Session.Abandon()

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' アプリケーションの終わりに発生します
        If Not Context Is Nothing AndAlso Not Context.Session Is Nothing Then Session.Abandon()

    End Sub

End Class
