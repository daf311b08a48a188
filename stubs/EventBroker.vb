' Stand-in for the Composite UI Application Block's event broker (not served by any registry): connects events marked as publications to methods marked as subscriptions by topic name.
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

Namespace Microsoft.Practices.CompositeUI.EventBroker

    Public Enum PublicationScope
        ''' <summary>
        ''' Only Global exists in this stub; CAB also offers WorkItem and Descendants scopes.
        ''' </summary>
        [Global]
    End Enum

    Public Enum ThreadOption
        ''' <summary>
        ''' Only UserInterface exists in this stub; CAB also offers Publisher and Background.
        ''' </summary>
        UserInterface
    End Enum

    ''' <summary>Marks an event whose raising is published to every subscriber of the topic.</summary>
    <AttributeUsage(AttributeTargets.Event)>
    Public Class EventPublicationAttribute
        Inherits Attribute
        Private ReadOnly _topic As String

        ''' <summary>
        ''' The scope argument is ignored, so the topic name alone decides who is called.
        ''' </summary>
        Public Sub New(ByVal topic As String, ByVal scope As PublicationScope)
            _topic = topic
        End Sub

        Public ReadOnly Property Topic() As String
            Get
                Return _topic
            End Get
        End Property
    End Class

    ''' <summary>Marks a method called with (sender, e) whenever the topic is published.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class EventSubscriptionAttribute
        Inherits Attribute
        Private ReadOnly _topic As String
        ''' <summary>
        ''' The default here is UserInterface, where CAB's is Publisher; the stored value is never
        ''' read, since Subscription marshals the same way whatever it is.
        ''' </summary>
        Private _thread As ThreadOption = ThreadOption.UserInterface

        Public Sub New(ByVal topic As String)
            _topic = topic
        End Sub

        Public ReadOnly Property Topic() As String
            Get
                Return _topic
            End Get
        End Property

        Public Property Thread() As ThreadOption
            Get
                Return _thread
            End Get
            Set(ByVal value As ThreadOption)
                _thread = value
            End Set
        End Property
    End Class

    ''' <summary>Topic table of one WorkItem; joins the publications and subscriptions of every object it builds.</summary>
    Friend Class EventBrokerService
        Private ReadOnly _topics As New Dictionary(Of String, EventTopic)()

        Public Sub Register(ByVal target As Object)
            If target Is Nothing Then Return
            Dim type As Type = target.GetType()
            For Each ev As EventInfo In type.GetEvents(BindingFlags.Public Or BindingFlags.Instance)
                Dim pub = DirectCast(Attribute.GetCustomAttribute(ev, GetType(EventPublicationAttribute), True), EventPublicationAttribute)
                If pub IsNot Nothing Then GetTopic(pub.Topic).AddPublication(target, ev)
            Next
            For Each method As MethodInfo In type.GetMethods(BindingFlags.Public Or BindingFlags.Instance)
                Dim subs = DirectCast(Attribute.GetCustomAttribute(method, GetType(EventSubscriptionAttribute), True), EventSubscriptionAttribute)
                If subs IsNot Nothing Then GetTopic(subs.Topic).AddSubscription(target, method)
            Next
        End Sub

        Private Function GetTopic(ByVal name As String) As EventTopic
            Dim topic As EventTopic = Nothing
            If Not _topics.TryGetValue(name, topic) Then
                topic = New EventTopic(name)
                _topics.Add(name, topic)
            End If
            Return topic
        End Function
    End Class

    ''' <summary>One topic: handles the joined events and calls the subscribers in subscription order.</summary>
    Friend Class EventTopic
        Private ReadOnly _name As String
        Private ReadOnly _subscribers As New List(Of Subscription)()

        Public Sub New(ByVal name As String)
            _name = name
        End Sub

        Public Sub AddPublication(ByVal publisher As Object, ByVal ev As EventInfo)
            Dim fire As MethodInfo = GetType(EventTopic).GetMethod("Fire")
            Dim handler As [Delegate] = [Delegate].CreateDelegate(ev.EventHandlerType, Me, fire, False)
            If handler Is Nothing Then
                Throw New InvalidOperationException("Event " & ev.DeclaringType.FullName & "." & ev.Name & " published on topic '" & _name &
                                                    "' must have a (sender As Object, e As EventArgs) signature.")
            End If
            ev.AddEventHandler(publisher, handler)
        End Sub

        Public Sub AddSubscription(ByVal subscriber As Object, ByVal method As MethodInfo)
            SyncLock _subscribers
                _subscribers.Add(New Subscription(subscriber, method))
            End SyncLock
        End Sub

        Public Sub Fire(ByVal sender As Object, ByVal e As EventArgs)
            Dim current As Subscription()
            SyncLock _subscribers
                current = _subscribers.ToArray()
            End SyncLock
            ' A subscriber's exception ends this loop, so the later subscribers are not called,
            ' whereas CAB calls them all and then throws one EventTopicException.
            For Each item As Subscription In current
                item.Invoke(sender, e)
            Next
        End Sub
    End Class

    ''' <summary>A subscriber method and the UI context of the thread that registered it.</summary>
    Friend Class Subscription
        Private ReadOnly _target As Object
        Private ReadOnly _method As MethodInfo
        Private ReadOnly _context As SynchronizationContext
        Private ReadOnly _threadId As Integer

        Public Sub New(ByVal target As Object, ByVal method As MethodInfo)
            _target = target
            _method = method
            _context = SynchronizationContext.Current
            _threadId = System.Threading.Thread.CurrentThread.ManagedThreadId
        End Sub

        Public Sub Invoke(ByVal sender As Object, ByVal e As EventArgs)
            Dim failure As ExceptionDispatchInfo = Nothing
            Dim callback As SendOrPostCallback =
                Sub(state As Object)
                    Try
                        _method.Invoke(_target, New Object() {sender, e})
                    Catch ex As TargetInvocationException When ex.InnerException IsNot Nothing
                        failure = ExceptionDispatchInfo.Capture(ex.InnerException)
                    Catch ex As Exception
                        failure = ExceptionDispatchInfo.Capture(ex)
                    End Try
                End Sub
            If _context IsNot Nothing AndAlso System.Threading.Thread.CurrentThread.ManagedThreadId <> _threadId Then
                _context.Send(callback, Nothing)
            Else
                callback(Nothing)
            End If
            If failure IsNot Nothing Then failure.Throw()
        End Sub
    End Class

End Namespace
