Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The postal search of part 005 over the flat file, shown in a DataList.</summary>
<Collection("site")>
Public Class PostalGuideDataListTests
    Private Const Page As String = "/postalGuideDataList/src/WebForm1.aspx"
    Private ReadOnly site As Site

    Public Sub New(site As Site)
        Me.site = site
    End Sub

    ''' <summary>
    ''' Each town cell holds the name and code split by an ideographic space; they are joined with a
    ''' plain space so they compare with the lists below.
    ''' </summary>
    Private Shared Function Towns(client As FormClient) As String()
        Return Regex.Matches(client.Html, "<td>([^<]+)　([^<]+)</td>").Select(Function(m) m.Groups(1).Value & " " & m.Groups(2).Value).ToArray()
    End Function

    <Fact>
    Public Sub SearchCountsAndListsTheTownsAndAnotherPrefectureClearsThem()
        Dim client As New FormClient(site, Page)
        client.Search("東京都", "中央区")

        ' The count label states seven matches for 中央区 in 東京都.
        Assert.Equal("上記条件に該当するデータは7件です。", client.Label("Label6"))
        ' The expected towns are the same seven, in the same order, as on the other 中央区 pages.
        Assert.Equal({"京橋 104-0031", "築地 104-0045", "佃 104-0051", "月島 104-0052", "晴海 104-0053", "勝どき 104-0054", "銀座 104-0061"},
                     Towns(client))

        ' Choosing another prefecture posts back only the list, yet the earlier towns must vanish.
        client.Choose("大阪府")
        Assert.Empty(Towns(client))
    End Sub

    <Fact>
    Public Sub NoMatchCountsNoneAndListsNothing()
        Dim client As New FormClient(site, Page)
        ' This pair answers with a zero count and an empty list rather than a separate message.
        client.Search("大阪府", "中央区")

        Assert.Equal("上記条件に該当するデータは0件です。", client.Label("Label6"))
        Assert.Empty(Towns(client))
    End Sub
End Class
