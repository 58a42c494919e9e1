' Stands in for a browser engine. Mono's System.Windows.Forms.WebBrowser has no engine on this
' machine; with MONO_BROWSER_ENGINE=webkit it loads the assembly "mono-webkit" and creates
' Mono.WebKit.WebBrowser (Mono.WebBrowser.Manager.GetNewInstance). This one renders nothing:
' navigating only raises LoadStarted, LoadCommited, ProgressChanged and LoadFinished for the
' address, so WebBrowser.Url, Navigating, Navigated and DocumentCompleted behave as after a load.
' Everything else does nothing and answers Nothing, False or 0.
Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports Mono.WebBrowser
Imports Mono.WebBrowser.DOM

Namespace Mono.WebKit

    Public Class WebBrowser
        Implements IWebBrowser, INavigation

        ' The page last loaded; Nothing until the first navigation, so Url stays Nothing till then.
        Private currentDocument As IDocument
        Private offlineMode As Boolean

        Public Event KeyDown As NodeEventHandler Implements IWebBrowser.KeyDown
        Public Event KeyPress As NodeEventHandler Implements IWebBrowser.KeyPress
        Public Event KeyUp As NodeEventHandler Implements IWebBrowser.KeyUp
        Public Event MouseClick As NodeEventHandler Implements IWebBrowser.MouseClick
        Public Event MouseDoubleClick As NodeEventHandler Implements IWebBrowser.MouseDoubleClick
        Public Event MouseDown As NodeEventHandler Implements IWebBrowser.MouseDown
        Public Event MouseEnter As NodeEventHandler Implements IWebBrowser.MouseEnter
        Public Event MouseLeave As NodeEventHandler Implements IWebBrowser.MouseLeave
        Public Event MouseMove As NodeEventHandler Implements IWebBrowser.MouseMove
        Public Event MouseUp As NodeEventHandler Implements IWebBrowser.MouseUp
        Public Event Focus As EventHandler Implements IWebBrowser.Focus
        Public Event Alert As AlertEventHandler Implements IWebBrowser.Alert
        Public Event LoadStarted As LoadStartedEventHandler Implements IWebBrowser.LoadStarted
        Public Event LoadCommited As LoadCommitedEventHandler Implements IWebBrowser.LoadCommited
        Public Event ProgressChanged As ProgressChangedEventHandler Implements IWebBrowser.ProgressChanged
        Public Event LoadFinished As LoadFinishedEventHandler Implements IWebBrowser.LoadFinished
        Public Event StatusChanged As StatusChangedEventHandler Implements IWebBrowser.StatusChanged
        Public Event SecurityChanged As SecurityChangedEventHandler Implements IWebBrowser.SecurityChanged
        Public Event ContextMenuShown As ContextMenuEventHandler Implements IWebBrowser.ContextMenuShown
        Public Event NavigationRequested As NavigationRequestedEventHandler Implements IWebBrowser.NavigationRequested

        Public Sub AddCreateNewWindow(value As CreateNewWindowEventHandler) Implements IWebBrowser.add_CreateNewWindow
        End Sub
        Public Sub RemoveCreateNewWindow(value As CreateNewWindowEventHandler) Implements IWebBrowser.remove_CreateNewWindow
        End Sub

        ' --- Navigation: the one thing this engine does. Events are raised before Go returns. ---

        Public Sub Go(url As String) Implements INavigation.Go
            ' WebBrowser turns each address into a System.Uri; one that is not absolute is ignored.
            Dim parsed As Uri = Nothing
            If url Is Nothing OrElse Not Uri.TryCreate(url, UriKind.Absolute, parsed) Then Return
            Dim starting As New LoadStartedEventArgs(url, String.Empty)
            RaiseEvent LoadStarted(Me, starting)         ' Navigating
            If starting.Cancel Then Return
            currentDocument = DocumentStandIn.Create(url)
            RaiseEvent LoadCommited(Me, New LoadCommitedEventArgs(url))   ' sets Url; Navigated
            RaiseEvent ProgressChanged(Me, New ProgressChangedEventArgs(100, 100))
            RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(url))   ' DocumentCompleted
        End Sub

        Public Sub Go(url As String, flags As LoadFlags) Implements INavigation.Go
            Go(url)
        End Sub

        Public Sub Go(index As Integer) Implements INavigation.Go
        End Sub

        Public Sub Go(index As Integer, relative As Boolean) Implements INavigation.Go
        End Sub

        Public Sub [Stop]() Implements INavigation.Stop
        End Sub

        Public Sub Reload() Implements INavigation.Reload
        End Sub

        Public Sub Reload(options As ReloadOption) Implements INavigation.Reload
        End Sub

        Public Function Back() As Boolean Implements INavigation.Back
            Return False
        End Function

        Public Function Forward() As Boolean Implements INavigation.Forward
            Return False
        End Function

        Public Sub Home() Implements INavigation.Home
        End Sub

        Public ReadOnly Property CanGoBack As Boolean Implements INavigation.CanGoBack
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property CanGoForward As Boolean Implements INavigation.CanGoForward
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property HistoryCount As Integer Implements INavigation.HistoryCount
            Get
                Return 0
            End Get
        End Property

        ' --- The engine as the control sees it. ---

        ' WebBrowserBase wires up the events above only when Load returns True.
        Public Function Load(handle As IntPtr, width As Integer, height As Integer) As Boolean Implements IWebBrowser.Load
            Return True
        End Function

        Public ReadOnly Property Initialized As Boolean Implements IWebBrowser.Initialized
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Navigation As INavigation Implements IWebBrowser.Navigation
            Get
                Return Me
            End Get
        End Property

        ' After LoadFinished, WebBrowser.Url is read from Document.Url.
        Public ReadOnly Property Document As IDocument Implements IWebBrowser.Document
            Get
                Return currentDocument
            End Get
        End Property

        Public ReadOnly Property Window As IWindow Implements IWebBrowser.Window
            Get
                Return Nothing
            End Get
        End Property

        Public Property Offline As Boolean Implements IWebBrowser.Offline
            Get
                Return offlineMode
            End Get
            Set(value As Boolean)
                offlineMode = value
            End Set
        End Property

        Public Sub Shutdown() Implements IWebBrowser.Shutdown
            currentDocument = Nothing
        End Sub

        Public Sub FocusIn(focus As FocusOption) Implements IWebBrowser.FocusIn
        End Sub

        Public Sub FocusOut() Implements IWebBrowser.FocusOut
        End Sub

        Public Sub Activate() Implements IWebBrowser.Activate
        End Sub

        Public Sub Deactivate() Implements IWebBrowser.Deactivate
        End Sub

        Public Sub Resize(width As Integer, height As Integer) Implements IWebBrowser.Resize
        End Sub

        Public Sub Render(data As Byte()) Implements IWebBrowser.Render
        End Sub

        Public Sub Render(html As String) Implements IWebBrowser.Render
        End Sub

        Public Sub Render(html As String, uri As String, contentType As String) Implements IWebBrowser.Render
        End Sub

        Public Sub ExecuteScript(script As String) Implements IWebBrowser.ExecuteScript
        End Sub

    End Class

    ' The loaded page as WebBrowser sees it. IDocument has some ninety members; a proxy answers
    ' them all: Url gives the address, strings are "", other values their defaults, objects Nothing.
    Friend NotInheritable Class DocumentStandIn
        Inherits RealProxy

        Private ReadOnly address As String

        Private Sub New(address As String)
            MyBase.New(GetType(IDocument))
            Me.address = address
        End Sub

        Friend Shared Function Create(address As String) As IDocument
            Return DirectCast(New DocumentStandIn(address).GetTransparentProxy(), IDocument)
        End Function

        Public Overrides Function Invoke(msg As IMessage) As IMessage
            Dim callMessage = DirectCast(msg, IMethodCallMessage)
            Dim returnType = DirectCast(callMessage.MethodBase, MethodInfo).ReturnType
            Dim result As Object = Nothing
            If callMessage.MethodName = "get_Url" Then
                result = address
            ElseIf returnType Is GetType(String) Then
                result = String.Empty
            ElseIf returnType.IsValueType AndAlso returnType IsNot GetType(Void) Then
                result = Activator.CreateInstance(returnType)
            End If
            Return New ReturnMessage(result, Nothing, 0, callMessage.LogicalCallContext, callMessage)
        End Function

    End Class

End Namespace
