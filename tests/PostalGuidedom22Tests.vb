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

        ' 千代田区 has twenty towns in all, which the grid shows as two pages of ten.
        Assert.Equal("該当データ件数は=20件です。", client.Label("Label7"))
        PostalGuidedom2Tests.AssertTwoPagesOfChiyoda(client)
    End Sub

    <Fact>
    Public Sub TownPartShowsEveryMatchOnOnePage()
        Dim client As New FormClient(site, Page)
        ' The town part "町" narrows 千代田区 to the eleven towns whose names contain it.
        client.Search("東京都", "千代田区", "町")

        Assert.Equal("該当データ件数は=11件です。", client.Label("Label7"))
        ' All eleven rows stand on one page even though that is more than ten.
        Assert.Equal(11, client.Rows().Length)
        Assert.Null(client.Footer())
        ' No "&gt;" pager link appears, since the whole result fits on one page.
        Assert.DoesNotContain("&gt;", client.Html)
    End Sub

    <Fact>
    Public Sub UnknownCityAndUnknownTownGetTheirOwnAnswers()
        ' An unknown city and an unknown town in a known city each get a message of their own.
        Assert.Equal("該当する市郡町村はありません！", New FormClient(site, Page).Search("大阪府", "千代田区"))
        Assert.Equal("該当する郵便番号はありません！", New FormClient(site, Page).Search("東京都", "千代田区", "存在しない町"))
    End Sub
End Class
