Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports Xunit

''' <summary>The link menu of part 006.</summary>
<Collection("site")>
Public Class NetMenu2003Tests
    ''' <summary>
    ''' The shared Site fixture that xUnit hands to every class of the "site" collection, so all
    ''' these tests talk to one running server.
    ''' </summary>
    Private ReadOnly site As Site

    Public Sub New(site As Site)
        Me.site = site
    End Sub

    <Fact>
    Public Sub MenuLinksEveryEntryOfTheFileInOrderInANewWindow()
        Dim client As New FormClient(site, "/netMenu2003/src/Find_Blog.aspx")
        ' The expected links are built from the data file under the site root, so the test follows
        ' the file rather than fixed text.
        Dim menu = XDocument.Load(IO.Path.Combine(Site.Root, "data", "dotNetMenu.xml"))
        Dim expected = menu.Root.Elements().Select(Function(e) $"<div style='margin-top:5px;'><a href=""{e.@url}"" target=""_blank"">{e.Value}</a></div>").ToArray()

        ' Pins the entry count so that an empty file and an empty page cannot pass the comparison
        ' below together.
        Assert.Equal(5, expected.Length)
        ' The lazy ".*?</div>" ends each match at its own closing div, so every entry is one item
        ' and the order is checked as well.
        Assert.Equal(expected, Regex.Matches(client.Html, "<div[^>]*><a .*?</div>").Select(Function(m) m.Value))
    End Sub
End Class
