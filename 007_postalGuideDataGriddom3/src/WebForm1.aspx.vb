' A postal-code lookup page: the user picks a prefecture, types a city and a town area, and clicks
' search to list matching codes. Page_Load fills the drop-down on first display and puts the XML
' postal data into xmldoc. The selection handler and the search button store the criteria in
' ViewState, and DataShow reads them back, queries xmldoc with XPath and writes the results into
' labels.
Imports System
Imports System.Xml
Imports System.Web.UI.WebControls

Public Class WebForm1
	Inherits System.Web.UI.Page

#Region " Web フォーム デザイナーで生成されたコード "

	'この呼び出しは、Web フォーム デザイナーで必要です。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: このメソッドの呼び出しは、Web フォーム デザイナーで必要です。
		'コードの変更には、コード エディタを使用しないでください。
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
	Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
	Dim filePath As String
	Dim xmldoc As XmlDocument
	''' <summary>
	''' The file is read from a data folder one level above the page's directory, as mapped by
	''' Server.MapPath("../").
	''' </summary>
	Private Const basicFile As String = "postalGuide_attribute.xml"


	''' <summary>
	''' このページイベント
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		filePath = Server.MapPath("../")
		Dim pref As postalAreaClass.postalArea = New postalAreaClass.postalArea
		Dim prefName As XmlNodeList = pref.areaName

		' The list items survive postbacks through view state, so adding them on every request
		' would duplicate each entry. Index 0 becomes the prompt item, which the selection handler
		' treats as no prefecture chosen.
		If (Not Me.Page.IsPostBack) Then

			Dim i As Integer
			For i = 0 To prefName.Count - 1
				Me.DropDownList1.Items.Add(prefName(i).InnerText)
			Next
			Me.DropDownList1.Items.Insert(0, New ListItem("都道府県選択"))
		End If

		'_xmlDocの実態 → Nothingならsessionより対象XMLファイルを取得
		Me.xmldoc = New XmlDocument
		' The loaded document is cached per session under "myXmlDoc3", so the file is read only on
		' a session's first request and later requests reuse that same instance.
		If Session("myXmlDoc3") Is Nothing Then

			Me.xmldoc.Load(Me.filePath & "data/" & basicFile)
			Session.Add("myXmlDoc3", Me.xmldoc)

		Else
			Me.xmldoc = CType(Session("myXmlDoc3"), XmlDocument)

		End If

	End Sub


	''' <summary>
	''' XPath 式で使う文字列リテラルを作成
	''' </summary>
	Private Function XPathLiteral(ByVal value As String) As String

		If value Is Nothing Then value = String.Empty
		' Picks a quote character that does not occur in the value, so O'Neil becomes "O'Neil".
		' When both quote kinds occur, the value is split at apostrophes and rebuilt with concat,
		' so a'b"c becomes concat('a', "'", 'b"c').
		If value.IndexOf("'"c) < 0 Then Return "'" & value & "'"
		If value.IndexOf(""""c) < 0 Then Return """" & value & """"
		Dim parts() As String = value.Split("'"c)
		Return "concat('" & String.Join("', ""'"", '", parts) & "')"

	End Function


	''' <summary>
	''' データ取得および表示
	''' </summary>
	Public Sub DataShow()

		Dim p_selectPref As String = ViewState("selectPref")
		Dim p_selectCity As String = ViewState("selectCity")
		Dim p_selectArea As String = ViewState("selectArea")

		'選択都道府県および市郡町村でデータセット取得
		Dim selectData As XmlNode = Me.xmldoc.SelectSingleNode("新郵便番号/都道府県/市郡町村[../@都道府県名=" & XPathLiteral(p_selectPref) & "][@市郡町村名=" & XPathLiteral(p_selectCity) & "]")
		Dim newXmlDoc As XmlDocument
		Dim newXmlDocOuterXml As String
		Dim selectDataUpper As XmlNodeList
		Dim selectDataLower As XmlNodeList
		Dim strArea As System.Text.StringBuilder
		Dim br As String

		newXmlDoc = New XmlDocument
		strArea = New System.Text.StringBuilder
		br = String.Empty
		'前回の検索結果をクリア
		Me.Label6.Text = String.Empty
		Me.Label4.Text = String.Empty

		'条件に合致するデータ存在時、テキスト部分を取得し、格納
		If Not selectData Is Nothing Then

			' The matched city element is wrapped in a new root with the same name, so the
			' following queries run against a small document holding only that city.
			newXmlDocOuterXml = "<新郵便番号>" & selectData.OuterXml & "</新郵便番号>"
			newXmlDoc.LoadXml(newXmlDocOuterXml)
			selectDataUpper = newXmlDoc.SelectNodes("新郵便番号/市郡町村/町域[@町域名=contains(@町域名," & XPathLiteral(p_selectArea) & ")]/@町域名")
			selectDataLower = newXmlDoc.SelectNodes("新郵便番号/市郡町村/町域[@町域名=contains(@町域名," & XPathLiteral(p_selectArea) & ")]/郵便番号")

			If selectDataLower.Count > 0 Then

				Me.Label6.Text = "上記に該当する郵便番号は" & selectDataLower.Count & "件です"

				Dim i As Integer
				For i = 0 To selectDataLower.Count - 1

					' Adds a break after every fourth entry: the test (i + 1) Mod 4 = 0 holds for
					' i = 3, 7, 11.
					If (i > 0 AndAlso (i + 1) Mod 4 = 0) Then
						br = "<br>"

					Else
						br = String.Empty
					End If

					' Names and codes are paired by index, so both node lists must come back in
					' the same order and length. Each code needs at least seven characters, so
					' 1000001 is shown as 100-0001.
					strArea.Append("<b style='color:navy;line-height:13pt;'>" & selectDataUpper(i).InnerText & "</b>" & "(" & String.Format("{0}-{1}", selectDataLower(i).InnerText.Substring(0, 3), selectDataLower(i).InnerText.Substring(3, 4)) & ")").Append("&nbsp;&nbsp;&nbsp;" & br)

				Next
				Label4.Text = strArea.ToString

			Else
				'該当町名が存在しない場合
				With Response
					.Write("該当ありません！")
					.End()
				End With

			End If

		End If
		'XmlDocument情報 Disposeは行わない
		Me.xmldoc = Nothing

	End Sub

	''' <summary>
	''' DropDownList1行を選択
	''' </summary>
	Private Sub DropDownList1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DropDownList1.SelectedIndexChanged

		If Me.DropDownList1.SelectedIndex > 0 Then
			Me.ViewState("selectPref") = Me.DropDownList1.SelectedItem.Text
			Me.Button1.Enabled = True
			Me.TextBox1.Text = String.Empty
			Me.Textbox2.Text = String.Empty
		End If

		If Me.DropDownList1.SelectedIndex = 0 Then
			Me.ViewState("selectPref") = Nothing
			Me.Button1.Enabled = False
			Me.TextBox1.Text = String.Empty
			Me.Textbox2.Text = String.Empty
		End If

	End Sub


	''' <summary>
	''' 検索開始
	''' </summary>
	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

		' Page_Load runs before this handler in the same request, so xmldoc is already set when
		' DataShow queries it.
		Me.ViewState("selectCity") = Me.TextBox1.Text
		Me.ViewState("selectArea") = Me.Textbox2.Text
		Call DataShow()

	End Sub


End Class
