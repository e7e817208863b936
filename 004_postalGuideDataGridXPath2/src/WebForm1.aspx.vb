' Looks up postal codes in an XML guide by prefecture, city text and area text, and shows them in
' a paged grid. Page_Load fills the prefecture list on the first visit and loads the XML document
' once per session. The dropdown handler stores the prefecture in ViewState and turns the search
' button on or off. The button handler stores the other two filters and calls DataShow, which
' queries the document with XPath, fills a new DataTable and binds it. Paging reruns the query
' because the table is not kept between postbacks.
Imports System
Imports System.Data
Imports System.Xml
Imports System.Xml.XPath
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Mail


Public Class WebForm1
	Inherits System.Web.UI.Page

    Private filePath As String
	''' <summary>
	''' Rebuilt by DataTableSchema on every DataShow call, so it is not carried across requests.
	''' </summary>
	Private dt As DataTable
    ''' <summary>
    ''' Set in Page_Load on every request from the session cache, so it is ready before any event
    ''' handler runs.
    ''' </summary>
    Private xmldoc As XPathDocument

    Const basicFile As String = "postalGuide_space_yes.xml"

    Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid

#Region " Web フォーム デザイナで生成されたコード "

    '注意: 次のプレースホルダー宣言は Web フォーム デザイナで必要です。
    'また、この宣言を削除しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: この呼び出しは ASP.NET Web フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents DropDownList1 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents TextBox1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents RequiredFieldValidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Textbox2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The data file is read from the data folder under this parent path.
        filePath = Server.MapPath("../")             ' ファイルパス取得（XMLファイル格納場所）

		Dim areaName As XmlNodeList
        Dim areaClass As New postalAreaClass.postalArea
        areaName = areaClass.areaName

        If Not Page.IsPostBack Then                            ' 都道府県リストボックス作成
            Dim i As Integer

            For i = 0 To areaName.Count - 1                    ' 要素個数分登録
                DropDownList1.Items.Add(areaName(i).InnerText) ' テキストを登録
            Next

            ' The placeholder goes in at index 0 after the names are added, so the dropdown
            ' handler treats index 0 as no selection.
            DropDownList1.Items.Insert(0, New ListItem("都道府県選択")) ' 所定の位置に項目を追加
        End If

        ' Parses the file only once per session; later requests reuse the document object stored
        ' under this key.
        If Session("xpathDoc4") Is Nothing Then               ' セッション変数「xpathDoc4」が空なら
            xmldoc = New XPathDocument(filePath & "data/" & basicFile)   ' XMLファイル読み込み
            Session.Add("xpathDoc4", xmldoc)                  ' セッション変数に格納
        Else
            xmldoc = Session("xpathDoc4")                      ' キャシュ取得
        End If
    End Sub

    Sub DataTableSchema()

        dt = New DataTable                      ' DataTable初期化

        With dt.Columns

            ' DataShow fills columns by position, so the area name must stay first and the postal
            ' code second.
            .Add(New DataColumn("町域", GetType(String)))   ' DataTableのカラム追加
            .Add(New DataColumn("郵便番号", GetType(String)))

        End With

    End Sub

    ''' <summary>
    ''' Builds a quoted XPath literal so that text containing single quotes still forms a valid
    ''' expression. "Abc" becomes 'Abc', and "O'Hara" becomes concat('O', "'", 'Hara').
    ''' </summary>
    Private Function XPathLiteral(ByVal value As String) As String    ' XPath文字列リテラル生成
        If value Is Nothing Then value = ""
        If value.IndexOf("'") < 0 Then
            Return "'" & value & "'"
        End If
        Return "concat('" & value.Replace("'", "', ""'"", '") & "')"
    End Function

    Sub DataShow()                  ' 郵便番号情報表示
        DataTableSchema()           ' データセットのスキーマを決定

        Dim selectPref As String = ViewState("selectPref")    ' ViewStateから変数へ
        Dim selectCity As String = ViewState("selectCity")
        Dim selectArea As String = ViewState("selectArea")

        Dim nav As XPathNavigator         ' XPathナビゲータ
        nav = xmldoc.CreateNavigator
        Dim expr As XPathExpression       ' XPath式
        ' Selects area-name nodes under towns whose prefecture name and city name equal the stored
        ' values. The last predicate compares the node to a boolean, so it holds when the name
        ' contains the area text. Empty area text therefore matches every area in the city.
        expr = nav.Compile("新郵便番号/都道府県/市郡町村/町域[parent::市郡町村/preceding-sibling::都道府県名=" & XPathLiteral(selectPref) & "][preceding-sibling::市郡町村名=" & XPathLiteral(selectCity) & "][町域名=contains(町域名," & _
            XPathLiteral(selectArea) & ")]/町域名")

        Dim nodes As XPathNodeIterator
        nodes = nav.Select(expr)
        Dim row As DataRow               ' １レコードを定義

        If nodes.Count > 0 Then          ' ノードがある場合

            Do While (nodes.MoveNext)
                row = dt.NewRow          ' １レコード生成

                nav = nodes.Current
                row.Item(0) = nav.Value    ' 町域名取り出し
                ' Moves from the area name to its following sibling, whose value is read as the
                ' postal code.
                nav.MoveToNext()           ' 次のノードへ
                ' The value needs at least seven characters or Substring throws; "1000001" becomes
                ' "100-0001".
                row.Item(1) = String.Format("{0}-{1}", nav.Value.Substring(0, 3), nav.Value.Substring(3, 4))

                dt.Rows.Add(row)           ' １レコードを加える
            Loop

        Else                                         ' 該当郵便番号がない場合
            With Response
                .Write("該当郵便番号はありません！")
                ' Ends the request here, so nothing below runs and the grid is not bound when
                ' there are no matches.
                .End()
            End With
        End If

        ' Clears only this page's field; the session still holds the document.
        xmldoc = Nothing

        MyDataBind()

    End Sub

    Sub MyDataBind()                 ' データーバインド
        With DataGrid1
            .DataSource = dt
            .DataBind()
        End With
    End Sub

    Private Sub DataGrid1_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DataGrid1.PageIndexChanged
        DataGrid1.CurrentPageIndex = e.NewPageIndex
        ' DataShow rebuilds the table from the filters saved in ViewState, because the table from
        ' the earlier request is gone.
        DataShow()
        MyDataBind()
    End Sub

    Private Sub DropDownList1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDownList1.SelectedIndexChanged

        DataGrid1.DataBind()                                        ' データバインド

        If DropDownList1.SelectedIndex > 0 Then
            ViewState("selectPref") = DropDownList1.SelectedItem.Text    ' 都道府県名保存
            Button1.Enabled = True
        End If

        If DropDownList1.SelectedIndex = 0 Then
            ViewState("selectPref") = Nothing
            Button1.Enabled = False
        End If

    End Sub

    Private Sub DataGrid1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DataGrid1.ItemDataBound

        If e.Item.ItemType = ListItemType.Footer Then          ' 文字列表記の場合

            ' Shows the one-based page against the total, such as "2/5" for page index 1 of five
            ' pages.
            e.Item.Cells(1).Text = (DataGrid1.CurrentPageIndex + 1).ToString & "/" & (DataGrid1.PageCount).ToString
            e.Item.Cells(1).Style("text-align") = "right"

        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' Starts each new search on the first page, so the index cannot go past the new result's
        ' page count.
        DataGrid1.CurrentPageIndex = 0                        ' ページ番号を初期化
        ViewState("selectCity") = TextBox1.Text               ' 市郡町村保存
        ViewState("selectArea") = Textbox2.Text               ' 町域保存
        DataShow()

    End Sub

End Class
