' InfoPath form code for editing an RSS 2.0 feed and exporting it as plain RSS files. _Startup
' must run first, because every handler reads the stored application and document objects. OnLoad
' sets the default file name and location for the Save As dialog, using the form's location and
' the current time, and fills any blank pubDate. After-change handlers copy values between sibling
' fields of an item. The save buttons rebuild the form XML with an XmlTextReader in two passes:
' one without body elements, checked against a schema first, and one with them, both written to a
' fixed folder. The view buttons record a caption suffix in strViewName, which OnSwitchView
' appends to the window caption along with the file name chosen in OnLoad.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports Microsoft.Office.Interop.InfoPath.SemiTrust

<InfoPathNamespace("xmlns:xdUtil=""http://schemas.microsoft.com/office/infopath/2003/xslt/Util"" xmlns:xdXDocument=""http://schemas.microsoft.com/office/infopath/2003/xslt/xDocument"" xmlns:xhtml=""http://www.w3.org/1999/xhtml"" xmlns:xd=""http://schemas.microsoft.com/office/infopath/2003"" xmlns:my=""http://schemas.microsoft.com/office/infopath/2003/myXSD/2003-12-10T19-37-13"" xmlns:msxsl=""urn:schemas-microsoft-com:xslt"" xmlns:xdMath=""http://schemas.microsoft.com/office/infopath/2003/xslt/Math"" xmlns:xsf=""http://schemas.microsoft.com/office/infopath/2003/solutionDefinition"" xmlns:xdDate=""http://schemas.microsoft.com/office/infopath/2003/xslt/Date"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""")> _
Public Class Rss2Production

    Private thisXDocument As XDocument
    Private thisApplication As Application
    ''' <summary>
    ''' Suffix appended to the window caption by OnSwitchView; the view buttons set it before
    ''' switching views.
    ''' </summary>
    Private strViewName As String = " (Items Only)"
    ''' <summary>
    ''' Generated in OnLoad and used by OnSwitchView to replace a default window caption.
    ''' </summary>
    Private strFileName As String
    Private strFilePath As String
    ''' <summary>
    ''' Output folder assigned at the start of SaveRssToFile; ValidateNoBodyDocument reads it to
    ''' find the schema, so it depends on that order.
    ''' </summary>
    Private strRssPath As String
    ''' <summary>
    ''' Accumulates validation messages; ValidateNoBodyDocument resets it and ValidationError
    ''' appends to it.
    ''' </summary>
    Private strErrors As String
    ''' <summary>
    ''' Only the declaration assigns this, so the diagnostic report in OnLoad runs only if it starts
    ''' as True.
    ''' </summary>
    Private blnDisplayStatusMessage As Boolean = False
    ''' <summary>
    ''' Keeps the host objects that every handler below uses through thisXDocument and
    ''' thisApplication.
    ''' </summary>
    Public Sub _Startup(ByVal app As Application, ByVal doc As XDocument)

        thisXDocument = doc
        thisApplication = app
    End Sub


    Public Sub _Shutdown()
    End Sub

    <InfoPathEventHandler(EventType:=InfoPathEventType.OnLoad)> Public Sub OnLoad(ByVal e As DocReturnEvent)
        Try
            ' Testing for "offline-ness", credentials, membership, etc.

            Dim blnOnLine As Boolean
            Dim strMessage As String
            Dim strWho As String
            ' Builds one alert reporting the online state, whether two destinations are reachable,
            ' whether the user matches a specific account and belongs to several groups, and the
            ' InfoPath version.
            If blnDisplayStatusMessage Then
                ' Evaluate machine online status, net connectivity and user membership
                strMessage = "Testing " + System.Environment.MachineName + "'s network connectivity, user name, " + _
                                "group membership, and InfoPath version." + vbCrLf + vbCrLf

                strWho = (System.Environment.UserDomainName + "\" + System.Environment.UserName)

                With thisApplication
                    If .MachineOnlineState = XdMachineOnlineState.xdOnline Then
                        blnOnLine = True
                        strMessage = strMessage + System.Environment.MachineName + " is on line." + vbCrLf
                        strMessage = strMessage + "\\Miralix-DC1\Backup file share is "
                        If Not .IsDestinationReachable("\\MiraLix-DC1\Backup") Then
                            strMessage = strMessage + "not "
                        End If
                        strMessage = strMessage + "reachable." + vbCrLf + "Web server http://www.miralix.ws is "
                        If Not .IsDestinationReachable("http://www.miralix.ws") Then
                            strMessage = strMessage + "not "
                        End If
                        strMessage = strMessage + "reachable." + vbCrLf
                    Else
                        ' When the machine is offline, the message is replaced rather than
                        ' appended to, and no reachability checks run.
                        strMessage = System.Environment.MachineName + " is off line." + vbCrLf
                    End If
                    Dim strIs As String = strWho + " is "
                    Dim strAMemberOf As String = "a member of "
                    Dim strNot As String = "not "
                    With thisApplication.User
                        strMessage = strMessage + strIs
                        If Not .IsCurrentUser("MIRALIX\Administrator") Then
                            strMessage = strMessage + strNot
                        End If
                        strMessage = strMessage + "MIRALIX\Administrator" + vbCrLf + strIs
                        If Not .IsUserMemberOf("MIRALIX\Domain Admins") Then
                            strMessage = strMessage + strNot
                        End If
                        strMessage = strMessage + strAMemberOf + "Domain Admins." + vbCrLf + strIs
                        If Not .IsUserMemberOf("MIRALIX\InfoPathDesigners") Then
                            strMessage = strMessage + strNot
                        End If
                        strMessage = strMessage + strAMemberOf + "InfoPathDesigners." + vbCrLf + strIs
                        If Not .IsUserMemberOf("MIRALIX\InfoPathUsers") Then
                            strMessage = strMessage + strNot
                        End If
                        strMessage = strMessage + strAMemberOf + "InfoPathUsers." + vbCrLf + strIs
                        If Not .IsUserMemberOf("MIRALIX\IPDesignersDist") Then
                            strMessage = strMessage + strNot
                        End If
                        strMessage = strMessage + strAMemberOf + "IPDesignersDist (Distribution Group)." + vbCrLf + strIs
                        If Not .IsUserMemberOf("MIRALIX\IPUsersDist") Then
                            strMessage = strMessage + strNot
                        End If
                        strMessage = strMessage + strAMemberOf + "IPUsersDist (Distribution Group)." + vbCrLf
                    End With

                    strMessage = strMessage + "Current InfoPath 2003 version is: " + thisApplication.Version
                    thisXDocument.UI.Alert(strMessage)
                End With
            End If

            ' Get the solution.URI of the current form
            Dim strFormPath As String = e.XDocument.Solution.URI
            Dim strFileScheme As String = "file:///"
            Dim strHttpScheme As String = "http://"
            Dim strFormsLibraryTerm As String = "/Forms/"
            Dim blnIsPath As Boolean
            Dim blnIsServer As Boolean
            Dim blnIsListLibrary As Boolean
            ' The file scheme is tested first; a URI containing neither scheme leaves strFormPath
            ' as the whole URI.
            If InStr(strFormPath, strFileScheme) > 0 Then
                blnIsPath = True
            ElseIf InStr(strFormPath, strHttpScheme) > 0 Then
                blnIsServer = True
                ' An http URI containing "/Forms/" is treated as a document library, and the Save
                ' As location is then left unset.
                If InStr(strFormPath, strFormsLibraryTerm) > 0 Then
                    blnIsListLibrary = True
                End If
            End If

            If blnIsPath Or blnIsServer Then
                ' Code to get the form directory, dissecting the file path
                If blnIsServer Then
                    ' Drops everything after the last slash, leaving the folder part of the URL.
                    strFormPath = Mid$(strFormPath, InStr(strFormPath, strHttpScheme))
                    strFormPath = Left$(strFormPath, InStrRev(strFormPath, "/") - 1)
                Else
                    strFormPath = Mid$(strFormPath, InStr(strFormPath, strFileScheme) + Len(strFileScheme))
                    strFormPath = Left$(strFormPath, InStrRev(strFormPath, "\") - 1)
                    strFormPath = Replace(strFormPath, "%20", " ")
                    strFilePath = strFormPath
                End If
            End If

            ' Build the file name from the current date and time
            Dim strDateTime As String = Now().ToString("s")
            ' The sortable "s" format is yyyy-MM-ddTHH:mm:ss. Cutting at the last colon drops the
            ' seconds, and the two replacements below remove the separators, giving
            ' "RssyyyyMMddTHHmm.xml".
            strDateTime = "Rss" + Left$(strDateTime, InStrRev(strDateTime, ":") - 1) + ".xml"
            strDateTime = Replace(strDateTime, ":", "")
            strDateTime = Replace(strDateTime, "-", "")
            strFileName = strDateTime

            ' The cast to _XDocument2 exposes the Save As dialog settings; the file name is always
            ' set, but the location only outside a document library.
            With CType(e.XDocument, _XDocument2).UI
                ' Set the SaveAsDialog path and file name
                If Not blnIsListLibrary Then
                    .SetSaveAsDialogLocation(strFormPath)
                End If
                .SetSaveAsDialogFileName(strDateTime)
                strMessage = "Solution.URI = '" + e.XDocument.Solution.URI + "'" + vbCrLf
                If blnIsListLibrary Then
                    strMessage = strMessage + "Form file = '" + strDateTime + "'"
                ElseIf blnIsServer Then
                    strMessage = strMessage + "Form server, directory, and file = '" + strFormPath + "/" + strDateTime + "'"
                Else
                    strMessage = strMessage + "Form path and file = '" + strFormPath + "\" + strDateTime + "'"
                End If
            End With

            ' Any pubDate left empty in the loaded feed gets the current UTC time in the "R" (RFC
            ' 1123) pattern used by RSS dates.
            Dim oNodeList As IXMLDOMNodeList = e.XDocument.DOM.selectNodes("//pubDate")
            Dim oNode As IXMLDOMNode
            For i As Integer = 0 To oNodeList.length - 1
                oNode = oNodeList(i)
                oNode.selectSingleNode("//pubDate")
                If oNode.text = "" Then
                    Dim oUtc As Date = System.DateTime.UtcNow
                    oNode.text = oUtc.ToString("R")
                End If
            Next
            ' Clears the modified flag, so the automatic pubDate fills alone do not mark the
            ' freshly opened form as changed.
            CType(thisXDocument, _XDocument2).SetDirty(False)

        Catch ex As Exception
            ' Catch errors in the event handler
            If InStr(ex.Message, "Item has already been added") = 0 Then
                thisXDocument.UI.Alert(ex.Message + ex.StackTrace)
            End If
        End Try
    End Sub

    <InfoPathEventHandler(MatchPath:="btnSaveRSS2", EventType:=InfoPathEventType.OnClick)> Public Sub btnSaveRSS2_OnClick(ByVal e As DocActionEvent)
        SaveRssToFile()
    End Sub

    <InfoPathEventHandler(MatchPath:="btnSaveRSS", EventType:=InfoPathEventType.OnClick)> Public Sub btnSaveRSS_OnClick(ByVal e As DocActionEvent)
        SaveRssToFile()
    End Sub

    <InfoPathEventHandler(MatchPath:="btnSaveRssFileTB1", EventType:=InfoPathEventType.OnClick)> Public Sub btnSaveRssFileTB1_OnClick(ByVal e As DocActionEvent)
        ' Only this button checks the form's validation errors first; the other two save buttons
        ' call SaveRssToFile directly.
        If TestFormForErrors() Then
            SaveRssToFile()
        End If
    End Sub

    Private Function TestFormForErrors() As Boolean
        Try
            ' Code to validate that there are no errors in the form
            Dim oErrorCollection As ErrorsCollection
            ' The cast to _XDocument2 exposes the Errors collection of the form's current
            ' validation errors.
            oErrorCollection = DirectCast(thisXDocument, _XDocument2).Errors
            If oErrorCollection.Count = 0 Then
                Return True
            Else
                ' If the collection isn't empty, build an error message
                Dim strMessage As String = "You can't save the rss.xml file because the form has " + _
                    oErrorCollection.Count.ToString + " errors:" + vbCrLf + vbCrLf
                ' Lists the errors in reverse index order. With Count = 3, i = 2 is labelled
                ' "Error 1" and i = 0 is labelled "Error 3".
                For i As Integer = oErrorCollection.Count - 1 To 0 Step -1
                    strMessage = strMessage + "Error " + (oErrorCollection.Count - i).ToString + ": "
                    strMessage = strMessage + oErrorCollection.Item(i).ShortErrorMessage + vbCrLf
                Next
                ' Display the error report
                thisXDocument.UI.Alert(strMessage)
                Return False
            End If

        Catch ex As Exception
            ' Report tool-generated errors
            thisXDocument.UI.Alert(ex.Message + ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the form XML as indented RSS in two passes. Pass 0 writes rss-no_body.xml without
    ''' body elements, only after schema validation passes. Pass 1 writes rss.xml with the XHTML
    ''' bodies.
    ''' </summary>
    Private Sub SaveRssToFile()
        ' Solution to strip out the <body /> node and its children from the file
        ' see http://www.xmlforasp.net/codeDetail.aspx?ID=189

        Dim strGoodDeclaration As String = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        Dim strBadNamespace2 As String = " xmlns=""http://www.w3.org/1999/xhtml"""
        Dim strBadLang As String = " xml:lang=""en-us"""
        strRssPath = "C:\InfoPathSP-1\Rss2Production"
        Dim blnOverwrite As Boolean
        Dim blnIsNoBodyDoc As Boolean
        Try
            ' The serialized DOM loses tabs and CRLFs everywhere, including inside text, and
            ' everything before "<rss", such as the original declaration and processing
            ' instructions. A UTF-8 declaration is then put in front, and xml:lang attributes are
            ' removed.
            Dim strDoc As String = thisXDocument.DOM.xml
            strDoc = Replace(strDoc, vbTab, "")
            strDoc = Replace(strDoc, vbCrLf, "")
            strDoc = Mid$(strDoc, InStr(strDoc, "<rss"))
            strDoc = strGoodDeclaration + strDoc
            strDoc = Replace(strDoc, strBadLang, "")
            ' The XHTML namespace declaration is removed from every element and then put back
            ' only on body start tags. It goes first, so an empty body that carried it is
            ' <body/> too when empty body elements are removed.
            strDoc = Replace(strDoc, strBadNamespace2, "")
            strDoc = Replace(strDoc, "<body/>", "")
            strDoc = Replace(strDoc, "<body>", "<body " + strBadNamespace2 + ">")

            ' j = 0 builds the document without bodies and j = 1 the full one; the earlier pass
            ' must succeed validation before the later one runs.
            For j As Integer = 0 To 1
                If j = 0 Then
                    blnIsNoBodyDoc = True
                Else
                    blnIsNoBodyDoc = False
                End If
                ' Reset on every pass so one pass's overwrite decision never carries into the
                ' next.
                blnOverwrite = False

                Dim strYesNo As New StringBuilder()
                ' This code sets up an XmlNamespaceManager whose scope is the form itself.            
                Dim NameTable As New NameTable()
                Dim nsmgr As New XmlNamespaceManager(NameTable)
                Dim context As New XmlParserContext(Nothing, nsmgr, Nothing, XmlSpace.None)

                ' This code creates an XmlTextReader and parses the xDoc string into it.
                Dim reader As New XmlTextReader(strDoc, XmlNodeType.Element, context)
                ' This code loops over each node in the tree, and returns elements, attributes, and element text.
                Dim blnNoNode As Boolean
                ' Remembers the element name, because the reader moves onto the element's first
                ' attribute before the name is needed to close an empty element and for the
                ' line-break test.
                Dim strOldNodeName As String
                With reader
                    While reader.Read()
                        Dim strNodeValue As String
                        Select Case .NodeType
                            Case XmlNodeType.Element
                                ' An empty element, such as <author/>, has no EndElement node.
                                Dim blnEmpty As Boolean = .IsEmptyElement
                                ' Indents two spaces per depth, except inside a body, so the XHTML
                                ' content stays on one line.
                                If Not blnNoNode Then
                                    strYesNo.Append(Space(.Depth * 2))
                                End If
                                ' blnNoNode stays True from a body start tag until its end tag. In
                                ' pass 0 it suppresses all markup and text in that range,
                                ' including the body tags themselves.
                                If .Name = "body" Then blnNoNode = True
                                If Not (blnIsNoBodyDoc And blnNoNode) Then
                                    strYesNo.Append("<" + .Name)
                                    strOldNodeName = .Name
                                    ' Only the first attribute of each element is copied. The
                                    ' reader stays on that attribute, so .Name and .Value here
                                    ' refer to the attribute, not the element. Its value is
                                    ' escaped, so "&" and quotes in a URL stay well-formed.
                                    If (.MoveToFirstAttribute) Then
                                        strYesNo.Append(" " + .Name + "=""" + System.Security.SecurityElement.Escape(.Value) + """>")
                                    Else
                                        strYesNo.Append(">")
                                    End If
                                    ' An empty element is written as a start and end tag pair,
                                    ' because the reader produces no EndElement for it.
                                    If blnEmpty Then
                                        strYesNo.Append("</" + strOldNodeName + ">")
                                        If Not blnNoNode Then strYesNo.Append(vbCrLf)
                                    End If
                                End If
                                ' A newline follows the start tag of any element whose name is a
                                ' substring of this list and is longer than two characters, so
                                ' rss, channel, image and item put their children on new lines.
                                If InStr("rss channel image item", strOldNodeName) > 0 And Len(strOldNodeName) > 2 Then
                                    strYesNo.Append(vbCrLf)
                                End If

                            Case XmlNodeType.Text
                                ' The reader hands back text with entities already decoded, so it
                                ' has to be escaped again before being written as markup.
                                If Not (blnIsNoBodyDoc And blnNoNode) Then
                                    strNodeValue = .Value
                                    ' "&" must be escaped before "<" and ">". Otherwise "a<b"
                                    ' would become "a&lt;b" and then "a&amp;lt;b".
                                    strNodeValue = Replace(strNodeValue, "&", "&amp;")
                                    strNodeValue = Replace(strNodeValue, "<", "&lt;")
                                    strNodeValue = Replace(strNodeValue, ">", "&gt;")
                                    strYesNo.Append(strNodeValue)
                                End If

                            Case XmlNodeType.EndElement
                                ' The container elements matched at the start tag get their
                                ' closing tag indented to their depth.
                                If InStr("rss channel image item", .Name) > 0 And Len(.Name) > 2 Then
                                    strYesNo.Append(Space(.Depth * 2))
                                End If
                                If Not (blnIsNoBodyDoc And blnNoNode) Then
                                    strYesNo.Append("</" + .Name + ">")
                                End If
                                strOldNodeName = .Name
                                ' The flag is cleared only after the body end tag has been
                                ' handled, so in pass 0 that end tag is suppressed too.
                                If .Name = "body" Then blnNoNode = False
                                If Not blnNoNode Then
                                    strYesNo.Append(vbCrLf)
                                End If
                        End Select
                    End While
                End With

                Dim strRssDoc As String = strYesNo.ToString()
                ' In the full document, removes an item-level body (depth 3, so six spaces of
                ' indentation) whose only content is a single space.
                strRssDoc = Replace(strRssDoc, "      <body" + strBadNamespace2 + "> </body>" + vbCrLf, "")
                ' Load the form in the DOM
                Dim doc As New XmlDocument()
                ' Parsing the rebuilt text checks that it is well-formed. An XmlException goes to
                ' the Catch below and ends the remaining passes, and none of them writes a file.
                doc.LoadXml(strRssDoc)

                ' if this is the no_body document (j = 0), validate it
                If blnIsNoBodyDoc Then
                    ' Validation runs before the pass 0 file is written, so Exit For leaves both
                    ' files untouched when errors are found.
                    ValidateNoBodyDocument(strRssDoc)
                    If Not strErrors = "" Then
                        thisXDocument.UI.Alert("Validation error(s): " + strErrors + vbCrLf + _
                            "You can't save a document that fails validation.")
                        Exit For
                    End If
                End If

                ' Check each of the two files for existence and date/time

                Dim strFile As String
                If j = 1 Then
                    strFile = strRssPath + "\rss.xml"
                Else
                    strFile = strRssPath + "\rss-no_body.xml"
                End If

                ' Existing files are reported with their last write date and time; only rss.xml
                ' asks for confirmation, while rss-no_body.xml is replaced without asking.
                If File.Exists(strFile) Then
                    ' Confirm overwriting the existing file
                    Dim strMessage As String
                    Dim strDate As String, strTime As String
                    strDate = File.GetLastWriteTime(strFile).ToLongDateString
                    strTime = File.GetLastWriteTime(strFile).ToLongTimeString
                    strMessage = "This file will overwrite '" + strFile + "', which was last updated on " + _
                        strDate + " at " + strTime + ". Do you want to proceed?"

                    If j = 1 Then
                        If thisXDocument.UI.Confirm(strMessage, XdConfirmButtons.xdYesNo) = XdConfirmChoice.xdYes Then
                            blnOverwrite = True
                        End If
                    Else
                        blnOverwrite = True
                    End If

                Else
                    blnOverwrite = True
                End If

                If blnOverwrite Then
                    ' Write the RSS feed file
                    Dim sw As New StreamWriter(strFile, False, System.Text.Encoding.UTF8)
                    sw.Write(strRssDoc)
                    sw.Flush()
                    sw.Close()
                End If

            Next
        Catch ex As Exception ' Catch errors in the event handler, such as OutOfMemoryException            
            thisXDocument.UI.Alert(ex.Message + ex.StackTrace)
        End Try

    End Sub
    ''' <summary>
    ''' Validates the string against rss-2_0.xsd in strRssPath and leaves any messages in strErrors,
    ''' which is empty when the document passes. A missing schema file puts an explanatory message
    ''' in strErrors, so the caller treats it as a failure.
    ''' </summary>
    Private Sub ValidateNoBodyDocument(ByVal strDoc As String)
        ' Validating against a schema: http://msdn2.microsoft.com/en-us/library/7w1t51fe.aspx
        ' Source XSD from http://education.indiana.edu/~cte/rss/

        Dim strSchemaFile As String = strRssPath + "\rss-2_0.xsd"
        If File.Exists(strSchemaFile) Then
            strErrors = ""
            Dim sc As New Schema.XmlSchemaCollection()
            sc.Add("", strSchemaFile)
            ' Validate the document
            Dim str As New StringReader(strDoc)
            Dim tr As New XmlTextReader(str)
            ' Reading to the end makes the validating reader check each node; because a handler is
            ' attached, schema errors are reported to ValidationError instead of being thrown.
            Dim trv As New XmlValidatingReader(tr)
            With trv

                .ValidationType = ValidationType.Schema

                .Schemas.Add(sc)

                AddHandler .ValidationEventHandler, AddressOf Me.ValidationError
                While (.Read())
                End While
                .Close()
            End With
        Else
            strErrors = "The schema file ('" + strSchemaFile + "') is missing. Can't validate the document."
        End If

    End Sub
    ''' <summary>
    ''' Appends each schema message on its own line, so the caller's alert lists every problem found
    ''' in one pass.
    ''' </summary>
    Private Sub ValidationError(ByVal sender As Object, ByVal args As System.Xml.Schema.ValidationEventArgs)
        strErrors = strErrors + args.Message.ToString() + vbCrLf
    End Sub

    <InfoPathEventHandler(MatchPath:="/rss/channel/item/title", EventType:=InfoPathEventType.OnAfterChange)> Public Sub item_title_OnAfterChange(ByVal e As DataDOMEvent)
        ' The Site check ignores changes bubbling up from other nodes. The path "../pubDate"
        ' assumes e.Source is the text inside title, so its parent is title and ".." is the item.
        If e.IsUndoRedo Or e.Operation = "Delete" Or Not e.Site.nodeName = "title" Then
            Return
        End If
        Try
            'Set the value for pubDate if it is blank
            Dim oNode As IXMLDOMNode = e.Source.parentNode.selectSingleNode("../pubDate")
            If oNode.text = "" Then
                Dim oUtc As Date = System.DateTime.UtcNow
                oNode.text = oUtc.ToString("R")
            End If

        Catch ex As Exception ' Catch errors in the event handler, such as OutOfMemoryException            
            thisXDocument.UI.Alert(ex.Message + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Copies a non-blank description into the item's body only while that body is empty, so body
    ''' content that was already edited is never overwritten.
    ''' </summary>
    <InfoPathEventHandler(MatchPath:="/rss/channel/item/description", EventType:=InfoPathEventType.OnAfterChange)> Public Sub item_description_OnAfterChange(ByVal e As DataDOMEvent)
        If e.IsUndoRedo Or e.Operation = "Delete" Then
            Return
        End If
        ' Convert variant node value to string by using the ToString method
        Dim strDescript As String = e.Source.nodeValue.ToString
        ' If the description is not blank, check the underlying XHTML Block content region and, if 
        ' it is blank, copy the value of the Description text input control
        If Not strDescript = "" Then
            Dim oNode As IXMLDOMNode = e.Source.parentNode.selectSingleNode("../body")
            If oNode.text = "" Then
                oNode.text = strDescript
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies a new link into the item's guid only while the guid still holds the default link, and
    ''' ignores a blank link or one equal to the default.
    ''' </summary>
    <InfoPathEventHandler(MatchPath:="/rss/channel/item/link", EventType:=InfoPathEventType.OnAfterChange)> Public Sub item_link_OnAfterChange(ByVal e As DataDOMEvent)
        If e.IsUndoRedo Or e.Operation = "Delete" Then
            Return
        End If
        ' Convert variant node value to string by using the ToString method
        Dim strLink As String = e.Source.nodeValue.ToString
        ' If the link is not blank or the default link, check the underlying 
        ' guid node content region and, if it contains the default link, copy the value of the link text input
        ' control to the guid
        If Not strLink = "http://www.miralix.ws/" And Not strLink = "" Then
            Dim oNode As IXMLDOMNode = e.Source.parentNode.selectSingleNode("../guid")
            If oNode.text = "http://www.miralix.ws/" Then
                oNode.text = strLink
            End If
        End If
    End Sub

    ''' <summary>
    ''' Behaves the same as btnViewItems_OnClick; the suffix is set before SwitchView so
    ''' OnSwitchView can use it.
    ''' </summary>
    <InfoPathEventHandler(MatchPath:="btnItemsOnlyTB1", EventType:=InfoPathEventType.OnClick)> Public Sub btnItemsOnlyTB1_OnClick(ByVal e As DocActionEvent)
        strViewName = " (Items Only)"
        thisXDocument.View.SwitchView("ItemsOnly")
    End Sub

    <InfoPathEventHandler(MatchPath:="btnViewAll", EventType:=InfoPathEventType.OnClick)> Public Sub btnViewAll_OnClick(ByVal e As DocActionEvent)
        ' The open-documents report is shown before the view switch, and only when more than one
        ' form is open.
        DisplayMultipleFormMessage()
        strViewName = " (All Sections)"
        thisXDocument.View.SwitchView("AllSections")

    End Sub

    ''' <summary>
    ''' Builds a comma-separated list of the captions of all open forms and reports it together with
    ''' the active window's caption, type and state. Any exception is swallowed by the empty Catch,
    ''' so no report appears in that case.
    ''' </summary>
    Private Sub DisplayMultipleFormMessage()
        ' Cast the Application object to _Application2 and determine the count of
        ' open XDocuments.
        ' Cast the current WindowObject to _Window2 and return its Caption and 
        ' WindowType.
        Dim oWindow As WindowObject = thisXDocument.View.Window
        Try
            Dim nXDocumentCount As Integer = CType(thisApplication.XDocuments, XDocuments2).Count
            Dim strActiveWindow As String = CType(oWindow, Window2).Caption
            Dim strXWindowType As String = CType(oWindow, Window2).WindowType.ToString
            Dim strXWindowState As String = CType(oWindow, Window2).WindowState.ToString()
            Dim strXDocumentCaptions As String
            For i As Integer = 0 To nXDocumentCount - 1
                strXDocumentCaptions = strXDocumentCaptions + _
                CType(thisApplication.XDocuments.Item(i).View.Window, _
                Window2).Caption + ", "
            Next
            ' Removes the trailing ", " left by the last loop iteration.
            strXDocumentCaptions = Left$(strXDocumentCaptions, Len(strXDocumentCaptions) - 2)
            If nXDocumentCount > 1 Then
                thisXDocument.UI.Alert("There are " + nXDocumentCount.ToString() + " " + _
                    "XDocuments in the collection: " + strXDocumentCaptions + vbCrLf + _
                    "Active Window: " + strActiveWindow + vbCrLf + "Window Type: " + _
                    strXWindowType + vbCrLf + "Window State: " + strXWindowState)
            End If
        Catch
        End Try
        oWindow = Nothing

    End Sub

    <InfoPathEventHandler(MatchPath:="btnViewItems", EventType:=InfoPathEventType.OnClick)> Public Sub btnViewItems_OnClick(ByVal e As DocActionEvent)
        strViewName = " (Items Only)"
        thisXDocument.View.SwitchView("ItemsOnly")
    End Sub

    ''' <summary>
    ''' Gives the window its working caption: a default caption such as "Form1", or one starting
    ''' with "Preview", is replaced by the generated file name. Any earlier " (...)" suffix is then
    ''' stripped and strViewName appended, so switching views swaps the suffix instead of stacking
    ''' suffixes.
    ''' </summary>
    <InfoPathEventHandler(EventType:=InfoPathEventType.OnSwitchView)> Public Sub OnSwitchView(ByVal e As DocEvent)
        Try
            Dim oWindow As WindowObject
            oWindow = thisXDocument.View.Window()
            ' VB's And binds tighter than Or, so this reads as ("Form" plus a nonzero digit in the
            ' fifth character) Or a caption starting with "Preview".
            If Left$(CType(oWindow, Window2).Caption, 4) = "Form" And Val(Mid$(CType(oWindow, Window2).Caption, 5, 1)) > 0 Or _
                     Left$(CType(oWindow, Window2).Caption, 7) = "Preview" Then
                CType(oWindow, Window2).Caption = strFileName
            End If
            ' The window is maximized and then given a fixed width.
            CType(oWindow, Window2).WindowState = XdWindowState.xdMaximized
            CType(oWindow, Window2).Width = 530
            If thisApplication.UsableHeight >= CType(oWindow, Window2).Height And _
                thisApplication.UsableWidth >= CType(oWindow, Window2).Width Then
                ' Centers the window horizontally when it fits. With a usable width of 1030 and a
                ' width of 530, Left = 500 \ 2 = 250.
                CType(oWindow, Window2).Left = (thisApplication.UsableWidth - CType(oWindow, Window2).Width) \ 2
            End If
            If InStr(CType(oWindow, Window2).Caption, " (") > 0 Then
                CType(oWindow, Window2).Caption = Left(CType(oWindow, Window2).Caption, InStr(CType(oWindow, Window2).Caption, " (") - 1)
            End If
            CType(oWindow, Window2).Caption = CType(oWindow, Window2).Caption + strViewName
            oWindow = Nothing

        Catch eRefresh As Exception
            thisXDocument.UI.Alert(eRefresh.Message + eRefresh.StackTrace)

        End Try


    End Sub

End Class
