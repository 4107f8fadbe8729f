' Stand-in for a browser engine, which these machines lack: the "mono-webkit" assembly (written by
' Main below) that Mono's System.Windows.Forms.WebBrowser loads when MONO_BROWSER_ENGINE=webkit. It fetches a page over
' HTTP or from a file, keeps a minimal DOM (elements with their attributes, frames) and tells
' WinForms of each step: LoadStarted (Navigating), LoadCommited (Navigated), LoadFinished
' (DocumentCompleted). A failed navigation is told first as the status text
' "NavigateError code url": code is the HTTP status, or the INET_E_ code when no server answered
' (-2146697211 no host or connection, -2146697191 certificate). Members WinForms never calls return
' nothing.
Imports System.IO
Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Mono.WebBrowser
Imports Mono.WebBrowser.DOM

Namespace Mono.WebKit

    Public Module Generator

        ''' <summary>
        ''' Writes mono-webkit.dll into the folder given (else this program's): its public class
        ''' Mono.WebKit.WebBrowser inherits EngineBrowser and implements each member of IWebBrowser
        ''' by calling the EngineBrowser member of the same name.
        ''' </summary>
        Public Sub Main(ByVal args As String())
            Dim folder As String = If(args.Length > 0, args(0), AppDomain.CurrentDomain.BaseDirectory)
            Dim assembly As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("mono-webkit"), AssemblyBuilderAccess.Save, folder)
            Dim browserType As TypeBuilder = assembly.DefineDynamicModule("mono-webkit", "mono-webkit.dll").DefineType(
                "Mono.WebKit.WebBrowser", TypeAttributes.Public Or TypeAttributes.Class, GetType(EngineBrowser), {GetType(IWebBrowser)})
            browserType.DefineDefaultConstructor(MethodAttributes.Public)
            For Each member As MethodInfo In GetType(IWebBrowser).GetMethods()
                Dim parameters As Type() = Array.ConvertAll(member.GetParameters(), Function(p) p.ParameterType)
                Dim forward As MethodBuilder = browserType.DefineMethod("IWebBrowser." & member.Name,
                    MethodAttributes.Private Or MethodAttributes.Virtual Or MethodAttributes.Final Or MethodAttributes.HideBySig Or MethodAttributes.NewSlot,
                    member.ReturnType, parameters)
                Dim il As ILGenerator = forward.GetILGenerator()
                For i As Short = 0 To CShort(parameters.Length)
                    il.Emit(OpCodes.Ldarg, i)
                Next
                il.Emit(OpCodes.Call, GetType(EngineBrowser).GetMethod(member.Name, parameters))
                il.Emit(OpCodes.Ret)
                browserType.DefineMethodOverride(forward, member)
            Next
            browserType.CreateType()
            assembly.Save("mono-webkit.dll")
        End Sub

    End Module

    ''' <summary>
    ''' The engine. Visual Basic can't declare the event CreateNewWindow (its delegate returns a
    ''' value), so this class doesn't name IWebBrowser: Main writes mono-webkit.dll, whose
    ''' Mono.WebKit.WebBrowser is this class implementing IWebBrowser with these members.
    ''' </summary>
    Public Class EngineBrowser

        Private m_context As SynchronizationContext
        Private m_document As HtmlDoc
        Private m_navigation As Navigator
        Private m_generation As Integer

        Public Sub New()
            m_navigation = New Navigator(Me)
            m_document = New HtmlDoc(Me, "about:blank", "", 0)
            m_context = SynchronizationContext.Current
        End Sub

        ''' <summary>
        ''' Nothing is drawn into handle, unlike a real engine, which renders the page there. Only
        ''' the context that later events are posted to is taken.
        ''' </summary>
        Public Function Load(ByVal handle As IntPtr, ByVal width As Integer, ByVal height As Integer) As Boolean
            If SynchronizationContext.Current IsNot Nothing Then m_context = SynchronizationContext.Current
            Return True
        End Function

        Public ReadOnly Property Document As IDocument
            Get
                Return m_document
            End Get
        End Property

        Public ReadOnly Property Window As IWindow
            Get
                Return m_document.Window
            End Get
        End Property

        Public ReadOnly Property Navigation As INavigation
            Get
                Return m_navigation
            End Get
        End Property

        Public ReadOnly Property Initialized As Boolean = True
        Public Property Offline As Boolean

        Public Event LoadStarted As LoadStartedEventHandler
        Public Event LoadCommited As LoadCommitedEventHandler
        Public Event LoadFinished As LoadFinishedEventHandler
        Public Event StatusChanged As StatusChangedEventHandler
        Public Event Alert As AlertEventHandler
        Public Event ContextMenuShown As ContextMenuEventHandler
        ''' <summary>
        ''' The handler is dropped, so CreateNewWindow is never raised here, unlike a real engine.
        ''' </summary>
        Public Sub add_CreateNewWindow(ByVal value As CreateNewWindowEventHandler)
        End Sub
        Public Sub remove_CreateNewWindow(ByVal value As CreateNewWindowEventHandler)
        End Sub
        Public Event Focus As EventHandler
        Public Event KeyDown As NodeEventHandler
        Public Event KeyPress As NodeEventHandler
        Public Event KeyUp As NodeEventHandler
        Public Event MouseClick As NodeEventHandler
        Public Event MouseDoubleClick As NodeEventHandler
        Public Event MouseDown As NodeEventHandler
        Public Event MouseEnter As NodeEventHandler
        Public Event MouseLeave As NodeEventHandler
        Public Event MouseMove As NodeEventHandler
        Public Event MouseUp As NodeEventHandler
        Public Event NavigationRequested As NavigationRequestedEventHandler
        Public Event ProgressChanged As ProgressChangedEventHandler
        Public Event SecurityChanged As SecurityChangedEventHandler

        ''' <summary>
        ''' Loads url, or shows html as url when html is given. A later navigation drops this one.
        ''' </summary>
        Friend Sub Start(ByVal url As String, ByVal html As String)
            Dim generation As Integer = Interlocked.Increment(m_generation)
            RaiseEvent LoadStarted(Me, New LoadStartedEventArgs(url, ""))
            ' The page and its frames are fetched on a pool thread and no script runs, unlike a
            ' real engine. The events are then posted back to the context taken in New or Load.
            ThreadPool.QueueUserWorkItem(
                Sub(state)
                    Dim status As Integer = 0
                    Dim body As String = html
                    If body Is Nothing Then body = Fetch(url, status)
                    Dim loaded As New HtmlDoc(Me, url, body, 0)
                    Post(Sub()
                             If generation <> m_generation Then Return
                             If status <> 0 Then RaiseEvent StatusChanged(Me, New StatusChangedEventArgs("NavigateError " & status & " " & url, status))
                             m_document = loaded
                             RaiseEvent LoadCommited(Me, New LoadCommitedEventArgs(url))
                             RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(url))
                         End Sub)
                End Sub)
        End Sub

        Private Sub Post(ByVal action As Action)
            If m_context Is Nothing Then
                action()
            Else
                m_context.Post(Sub(state) action(), Nothing)
            End If
        End Sub

        ''' <summary>
        ''' The page at url (file or HTTP); status stays 0, or is the failure's code.
        ''' </summary>
        Friend Shared Function Fetch(ByVal url As String, ByRef status As Integer) As String
            If url.StartsWith("about:", StringComparison.OrdinalIgnoreCase) Then Return ""
            Try
                Dim request As WebRequest = WebRequest.Create(url)
                ' The system proxy is not used here, unlike a browser that honours it, so every
                ' page is fetched directly.
                request.Proxy = Nothing
                Using response As WebResponse = request.GetResponse()
                    Return readBody(response)
                End Using
            Catch ex As WebException
                If TypeOf ex.Response Is HttpWebResponse Then
                    status = CType(ex.Response, HttpWebResponse).StatusCode
                    Return readBody(ex.Response)
                ElseIf ex.Status = WebExceptionStatus.TrustFailure Or ex.Status = WebExceptionStatus.SecureChannelFailure Then
                    status = &H800C0019 ' INET_E_INVALID_CERTIFICATE
                Else
                    status = &H800C0005 ' INET_E_RESOURCE_NOT_FOUND
                End If
            Catch ex As Exception
                status = &H800C0005
            End Try
            Return ""
        End Function

        Private Shared Function readBody(ByVal response As WebResponse) As String
            Using reader As New StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF8, True)
                Return reader.ReadToEnd()
            End Using
        End Function

        Public Sub Shutdown()
            Interlocked.Increment(m_generation)
        End Sub
        Public Sub Activate()
        End Sub
        Public Sub Deactivate()
        End Sub
        Public Sub FocusIn(ByVal focus As FocusOption)
        End Sub
        Public Sub FocusOut()
        End Sub
        Public Sub Resize(ByVal width As Integer, ByVal height As Integer)
        End Sub
        ''' <summary>
        ''' Scripts are ignored here, unlike a real engine, which runs them.
        ''' </summary>
        Public Sub ExecuteScript(ByVal script As String)
        End Sub
        ''' <summary>
        ''' The bytes are ignored: nothing is shown and no event is raised.
        ''' </summary>
        Public Sub Render(ByVal data As Byte())
        End Sub
        Public Sub Render(ByVal html As String)
            Start("about:blank", html)
        End Sub
        Public Sub Render(ByVal html As String, ByVal uri As String, ByVal contentType As String)
            Start(uri, html)
        End Sub

        ''' <summary>
        ''' The DOM of the page being shown; WinForms' DocumentText setter writes its OuterHTML.
        ''' </summary>
        Friend Sub ShowHtml(ByVal html As String)
            Start("about:blank", html & "")
        End Sub
    End Class

    Friend Class Navigator
        Implements INavigation

        Private m_browser As EngineBrowser

        Friend Sub New(ByVal browser As EngineBrowser)
            m_browser = browser
        End Sub

        Public Sub Go(ByVal url As String) Implements INavigation.Go
            If url = "" Then Return
            If url.StartsWith("about:", StringComparison.OrdinalIgnoreCase) Then
                m_browser.Start(url, "")
            Else
                If Path.IsPathRooted(url) Then
                    url = New Uri(url).AbsoluteUri
                ElseIf Not url.Contains("://") Then
                    url = "http://" & url
                End If
                m_browser.Start(url, Nothing)
            End If
        End Sub
        Public Sub Go(ByVal url As String, ByVal flags As LoadFlags) Implements INavigation.Go
            Go(url)
        End Sub
        ''' <summary>
        ''' No history is kept here, unlike a real engine: moving by index does nothing, and Back
        ''' and Forward give False.
        ''' </summary>
        Public Sub Go(ByVal index As Integer) Implements INavigation.Go
        End Sub
        Public Sub Go(ByVal index As Integer, ByVal relative As Boolean) Implements INavigation.Go
        End Sub
        Public Function Back() As Boolean Implements INavigation.Back
            Return False
        End Function
        Public Function Forward() As Boolean Implements INavigation.Forward
            Return False
        End Function
        Public Sub Home() Implements INavigation.Home
        End Sub
        ''' <summary>
        ''' Reload and Stop do nothing here. A load is dropped only when another navigation starts
        ''' or Shutdown is called.
        ''' </summary>
        Public Sub Reload() Implements INavigation.Reload
        End Sub
        Public Sub Reload(ByVal options As ReloadOption) Implements INavigation.Reload
        End Sub
        Public Sub [Stop]() Implements INavigation.Stop
        End Sub
        Public ReadOnly Property CanGoBack As Boolean Implements INavigation.CanGoBack
        Public ReadOnly Property CanGoForward As Boolean Implements INavigation.CanGoForward
        Public ReadOnly Property HistoryCount As Integer Implements INavigation.HistoryCount
    End Class

    Friend MustInherit Class Node
        Implements INode

        Public Event Click As NodeEventHandler Implements INode.Click
        Public Event DoubleClick As NodeEventHandler Implements INode.DoubleClick
        Public Event KeyDown As NodeEventHandler Implements INode.KeyDown
        Public Event KeyPress As NodeEventHandler Implements INode.KeyPress
        Public Event KeyUp As NodeEventHandler Implements INode.KeyUp
        Public Event MouseDown As NodeEventHandler Implements INode.MouseDown
        Public Event MouseEnter As NodeEventHandler Implements INode.MouseEnter
        Public Event MouseLeave As NodeEventHandler Implements INode.MouseLeave
        Public Event MouseMove As NodeEventHandler Implements INode.MouseMove
        Public Event MouseOver As NodeEventHandler Implements INode.MouseOver
        Public Event MouseUp As NodeEventHandler Implements INode.MouseUp
        Public Event OnBlur As NodeEventHandler Implements INode.OnBlur
        Public Event OnFocus As NodeEventHandler Implements INode.OnFocus

        Public ReadOnly Property AccessibleObject As IntPtr Implements INode.AccessibleObject
        Public ReadOnly Property Attributes As IAttributeCollection Implements INode.Attributes
        Public ReadOnly Property ChildNodes As INodeList Implements INode.ChildNodes
        Public ReadOnly Property FirstChild As INode Implements INode.FirstChild
        Public ReadOnly Property LastChild As INode Implements INode.LastChild
        Public ReadOnly Property LocalName As String Implements INode.LocalName
        Public ReadOnly Property [Next] As INode Implements INode.Next
        Public MustOverride ReadOnly Property Owner As IDocument Implements INode.Owner
        Public ReadOnly Property Parent As INode Implements INode.Parent
        Public ReadOnly Property Previous As INode Implements INode.Previous
        Public ReadOnly Property Type As NodeType Implements INode.Type
        Public Property Value As String Implements INode.Value

        ''' <summary>
        ''' The tree can't be changed here: these give Nothing and leave the page as it is, unlike a
        ''' DOM, which gives back the node it inserted, replaced or removed.
        ''' </summary>
        Public Function AppendChild(ByVal child As INode) As INode Implements INode.AppendChild
            Return Nothing
        End Function
        Public Function InsertBefore(ByVal newChild As INode, ByVal refChild As INode) As INode Implements INode.InsertBefore
            Return Nothing
        End Function
        Public Function RemoveChild(ByVal child As INode) As INode Implements INode.RemoveChild
            Return Nothing
        End Function
        Public Function ReplaceChild(ByVal newChild As INode, ByVal oldChild As INode) As INode Implements INode.ReplaceChild
            Return Nothing
        End Function
        Public Sub FireEvent(ByVal eventName As String) Implements INode.FireEvent
        End Sub
        Public Sub AttachEventHandler(ByVal eventName As String, ByVal handler As EventHandler) Implements INode.AttachEventHandler
        End Sub
        Public Sub AttachEventHandler(ByVal eventName As String, ByVal handler As [Delegate]) Implements INode.AttachEventHandler
        End Sub
        Public Sub DetachEventHandler(ByVal eventName As String, ByVal handler As EventHandler) Implements INode.DetachEventHandler
        End Sub
        Public Sub DetachEventHandler(ByVal eventName As String, ByVal handler As [Delegate]) Implements INode.DetachEventHandler
        End Sub
        Public Overrides Function Equals(ByVal obj As Object) As Boolean Implements INode.Equals
            Return Object.ReferenceEquals(Me, obj)
        End Function
        Public Overrides Function GetHashCode() As Integer Implements INode.GetHashCode
            Return MyBase.GetHashCode()
        End Function
    End Class

    ''' <summary>
    ''' A page: every start tag is an element with its attributes; frames are loaded with it.
    ''' </summary>
    Friend Class HtmlDoc
        Inherits Node
        Implements IDocument

        ''' <summary>
        ''' Comments, scripts and styles are cut out before tags are read, so no script runs and
        ''' tags written inside them never become elements.
        ''' </summary>
        Private Shared ReadOnly s_skipped As New Regex("<!--.*?-->|<script\b.*?</script\s*>|<style\b.*?</style\s*>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Private Shared ReadOnly s_tag As New Regex("<([A-Za-z][\w:-]*)((?:[^>""']|""[^""]*""|'[^']*')*)>", RegexOptions.Singleline)
        Private Shared ReadOnly s_attribute As New Regex("([^\s=/""'<>]+)(?:\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+)))?")

        Friend m_browser As EngineBrowser
        Private m_url As String
        Private m_html As String
        Private m_written As Boolean = False
        Private m_elements As New List(Of HtmlEl)
        Private m_window As HtmlWin

        Friend Sub New(ByVal browser As EngineBrowser, ByVal url As String, ByVal html As String, ByVal depth As Integer)
            m_browser = browser
            m_url = url
            m_html = html
            parse()
            m_window = New HtmlWin(Me)
            ' Frames more than three levels below the top page are not loaded, unlike a real
            ' browser.
            If depth < 3 Then loadFrames(depth)
        End Sub

        Private Sub parse()
            m_elements.Clear()
            For Each tag As Match In s_tag.Matches(s_skipped.Replace(m_html, ""))
                Dim element As New HtmlEl(Me, tag.Groups(1).Value.ToUpperInvariant())
                For Each attribute As Match In s_attribute.Matches(tag.Groups(2).Value)
                    If Not element.m_attributes.ContainsKey(attribute.Groups(1).Value) Then
                        element.m_attributes(attribute.Groups(1).Value) = WebUtility.HtmlDecode(attribute.Groups(2).Value & attribute.Groups(3).Value & attribute.Groups(4).Value)
                    End If
                Next
                m_elements.Add(element)
            Next
        End Sub

        Private Sub loadFrames(ByVal depth As Integer)
            For Each element As HtmlEl In m_elements
                If element.TagName = "FRAME" Or element.TagName = "IFRAME" Then
                    Dim frameUrl As String = "about:blank"
                    Try
                        frameUrl = New Uri(New Uri(m_url), element.GetAttribute("src")).ToString()
                    Catch ex As Exception
                    End Try
                    ' The failure code of a frame is passed to a literal and lost, so only the top
                    ' page's failure is reported as NavigateError.
                    Dim frame As New HtmlDoc(m_browser, frameUrl, EngineBrowser.Fetch(frameUrl, 0), depth + 1)
                    frame.m_window.Name = element.GetAttribute("name")
                    m_window.m_frames.Add(frame.m_window)
                End If
            Next
        End Sub

        Friend ReadOnly Property Html As String
            Get
                Return m_html
            End Get
        End Property

        Public Overrides ReadOnly Property Owner As IDocument
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Window As IWindow Implements IDocument.Window
            Get
                Return m_window
            End Get
        End Property

        Public ReadOnly Property Url As String Implements IDocument.Url
            Get
                Return m_url
            End Get
        End Property

        Public ReadOnly Property DocumentElement As IElement Implements IDocument.DocumentElement
            Get
                Dim root As HtmlEl = m_elements.Find(Function(e) e.TagName = "HTML")
                If root Is Nothing Then root = New HtmlEl(Me, "HTML")
                Return root
            End Get
        End Property

        ''' <summary>
        ''' By id, else (as IE does) by name, case-insensitively.
        ''' </summary>
        Public Function GetElementById(ByVal id As String) As IElement Implements IDocument.GetElementById
            Dim found As HtmlEl = m_elements.Find(Function(e) e.GetAttribute("id") = id)
            If found Is Nothing Then found = m_elements.Find(Function(e) String.Equals(e.GetAttribute("id"), id, StringComparison.OrdinalIgnoreCase) Or String.Equals(e.GetAttribute("name"), id, StringComparison.OrdinalIgnoreCase))
            Return found
        End Function

        ''' <summary>
        ''' The first write replaces the page, later ones add to it.
        ''' </summary>
        Public Sub Write(ByVal text As String) Implements IDocument.Write
            If Not m_written Then m_html = ""
            m_written = True
            m_html &= text
            parse()
        End Sub

        ''' <summary>
        ''' Nothing here, unlike a real engine, which gives the matching elements.
        ''' </summary>
        Public Function GetElementsByTagName(ByVal id As String) As IElementCollection Implements IDocument.GetElementsByTagName
            Return Nothing
        End Function
        Public Function CreateAttribute(ByVal name As String) As IAttribute Implements IDocument.CreateAttribute
            Return Nothing
        End Function
        Public Function CreateElement(ByVal tagName As String) As IElement Implements IDocument.CreateElement
            Return Nothing
        End Function
        Public Function GetElement(ByVal x As Integer, ByVal y As Integer) As IElement Implements IDocument.GetElement
            Return Nothing
        End Function
        ''' <summary>
        ''' No script is run here: Nothing is given, unlike a real engine.
        ''' </summary>
        Public Function InvokeScript(ByVal script As String) As String Implements IDocument.InvokeScript
            Return Nothing
        End Function
        Public Overrides Function GetHashCode() As Integer Implements IDocument.GetHashCode
            Return MyBase.GetHashCode()
        End Function
        Public Event LoadStopped As EventHandler Implements IDocument.LoadStopped
        Public ReadOnly Property Active As IElement Implements IDocument.Active
        Public Property ActiveLinkColor As String Implements IDocument.ActiveLinkColor
        Public ReadOnly Property Anchors As IElementCollection Implements IDocument.Anchors
        Public ReadOnly Property Applets As IElementCollection Implements IDocument.Applets
        Public Property BackColor As String Implements IDocument.BackColor
        Public Property Background As String Implements IDocument.Background
        Public ReadOnly Property Body As IElement Implements IDocument.Body
        Public Property Charset As String Implements IDocument.Charset
        Public Property Cookie As String Implements IDocument.Cookie
        Public ReadOnly Property DocType As IDocumentType Implements IDocument.DocType
        Public ReadOnly Property Domain As String Implements IDocument.Domain
        Public Property ForeColor As String Implements IDocument.ForeColor
        Public ReadOnly Property Forms As IElementCollection Implements IDocument.Forms
        Public ReadOnly Property Images As IElementCollection Implements IDocument.Images
        Public ReadOnly Property Implementation As IDOMImplementation Implements IDocument.Implementation
        Public Property LinkColor As String Implements IDocument.LinkColor
        Public ReadOnly Property Links As IElementCollection Implements IDocument.Links
        Public ReadOnly Property Stylesheets As IStylesheetList Implements IDocument.Stylesheets
        Public Property Title As String Implements IDocument.Title
        Public Property VisitedLinkColor As String Implements IDocument.VisitedLinkColor
    End Class

    Friend Class HtmlEl
        Inherits Node
        Implements IElement

        Private m_document As HtmlDoc
        Private m_tagName As String
        Friend m_attributes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal document As HtmlDoc, ByVal tagName As String)
            m_document = document
            m_tagName = tagName
        End Sub

        ''' <summary>
        ''' "" when absent, as IE gives.
        ''' </summary>
        Public Function GetAttribute(ByVal name As String) As String Implements IElement.GetAttribute
            Dim value As String = ""
            m_attributes.TryGetValue(name, value)
            Return value
        End Function

        Public Function HasAttribute(ByVal name As String) As Boolean Implements IElement.HasAttribute
            Return m_attributes.ContainsKey(name)
        End Function

        Public Sub SetAttribute(ByVal name As String, ByVal value As String) Implements IElement.SetAttribute
            m_attributes(name) = value
        End Sub

        Public ReadOnly Property TagName As String Implements IElement.TagName
            Get
                Return m_tagName
            End Get
        End Property

        Public Overrides ReadOnly Property Owner As IDocument
            Get
                Return m_document
            End Get
        End Property

        ''' <summary>
        ''' The whole page; setting it shows new HTML (WebBrowser.DocumentText).
        ''' </summary>
        Public Property OuterHTML As String Implements IElement.OuterHTML
            Get
                ' Unlike a DOM, where this is the element's own markup, every element here gives
                ' the whole page, and setting it replaces the whole page.
                Return m_document.Html
            End Get
            Set(ByVal value As String)
                m_document.m_browser.ShowHtml(value)
            End Set
        End Property

        Public Function AppendChild(ByVal child As IElement) As IElement Implements IElement.AppendChild
            Return Nothing
        End Function
        Public Function GetElementsByTagName(ByVal id As String) As IElementCollection Implements IElement.GetElementsByTagName
            Return Nothing
        End Function
        Public Sub Blur() Implements IElement.Blur
        End Sub
        Public Sub Focus() Implements IElement.Focus
        End Sub
        Public Sub ScrollIntoView(ByVal alignWithTop As Boolean) Implements IElement.ScrollIntoView
        End Sub
        Public Overrides Function GetHashCode() As Integer Implements IElement.GetHashCode
            Return MyBase.GetHashCode()
        End Function
        Public ReadOnly Property All As IElementCollection Implements IElement.All
        Public ReadOnly Property Children As IElementCollection Implements IElement.Children
        Public ReadOnly Property ClientHeight As Integer Implements IElement.ClientHeight
        Public ReadOnly Property ClientWidth As Integer Implements IElement.ClientWidth
        Public ReadOnly Property ContentStream As Stream Implements IElement.ContentStream
        Public Property Disabled As Boolean Implements IElement.Disabled
        ''' <summary>
        ''' These only keep what is set: they start empty and never change the page, unlike a DOM.
        ''' </summary>
        Public Property InnerHTML As String Implements IElement.InnerHTML
        Public Property InnerText As String Implements IElement.InnerText
        Public ReadOnly Property OffsetHeight As Integer Implements IElement.OffsetHeight
        Public ReadOnly Property OffsetLeft As Integer Implements IElement.OffsetLeft
        Public ReadOnly Property OffsetParent As IElement Implements IElement.OffsetParent
        Public ReadOnly Property OffsetTop As Integer Implements IElement.OffsetTop
        Public ReadOnly Property OffsetWidth As Integer Implements IElement.OffsetWidth
        Public Property OuterText As String Implements IElement.OuterText
        Public ReadOnly Property ScrollHeight As Integer Implements IElement.ScrollHeight
        Public Property ScrollLeft As Integer Implements IElement.ScrollLeft
        Public Property ScrollTop As Integer Implements IElement.ScrollTop
        Public ReadOnly Property ScrollWidth As Integer Implements IElement.ScrollWidth
        Public Property Style As String Implements IElement.Style
        Public Property TabIndex As Integer Implements IElement.TabIndex
    End Class

    Friend Class HtmlWin
        Implements IWindow

        Private m_document As HtmlDoc
        Friend m_frames As New FrameList

        Friend Sub New(ByVal document As HtmlDoc)
            m_document = document
        End Sub

        Public ReadOnly Property Document As IDocument Implements IWindow.Document
            Get
                Return m_document
            End Get
        End Property

        Public ReadOnly Property Frames As IWindowCollection Implements IWindow.Frames
            Get
                Return m_frames
            End Get
        End Property

        Public Property Name As String = "" Implements IWindow.Name
        Public ReadOnly Property History As IHistory Implements IWindow.History
        Public ReadOnly Property Parent As IWindow Implements IWindow.Parent
        Public ReadOnly Property StatusText As String Implements IWindow.StatusText
        Public ReadOnly Property Top As IWindow Implements IWindow.Top
        Public Event [Error] As EventHandler Implements IWindow.Error
        Public Event Load As EventHandler Implements IWindow.Load
        Public Event OnBlur As EventHandler Implements IWindow.OnBlur
        Public Event OnFocus As EventHandler Implements IWindow.OnFocus
        Public Event Scroll As EventHandler Implements IWindow.Scroll
        Public Event Unload As EventHandler Implements IWindow.Unload
        Public Sub AttachEventHandler(ByVal eventName As String, ByVal handler As EventHandler) Implements IWindow.AttachEventHandler
        End Sub
        Public Sub DetachEventHandler(ByVal eventName As String, ByVal handler As EventHandler) Implements IWindow.DetachEventHandler
        End Sub
        Public Sub Focus() Implements IWindow.Focus
        End Sub
        ''' <summary>
        ''' No window is opened here, unlike a real engine.
        ''' </summary>
        Public Sub Open(ByVal url As String) Implements IWindow.Open
        End Sub
        Public Sub ScrollTo(ByVal x As Integer, ByVal y As Integer) Implements IWindow.ScrollTo
        End Sub
        Public Overrides Function Equals(ByVal obj As Object) As Boolean Implements IWindow.Equals
            Return Object.ReferenceEquals(Me, obj)
        End Function
        Public Overrides Function GetHashCode() As Integer Implements IWindow.GetHashCode
            Return MyBase.GetHashCode()
        End Function
    End Class

    Friend Class FrameList
        Inherits ArrayList
        Implements IWindowCollection

        Private Property WindowItem(ByVal index As Integer) As IWindow Implements IWindowCollection.Item
            Get
                Return MyBase.Item(index)
            End Get
            Set(ByVal value As IWindow)
                MyBase.Item(index) = value
            End Set
        End Property
    End Class

End Namespace
