Option Explicit Off
Imports System
Imports Microsoft.Office.Interop.InfoPath.SemiTrust


<InfoPathNamespace("xmlns:xsf=""http://schemas.microsoft.com/office/infopath/2003/solutionDefinition"" " & _
    "xmlns:msxsl=""urn:schemas-microsoft-com:xslt"" " & _
    "xmlns:xd=""http://schemas.microsoft.com/office/infopath/2003"" " & _
    "xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" " & _
    "xmlns:xdUtil=""http://schemas.microsoft.com/office/infopath/2003/xslt/Util"" " & _
    "xmlns:xdXDocument=""http://schemas.microsoft.com/office/infopath/2003/xslt/xDocument"" " & _
    "xmlns:xdMath=""http://schemas.microsoft.com/office/infopath/2003/xslt/Math"" " & _
    "xmlns:xdDate=""http://schemas.microsoft.com/office/infopath/2003/xslt/Date"" " & _
    "xmlns:s0=""http://nwordersws.example/nwordersws"" " & _
    "xmlns:dfs=""http://schemas.microsoft.com/office/infopath/2003/dataFormSolution"" " & _
    "xmlns:my=""http://schemas.microsoft.com/office/infopath/2003/myXSD/2003-11-26T19:52:29"" " & _
    "xmlns:mime=""http://schemas.xmlsoap.org/wsdl/mime/"" " & _
    "xmlns:tm=""http://microsoft.com/wsdl/mime/textMatching/"" " & _
    "xmlns:soapenc=""http://schemas.xmlsoap.org/soap/encoding/"" " & _
    "xmlns:soap=""http://schemas.xmlsoap.org/wsdl/soap/"" " & _
    "xmlns:http=""http://schemas.xmlsoap.org/wsdl/http/"" " & _
    "xmlns:ns1=""http://schemas.xmlsoap.org/wsdl/""")> _
Public Class NWOrdersWSProject

    ''' <summary>
    ''' Set in _Startup and used by the handlers to show alerts.
    ''' </summary>
    Private thisXDocument As XDocument
    Private thisApplication As Application

    ''' <summary>
    ''' When True, ExtendedTotal shows a per-line summary.
    ''' </summary>
    Private blnShowMessage As Boolean = False
    ''' <summary>
    ''' A space-separated list of the product IDs on the current order, built by ExtendedTotal.
    ''' </summary>
    Dim strProdIDs As String
    Dim strThisOrderID As String

    Public Sub _Startup( _
            ByVal app As Application, _
            ByVal doc As XDocument)

        thisXDocument = doc
        thisApplication = app

    End Sub

    Public Sub _Shutdown()

    End Sub

    <InfoPathEventHandler(EventType:=InfoPathEventType.OnLoad)> _
    Public Sub OnLoad( _
            ByVal e As DocReturnEvent)

        Dim adapters As DataAdapters
        adapters = CType(e.XDocument, _XDocument2).DataAdapters
        Dim dataAdapter As WebServiceAdapterObject
        Dim Name As String
        Dim bstrInput As String
        Dim bstrOperation As String
        Dim WSDLURL As String
        Dim OutputLocation As IXMLDOMNode
        Dim ErrorsLocation As IXMLDOMNode
        Dim QueryAllowed As Boolean
        Dim SubmitAllowed As Boolean
        Dim Timeout As Integer


        For Each dataAdapter In adapters

            Name = CType(dataAdapter, WebServiceAdapter2).Name
            bstrInput = CType(dataAdapter, WebServiceAdapter2).Input
            bstrOperation = CType(dataAdapter, WebServiceAdapter2).Operation
            WSDLURL = CType(dataAdapter, WebServiceAdapter2).WSDLURL
            OutputLocation = CType(dataAdapter, WebServiceAdapter2).OutputLocation
            ErrorsLocation = CType(dataAdapter, WebServiceAdapter2).ErrorsLocation
            QueryAllowed = CType(dataAdapter, WebServiceAdapter2).QueryAllowed
            SubmitAllowed = CType(dataAdapter, WebServiceAdapter2).SubmitAllowed
            Timeout = CType(dataAdapter, WebServiceAdapter2).Timeout
        Next

    End Sub


    <InfoPathEventHandler(MatchPath:="/dfs:myFields/dfs:dataFields/s0:GetOrderSPResponse/s0:GetOrderSPResult/s0:CustomerID", EventType:=InfoPathEventType.OnAfterChange)> _
    Public Sub CustomerID_OnAfterChange( _
            ByVal e As DataDOMEvent)

        ' Undo/redo and deletes are skipped, so undo can restore the original casing.
        If e.IsUndoRedo Or e.Operation = "Delete" Then
        Else
            If Not TypeOf e.NewValue Is System.DBNull Then
                ' The text is rewritten only when it differs, so a change raised by this write
                ' finds the value already upper-case and stops.
                If (e.Source.text <> UCase(e.NewValue.ToString)) Then
                    e.Source.text = UCase(e.NewValue.ToString)
                End If
            End If
        End If

    End Sub


    <InfoPathEventHandler(MatchPath:="/dfs:myFields/dfs:dataFields/s0:GetOrderSPResponse/s0:GetOrderSPResult/s0:RequiredDate", EventType:=InfoPathEventType.OnAfterChange)> _
    Public Sub RequiredDate_OnAfterChange(ByVal e As DataDOMEvent)

        Dim nodeRequiredDate As IXMLDOMNode

        If e.IsUndoRedo Then
        Else

            Try

                ' If the date is blank (and the blank date is stored as 0001-01-01T00:00:00.00?)
                ' For any null date, default to 2001-01-01T00:00:00
                nodeRequiredDate = e.Source.selectSingleNode("//s0:RequiredDate")

                If Not nodeRequiredDate Is Nothing Then
                    ' Only the first 10 characters are compared, so any time or fraction after
                    ' 0001-01-01 still matches. The value is replaced with the 2001-01-01T00:00:00
                    ' marker, which OnContextChange treats as a blank date.
                    If Left(nodeRequiredDate.text, 10) = "0001-01-01" Then
                        ' If this write re-enters the handler, the second pass stops because the
                        ' text no longer starts with 0001-01-01.
                        nodeRequiredDate.text = "2001-01-01T00:00:00"
                    End If
                End If

            Catch ex As Exception
                thisXDocument.UI.Alert(ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End If

    End Sub

    <InfoPathEventHandler(MatchPath:="/dfs:myFields/dfs:dataFields/s0:GetOrderSPResponse/s0:GetOrderSPResult/s0:ShippedDate", EventType:=InfoPathEventType.OnAfterChange)> _
    Public Sub ShippedDate_OnAfterChange(ByVal e As DataDOMEvent)

        Dim nodeShippedDate As IXMLDOMNode

        If e.IsUndoRedo Then
        Else

            Try

                ' If the date is blank (and the blank date is stored as 0001-01-01T00:00:00.00?)
                ' For any null date, default to 2001-01-01T00:00:00
                nodeShippedDate = e.Source.selectSingleNode("//s0:ShippedDate")

                If Not nodeShippedDate Is Nothing Then
                    ' Only the first 10 characters are compared, and the value is replaced with
                    ' the same marker that OnContextChange looks for.
                    If Left(nodeShippedDate.text, 10) = "0001-01-01" Then
                        ' If this write re-enters the handler, the second pass leaves the value
                        ' alone.
                        nodeShippedDate.text = "2001-01-01T00:00:00"
                    End If
                End If

            Catch ex As Exception
                thisXDocument.UI.Alert(ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End If

    End Sub

    <InfoPathEventHandler(EventType:=InfoPathEventType.OnContextChange)> _
    Public Sub OnContextChange( _
            ByVal e As DocContextChangeEvent)

        ' Dates are defaulted only when focus moves to the intOrderID field.
        If e.Type = "ContextNode" And e.Context.nodeName = "s0:intOrderID" Then
            Dim strContext As String = e.Context.nodeName
            Dim nodeOrderDate As IXMLDOMNode
            Dim nodeRequiredDate As IXMLDOMNode

            Try
                ' If the value of <OrderDate> = 2001-01-01T00:00:00 (i.e., the new, blank order date)
                ' set the order date to the current date/time
                nodeOrderDate = e.XDocument.DOM.selectSingleNode("//s0:OrderDate")

                If Not nodeOrderDate Is Nothing Then
                    ' This is an exact string match, so a marker with a fraction or a time zone
                    ' suffix is left unchanged.
                    If nodeOrderDate.text = "2001-01-01T00:00:00" Then
                        ' The "s" format with InvariantCulture gives the sortable pattern, for
                        ' example 2004-03-15T09:30:00, whatever the user's locale.
                        nodeOrderDate.text = DateTime.Now.ToString("s", System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End If

                ' If the date is blank (and the blank date is stored as 0001-01-01T00:00:00.00?)
                ' For any null date, default to 2001-01-01T00:00:00
                nodeRequiredDate = e.XDocument.DOM.selectSingleNode("//s0:RequiredDate")
                ' If no RequiredDate node exists, the exception goes to the catch block and an
                ' alert is shown.
                If Left(nodeRequiredDate.text, 10) = "0001-01-01" Then
                    nodeRequiredDate.text = "2001-01-01T00:00:00"
                End If

                Dim strDate As String = nodeRequiredDate.text
                Dim dateNow As Date


                If nodeRequiredDate.text = "2001-01-01T00:00:00" Then
                    ' Provide a default (new) required date which is one week ahead of today's date
                    dateNow = Now()
                    ' Opening the form at 09:30 on the 15th sets the required date to 09:30 on the
                    ' 22nd.
                    dateNow = dateNow.AddDays(7)
                    nodeRequiredDate.text = dateNow.ToString("s", System.Globalization.CultureInfo.InvariantCulture)
                End If

            Catch ex As Exception
                thisXDocument.UI.Alert(ex.Message & vbCrLf & ex.StackTrace)
            End Try


        End If

    End Sub

    <InfoPathEventHandler(MatchPath:="/dfs:myFields/dfs:dataFields/s0:GetOrderSPResponse/s0:GetOrderSPResult/s0:RequiredDate", EventType:=InfoPathEventType.OnBeforeChange)> _
    Public Sub RequiredDate_OnBeforeChange(ByVal e As DataDOMEvent)

    End Sub

    ' Writes the extended total of the line items in the Order Details
    Public Function ExtendedTotal(ByVal objDetails As IXMLDOMNodeList) As String

        Dim dblQty As Double
        Dim dblPrice As Double
        Dim dblDiscount As Double
        Dim dblTotal As Double
        Dim strXml As String
        Dim i As Integer
        Dim intNodeCount As Integer = objDetails.length

        Dim strReturnMessage As String
        Dim nodeDetail As IXMLDOMNode
        Dim nodeQuantity As IXMLDOMNode
        Dim nodeUnitPrice As IXMLDOMNode
        Dim nodeDiscount As IXMLDOMNode
        Dim nodeProductID As IXMLDOMNode
        Dim strThisLineItem As String

        Dim strShowMessage As String

        Try

            strProdIDs = ""

            ' Iterate through the child node of each of the OrderDetail nodes 
            ' and write the extended total of the line items
            For Each nodeDetail In objDetails
                With nodeDetail
                    strThisLineItem = nodeDetail.xml
                    strThisLineItem = Replace(strThisLineItem, vbTab, "")
                    strThisLineItem = Replace(strThisLineItem, vbCrLf, "")
                End With

                strXml &= Replace(nodeDetail.xml, vbTab, "") & vbCrLf

                nodeQuantity = nodeDetail.selectSingleNode("s0:Quantity")
                If Not nodeQuantity Is Nothing Then
                    ' A non-numeric quantity counts as zero.
                    If IsNumeric(nodeQuantity.text) Then
                        dblQty = CDbl(nodeQuantity.text)
                    Else
                        dblQty = 0.0
                    End If
                End If

                nodeUnitPrice = nodeDetail.selectSingleNode("s0:UnitPrice")
                If Not nodeUnitPrice Is Nothing Then
                    If IsNumeric(nodeUnitPrice.text) Then
                        dblPrice = CDbl(nodeUnitPrice.text)
                    Else
                        dblPrice = 0.0
                    End If
                End If

                nodeDiscount = nodeDetail.selectSingleNode("s0:Discount")
                If Not nodeDiscount Is Nothing Then
                    If IsNumeric(nodeDiscount.text) Then
                        dblDiscount = CDbl(nodeDiscount.text)
                    Else
                        dblDiscount = 0.0
                    End If
                End If

                nodeProductID = nodeDetail.selectSingleNode("s0:ProductID")

                If Not nodeProductID Is Nothing Then
                    If IsNumeric(nodeProductID.text) Then
                        ' Each numeric ProductID is added with a trailing space, which is the
                        ' format the duplicate check in ProductID_OnBeforeChange searches. The list
                        ' is built afresh on each run, so it holds the products on the order now.
                        strProdIDs = strProdIDs & nodeProductID.text & " "
                    End If
                End If

                ' Write the carriage return and line feed following each line
                i = i + 1
                ' Extended = quantity × price × (1 − discount), where the discount is a fraction.
                ' For example, 10 × 14.00 × (1 − 0.15) = 119.00, shown as "$119.00".
                strReturnMessage = strReturnMessage & "Node " & i.ToString & ": Extended: " & Format((dblQty * dblPrice * (1 - dblDiscount)), "$#,##0.00") & vbCrLf
                dblTotal = dblTotal + (dblQty * dblPrice * (1 - dblDiscount))

            Next


            ' A total of zero or less returns "$0.00" and shows no summary.
            If dblTotal > 0.0 Then

                If blnShowMessage Then
                    strShowMessage = strShowMessage & strReturnMessage & _
                                        "Return Value: " & Format(dblTotal, "$#,##0.00") & vbCrLf & vbCrLf

                    strShowMessage = strShowMessage & "Do you want to continue displaying this message?"

                    ' Answering No turns off the summary for the life of this object.
                    If thisXDocument.UI.Confirm(strShowMessage, XdConfirmButtons.xdYesNo) = XdConfirmChoice.xdNo Then
                        blnShowMessage = False
                    End If

                End If

                ' If the catch block runs instead, the function returns Nothing.
                ExtendedTotal = Format(dblTotal, "$#,##0.00")
            Else
                ExtendedTotal = "$0.00"
            End If

        Catch ex As Exception
            thisXDocument.UI.Alert(ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Function

    <InfoPathEventHandler(MatchPath:="/dfs:myFields/dfs:dataFields/s0:GetOrderSPResponse/s0:GetOrderSPResult/s0:OrderDetails/s0:OrderDetail/s0:ProductID", EventType:=InfoPathEventType.OnBeforeChange)> _
    Public Sub ProductID_OnBeforeChange(ByVal e As DataDOMEvent)

        Static strSavedValue As String = ""
        Dim strNewValue As String = ""

        If e.IsUndoRedo Or e.Operation = "Delete" Then
        Else

            If IsNumeric(e.NewValue) Then
                ' Only IDs from 1 through 77 reach the duplicate check. Other values leave
                ' ReturnStatus unset.
                If Val(e.NewValue.ToString) > 0 And Val(e.NewValue.ToString) < 78 Then
                    Try

                        strNewValue = e.NewValue.ToString

                        ' The search pads both sides with spaces so one ID cannot match inside
                        ' another. For example, with strProdIDs = "11 42 " and a new value of "1",
                        ' " 1 " is not found in " 11 42 ", so the change is allowed.
                        If (strNewValue <> strSavedValue) And InStr(" " & strProdIDs, " " & strNewValue & " ") > 0 Then
                            Dim strReturn As String = "You have already added Product ID " & strNewValue & " to this order. " & _
                                                "You can't add two line items for the same product."

                            If Not e.OldValue Is Nothing Then
                                strReturn = strReturn & vbCrLf & vbCrLf & "Product ID will revert to its original value (" & e.OldValue.ToString & ")."
                            End If

                            e.ReturnMessage = strReturn
                            e.ReturnStatus = False
                        Else
                            e.ReturnStatus = True
                        End If

                    Catch ex As Exception
                        thisXDocument.UI.Alert(ex.Message & vbCrLf & ex.StackTrace)
                    End Try
                Else
                End If
            End If
        End If
    End Sub

    <InfoPathEventHandler(MatchPath:="/dfs:myFields/dfs:dataFields/s0:GetOrderSPResponse/s0:GetOrderSPResult/s0:OrderID", EventType:=InfoPathEventType.OnAfterChange)> _
    Public Sub GetOrderSPResult_OrderID_OnAfterChange(ByVal e As DataDOMEvent)

        If e.IsUndoRedo Or e.Operation = "Delete" Then
        Else
            ' A new order ID empties the product list and the remembered order ID, so products
            ' from the previously loaded order do not count as duplicates and its ID is not
            ' given to the new order's rows.
            strProdIDs = ""
            strThisOrderID = ""
        End If
    End Sub

    <InfoPathEventHandler(MatchPath:="/dfs:myFields/dfs:dataFields/s0:GetOrderSPResponse/s0:GetOrderSPResult/s0:OrderDetails/s0:OrderDetail/s0:ProductID", EventType:=InfoPathEventType.OnAfterChange)> _
    Public Sub ProductID_OnAfterChange(ByVal e As DataDOMEvent)

        Dim blnMatched As Boolean

        If e.IsUndoRedo Or e.Operation = "Delete" Then
        Else

            ' If the SelectedOrder drop down changes or the Product ID in the OrderDetail
            ' section changes, this code populates the Unit Price field in the OrderDetail
            ' section of the primary data source with the price stored in the Product
            ' secondary data source

            Dim objXML As System.Xml.XmlDocument

            Dim i As Integer
            Dim intNodeCount As Integer
            Dim objElemCollectionProdID As System.Xml.XmlNodeList
            Dim objElemCollectionProdPrice As System.Xml.XmlNodeList
            Dim objElemProdID As System.Xml.XmlNode

            Dim strProdID As String
            Dim strProdXML As String
            Dim strProdPrice As String

            Dim objDataObject As DataObject

            Dim domProdData As IXMLDOMDocument

            Dim strObj As String

            Dim nodelistParent As IXMLDOMNodeList

            Try

                ' A DBNull value becomes an empty string, which matches no prodID, so the existing
                ' price is left unchanged.
                strProdID = e.NewValue.ToString

                ' Retrieve the XML from the secondary data source

                ' GetProductsDetailed is the name of the secondary data source
                objDataObject = thisXDocument.DataObjects.Item("GetProductsDetailed")

                domProdData = objDataObject.DOM
                strObj = domProdData.xml

                ' Create an XmlDocument object from the XML string
                objXML = New System.Xml.XmlDocument
                ' The data source XML is copied into a separate System.Xml document, so searching
                ' it does not touch the secondary data source's DOM.
                objXML.LoadXml(strObj)

                strProdXML = ""

                ' Get the value of the text in the specified node of the XML document
                objElemCollectionProdID = objXML.GetElementsByTagName("prodID")
                objElemCollectionProdPrice = objXML.GetElementsByTagName("prodPrice")

                intNodeCount = objElemCollectionProdID.Count

                For i = 0 To objElemCollectionProdID.Count - 1
                    objElemProdID = objElemCollectionProdID.Item(i)

                    ' The comparison is an exact string match, so "7" and "07" are different
                    ' products and no price is copied for either.
                    If objElemProdID.InnerText = strProdID Then
                        blnMatched = True
                        Exit For
                    End If

                Next

                ' If the ProductID in the OrderDetail section matches a valid ProductID in the
                ' secondary data source, write the new unit price to the Unit Price field in 
                ' the primary data source
                If blnMatched Then
                    ' The price is read at the same index as the matching prodID, so this relies
                    ' on the prodID and prodPrice elements appearing in pairs and in the same
                    ' order.
                    strProdPrice = objElemCollectionProdPrice.Item(i).InnerText
                    nodelistParent = e.Source.parentNode.parentNode.selectNodes("*")

                    ' For each valid ProductID, get each price from node 3 in the OrderDetail section
                    If Not nodelistParent(2) Is Nothing Then
                        ' The price is written to the third child element by position, not by
                        ' name, so the element order inside the detail row matters.
                        nodelistParent(2).text = strProdPrice
                    End If
                Else
                End If

            Catch ex As Exception
                thisXDocument.UI.Alert(ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End If
    End Sub

    <InfoPathEventHandler(MatchPath:="/dfs:myFields/dfs:dataFields/s0:GetOrderSPResponse/s0:GetOrderSPResult/s0:OrderDetails/s0:OrderDetail", EventType:=InfoPathEventType.OnBeforeChange)> _
    Public Sub OrderDetail_OnBeforeChange(ByVal e As DataDOMEvent)

        Dim strNodeName As String
        Dim nodelistParent As IXMLDOMNodeList

        If e.Operation = "Insert" And Not e.IsUndoRedo Then
            strNodeName = e.Source.parentNode.parentNode.nodeName

            ' Get number of OrderDetail nodes in the repeating table
            nodelistParent = e.XDocument.DOM.selectNodes("//s0:OrderDetail")

            If Not nodelistParent Is Nothing Then
                ' All OrderDetail nodes in the document are counted. Returning False cancels the
                ' insert and InfoPath shows ReturnMessage.
                If nodelistParent.length > 25 Then
                    e.ReturnMessage = "The maximum number of line items per order is 25. " & vbCrLf & vbCrLf & "This line item entry will be cancelled."
                    e.ReturnStatus = False
                Else
                    e.ReturnStatus = True
                End If
            Else
                e.ReturnStatus = True
            End If

        Else
            ' Changes that are not inserts, and undo/redo, are always accepted.
            e.ReturnStatus = True
        End If

    End Sub

    <InfoPathEventHandler(MatchPath:="/dfs:myFields/dfs:dataFields/s0:GetOrderSPResponse/s0:GetOrderSPResult/s0:OrderDetails/s0:OrderDetail/s0:OrderID", EventType:=InfoPathEventType.OnAfterChange)> _
    Public Sub OrderDetail_OrderID_OnAfterChange(ByVal e As DataDOMEvent)

        Dim strOrderID As String
        Dim nodeOrderID As IXMLDOMNode

        If e.IsUndoRedo Or e.Operation = "Delete" Then
        Else

            strOrderID = e.NewValue.ToString

            ' The first positive order ID seen is remembered. Val reads leading digits, so "10248"
            ' gives "10248".
            If strThisOrderID = "" And Val(e.Source.text) > 0 Then strThisOrderID = Val(e.Source.text).ToString

            ' A detail row with a blank OrderID is given the remembered order ID.
            If strOrderID = "" And strThisOrderID <> "" Then
                nodeOrderID = e.Source.parentNode.parentNode.selectSingleNode("s0:OrderID")
                If Not nodeOrderID Is Nothing Then
                    nodeOrderID.text = strThisOrderID
                End If
            End If

        End If

    End Sub

    <InfoPathEventHandler(MatchPath:="btnUpdate", EventType:=InfoPathEventType.OnClick)> _
    Public Sub btnUpdate_OnClick(ByVal e As DocActionEvent)

        UpdateOrInsertOrder(e, False)

    End Sub

    <InfoPathEventHandler(MatchPath:="btnInsert", EventType:=InfoPathEventType.OnClick)> _
    Public Sub btnInsert_OnClick(ByVal e As DocActionEvent)

        UpdateOrInsertOrder(e, True)

    End Sub

    Private Sub UpdateOrInsertOrder(ByVal e As DocActionEvent, ByVal blnInsert As Boolean)

        Dim adapters As DataAdapters
        Dim dataAdapter As WebServiceAdapter2
        Dim nodeOrderID As IXMLDOMNode
        Dim strMsg As String
        Dim strOrderID As String
        Dim wsa As WebServiceAdapter2
        Dim nodelistOrderID As IXMLDOMNodeList

        Try

            ' Get the current Order ID which will be updated/inserted
            nodeOrderID = e.Source.selectSingleNode("//s0:OrderID")
            strOrderID = nodeOrderID.text

            ' For insert, set the OrderID node value to zero
            If blnInsert Then
                ' An insert sends OrderID 0 to the service, while an update submits the ID as it
                ' stands.
                nodeOrderID.text = "0"

            End If

            ' Update or insert the order and its details in the database.

            ' Note: UpdateOrInsertOrderSP is the name of the data connection 
            ' The data adapter name need not necessarily be the same as the data connection name.
            adapters = CType(e.XDocument, _XDocument2).DataAdapters
            dataAdapter = CType(adapters("UpdateOrInsertOrderSP"), WebServiceAdapter2)

            ' Update the item details in the database using the XML data in the InfoPath form
            If Not dataAdapter Is Nothing Then
                If dataAdapter.SubmitAllowed Then
                    dataAdapter.Submit()
                Else
                    Throw New Exception("The " & dataAdapter.Name & " data connection does not allow submitting.")
                End If
            End If

            If blnInsert Then

                ' Get the next Order ID from the database.

                ' Note: Last10Orders is the name of the data connection 
                ' The data adapter name need not necessarily be the same as the data connection name.
                wsa = CType(adapters("Last10Orders"), WebServiceAdapter2)

                ' Simulate a postback of the form without passing any more parameters by 
                ' querying the last orders
                If wsa.QueryAllowed Then
                    wsa.Query()

                    If Not wsa Is Nothing Then
                        ' The new order ID is taken by position from all descendant elements of
                        ' the query output, so any change to the response layout moves it.
                        nodelistOrderID = wsa.OutputLocation.selectNodes("//*")
                        If Not nodelistOrderID Is Nothing Then

                            ' Returns the current Order ID for the incremented OrderID (the current maximum 
                            ' OrderID value plus the increment)
                            strOrderID = nodelistOrderID(6).text

                            ' Update the Order ID with the new Order ID
                            nodeOrderID.text = strOrderID
                        End If
                    End If

                End If

            End If

            ' On update this is the ID read before the submit. On insert it is the ID returned by
            ' Last10Orders, or the pre-insert ID if the query was not allowed.
            strMsg = "Order " & strOrderID & " successfully "

            If blnInsert Then
                strMsg = strMsg & "inserted "
            Else
                strMsg = strMsg & "updated "
            End If

            ' If the UpdateOrInsertOrderSP adapter is missing, dataAdapter.Name throws here and
            ' the catch shows that message.
            strMsg = strMsg & Now.ToLongDateString & " at " & Now.ToLongTimeString & " by the " & dataAdapter.Name & _
                            " Web method of the NWOrdersWS Web service at " & dataAdapter.WSDLURL & "."

            thisXDocument.UI.Alert(strMsg)

        Catch ex As Exception
            ' For any standard error (like a crashed database connection) or
            ' custom error thrown from the webservice, show the error message
            ' if the update to the database failed.
            thisXDocument.UI.Alert(ex.Message)
        End Try

    End Sub

End Class
