' Stand-in for InfoPath 2003's form object model (Microsoft.Office.Interop.InfoPath.SemiTrust): not
' InfoPath, but the types and members the forms of parts 003 and 004 call, over System.Xml. The
' object model's interfaces are classes here; where a form casts one name to another (XDocument to
' _XDocument2, WindowObject to Window2), the first derives from the second. Host.vb opens the forms.
Imports System.IO
Imports System.Xml

<AttributeUsage(AttributeTargets.Class)> _
Public Class InfoPathNamespaceAttribute
    Inherits Attribute
    Friend ReadOnly Namespaces As String

    Public Sub New(ByVal namespaces As String)
        Me.Namespaces = namespaces
    End Sub
End Class

<AttributeUsage(AttributeTargets.Method)> _
Public Class InfoPathEventHandlerAttribute
    Inherits Attribute
    Public MatchPath As String
    Public EventType As InfoPathEventType
End Class

Public Enum InfoPathEventType
    OnLoad
    OnClick
    OnBeforeChange
    OnAfterChange
    OnContextChange
    OnSwitchView
End Enum

Public Enum XdConfirmButtons
    xdYesNo = 4
End Enum

Public Enum XdConfirmChoice
    xdYes = 6
    xdNo = 7
End Enum

Public Enum XdMachineOnlineState
    xdOnline
    xdOffline
End Enum

Public Enum XdWindowState
    xdMaximized = 1
    xdMinimized = 2
    xdNormal = 3
End Enum

Public Enum XdWindowType
    xdEditorWindow
End Enum

#Region " DOM "
Public Class IXMLDOMNode
    Friend ReadOnly Node As XmlNode
    Friend ReadOnly Names As XmlNamespaceManager

    Friend Sub New(ByVal node As XmlNode, ByVal names As XmlNamespaceManager)
        Me.Node = node
        Me.Names = names
    End Sub

    Friend Shared Function Wrap(ByVal node As XmlNode, ByVal names As XmlNamespaceManager) As IXMLDOMNode
        If node Is Nothing Then Return Nothing
        Return New IXMLDOMNode(node, names)
    End Function

    Public ReadOnly Property nodeName() As String
        Get
            Return Node.Name
        End Get
    End Property

    Public ReadOnly Property nodeValue() As Object
        Get
            Return Node.Value
        End Get
    End Property

    Public Property text() As String
        Get
            Return Node.InnerText
        End Get
        Set(ByVal value As String)
            Node.InnerText = value
        End Set
    End Property

    ''' <summary>The markup as MSXML writes it: empty elements as &lt;name/&gt;.</summary>
    Public ReadOnly Property xml() As String
        Get
            Return Node.OuterXml.Replace(" />", "/>")
        End Get
    End Property

    Public ReadOnly Property parentNode() As IXMLDOMNode
        Get
            Return Wrap(Node.ParentNode, Names)
        End Get
    End Property

    Public Function selectSingleNode(ByVal queryString As String) As IXMLDOMNode
        Return Wrap(Node.SelectSingleNode(queryString, Names), Names)
    End Function

    Public Function selectNodes(ByVal queryString As String) As IXMLDOMNodeList
        Return New IXMLDOMNodeList(Node.SelectNodes(queryString, Names), Names)
    End Function
End Class

Public Class IXMLDOMDocument
    Inherits IXMLDOMNode

    Friend Sub New(ByVal node As XmlDocument, ByVal names As XmlNamespaceManager)
        MyBase.New(node, names)
    End Sub
End Class

Public Class IXMLDOMDocument2
    Inherits IXMLDOMDocument

    Friend Sub New(ByVal node As XmlDocument, ByVal names As XmlNamespaceManager)
        MyBase.New(node, names)
    End Sub
End Class

Public Class IXMLDOMNodeList
    Implements IEnumerable
    Private ReadOnly m_nodes As New List(Of IXMLDOMNode)

    Friend Sub New(ByVal nodes As XmlNodeList, ByVal names As XmlNamespaceManager)
        For Each node As XmlNode In nodes
            m_nodes.Add(New IXMLDOMNode(node, names))
        Next
    End Sub

    Public ReadOnly Property length() As Integer
        Get
            Return m_nodes.Count
        End Get
    End Property

    ''' <summary>Nothing past the end, as in MSXML.</summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As IXMLDOMNode
        Get
            If index < 0 Or index >= m_nodes.Count Then Return Nothing
            Return m_nodes(index)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_nodes.GetEnumerator()
    End Function
End Class
#End Region

#Region " Events "
Public Class DocEvent
    Private ReadOnly m_document As XDocument

    Friend Sub New(ByVal document As XDocument)
        m_document = document
    End Sub

    Public ReadOnly Property XDocument() As XDocument
        Get
            Return m_document
        End Get
    End Property
End Class

Public Class DocReturnEvent
    Inherits DocEvent
    Public ReturnStatus As Boolean = True

    Friend Sub New(ByVal document As XDocument)
        MyBase.New(document)
    End Sub
End Class

Public Class DocActionEvent
    Inherits DocReturnEvent
    Public Source As IXMLDOMNode

    Friend Sub New(ByVal document As XDocument)
        MyBase.New(document)
    End Sub
End Class

Public Class DocContextChangeEvent
    Inherits DocEvent
    Public [Type] As String
    Public Context As IXMLDOMNode
    Public IsUndoRedo As Boolean

    Friend Sub New(ByVal document As XDocument)
        MyBase.New(document)
    End Sub
End Class

Public Class DataDOMEvent
    Inherits DocReturnEvent
    Public Source As IXMLDOMNode
    Public Site As IXMLDOMNode
    Public NewValue As Object
    Public OldValue As Object
    Public Operation As String
    Public IsUndoRedo As Boolean
    Public ReturnMessage As String

    Friend Sub New(ByVal document As XDocument)
        MyBase.New(document)
    End Sub
End Class
#End Region

#Region " Application, windows, UI "
Public Class Application
    Friend ReadOnly Documents As New XDocuments2

    Public ReadOnly Property XDocuments() As XDocuments2
        Get
            Return Documents
        End Get
    End Property

    ''' <summary>
    ''' A fixed text, where InfoPath gives its own version number.
    ''' </summary>
    Public ReadOnly Property Version() As String
        Get
            Return "InfoPath stand-in host"
        End Get
    End Property

    Public ReadOnly Property MachineOnlineState() As XdMachineOnlineState
        Get
            If Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then Return XdMachineOnlineState.xdOnline
            Return XdMachineOnlineState.xdOffline
        End Get
    End Property

    ''' <summary>
    ''' Only a folder that exists counts as reachable; InfoPath tests whether a network destination
    ''' such as a URL or host can be reached.
    ''' </summary>
    Public Function IsDestinationReachable(ByVal bstrDestination As String) As Boolean
        Return Directory.Exists(bstrDestination)
    End Function

    Public ReadOnly Property User() As UserObject
        Get
            Return New UserObject
        End Get
    End Property

    ''' <summary>The stand-in's screen is 1024 x 768.</summary>
    Public ReadOnly Property UsableWidth() As Integer
        Get
            Return 1024
        End Get
    End Property

    Public ReadOnly Property UsableHeight() As Integer
        Get
            Return 768
        End Get
    End Property
End Class

''' <summary>The account running the host; it belongs to no Windows group.</summary>
Public Class UserObject
    Public Function IsCurrentUser(ByVal bstrUserName As String) As Boolean
        Return String.Equals(bstrUserName, Environment.UserDomainName & "\" & Environment.UserName, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function IsUserMemberOf(ByVal bstrGroupName As String) As Boolean
        Return False
    End Function
End Class

''' <summary>The object model's collections: Count, and Item counting from 0.</summary>
Public Class ItemCollection(Of T)
    Friend ReadOnly List As New List(Of T)

    Public ReadOnly Property Count() As Integer
        Get
            Return List.Count
        End Get
    End Property

    Public ReadOnly Property Item(ByVal varIndex As Object) As T
        Get
            Return List(CInt(varIndex))
        End Get
    End Property
End Class

Public Class XDocuments2
    Inherits ItemCollection(Of XDocument)
End Class

''' <summary>
''' Plain fields with fixed defaults: setting one moves or resizes nothing, whereas InfoPath's
''' window properties read and change the real window.
''' </summary>
Public Class Window2
    Public Caption As String = "Form1"
    Public WindowState As XdWindowState = XdWindowState.xdNormal
    Public WindowType As XdWindowType = XdWindowType.xdEditorWindow
    Public Width As Integer = 800
    Public Height As Integer = 600
    Public Left As Integer
End Class

Public Class WindowObject
    Inherits Window2
End Class

Public Class ViewObject
    Private ReadOnly m_document As XDocument
    Private ReadOnly m_window As New WindowObject
    Friend ReadOnly Names As New List(Of String)
    Friend Current As String

    Friend Sub New(ByVal document As XDocument)
        m_document = document
    End Sub

    Public ReadOnly Property Window() As WindowObject
        Get
            Return m_window
        End Get
    End Property

    Public Sub SwitchView(ByVal bstrName As String)
        If Not Names.Contains(bstrName) Then Throw New ArgumentException("The form has no view " & bstrName)
        Current = bstrName
        m_document.Raise(InfoPathEventType.OnSwitchView, Nothing, New DocEvent(m_document))
    End Sub
End Class

''' <summary>Alerts print; Confirm asks on the console.</summary>
Public Class UI2
    Public Sub Alert(ByVal bstrAlertString As String)
        Console.WriteLine("Alert: " & bstrAlertString)
    End Sub

    ''' <summary>
    ''' lButtons is ignored: any answer starting with y gives xdYes and anything else, end of input
    ''' included, gives xdNo, where InfoPath shows the buttons lButtons names. The answer is read
    ''' from the same standard input as the host's commands.
    ''' </summary>
    Public Function Confirm(ByVal bstrMessage As String, ByVal lButtons As XdConfirmButtons) As XdConfirmChoice
        Console.WriteLine("Confirm (y/n): " & bstrMessage)
        Dim answer As String = Console.ReadLine()
        If answer IsNot Nothing AndAlso answer.Trim().ToLower().StartsWith("y") Then Return XdConfirmChoice.xdYes
        Return XdConfirmChoice.xdNo
    End Function

    ''' <summary>
    ''' This and SetSaveAsDialogFileName only echo the value; InfoPath keeps it as the default for
    ''' its Save As dialog.
    ''' </summary>
    Public Sub SetSaveAsDialogLocation(ByVal bstrLocation As String)
        Console.WriteLine("Save As location: " & bstrLocation)
    End Sub

    Public Sub SetSaveAsDialogFileName(ByVal bstrFileName As String)
        Console.WriteLine("Save As file name: " & bstrFileName)
    End Sub
End Class

Public Class SolutionObject
    Private ReadOnly m_uri As String

    Friend Sub New(ByVal uri As String)
        m_uri = uri
    End Sub

    Public ReadOnly Property URI() As String
        Get
            Return m_uri
        End Get
    End Property
End Class

Public Class ErrorObject
    Private ReadOnly m_message As String

    Friend Sub New(ByVal message As String)
        m_message = message
    End Sub

    Public ReadOnly Property ShortErrorMessage() As String
        Get
            Return m_message
        End Get
    End Property
End Class

Public Class ErrorsCollection
    Inherits ItemCollection(Of ErrorObject)
End Class
#End Region
