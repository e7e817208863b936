' Postal-code lookup page. Page_Load fills the prefecture dropdown from postalArea's areaName
' nodes on first load, and loads the postal XML once per session, caching the XmlDocument in
' Session. Choosing a prefecture enables the button. The click stores the city and town filters in
' ViewState, then DataShow finds the matching city node, builds a two-column table of town names
' and formatted codes, and binds it to the grid. Paging reruns DataShow from the stored filters,
' which relies on Page_Load having restored xmldoc earlier in the same request.
Imports System.Web.UI.WebControls
Imports postalAreaClass

Public Class WebForm1
    Inherits System.Web.UI.Page


    Dim filePath As String

    Dim xmldoc As System.Xml.XmlDocument
    Dim newXmldoc As System.Xml.XmlDocument

    Dim dt As DataTable

    ''' <summary>
    ''' Joined to filePath and the data subfolder in Page_Load to form the full path of the XML
    ''' file.
    ''' </summary>
    Const basicFile As String = "postalGuide_space_yes.xml"



#Region " Web フォーム デザイナで生成されたコード "

    '''<summary>
    '''  デザイナ サポートに必要なメソッドです。 
    '''  このメソッドの内容をコード エディタで変更しないでください。
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: この呼び出しは ASP.NET Web フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Resolves the page's parent directory on disk, so the XML is read from its data
        ' subfolder.
        filePath = Server.MapPath("../") '.xmlファイルの絶対パスを取得

        'クラスのプロパティをリストオブジェクトに代入
        Dim pArea As postalAreaClass.postalArea = New postalAreaClass.postalArea
        ' The node list is read on every request, but it is used only on the first load, to fill
        ' the dropdown.
        Dim areaList As System.Xml.XmlNodeList = pArea.areaName

        'postbackしないときだけ、プルダウンをバインドする
        If Not Page.IsPostBack = True Then
            'リストボックスに都道府県をセット
            Dim i As Integer
            For i = 0 To areaList.Count - 1 Step 1
                ' Prefectures are added in node order, and the placeholder is inserted at index 0
                ' afterwards, so real prefectures start at index 1. SelectedIndexChanged relies on
                ' that.
                DropDownList1.Items.Add(areaList.Item(i).InnerText)
            Next

            '空白行を追加
            DropDownList1.Items.Insert(0, New System.Web.UI.WebControls.ListItem("都道府県選択"))
        End If

        '読み込んだxmlファイルをセッション内に保存
        Dim key As String = "myXmlDoc2"

        '***************************************
        ' XmlDocumentオブジェクトの生成
        '***************************************
        xmldoc = New System.Xml.XmlDocument()

        ' The first request of a session parses the file and caches the document. Later postbacks
        ' reuse it, so DataShow setting the field to Nothing leaves the cached copy intact.
        If Session(key) Is Nothing Then
            '***************************************
            ' XMLデータの読み込み
            '***************************************
            xmldoc.Load(filePath + "data/" + basicFile)

            'セッションに書き込み
            Session.Add(key, xmldoc)
        Else
            'セッションから読み込み
            xmldoc = CType(Session(key), System.Xml.XmlDocument)
        End If

    End Sub
    Public Sub DataShow()
        '***************************************
        ' テーブルの作成
        '***************************************
        dt = New DataTable()

        '***************************************
        ' 列情報の作成
        '***************************************
        With dt.Columns
            .Add(New DataColumn("町域", GetType(String)))
            .Add(New DataColumn("郵便番号", GetType(String)))
        End With

        Dim xmlDomGet As System.Xml.XmlNode  '取得

        Dim row As DataRow
        Dim xmlDom As String
        Dim i As Integer

        Dim selectPref As String '選択された県名
        Dim selectCity As String '郡市名
        Dim selectArea As String '町域名

        ' These values are written by the event handlers and survive postbacks. A missing key
        ' yields Nothing, which XPathLiteral turns into an empty string.
        selectPref = Me.ViewState("selectPref")
        selectCity = Me.ViewState("selectCity")
        selectArea = Me.ViewState("selectArea")

        '--------------------------------------
        '町域名の入力がある所とない所で
        'ページングするととしないを分ける
        '--------------------------------------
        If Not selectArea = String.Empty Then
            ' In VB, a Nothing string equals String.Empty, so a missing town filter also takes the
            ' paging branch. A town filter shows every match on one page with no footer.
            DataGrid1.AllowPaging = False
            DataGrid1.ShowFooter = False
        Else
            DataGrid1.AllowPaging = True
            DataGrid1.ShowFooter = True
        End If

        ' Only the first city element whose prefecture name and city name both match exactly is
        ' used.
        xmlDomGet = xmldoc.SelectSingleNode("新郵便番号/都道府県/市郡町村[../都道府県名=" + XPathLiteral(selectPref) + "][市郡町村名=" + XPathLiteral(selectCity) + "]")
        newXmldoc = New System.Xml.XmlDocument

        If Not xmlDomGet Is Nothing Then

            ' Wrapping the city in a new root lets the same path prefix work against a small
            ' document that holds only this city.
            xmlDom = "<新郵便番号>" & xmlDomGet.OuterXml & "</新郵便番号>"
            newXmldoc.LoadXml(xmlDom)

            Dim areaNameList As System.Xml.XmlNodeList
            Dim postalCodeList As System.Xml.XmlNodeList

            '町域名と郵便番号を別々の配列に入れる
            areaNameList = newXmldoc.SelectNodes("新郵便番号/市郡町村/町域[町域名=contains(町域名," + XPathLiteral(selectArea) + ")]/町域名")
            ' Row i pairs areaNameList(i) with postalCodeList(i). This holds only while each town
            ' has exactly one name and one code.
            postalCodeList = newXmldoc.SelectNodes("新郵便番号/市郡町村/町域[町域名=contains(町域名," + XPathLiteral(selectArea) + ")]/郵便番号")

            If postalCodeList.Count > 0 Then
                Label7.Visible = True
                Label7.Text = "該当データ件数は=" & postalCodeList.Count & "件です。"

                '該当する項目があればデータセットにキーを追加する
                For i = 0 To postalCodeList.Count - 1
                    row = dt.NewRow()
                    row(0) = areaNameList.Item(i).InnerText '町域
                    ' Expects each code to have at least seven characters. For example, 1000001
                    ' becomes 100-0001, and a shorter code throws on Substring.
                    row(1) = String.Format("{0}-{1}", postalCodeList.Item(i).InnerText.Substring(0, 3), postalCodeList.Item(i).InnerText.Substring(3, 4)) '郵便番号 3桁-4桁にする
                    dt.Rows.Add(row)
                Next

            Else
                '該当する項目がなかったら
                Label7.Visible = False
                Response.Write("該当する郵便番号はありません！")
                ' Ending the response stops the page here, so the grid is not rebound and only the
                ' message is sent.
                Response.End()
            End If

        Else
            '該当する市郡町村がない場合
            Response.Write("該当する市郡町村はありません！")
            Response.End()
        End If

        '=========================================================================
        '変数を初期化する
        '=========================================================================
        xmldoc = Nothing

        '=========================================================================
        'データを再バインドする
        '=========================================================================
        MyDataBind()
    End Sub

    '入力値をXPathの文字列リテラルにする
    Private Shared Function XPathLiteral(ByVal value As String) As String
        If value Is Nothing Then value = String.Empty
        ' XPath 1.0 string literals have no escape character, so the quote style is chosen to
        ' avoid whatever the value contains.
        If value.IndexOf("'"c) < 0 Then Return "'" & value & "'"
        If value.IndexOf(""""c) < 0 Then Return """" & value & """"
        ' Used when the value has both quote kinds. For example, a'b"c becomes
        ' concat('a',"'",'b"c'), where each apostrophe is emitted as a double-quoted piece.
        Return "concat('" & value.Replace("'", "',""'"",'") & "')"
    End Function

    ''' <summary>
    ''' Binds whatever dt currently holds. It is called at the end of DataShow, and again by the
    ''' paging handler.
    ''' </summary>
    Public Sub MyDataBind()
        With DataGrid1
            .DataSource = dt
            .DataBind()
        End With
    End Sub

    Private Sub DropDownList1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DropDownList1.SelectedIndexChanged

        ' Index 0 is the placeholder, so only a real prefecture is stored, and the text boxes are
        ' cleared for a new search.
        If DropDownList1.SelectedIndex > 0 Then
            Me.ViewState("selectPref") = DropDownList1.SelectedItem.Text
            Button1.Enabled = True
            TextBox1.Text = String.Empty
            Textbox2.Text = String.Empty
        End If

        '空白行を選んでいる場合は、テキストボックスを消す
        If DropDownList1.SelectedIndex = 0 Then
            ' Removing the prefecture makes the next XPath compare against an empty string, and
            ' disabling the button blocks a search until a prefecture is chosen.
            Me.ViewState("selectPref") = Nothing
            Button1.Enabled = False
            TextBox1.Text = String.Empty
        End If


    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '郡市名を保存する
        Me.ViewState("selectCity") = TextBox1.Text

        '町域名を保存する
        Me.ViewState("selectArea") = Textbox2.Text


        'データを作成する
        DataGrid1.CurrentPageIndex = 0
        ' The page index is reset first, so a new result set never starts on a page beyond its own
        ' page count.
        DataShow()

    End Sub


    ''' <summary>
    ''' Writes the page position into the footer's second cell. For example, CurrentPageIndex 1 with
    ''' PageCount 3 shows 2/3, right-aligned.
    ''' </summary>
    Private Sub DataGrid1_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles DataGrid1.ItemDataBound
        ' Datagridのフッター行の場合
        If e.Item.ItemType = ListItemType.Footer Then

            ' 1列目にページ数を設定するのはここ！
            e.Item.Cells(1).Text = CStr(DataGrid1.CurrentPageIndex + 1) & _
                                   "/" & CStr(DataGrid1.PageCount)

            e.Item.Cells(1).Style("text-align") = "right"

        End If
    End Sub

    Private Sub DataGrid1_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles DataGrid1.PageIndexChanged

        'ページ番号が選択された時に呼ばれる
        '選んだページ番号を変更（e.NewPageIndexには遷移先ページ番号が入っている）
        DataGrid1.CurrentPageIndex = e.NewPageIndex

        ' The table is not kept between requests, so it is rebuilt from the ViewState filters and
        ' then bound at the new page index.
        DataShow()

        'データを再バインドする
        MyDataBind()
    End Sub


End Class
