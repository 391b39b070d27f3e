' Stand-in for InfoPath 2003 (see SemiTrust.vb): the form's data connections. Each adapter is an
' <adapter> element of the form template: its name, operation, WSDL URL, whether it may query or
' submit, and the XPaths of its input and output in the main form data, or, when the element holds
' a document of its own, in that secondary data. Submit and Query hand the input element to the
' template's service (an assembly and class standing for the web service at the WSDL URL) and put
' its answer at the output; a fault comes back as an exception.
Imports System.Reflection
Imports System.Xml

Public Class WebServiceAdapter2
    Private ReadOnly m_definition As XmlElement
    Private ReadOnly m_service As Object
    Private ReadOnly m_names As XmlNamespaceManager
    Friend ReadOnly Document As XmlDocument

    Friend Sub New(ByVal definition As XmlElement, ByVal service As Object, ByVal main As XmlDocument, ByVal names As XmlNamespaceManager)
        m_definition = definition
        m_service = service
        m_names = names
        Document = main
        If definition.FirstChild IsNot Nothing Then
            Document = New XmlDocument(main.NameTable)
            Document.AppendChild(Document.ImportNode(definition.FirstChild, True))
        End If
    End Sub

    Private Function Setting(ByVal name As String) As String
        Return m_definition.GetAttribute(name)
    End Function

    Private Function At(ByVal name As String) As IXMLDOMNode
        If Setting(name) = "" Then Return Nothing
        Return IXMLDOMNode.Wrap(Document.SelectSingleNode(Setting(name), m_names), m_names)
    End Function

    Public ReadOnly Property Name() As String
        Get
            Return Setting("name")
        End Get
    End Property

    Public ReadOnly Property Operation() As String
        Get
            Return Setting("operation")
        End Get
    End Property

    Public ReadOnly Property WSDLURL() As String
        Get
            Return Setting("wsdl")
        End Get
    End Property

    Public ReadOnly Property Input() As String
        Get
            Return At("input").xml
        End Get
    End Property

    Public ReadOnly Property OutputLocation() As IXMLDOMNode
        Get
            Return At("output")
        End Get
    End Property

    Public ReadOnly Property ErrorsLocation() As IXMLDOMNode
        Get
            Return At("errors")
        End Get
    End Property

    Public ReadOnly Property QueryAllowed() As Boolean
        Get
            Return Setting("query") = "true"
        End Get
    End Property

    Public ReadOnly Property SubmitAllowed() As Boolean
        Get
            Return Setting("submit") = "true"
        End Get
    End Property

    ''' <summary>Seconds; 30 unless the template says otherwise.</summary>
    Public ReadOnly Property Timeout() As Integer
        Get
            If Setting("timeout") = "" Then Return 30
            Return Integer.Parse(Setting("timeout"))
        End Get
    End Property

    Private Function CallService() As XmlElement
        Try
            Return CType(m_service.GetType().GetMethod(Operation).Invoke(m_service, New Object() {At("input").Node}), XmlElement)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Sub Submit()
        CallService()
    End Sub

    Public Sub Query()
        Dim answer As XmlElement = CallService()
        Dim output As XmlNode = At("output").Node
        output.RemoveAll()
        output.AppendChild(Document.ImportNode(answer, True))
    End Sub
End Class

Public Class WebServiceAdapterObject
    Inherits WebServiceAdapter2

    Friend Sub New(ByVal definition As XmlElement, ByVal service As Object, ByVal main As XmlDocument, ByVal names As XmlNamespaceManager)
        MyBase.New(definition, service, main, names)
    End Sub
End Class

Public Class DataAdapters
    Implements IEnumerable
    Friend ReadOnly List As New List(Of WebServiceAdapterObject)

    ''' <summary>By name; Nothing for a name the form lacks.</summary>
    Default Public ReadOnly Property Item(ByVal varIndex As Object) As Object
        Get
            Return List.Find(Function(a) a.Name = CStr(varIndex))
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
End Class

''' <summary>A secondary data source: the data of its adapter, queried when the form opens.</summary>
Public Class DataObject
    Friend ReadOnly Adapter As WebServiceAdapterObject

    Friend Sub New(ByVal adapter As WebServiceAdapterObject)
        Me.Adapter = adapter
    End Sub

    Public ReadOnly Property DOM() As IXMLDOMDocument
        Get
            Return New IXMLDOMDocument(Adapter.Document, Nothing)
        End Get
    End Property
End Class

Public Class DataObjects
    Friend ReadOnly List As New List(Of DataObject)

    Public ReadOnly Property Item(ByVal varIndex As Object) As DataObject
        Get
            Return List.Find(Function(d) d.Adapter.Name = CStr(varIndex))
        End Get
    End Property
End Class
