Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The postal search of part 007 over the file whose names are attributes.</summary>
<Collection("site")>
Public Class PostalGuideDataGriddom3Tests
    ''' <summary>
    ''' Each test opens its own FormClient on this page, so no form state passes between tests.
    ''' </summary>
    Private Const Page As String = "/postalGuideDataGriddom3/src/WebForm1.aspx"
    Private ReadOnly site As Site

    Public Sub New(site As Site)
        Me.site = site
    End Sub

    <Fact>
    Public Sub SearchCountsAndListsTheTownsWithABreakAfterEveryFourth()
        Dim client As New FormClient(site, Page)
        client.Search("東京都", "中央区")

        ' 中央区 in 東京都 yields seven towns, and the count label says so.
        Assert.Equal("上記に該当する郵便番号は7件です", client.Label("Label6"))
        ' The pattern takes the bold town name, the code in parentheses and an optional <br> after
        ' the three &nbsp;. Only 月島, the fourth of seven, carries <br>, which shows the break
        ' after every fourth town.
        Assert.Equal({"京橋(104-0031)", "築地(104-0045)", "佃(104-0051)", "月島(104-0052)<br>", "晴海(104-0053)", "勝どき(104-0054)", "銀座(104-0061)"},
                     Regex.Matches(client.Label("Label4"), "<b[^>]*>([^<]+)</b>(\([^)]+\))&nbsp;&nbsp;&nbsp;(<br>)?").
                         Select(Function(m) m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value))
    End Sub

    <Fact>
    Public Sub UnknownCityAfterASearchLeavesNoResults()
        Dim client As New FormClient(site, Page)
        client.Search("東京都", "中央区")
        ' Posts over the page left by the previous search, with the field names as the page spells
        ' them and the town emptied.
        client.Post("TextBox1", "存在しない市", "Textbox2", "", "Button1", "検索")

        ' The labels must render empty, so the 中央区 results do not linger after the failed search.
        Assert.Contains("<span id=""Label6""></span>", client.Html)
        Assert.Contains("<span id=""Label4""></span>", client.Html)
    End Sub

    <Fact>
    Public Sub KnownCityWithoutTheTownAnswersOnlyTheMessage()
        ' A known city with an unknown town gets this message alone, unlike the unknown city
        ' above.
        Assert.Equal("該当ありません！", New FormClient(site, Page).Search("東京都", "中央区", "存在しない町"))
    End Sub
End Class
