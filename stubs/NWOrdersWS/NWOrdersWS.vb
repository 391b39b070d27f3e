' Stand-in for the NWOrdersWS web service behind the orders form's data connections: not the real
' service, but its operations over an XML file of products and orders. It keeps them in
' NWOrdersWS.xml in the current folder, made from orders.xml beside this assembly when missing.
' The InfoPath stand-in's adapters call it in their own process: each operation takes the input
' element of the form data and answers with its response element; a fault is an exception.
Imports System.IO
Imports System.Xml

Public Class NWOrdersWS
    Private Const Ns As String = "http://nwordersws.example/nwordersws"
    Private ReadOnly m_file As String = Path.GetFullPath("NWOrdersWS.xml")
    Private ReadOnly m_data As New XmlDocument

    Public Sub New()
        If Not File.Exists(m_file) Then File.Copy(Path.Combine(Path.GetDirectoryName(GetType(NWOrdersWS).Assembly.Location), "orders.xml"), m_file)
        m_data.Load(m_file)
    End Sub

    ''' <summary>OrderID 0 inserts the order under the next free OrderID; another replaces that order.</summary>
    Public Function UpdateOrInsertOrderSP(ByVal order As XmlElement) As XmlElement
        Dim orders As XmlNode = m_data.DocumentElement("Orders", Ns)
        Dim id As Integer = Integer.Parse(order("OrderID", Ns).InnerText)
        Dim stored As XmlElement = m_data.CreateElement("Order", Ns)
        If id = 0 Then
            For Each existing As XmlElement In orders.ChildNodes
                id = Math.Max(id, Integer.Parse(existing("OrderID", Ns).InnerText))
            Next
            id += 1
            orders.AppendChild(stored)
        Else
            Dim old As XmlNode = Find(id)
            If old Is Nothing Then Throw New ArgumentException("Order " & id & " does not exist.")
            orders.ReplaceChild(stored, old)
        End If
        For Each field As XmlNode In order.ChildNodes
            stored.AppendChild(m_data.CreateElement(field.LocalName, Ns)).InnerXml = field.InnerXml
        Next
        stored("OrderID", Ns).InnerText = id.ToString()
        m_data.Save(m_file)
        Return Answer("UpdateOrInsertOrderSP", "<int>" & id & "</int>")
    End Function

    ''' <summary>The ten highest OrderIDs, newest first.</summary>
    Public Function Last10Orders(ByVal input As XmlElement) As XmlElement
        Dim ids As New List(Of Integer)
        For Each id As XmlNode In m_data.GetElementsByTagName("OrderID", Ns)
            If id.ParentNode.LocalName = "Order" Then ids.Add(Integer.Parse(id.InnerText))
        Next
        ids.Sort()
        ids.Reverse()
        Return Answer("Last10Orders", String.Concat(ids.Take(10).Select(Function(i) "<int>" & i & "</int>")))
    End Function

    ''' <summary>Every product with its price (prodID / prodPrice pairs).</summary>
    Public Function GetProductsDetailed(ByVal input As XmlElement) As XmlElement
        Return Answer("GetProductsDetailed", m_data.DocumentElement("Products", Ns).InnerXml)
    End Function

    Private Function Find(ByVal id As Integer) As XmlNode
        For Each order As XmlElement In m_data.DocumentElement("Orders", Ns).ChildNodes
            If order("OrderID", Ns).InnerText = id.ToString() Then Return order
        Next
        Return Nothing
    End Function

    Private Shared Function Answer(ByVal operation As String, ByVal result As String) As XmlElement
        Dim doc As New XmlDocument
        doc.LoadXml("<" & operation & "Response xmlns=""" & Ns & """><" & operation & "Result>" & result & "</" & operation & "Result></" & operation & "Response>")
        Return doc.DocumentElement
    End Function
End Class
