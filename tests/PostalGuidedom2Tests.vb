Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports Xunit

''' <summary>The postal search of part 001 over its prefecture list from part 003.</summary>
<Collection("site")>
Public Class PostalGuidedom2Tests
    ''' <summary>
    ''' The same path is also used by Site as the page whose answer shows that the server is up.
    ''' </summary>
    Private Const Page As String = "/postalGuidedom2/src/WebForm1.aspx"
    Private ReadOnly site As Site

    Public Sub New(site As Site)
        Me.site = site
    End Sub

    <Fact>
    Public Sub ListHoldsThePlaceholderThenThePrefecturesOfTheAreaFile()
        Dim client As New FormClient(site, Page)
        Dim area = XDocument.Load(IO.Path.Combine(Site.Root, "data", "postalGuideArea.xml"))
        ' The placeholder comes first, then the text of each 都道府県 element in file order.
        Dim expected = {"都道府県選択"}.Concat(area.Root.Elements("都道府県").Select(Function(e) e.Value)).ToArray()

        ' One placeholder plus 47 prefectures; pinning the count also stops an empty file from
        ' passing.
        Assert.Equal(48, expected.Length)
        ' The option texts must match the expected names in the same order.
        Assert.Equal(expected, Regex.Matches(client.Html, "<option[^>]*>([^<]*)</option>").Select(Function(m) m.Groups(1).Value))
        ' With only the placeholder chosen, Button1 is rendered disabled.
        Assert.False(client.SearchEnabled())
    End Sub

    <Fact>
    Public Sub SearchShowsTenRowsAPageWithCountAndFooterAndThePagerGoesOn()
        Dim client As New FormClient(site, Page)
        client.Search("東京都", "千代田区")

        ' Label7 states twenty matches for 千代田区.
        Assert.Equal("該当データ件数は=20件です。", client.Label("Label7"))
        AssertTwoPagesOfChiyoda(client)
    End Sub

    ''' <summary>
    ''' The grid after a search for 千代田区 without a town: ten rows with their codes and the footer
    ''' 1/2, then through the pager the other ten and 2/2.
    ''' </summary>
    Friend Shared Sub AssertTwoPagesOfChiyoda(client As FormClient)
        ' The rows keep the grid's own order, which is not sorted by code: 101-0052 comes before
        ' 101-0051.
        Assert.Equal({"千代田 100-0001", "皇居外苑 100-0002", "大手町 100-0004", "丸の内 100-0005", "有楽町 100-0006",
                      "霞が関 100-0013", "永田町 100-0014", "神田小川町 101-0052", "神田神保町 101-0051", "神田駿河台 101-0062"},
                     client.Rows())
        ' The footer shows "page/pages".
        Assert.Equal("1/2", client.Footer())

        ' NextPage posts the event target taken from the pager's "&gt;" link.
        client.NextPage()
        Dim rows = client.Rows()
        ' The second page holds the other ten rows, from 西神田 to 二番町.
        Assert.Equal(10, rows.Length)
        Assert.Equal("西神田 101-0065", rows.First())
        Assert.Equal("二番町 102-0084", rows.Last())
        Assert.Equal("2/2", client.Footer())
    End Sub

    <Fact>
    Public Sub NewSearchFromALaterPageStartsOnPageOne()
        Dim client As New FormClient(site, Page)
        ' The helper leaves the client on the 中央区 results, so their count is checked here.
        AssertNewSearchFromPageTwoStartsOnPageOne(client)
        Assert.Equal("該当データ件数は=7件です。", client.Label("Label7"))
    End Sub

    ''' <summary>
    ''' Searches 千代田区, goes to its second page, then searches 中央区: its seven towns stand on
    ''' page 1/1.
    ''' </summary>
    Friend Shared Sub AssertNewSearchFromPageTwoStartsOnPageOne(client As FormClient)
        client.Search("東京都", "千代田区")
        ' Leaves the grid on page two before the new search.
        client.NextPage()

        ' Only the city and the button are posted. The prefecture and the empty town are resent as
        ' the page holds them, and the grid must restart on page one.
        client.Post("TextBox1", "中央区", "Button1", "検索")
        Assert.Equal({"京橋 104-0031", "築地 104-0045", "佃 104-0051", "月島 104-0052", "晴海 104-0053", "勝どき 104-0054", "銀座 104-0061"},
                     client.Rows())
        ' Seven rows fit on one page, so the footer reads 1/1.
        Assert.Equal("1/1", client.Footer())
    End Sub

    <Fact>
    Public Sub TownPartKeepsTheTownsThatContainIt()
        Dim client As New FormClient(site, Page)
        ' The town part matches anywhere in a name, so 西神田 is kept as well as the names that begin
        ' with 神田.
        client.Search("東京都", "千代田区", "神田")

        Assert.Equal("該当データ件数は=4件です。", client.Label("Label7"))
        ' The four towns keep their order in the grid.
        Assert.Equal({"神田小川町 101-0052", "神田神保町 101-0051", "神田駿河台 101-0062", "西神田 101-0065"}, client.Rows())
    End Sub

    <Fact>
    Public Sub ChoosingThePlaceholderAgainDisablesTheSearch()
        Dim client As New FormClient(site, Page)
        ' Choosing a prefecture enables Button1.
        client.Choose("東京都")
        Assert.True(client.SearchEnabled())

        ' Going back to the placeholder disables it again.
        client.Choose("都道府県選択")
        Assert.False(client.SearchEnabled())
    End Sub

    <Fact>
    Public Sub NoMatchAnswersOnlyTheMessage()
        Dim client As New FormClient(site, Page)
        ' With the town unknown, the response holds nothing but the message.
        Assert.Equal("該当ありません！", client.Search("東京都", "千代田区", "存在しない町"))
    End Sub
End Class
