Imports System.Reflection
Imports System.Resources
Imports System.Xml

' 2.20 Start page: the most visited sites fill the tiles of the page template, the tiles left over
' are emptied, and with no site at all the tiles are taken out.
Public Class StartPageTests
    ''' <summary>
    ''' The methods under test are private instance members, so they are reached by reflection with
    ''' these flags.
    ''' </summary>
    Private Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    Private Shared Function Template() As XmlDocument
        ' The template is a string resource of the application's assembly, parsed into an
        ' XmlDocument that the gallery methods edit in place.
        Dim resources As New ResourceManager("EO.Dortelio.Resources", GetType(EmptyPageWithLinks).Assembly)
        Return Sgml.HtmlDoc.GetReadyDoc(resources.GetString("EmptyPageTemplate"))
    End Function

    Private Shared Sub Run(name As String, ParamArray args() As Object)
        ' Each call runs on the object from GetInstance, so all tests work on that same instance.
        GetType(EmptyPageWithLinks).GetMethod(name, Hidden).Invoke(EmptyPageWithLinks.GetInstance(), args)
    End Sub

    <Fact>
    Public Sub AVisitedSiteFillsATileAndTheOtherTilesAreEmptied()
        Dim doc = Template()
        Dim gallery = doc.SelectSingleNode("//table[@class='gallery']")
        Dim site As New EmptyPageShortcut With {.m_url = "a.example/page", .m_imageUrl = "data:image/png;base64,AAAA",
                                                .m_icon = "data:image/png;base64,BBBB", .m_description = "A description longer than twenty"}
        Run("ProcessGalleryNode", doc, gallery.SelectSingleNode("tr/td"), site)
        ' A count of 1 means one tile is in use, so every later tile is expected to be emptied,
        ' leaving a single link.
        Run("ProcessUnusedGalleryNodes", 1, gallery)

        Dim links = gallery.SelectNodes("tr/td/div/a")
        Assert.Equal(1, links.Count)
        Assert.Equal("http://a.example/page", links(0).Attributes("href").Value)
        Assert.Equal("data:image/png;base64,AAAA", links(0).SelectSingleNode("img").Attributes("src").Value)
        ' The description is cut to its first twenty characters, "A description longer", followed
        ' by " ..".
        Assert.Equal("A description longer .." , links(0).SelectSingleNode("div/div").InnerText)
    End Sub

    <Fact>
    Public Sub ATileShowsItsDescriptionAsWritten()
        Dim doc = Template()
        Dim gallery = doc.SelectSingleNode("//table[@class='gallery']")
        Dim site As New EmptyPageShortcut With {.m_url = "a.example/", .m_imageUrl = "data:image/png;base64,AAAA",
                                                .m_icon = "data:image/png;base64,BBBB", .m_description = "Tom & Jerry"}
        Run("ProcessGalleryNode", doc, gallery.SelectSingleNode("tr/td"), site)
        ' The ampersand is expected back as one plain character in the text, not escaped a second
        ' time.
        Assert.Equal("Tom & Jerry", gallery.SelectSingleNode("tr/td/div/a/div/div").InnerText)
    End Sub

    <Fact>
    Public Sub WithoutVisitedSitesTheTilesAreTakenOut()
        Dim gallery = Template().SelectSingleNode("//table[@class='gallery']")
        ' With a count of 0, every cell is removed, but the template's two rows stay.
        Run("RemoveUnusedGalleryNodes", 0, gallery)
        Assert.Equal(0, gallery.SelectNodes("tr/td").Count)
        Assert.Equal(2, gallery.SelectNodes("tr").Count)
    End Sub
End Class
