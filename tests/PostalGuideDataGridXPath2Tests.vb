Imports Xunit

''' <summary>The postal search of part 004, through an XPathNavigator over the session's document.</summary>
<Collection("site")>
Public Class PostalGuideDataGridXPath2Tests
    ''' <summary>
    ''' A path under Site.BaseUrl, used for a fresh FormClient in each test.
    ''' </summary>
    Private Const Page As String = "/postalGuideDataGridXPath2/src/WebForm1.aspx"
    Private ReadOnly site As Site

    Public Sub New(site As Site)
        Me.site = site
    End Sub

    <Fact>
    Public Sub SearchShowsTenRowsAPageWithFooterAndThePagerGoesOn()
        Dim client As New FormClient(site, Page)
        ' Search first posts the prefecture choice back, then posts the city with an empty town.
        client.Search("東京都", "千代田区")

        ' Reuses the part 001 check, so both pages must render the same two pages of 千代田区 rows,
        ' codes and footers.
        PostalGuidedom2Tests.AssertTwoPagesOfChiyoda(client)
    End Sub

    <Fact>
    Public Sub NewSearchAfterPagingStartsOnTheFirstPage()
        PostalGuidedom2Tests.AssertNewSearchFromPageTwoStartsOnPageOne(New FormClient(site, Page))
    End Sub

    <Fact>
    Public Sub NoMatchAnswersOnlyTheMessage()
        ' Search returns the whole response, so equality means the page answers with the message
        ' text alone and no markup.
        Assert.Equal("該当郵便番号はありません！", New FormClient(site, Page).Search("東京都", "千代田区", "存在しない町"))
    End Sub
End Class
