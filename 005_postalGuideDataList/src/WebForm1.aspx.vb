' Looks up postal codes by prefecture, city and area text. Page_Load fills the prefecture
' drop-down on the first request and keeps a parsed XML document in session state. The drop-down
' handler stores the prefecture in view state and toggles the search button. The button handler
' stores both text boxes in view state and calls DataShow, which queries the document with XPath,
' fills a DataTable and binds it to the DataList.
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Xml.XPath
Imports postalAreaClass

Public Class WebForm1
    Inherits System.Web.UI.Page
    Private filePath As String
    ''' <summary>
    ''' Rebuilt by DataShow on each search and lives only for one request, so MyDataBind must follow
    ''' DataTableSchema in the same request.
    ''' </summary>
    Private dt As DataTable
    Private xmldoc As XPathDocument
    Private Const basicFile As String = "postalGuide_basic.xml"

#Region " Web フォーム デザイナで生成されたコード "

    'この呼び出しは、Web フォーム デザイナで必要です。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: この呼び出しは ASP.NET Web フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

#End Region


#Region " User Contorl(ユーーザーコントロール) "

    Protected WithEvents DropDownList1 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents TextBox1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents DataList1 As System.Web.UI.WebControls.DataList
    Protected WithEvents RequiredFieldValidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Textbox2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        filePath = Server.MapPath("../")

        Dim nodes As XmlNodeList
        Dim postalArea As New postalArea
        nodes = postalArea.areaName

        ' The list survives postbacks in view state, so it is filled only once; refilling would
        ' duplicate items.
        If Not Page.IsPostBack Then

            Dim i As Integer
            For i = 0 To nodes.Count - 1
                DropDownList1.Items.Add(nodes(i).InnerText)
            Next

            DropDownList1.Items.Insert(0, New ListItem("都道府県選択"))

        End If

        ' Parsed once per session and reused; Page_Load runs before the button handler, so
        ' DataShow finds xmldoc set.
        If Session("xpathDoc") Is Nothing Then
            xmldoc = New XPathDocument(filePath & "data/" & basicFile)
            Session.Add("xpathDoc", xmldoc)
        Else
            xmldoc = CType(Session("xpathDoc"), XPathDocument)
        End If


    End Sub

    Public Sub DataTableSchema()
        dt = New DataTable
        With dt.Columns
            .Add(New DataColumn("町域", GetType(String)))
            .Add(New DataColumn("郵便番号", GetType(String)))
        End With
    End Sub

    Public Sub DataShow()
        DataTableSchema()
        Dim selectPref As String
        selectPref = CType(ViewState("selectPref"), String)   ' ドロップダウンリストの現在の選択値
        Dim selectCity As String
        selectCity = CType(ViewState("selectCity"), String)
        Dim selectArea As String
        selectArea = CType(ViewState("selectArea"), String)

        ' In the last predicate a node-set is compared with a boolean, so it counts as true when a
        ' 町域 child exists, and a record is kept when its 町域 contains the area text; an empty area
        ' text keeps every area of the city.
        Dim nav As XPathNavigator = xmldoc.CreateNavigator()

        ' 式をコンパイル XPathExpression類は、コンパイルされたXPath式(XPathクラス)を表します
        Dim expr As XPathExpression = nav.Compile("新郵便番号/データ[都道府県=" & XPathLiteral(selectPref) & "][市郡町村=" & XPathLiteral(selectCity) & "][町域=contains(町域," & XPathLiteral(selectArea) & ")]/町域")

        ' 上記の式を含む新しいiterator(反復)を生成
        Dim iterator As XPathNodeIterator = nav.Select(expr)

        ' n0 adds group separators, e.g. 1234 shows as 1,234.
        Label6.Text = "上記条件に該当するデータは" & String.Format("{0:n0}", iterator.Count) & "件です。"

        If iterator.Count > 0 Then
            Dim dr As DataRow
            While (iterator.MoveNext)
                dr = dt.NewRow()
                nav = iterator.Current
                dr(0) = nav.Value
                ' Steps to the next sibling of 町域, read as a seven-digit code: 1234567 becomes
                ' 123-4567; a value shorter than seven characters makes Substring throw.
                nav.MoveToNext()
                dr(1) = String.Format("{0}-{1}", nav.Value.Substring(0, 3), nav.Value.Substring(3, 4))
                dt.Rows.Add(dr) ' データテーブルにデータをセット
            End While
        End If

        iterator = Nothing
        ' Clears only this request's reference; the session still holds the document.
        xmldoc = Nothing

        MyDataBind()

    End Sub

    'XPath の文字列リテラルを作成
    Private Function XPathLiteral(ByVal value As String) As String
        ' Uses single quotes unless the value has one, otherwise double quotes; with both kinds it
        ' splits on single quotes, e.g. a'b"c becomes concat('a',"'",'b"c').
        If value Is Nothing Then value = ""
        If value.IndexOf("'"c) < 0 Then Return "'" & value & "'"
        If value.IndexOf(""""c) < 0 Then Return """" & value & """"
        Return "concat('" & value.Replace("'", "',""'"",'") & "')"
    End Function

    Public Sub MyDataBind()
        With DataList1
            .DataSource = dt
            .DataBind()
        End With
    End Sub

    Private Sub DropDownList1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDownList1.SelectedIndexChanged
        'ビューステートに選択されている都道府県からエリアを求める条件を保存
        DataList1.DataBind()

        ' Index 0 clears the prefecture and disables Button1, so a search needs a prefecture.
        If DropDownList1.SelectedIndex > 0 Then
            ViewState("selectPref") = DropDownList1.SelectedItem.Text
            Button1.Enabled = True
        End If

        If DropDownList1.SelectedIndex = 0 Then
            ViewState("selectPref") = Nothing
            Button1.Enabled = False
        End If

    End Sub

    'ボタン1がクリックされると、テキストボックスに入力されている郡町村区を条件に郵便番号を求める
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        'ビューステートに入力された市郡町村区を保存
        ViewState("selectCity") = TextBox1.Text
        ' DataShow reads its criteria from view state, so these must be stored before calling it.
        ViewState("selectArea") = Textbox2.Text

        DataShow()

    End Sub

End Class
