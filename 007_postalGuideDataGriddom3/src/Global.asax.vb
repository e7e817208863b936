' Hooks the ASP.NET application and session lifecycle events. Every handler is an empty
' placeholder except the two end handlers, which abandon the session. The constructor builds the
' designer's component container, and nothing else in the class uses it.
Option Explicit On 

Imports System
Imports System.ComponentModel
Imports System.Web
Imports System.Web.SessionState

Public Class [Global]
	Inherits System.Web.HttpApplication

#Region " コンポーネント デザイナーで生成されたコード "

	Public Sub New()
		MyBase.New()

		'この呼び出しはコンポーネント デザイナーで必要です。
		InitializeComponent()
	End Sub

	'メモ: 次のプロシージャは、コンポーネント デザイナーで必要です。
	'コンポーネント デザイナーを使用して、変更を行ってください。
	Private components As IContainer

	<DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)

        ' アプリケーションが起動されるたびに呼び出されます

    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)

        ' セッションが起動されるたびに呼び出されます

    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)

        ' 各要求の先頭部で実行されます

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)

        ' セキュリティが使用されているときに、要求を許可するためのセキュリティを試みます。

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)

        ' エラーが発生するたびに実行されます

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)

        ' セッションの終了時に実行されます
        Session.Abandon()

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)

        ' アプリケーションの終了時に実行されます
        If Not Context Is Nothing AndAlso Not Context.Session Is Nothing Then Session.Abandon()

    End Sub

End Class
