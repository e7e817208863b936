Imports Xunit

''' <summary>The postal search of part 004, through an XPathNavigator over the session's document.</summary>
<Collection("site")>
Public Class PostalGuideDataGridXPath2Tests
    Private Const Page As String = "/postalGuideDataGridXPath2/src/WebForm1.aspx"
    Private ReadOnly site As Site

    Public Sub New(site As Site)
        Me.site = site
    End Sub

    <Fact>
    Public Sub SearchShowsTenRowsAPageWithFooterAndThePagerGoesOn()
        Dim client As New FormClient(site, Page)
        client.Search("東京都", "千代田区")

        Assert.Equal({"千代田 100-0001", "皇居外苑 100-0002", "大手町 100-0004", "丸の内 100-0005", "有楽町 100-0006",
                      "霞が関 100-0013", "永田町 100-0014", "神田小川町 101-0052", "神田神保町 101-0051", "神田駿河台 101-0062"},
                     client.Rows())
        Assert.Equal("1/2", client.Footer())

        client.NextPage()
        Assert.Equal("西神田 101-0065", client.Rows().First())
        Assert.Equal("2/2", client.Footer())
    End Sub

    <Fact>
    Public Sub NewSearchAfterPagingStartsOnTheFirstPage()
        Dim client As New FormClient(site, Page)
        client.Search("東京都", "千代田区")
        client.NextPage()

        client.Post("TextBox1", "中央区", "Button1", "検索")
        Assert.Equal({"京橋 104-0031", "築地 104-0045", "佃 104-0051", "月島 104-0052", "晴海 104-0053", "勝どき 104-0054", "銀座 104-0061"},
                     client.Rows())
        Assert.Equal("1/1", client.Footer())
    End Sub

    <Fact>
    Public Sub NoMatchAnswersOnlyTheMessage()
        Assert.Equal("該当郵便番号はありません！", New FormClient(site, Page).Search("東京都", "千代田区", "存在しない町"))
    End Sub
End Class
