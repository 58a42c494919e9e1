' Stands in for a browser engine. Mono's System.Windows.Forms.WebBrowser has no engine on this
' machine; with MONO_BROWSER_ENGINE=webkit, Mono.WebBrowser.Manager.GetNewInstance loads the
' assembly "mono-webkit" (Assembly.LoadWithPartialName), creates "Mono.WebKit.WebBrowser" with
' Assembly.CreateInstance and casts it to Mono.WebBrowser.IWebBrowser. This engine renders
' nothing: navigating only raises LoadStarted, LoadCommited, ProgressChanged and LoadFinished for
' the address, so WebBrowser.Url, Navigating, Navigated and DocumentCompleted behave as after a
' load. Everything else does nothing and answers Nothing, "", False or 0.
'
' VB cannot implement IWebBrowser directly: its CreateNewWindow event has a delegate that returns
' Boolean, and VB declares no such event (BC31084). So WebBrowser carries a ProxyAttribute, and
' creating it hands out a remoting proxy (Engine) that answers every IWebBrowser call.
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Runtime.Remoting.Activation
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Runtime.Remoting.Services
Imports Mono.WebBrowser
Imports Mono.WebBrowser.DOM

Namespace Mono.WebKit

    ' The class Mono creates by name; what it gets back is an Engine's proxy.
    <EngineProxy>
    Public NotInheritable Class WebBrowser
        Inherits ContextBoundObject
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class EngineProxyAttribute
        Inherits ProxyAttribute

        Public Overrides Function CreateInstance(serverType As Type) As MarshalByRefObject
            Return DirectCast(New Engine().GetTransparentProxy(), MarshalByRefObject)
        End Function
    End Class

    Friend NotInheritable Class Engine
        Inherits RealProxy
        Implements INavigation

        ' Handlers the control attached to the engine's events, by event name.
        Private ReadOnly handlers As New Dictionary(Of String, [Delegate])
        ' The page last loaded; Nothing before the first one, so Url stays Nothing till then.
        ' After LoadFinished, WebBrowser.Url is read from Document.Url.
        Private currentDocument As IDocument

        ' Typed as IWebBrowser, not as the context-bound WebBrowser: Mono calls a proxy of a
        ' context-bound class straight through, past Invoke, from a thread with no context (the
        ' finalizer calling Shutdown), and that fails with "Method has no body".
        Public Sub New()
            MyBase.New(GetType(IWebBrowser))
        End Sub

        ' Every call on the proxy: the constructor, then IWebBrowser's members.
        Public Overrides Function Invoke(msg As IMessage) As IMessage
            Dim construction = TryCast(msg, IConstructionCallMessage)
            If construction IsNot Nothing Then
                Return EnterpriseServicesHelper.CreateConstructionReturnMessage(
                    construction, DirectCast(GetTransparentProxy(), MarshalByRefObject))
            End If
            Dim callMessage = DirectCast(msg, IMethodCallMessage)
            Dim name = callMessage.MethodName
            Dim result As Object
            If name.StartsWith("add_", StringComparison.Ordinal) Then
                handlers(name.Substring(4)) = [Delegate].Combine(Handler(name.Substring(4)), DirectCast(callMessage.Args(0), [Delegate]))
                result = Nothing
            ElseIf name.StartsWith("remove_", StringComparison.Ordinal) Then
                handlers(name.Substring(7)) = [Delegate].Remove(Handler(name.Substring(7)), DirectCast(callMessage.Args(0), [Delegate]))
                result = Nothing
            ElseIf name = "Load" OrElse name = "get_Initialized" Then
                result = True      ' WebBrowserBase attaches its handlers only when Load returns True
            ElseIf name = "get_Navigation" Then
                result = Me
            ElseIf name = "get_Document" Then
                result = currentDocument
            ElseIf name = "Shutdown" Then
                currentDocument = Nothing
                result = Nothing
            Else
                result = DefaultFor(DirectCast(callMessage.MethodBase, MethodInfo).ReturnType)
            End If
            Return New ReturnMessage(result, Nothing, 0, callMessage.LogicalCallContext, callMessage)
        End Function

        Private Function Handler(eventName As String) As [Delegate]
            Dim found As [Delegate] = Nothing
            handlers.TryGetValue(eventName, found)
            Return found
        End Function

        Friend Shared Function DefaultFor(returnType As Type) As Object
            If returnType Is GetType(String) Then Return String.Empty
            If returnType.IsValueType AndAlso returnType IsNot GetType(Void) Then Return Activator.CreateInstance(returnType)
            Return Nothing
        End Function

        ' --- Navigation: the one thing this engine does. Events are raised before Go returns. ---

        Public Sub Go(url As String) Implements INavigation.Go
            ' WebBrowser turns each address into a System.Uri; one that is not absolute is ignored.
            Dim parsed As Uri = Nothing
            If url Is Nothing OrElse Not Uri.TryCreate(url, UriKind.Absolute, parsed) Then Return
            Dim sender = GetTransparentProxy()
            Dim starting As New LoadStartedEventArgs(url, String.Empty)
            DirectCast(Handler("LoadStarted"), LoadStartedEventHandler)?.Invoke(sender, starting)     ' Navigating
            If starting.Cancel Then Return
            currentDocument = DocumentStandIn.Create(url)
            DirectCast(Handler("LoadCommited"), LoadCommitedEventHandler)?.Invoke(sender, New LoadCommitedEventArgs(url))  ' Url, Navigated
            DirectCast(Handler("ProgressChanged"), ProgressChangedEventHandler)?.Invoke(sender, New ProgressChangedEventArgs(100, 100))
            DirectCast(Handler("LoadFinished"), LoadFinishedEventHandler)?.Invoke(sender, New LoadFinishedEventArgs(url))  ' DocumentCompleted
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

    End Class

    ' The loaded page as WebBrowser sees it. IDocument has some ninety members; a proxy answers
    ' them all: Url gives the address, the rest as Engine.DefaultFor.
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
            Dim result = If(callMessage.MethodName = "get_Url", address,
                            Engine.DefaultFor(DirectCast(callMessage.MethodBase, MethodInfo).ReturnType))
            Return New ReturnMessage(result, Nothing, 0, callMessage.LogicalCallContext, callMessage)
        End Function

    End Class

End Namespace
