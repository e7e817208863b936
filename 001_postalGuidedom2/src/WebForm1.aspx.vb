' A postal-code lookup page. On first load it fills the dropdown with prefecture names from
' postalArea.areaName, and every request reuses the postal XML document cached in Session.
' Choosing a prefecture stores it in ViewState and enables the button. The button stores the city
' and area text and calls DataShow, which runs XPath queries and binds the matches to the grid.
' Paging sets the new page index and runs DataShow again from the same ViewState values.
Imports System.Web.UI.WebControls

Public Class WebForm1
	Inherits System.Web.UI.Page

#Region " Web フォーム デザイナで生成されたコード "

	'この呼び出しは、Web フォーム デザイナで必要です。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'メモ: 次のプロシージャは Web フォーム デザイナで必要です。
	'Web フォーム デザイナを使用して変更してください。
	'コード エディタを使って変更しないでください。
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: このメソッドの呼び出しは、Web フォーム デザイナで必要です。
		'コード エディタを使って変更しないでください。
		InitializeComponent()
	End Sub

#End Region

	Protected WithEvents DropDownList1 As System.Web.UI.WebControls.DropDownList
	Protected WithEvents TextBox1 As System.Web.UI.WebControls.TextBox
	Protected WithEvents Label1 As System.Web.UI.WebControls.Label
	Protected WithEvents Button1 As System.Web.UI.WebControls.Button
	Protected WithEvents Label2 As System.Web.UI.WebControls.Label
	Protected WithEvents Label3 As System.Web.UI.WebControls.Label
	Protected WithEvents Textbox2 As System.Web.UI.WebControls.TextBox
	Protected WithEvents RequiredFieldValidator1 As System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents Label5 As System.Web.UI.WebControls.Label
	Protected WithEvents Label7 As System.Web.UI.WebControls.Label
	Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid
	Protected WithEvents Label4 As System.Web.UI.WebControls.Label

	Dim filePath As String 'ファイル格納のPATH名
	Dim xmldoc As System.Xml.XmlDocument
	Dim dt As DataTable 'データ格納最小単位

	''' <summary>
	''' Read from the data folder one level above the page, through the path built in Page_Load.
	''' </summary>
	Private Const basicFile As String = "postalGuide_space_yes.xml"

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'XMLファイルの場所セット
		filePath = Server.MapPath("../")

		Dim myNodePrefList As System.Xml.XmlNodeList

		Dim myPostalArea As New postalAreaClass.postalArea
		myNodePrefList = myPostalArea.areaName

		If Not Page.IsPostBack Then
			'都道府県名取得、Ddl格納
			With DropDownList1
				For i As Integer = 0 To myNodePrefList.Count - 1
					.Items.Add(myNodePrefList(i).InnerText)
				Next
				' The placeholder is inserted at index 0 after the names, so SelectedIndex 0
				' always means no prefecture; the change handler relies on this.
				.Items.Insert(0, New ListItem("都道府県選択"))
			End With
		End If

		'XMLファイルロード、存在チェック
		xmldoc = New System.Xml.XmlDocument
		' The document is loaded from disk only on the session's first request and then reused
		' across postbacks.
		If Session("myXmlDoc2") Is Nothing Then
			xmldoc.Load(filePath & "data/" & basicFile)
			Session.Add("myXmlDoc2", xmldoc)
		Else
			xmldoc = CType(Session("myXmlDoc2"), System.Xml.XmlDocument)
		End If

		' A new empty table is made on every request. DataShow adds its columns, so it must run at
		' most once per request.
		dt = New DataTable
	End Sub

	Sub DataShow()
		Dim myNodeCodeList As System.Xml.XmlNodeList '郵便番号格納、XmlElement復元用
		Dim myNodeAreasyouList As System.Xml.XmlNodeList '町域格納、XmlElement復元用
		Dim myRow As DataRow

		'カラムコレクション参照
		With dt.Columns
			.Add(New DataColumn("町域", GetType(String)))
			.Add(New DataColumn("郵便番号", GetType(String)))
		End With

		'町域、郵便番号を求める
		Dim selectPref, selectCity, selectArea As String

		'一時格納した都道府県、市区町村、町域をViewStateから取得
		selectPref = CStr(Me.ViewState("selectPref"))
		selectCity = CStr(Me.ViewState("selectCity"))
		selectArea = CStr(Me.ViewState("selectArea"))

		' Matches 町域 elements whose parent follows a 都道府県名 equal to the prefecture and that follow
		' a 市郡町村名 equal to the city. An empty area text matches every area, because contains with
		' '' is true.
		myNodeCodeList = xmldoc.SelectNodes("新郵便番号/都道府県/市郡町村/町域" _
		  & "[parent::市郡町村/preceding-sibling::都道府県名=" & XPathLiteral(selectPref) & "]" _
		  & "[preceding-sibling::市郡町村名=" & XPathLiteral(selectCity) & "]" _
		  & "[町域名=contains(町域名," & XPathLiteral(selectArea) & ")]" _
		  & "/郵便番号")

		' The same filter, returning names instead of codes. Both lists are in document order, so
		' index i pairs a name with its code.
		myNodeAreasyouList = xmldoc.SelectNodes("新郵便番号/都道府県/市郡町村/町域" _
		  & "[parent::市郡町村/preceding-sibling::都道府県名=" & XPathLiteral(selectPref) & "]" _
		  & "[preceding-sibling::市郡町村名=" & XPathLiteral(selectCity) & "]" _
		  & "[町域名=contains(町域名," & XPathLiteral(selectArea) & ")]" _
		  & "/町域名")

		'テーブルに値をセット
		If myNodeCodeList.Count > 0 Then
			'該当データ件数表示
			Label7.Visible = True
			Label7.Text = "該当データ件数は=" & myNodeCodeList.Count & "件です。"

			For i As Integer = 0 To myNodeCodeList.Count - 1
				'生成した行オブジェクトに値を格納し、テーブルに追加する
				myRow = dt.NewRow
				myRow(0) = myNodeAreasyouList.Item(i).InnerText
				' Splits the seven-digit code after the third digit, e.g. 1000001 becomes
				' 100-0001.
				myRow(1) = String.Format("{0}-{1}", _
				  myNodeCodeList.Item(i).InnerText.Substring(0, 3), _
				  myNodeCodeList.Item(i).InnerText.Substring(3, 4))
				dt.Rows.Add(myRow)
			Next
		Else
			'該当データ件数非表示
			Label7.Visible = False
			' With no matches, only the message is sent and the response ends, so the grid is not
			' rebound.
			With Response
				.Write("該当ありません！")
				.End()
			End With
		End If

		' Only this field is cleared; the Session still holds the document for later requests.
		xmldoc = Nothing
		'テーブルにデータを流す
		MyDataBind()
	End Sub

	''' <summary>
	''' XPath 1.0 string literals have no escapes, so the quote kind is chosen to suit the value. If
	''' both kinds appear, O'Brien becomes concat('O',"'",'Brien'). Nothing becomes ''.
	''' </summary>
	Private Function XPathLiteral(ByVal value As String) As String
		If value Is Nothing Then value = String.Empty
		If value.IndexOf("'"c) < 0 Then Return "'" & value & "'"
		If value.IndexOf(""""c) < 0 Then Return """" & value & """"
		Return "concat('" & value.Replace("'", "',""'"",'") & "')"
	End Function

	Sub MyDataBind()
		'データグリッドにデータバインドする
		With DataGrid1
			.DataSource = dt
			.DataBind()
		End With
	End Sub

	Private Sub DropDownList1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DropDownList1.SelectedIndexChanged

		'                          都道府県名
		If DropDownList1.SelectedIndex > 0 Then
			'一時格納をViewState使用
			Me.ViewState("selectPref") = DropDownList1.SelectedItem.Text

			'ボタンEnabled
			Button1.Enabled = True

			'市区町村名、町域、クリア
			TextBox1.Text = String.Empty
			Textbox2.Text = String.Empty
		End If
		' The placeholder clears the stored prefecture and disables the search.
		If DropDownList1.SelectedIndex = 0 Then
			'一時格納をViewState使用
			Me.ViewState("selectPref") = Nothing

			'ボタンDisabled
			Button1.Enabled = False

			'市区町村名クリア
			TextBox1.Text = String.Empty
		End If
	End Sub

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		'                          市区町村名    町域
		'一時格納をViewState使用
		Me.ViewState("selectCity") = TextBox1.Text
		Me.ViewState("selectArea") = Textbox2.Text

		'新しい検索は1ページ目から
		DataGrid1.CurrentPageIndex = 0
		DataShow()
	End Sub

	Private Sub DataGrid1_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DataGrid1.ItemDataBound
		If e.Item.ItemType = ListItemType.Footer Then
			'ページ番号表示は「2/4」のように変更
			e.Item.Cells(1).Text = CStr(DataGrid1.CurrentPageIndex + 1) & "/" & CStr(DataGrid1.PageCount)
			'文字位置　右
			e.Item.Cells(1).Style("text-align") = "right"
		End If
	End Sub

	''' <summary>
	''' ViewState still holds the last search values, so running DataShow again rebuilds the same
	''' result for the new page.
	''' </summary>
	Private Sub DataGrid1_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DataGrid1.PageIndexChanged
		'表示ページ番号変更
		DataGrid1.CurrentPageIndex = e.NewPageIndex

		'テーブル作成
		DataShow()
		MyDataBind()

	End Sub

End Class
