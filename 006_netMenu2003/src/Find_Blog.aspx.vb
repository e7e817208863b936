' Builds a page of links from an XML data file: on load, each element read becomes a hyperlink
' that opens in a new window and is added to Panel1 inside its own spaced div.
Option Strict Off
Option Explicit On
Imports System.IO
Public Class WebForm1
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' MapPath("../") resolves the folder above the page, so the data file is read from its
        ' data subfolder.
        Dim path As String = Server.MapPath("../")
        Dim reader As Xml.XmlTextReader = Nothing

        Try
            reader = New Xml.XmlTextReader(path & "data/dotNetMenu.xml")
            ' With no resolver, the reader does not fetch external resources that the file
            ' references.
            reader.XmlResolver = Nothing
            ' This Read consumes the first node before the loop, so the loop starts at the second
            ' node.
            reader.Read()
            While reader.Read
                If reader.NodeType = Xml.XmlNodeType.Element Then
                    reader.MoveToAttribute("url")
                    Dim tempLink As New System.Web.UI.WebControls.HyperLink()
                    Dim tempOpenDiv As New Web.UI.LiteralControl("<div style='margin-top:5px;'>")
                    Dim tempCloseDiv As New Web.UI.LiteralControl("</div>")
                    tempLink.NavigateUrl = reader.Value
                    ' Reading on from the url attribute moves to the element's first child, whose
                    ' value becomes the link text.
                    reader.Read()
                    tempLink.Text = reader.Value
                    tempLink.Target = "_blank"
                    With Panel1
                        ' Adding open div, link, close div in this order wraps each link in its
                        ' own block.
                        .Controls.Add(tempOpenDiv)
                        .Controls.Add(tempLink)
                        .Controls.Add(tempCloseDiv)
                    End With
                End If
            End While
            reader.Close()
        Catch ex As Exception
            reader.Close()
        Finally
            ' Finally closes the reader whether or not parsing succeeded.
            If Not reader Is Nothing Then
                reader.Close()
            End If
        End Try
    End Sub

End Class
