Imports System.IO
Imports Xunit

' Part 004's form code hosted by the InfoPath stand-in with the form's own template and data.
Public Class Rss2ProductionTests
    Inherits HostTest
    Private Shared ReadOnly Form As String = "open " & Part("004_Rss2Production/manifest.xsf")
    ''' <summary>
    ''' The form code reads and writes this fixed folder, so the constructor copies the schema into
    ''' it for each test.
    ''' </summary>
    Private Const Folder As String = "C:\InfoPathSP-1\Rss2Production"

    Public Sub New()
        File.Copy(Part("004_Rss2Production/rss-2_0.xsd"), Folder & "\rss-2_0.xsd")
    End Sub

    <Fact> Public Sub OnLoadSetsSaveAsFromSolutionUriAndFillsPubDate()
        ' The file URI carries %20, which shows up decoded in the location printed; the name
        ' follows Rss, eight digits, T, four digits.
        Dim printed As String = Run("", Form & " file:///C:\Forms%20Here\Rss\manifest.xsf", "show")
        Assert.Contains("Save As location: C:\Forms Here\Rss" & Environment.NewLine, printed)
        Assert.Matches("Save As file name: Rss\d{8}T\d{4}\.xml", printed)
        Assert.Matches("<pubDate>\w{3}, \d\d \w{3} \d{4} \d\d:\d\d:\d\d GMT</pubDate>", printed)
        ' Loading fills pubDate yet the form is left not dirty.
        Assert.Contains("dirty False", printed)
        Document = Nothing
        Assert.Contains("Save As location: http://server/sites/rss" & Environment.NewLine, Run("", Form & " http://server/sites/rss/manifest.xsf"))
        Document = Nothing
        ' A URI whose folder is named Forms prints no Save As location.
        Assert.DoesNotContain("Save As location", Run("", Form & " http://server/sites/Forms/manifest.xsf"))
    End Sub

    <Fact> Public Sub SaveWritesNoBodyThenBodyAndAsksBeforeOverwriting()
        ' Because set splits into at most three words, the value keeps its spaces; one click
        ' writes a copy without body and a copy whose XHTML body holds the escaped text.
        Run("", Form, "set /rss/channel/item/description Hello & <world>", "click btnSaveRSS")
        Assert.DoesNotContain("<body", File.ReadAllText(Folder & "\rss-no_body.xml"))
        Assert.Contains("<body xmlns=""http://www.w3.org/1999/xhtml"">Hello &amp; &lt;world&gt;</body>", File.ReadAllText(Folder & "\rss.xml"))
        ' Console input answers the confirm: "n" leaves rss.xml as it was while rss-no_body.xml is
        ' still rewritten.
        Dim printed As String = Run("n", "set /rss/channel/item/title Changed", "click btnSaveRSS2")
        Assert.Contains("Confirm (y/n): This file will overwrite 'C:\InfoPathSP-1\Rss2Production\rss.xml'", printed)
        Assert.Contains("Changed", File.ReadAllText(Folder & "\rss-no_body.xml"))
        Assert.DoesNotContain("Changed", File.ReadAllText(Folder & "\rss.xml"))
        Run("y", "click btnSaveRSS2")
        Assert.Contains("Changed", File.ReadAllText(Folder & "\rss.xml"))
    End Sub

    <Fact> Public Sub SaveKeepsEmptyElementsAndEscapesAttributesAndDropsAnEmptyXhtmlBody()
        Run("", Form)
        Dim item As Xml.XmlNode = Document.DOM.selectSingleNode("//item").Node
        ' Editing the underlying nodes directly places an empty XHTML body, an empty author and an
        ' attribute containing &, none of which a set command can create.
        item.ReplaceChild(item.OwnerDocument.CreateElement("body", "http://www.w3.org/1999/xhtml"), item.SelectSingleNode("body"))
        item.AppendChild(item.OwnerDocument.CreateElement("author"))
        Dim category As Xml.XmlElement = item.OwnerDocument.CreateElement("category")
        category.SetAttribute("domain", "http://a.example/?a=1&b=2")
        item.AppendChild(category).InnerText = "News"
        Assert.DoesNotContain("Alert", Run("", "click btnSaveRSS"))
        Dim saved As String = File.ReadAllText(Folder & "\rss.xml")
        ' An empty element is written with a start tag and an end tag rather than as a self-closed
        ' element.
        Assert.Contains("<author></author>", saved)
        Assert.Contains("<category domain=""http://a.example/?a=1&amp;b=2"">News</category>", saved)
        Assert.DoesNotContain("<body", saved)
    End Sub

    <Fact> Public Sub SaveRefusesInvalidRssOrMissingSchema()
        ' A non-numeric ttl fails validation against the RSS schema, and nothing is written.
        Assert.Contains("Alert: Validation error(s): ", Run("", Form, "set /rss/channel/ttl soon", "click btnSaveRSS"))
        Assert.False(File.Exists(Folder & "\rss.xml"))
        File.Delete(Folder & "\rss-2_0.xsd")
        ' With the schema file gone the save is refused with a message instead of going ahead
        ' unvalidated.
        Assert.Contains("is missing. Can't validate the document.", Run("", "set /rss/channel/ttl 5", "click btnSaveRSS"))
        Assert.False(File.Exists(Folder & "\rss.xml"))
    End Sub

    <Fact> Public Sub SaveWithFormCheckListsErrorsOrSaves()
        ' The invalid ttl and the blank title count as two errors, which are listed one by one
        ' instead of saving.
        Dim printed As String = Run("", Form, "set /rss/channel/ttl soon", "set /rss/channel/item/title", "click btnSaveRssFileTB1")
        Assert.Contains("because the form has 2 errors:", printed)
        Assert.Contains("Error 2: ", printed)
        Assert.False(File.Exists(Folder & "\rss-no_body.xml"))
        Run("", "set /rss/channel/ttl 5", "set /rss/channel/item/title Back", "click btnSaveRssFileTB1")
        Assert.True(File.Exists(Folder & "\rss.xml"))
    End Sub

    <Fact> Public Sub AfterChangeRulesFillPubDateBodyAndGuid()
        ' Blanking pubDate and then changing the title lets the after-change rule fill pubDate
        ' again.
        Run("", Form, "set /rss/channel/item/pubDate", "set /rss/channel/item/title New")
        Assert.EndsWith(" GMT", Document.DOM.selectSingleNode("//pubDate").text)
        ' The body is copied from the description only while it is empty, so the second
        ' description is not taken.
        Run("", "set /rss/channel/item/description First", "set /rss/channel/item/description Second")
        Assert.Equal("First", Document.DOM.selectSingleNode("//body").text)
        ' The guid follows the link only while it holds the placeholder value; a guid of its own
        ' is kept.
        Run("", "set /rss/channel/item/link http://a.example/", "set /rss/channel/item/guid mine", "set /rss/channel/item/link http://b.example/")
        Assert.Equal("mine", Document.DOM.selectSingleNode("//guid").text)
        Run("", "set /rss/channel/item/guid http://www.miralix.ws/", "set /rss/channel/item/link http://c.example/")
        Assert.Equal("http://c.example/", Document.DOM.selectSingleNode("//guid").text)
        ' The rules act on each item separately: the inserted second item gets its own pubDate,
        ' body and guid, and item 1 is left alone.
        Run("", "insert /rss/channel/item", "set /rss/channel/item[2]/title Next", "set /rss/channel/item[2]/description Other",
            "set /rss/channel/item[2]/guid http://www.miralix.ws/", "set /rss/channel/item[2]/link http://d.example/")
        Assert.EndsWith(" GMT", Document.DOM.selectSingleNode("//item[2]/pubDate").text)
        Assert.Equal({"First", "Other"}, {Document.DOM.selectSingleNode("//item[1]/body").text, Document.DOM.selectSingleNode("//item[2]/body").text})
        Assert.Equal({"http://c.example/", "http://d.example/"}, {Document.DOM.selectSingleNode("//item[1]/guid").text, Document.DOM.selectSingleNode("//item[2]/guid").text})
    End Sub

    <Fact> Public Sub ViewButtonsSetCaptionAndWindow()
        ' The button switches to the items-only view and sets the caption from the Save As name,
        ' the window state, the width and the left position.
        Run("", Form, "click btnItemsOnlyTB1")
        Dim window As Microsoft.Office.Interop.InfoPath.SemiTrust.Window2 = Document.View.Window
        Assert.Matches("^Rss\d{8}T\d{4}\.xml \(Items Only\)$", window.Caption)
        Assert.Equal({"xdMaximized", "530", "247"}, {window.WindowState.ToString(), window.Width.ToString(), window.Left.ToString()})
        Run("", "click btnViewAll")
        Assert.Matches("^Rss\d{8}T\d{4}\.xml \(All Sections\)$", window.Caption)
        ' Opening the template again through Command adds a second document to the same App, which
        ' the button reports.
        Assert.Contains("Alert: There are 2 XDocuments in the collection: ", Run("", Form, "click btnViewAll"))
    End Sub
End Class
