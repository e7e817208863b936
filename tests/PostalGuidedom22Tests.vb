Imports Xunit

''' <summary>The postal search of part 002, through a sub-document of the chosen city.</summary>
<Collection("site")>
Public Class PostalGuidedom22Tests
    Private Const Page As String = "/postalGuidedom22/src/WebForm1.aspx"
    Private ReadOnly site As Site

    Public Sub New(site As Site)
        Me.site = site
    End Sub

    <Fact>
    Public Sub SearchShowsCodesOnEveryRowAndThePageNumberInTheFooter()
        Dim client As New FormClient(site, Page)
        client.Search("東京都", "千代田区")

        Assert.Equal("該当データ件数は=20件です。", client.Label("Label7"))
        Assert.Equal({"千代田 100-0001", "皇居外苑 100-0002", "大手町 100-0004", "丸の内 100-0005", "有楽町 100-0006",
                      "霞が関 100-0013", "永田町 100-0014", "神田小川町 101-0052", "神田神保町 101-0051", "神田駿河台 101-0062"},
                     client.Rows())
        Assert.Equal("1/2", client.Footer())

        client.NextPage()
        Assert.Equal("西神田 101-0065", client.Rows().First())
        Assert.Equal("2/2", client.Footer())
    End Sub

    <Fact>
    Public Sub TownPartShowsEveryMatchOnOnePage()
        Dim client As New FormClient(site, Page)
        client.Search("東京都", "千代田区", "町")

        Assert.Equal("該当データ件数は=11件です。", client.Label("Label7"))
        Assert.Equal(11, client.Rows().Length)
        Assert.Null(client.Footer())
        Assert.DoesNotContain("&gt;", client.Html)
    End Sub

    <Fact>
    Public Sub UnknownCityAndUnknownTownGetTheirOwnAnswers()
        Assert.Equal("該当する市郡町村はありません！", New FormClient(site, Page).Search("大阪府", "千代田区"))
        Assert.Equal("該当する郵便番号はありません！", New FormClient(site, Page).Search("東京都", "千代田区", "存在しない町"))
    End Sub
End Class
