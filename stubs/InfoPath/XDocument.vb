' Stand-in for InfoPath 2003 (see SemiTrust.vb): the open form. _XDocument2 holds what the forms
' call; XDocument adds the host's part: it loads a form template, creates the form class and raises
' the events that its InfoPathEventHandler attributes name.
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Xml

Public MustInherit Class _XDocument2
    Protected ReadOnly m_xml As New XmlDocument
    Protected m_names As XmlNamespaceManager
    Protected m_dirty As Boolean
    Protected m_quiet As Boolean
    Protected m_view As ViewObject
    Protected m_solution As SolutionObject
    Protected ReadOnly m_adapters As New DataAdapters
    Protected ReadOnly m_dataObjects As New DataObjects
    Private ReadOnly m_ui As New UI2

    Public ReadOnly Property DOM() As IXMLDOMDocument2
        Get
            Return New IXMLDOMDocument2(m_xml, m_names)
        End Get
    End Property

    Public ReadOnly Property UI() As UI2
        Get
            Return m_ui
        End Get
    End Property

    Public ReadOnly Property View() As ViewObject
        Get
            Return m_view
        End Get
    End Property

    Public ReadOnly Property Solution() As SolutionObject
        Get
            Return m_solution
        End Get
    End Property

    Public ReadOnly Property DataAdapters() As DataAdapters
        Get
            Return m_adapters
        End Get
    End Property

    Public ReadOnly Property DataObjects() As DataObjects
        Get
            Return m_dataObjects
        End Get
    End Property

    Public ReadOnly Property IsDirty() As Boolean
        Get
            Return m_dirty
        End Get
    End Property

    Public Sub SetDirty(ByVal flag As Boolean)
        m_dirty = flag
    End Sub

    ''' <summary>What the form data breaks of the form's schema.</summary>
    Public ReadOnly Property Errors() As ErrorsCollection
        Get
            ' Errors builds a new collection on every read, filled from schema validation alone,
            ' so an error added to the returned collection is lost on the next read; in InfoPath
            ' the Errors collection persists and also holds custom errors added with Errors.Add.
            Dim found As New ErrorsCollection
            m_quiet = True
            Try
                If m_xml.Schemas.Count > 0 Then m_xml.Validate(Sub(sender, args) found.List.Add(New ErrorObject(args.Message)))
            Finally
                m_quiet = False
            End Try
            Return found
        End Get
    End Property
End Class

Public Class XDocument
    Inherits _XDocument2
    Private ReadOnly m_form As Object
    Private ReadOnly m_handlers As New List(Of KeyValuePair(Of InfoPathEventHandlerAttribute, MethodInfo))
    Private ReadOnly m_template As XmlElement
    Private m_context As XmlNode

    ''' <param name="uri">Solution.URI; by default the template's file URI in Windows form.</param>
    Friend Sub New(ByVal app As Application, ByVal template As String, ByVal uri As String)
        Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(template))
        Dim xsf As New XmlDocument
        xsf.Load(template)
        m_template = xsf.DocumentElement
        m_solution = New SolutionObject(If(uri, "file:///" & Path.GetFullPath(template).Replace("/", "\")))
        m_xml.Load(Path.Combine(folder, m_template.GetAttribute("data")))
        If m_template.HasAttribute("schema") Then m_xml.Schemas.Add(Nothing, Path.Combine(folder, m_template.GetAttribute("schema")))
        m_view = New ViewObject(Me)
        For Each view As XmlElement In m_template.SelectNodes("view")
            m_view.Names.Add(view.GetAttribute("name"))
        Next
        m_view.Current = m_view.Names(0)

        Dim formType As Type = Assembly.LoadFrom(Path.Combine(folder, m_template.GetAttribute("assembly"))).GetTypes().First(Function(t) t.IsDefined(GetType(InfoPathNamespaceAttribute), False))
        m_names = New XmlNamespaceManager(m_xml.NameTable)
        For Each m As Match In Regex.Matches(CType(formType.GetCustomAttributes(GetType(InfoPathNamespaceAttribute), False)(0), InfoPathNamespaceAttribute).Namespaces, "xmlns:(\w+)=""([^""]*)""")
            m_names.AddNamespace(m.Groups(1).Value, m.Groups(2).Value)
        Next
        For Each method As MethodInfo In formType.GetMethods()
            For Each handler As InfoPathEventHandlerAttribute In method.GetCustomAttributes(GetType(InfoPathEventHandlerAttribute), False)
                m_handlers.Add(New KeyValuePair(Of InfoPathEventHandlerAttribute, MethodInfo)(handler, method))
            Next
        Next
        If m_template.HasAttribute("service") Then
            Dim service As Object = Assembly.LoadFrom(Path.Combine(folder, m_template.GetAttribute("service"))).CreateInstance(m_template.GetAttribute("serviceClass"))
            For Each definition As XmlElement In m_template.SelectNodes("adapter")
                Dim adapter As New WebServiceAdapterObject(definition, service, m_xml, m_names)
                m_adapters.List.Add(adapter)
                If definition.GetAttribute("dataObject") = "true" Then
                    adapter.Query()
                    m_dataObjects.List.Add(New DataObject(adapter))
                End If
            Next
        End If
        AddHandler m_xml.NodeChanged, AddressOf Changed
        AddHandler m_xml.NodeInserted, AddressOf Changed
        AddHandler m_xml.NodeRemoved, AddressOf Changed

        m_form = Activator.CreateInstance(formType)
        app.Documents.List.Add(Me)
        formType.GetMethod("_Startup").Invoke(m_form, New Object() {app, Me})
        Raise(InfoPathEventType.OnLoad, Nothing, New DocReturnEvent(Me))
        ShowExpressions()
    End Sub

    ''' <summary>Calls each handler of that type (and, for a click, that button); False when one refuses.</summary>
    Friend Function Raise(ByVal type As InfoPathEventType, ByVal matchPath As String, ByVal e As DocEvent) As Boolean
        Dim raised As Boolean = False
        For Each handler As KeyValuePair(Of InfoPathEventHandlerAttribute, MethodInfo) In m_handlers.ToArray()
            If handler.Key.EventType = type And (matchPath Is Nothing OrElse handler.Key.MatchPath = matchPath) Then
                raised = True
                Try
                    handler.Value.Invoke(m_form, New Object() {e})
                Catch ex As TargetInvocationException
                    Throw ex.InnerException
                End Try
            End If
        Next
        If Not raised And matchPath IsNot Nothing Then Throw New ArgumentException("Nothing handles " & matchPath)
        Return raised
    End Function

    ''' <summary>
    ''' A change of the form data, by a command or by the form's own code: OnBeforeChange (the change
    ''' already made; a refusal undoes it and shows ReturnMessage), then OnAfterChange, each on the
    ''' changed element and every ancestor that a handler's MatchPath selects.
    ''' </summary>
    Private Sub Changed(ByVal sender As Object, ByVal args As XmlNodeChangedEventArgs)
        If m_quiet Then Return
        m_dirty = True
        Dim node As XmlNode = args.Node
        Dim isText As Boolean = node.NodeType <> XmlNodeType.Element
        Dim operation As String = "Update"
        Dim site As XmlNode = If(args.NewParent, args.OldParent)
        Dim oldValue As Object = args.OldValue
        Dim newValue As Object = args.NewValue
        If Not isText Then
            operation = If(args.Action = XmlNodeChangedAction.Insert, "Insert", "Delete")
            If args.Action = XmlNodeChangedAction.Insert Then site = node
        ElseIf args.Action = XmlNodeChangedAction.Insert Then
            oldValue = ""
        ElseIf args.Action = XmlNodeChangedAction.Remove Then
            newValue = ""
        End If
        Dim refused As DataDOMEvent = RaiseChange(InfoPathEventType.OnBeforeChange, node, site, operation, oldValue, newValue)
        If refused IsNot Nothing Then
            m_quiet = True
            Try
                If args.Action = XmlNodeChangedAction.Change Then
                    node.Value = args.OldValue
                ElseIf args.Action = XmlNodeChangedAction.Insert Then
                    node.ParentNode.RemoveChild(node)
                Else
                    args.OldParent.AppendChild(node)
                End If
            Finally
                m_quiet = False
            End Try
            UI.Alert(refused.ReturnMessage)
            Return
        End If
        RaiseChange(InfoPathEventType.OnAfterChange, node, site, operation, oldValue, newValue)
    End Sub

    Private Function RaiseChange(ByVal type As InfoPathEventType, ByVal source As XmlNode, ByVal first As XmlNode, ByVal operation As String, ByVal oldValue As Object, ByVal newValue As Object) As DataDOMEvent
        For Each handler As KeyValuePair(Of InfoPathEventHandlerAttribute, MethodInfo) In m_handlers.ToArray()
            If handler.Key.EventType <> type Then Continue For
            Dim matched As List(Of XmlNode) = m_xml.SelectNodes(handler.Key.MatchPath, m_names).Cast(Of XmlNode).ToList()
            Dim site As XmlNode = first
            While site IsNot Nothing
                If matched.Contains(site) Then
                    Dim e As New DataDOMEvent(Me) With {.Source = IXMLDOMNode.Wrap(source, m_names), .Site = IXMLDOMNode.Wrap(site, m_names), .Operation = operation, .OldValue = oldValue, .NewValue = newValue}
                    Try
                        handler.Value.Invoke(m_form, New Object() {e})
                    Catch ex As TargetInvocationException
                        Throw ex.InnerException
                    End Try
                    If Not e.ReturnStatus Then Return e
                End If
                site = site.ParentNode
            End While
        Next
        Return Nothing
    End Function

    ''' <summary>Prints what the view computes with the form's code (the template's expression elements), when its input changed.</summary>
    Private Sub ShowExpressions()
        For Each expression As XmlElement In m_template.SelectNodes("expression")
            Dim inputs As String = String.Concat(m_xml.SelectNodes(expression.GetAttribute("select"), m_names).Cast(Of XmlNode).Select(Function(n) n.OuterXml))
            If inputs = expression.GetAttribute("last") Then Continue For
            expression.SetAttribute("last", inputs)
            Dim value As Object = m_form.GetType().GetMethod(expression.GetAttribute("function")).Invoke(m_form, New Object() {DOM.selectNodes(expression.GetAttribute("select"))})
            Console.WriteLine(expression.GetAttribute("function") & ": " & Convert.ToString(value))
        Next
    End Sub

    Private Function Find(ByVal xpath As String) As XmlNode
        Dim node As XmlNode = m_xml.SelectSingleNode(xpath, m_names)
        If node Is Nothing Then Throw New ArgumentException("No node at " & xpath)
        Return node
    End Function

    ''' <summary>
    ''' One typed command: set XPATH VALUE, insert XPATH (a blank row after the last one), delete XPATH,
    ''' focus XPATH, click BUTTON, view NAME, show, open TEMPLATE [URI]. Returns the form now in front.
    ''' </summary>
    Friend Function Command(ByVal app As Application, ByVal line As String) As XDocument
        Dim words As String() = line.Trim().Split(New Char() {" "c}, 3)
        Select Case words(0)
            Case "set"
                Find(words(1)).InnerText = If(words.Length > 2, words(2), "")
            Case "insert"
                Dim rows As XmlNodeList = m_xml.SelectNodes(words(1), m_names)
                Dim row As XmlNode = rows(rows.Count - 1).CloneNode(True)
                For Each text As XmlNode In row.SelectNodes(".//text()")
                    text.ParentNode.RemoveChild(text)
                Next
                rows(rows.Count - 1).ParentNode.InsertAfter(row, rows(rows.Count - 1))
            Case "delete"
                Dim row As XmlNode = Find(words(1))
                row.ParentNode.RemoveChild(row)
            Case "focus"
                m_context = Find(words(1))
                Raise(InfoPathEventType.OnContextChange, Nothing, New DocContextChangeEvent(Me) With {.Type = "ContextNode", .Context = IXMLDOMNode.Wrap(m_context, m_names)})
            Case "click"
                Raise(InfoPathEventType.OnClick, words(1), New DocActionEvent(Me) With {.Source = IXMLDOMNode.Wrap(If(m_context, m_xml.DocumentElement), m_names)})
            Case "view"
                View.SwitchView(words(1))
            Case "show"
                Console.WriteLine(DOM.xml)
                Console.WriteLine("Window: " & View.Window.Caption & ", " & View.Window.WindowState.ToString() & ", width " & View.Window.Width & ", left " & View.Window.Left & "; view " & View.Current & "; dirty " & IsDirty)
            Case "open"
                Return New XDocument(app, words(1), If(words.Length > 2, words(2), Nothing))
            Case Else
                Throw New ArgumentException("Unknown command " & words(0))
        End Select
        ShowExpressions()
        Return Me
    End Function
End Class
