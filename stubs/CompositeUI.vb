' Stand-in for the Composite UI Application Block's WorkItem, service collection and attributes (not served by any registry): builds objects with their service dependencies and joins them to the event broker.
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports Microsoft.Practices.CompositeUI.EventBroker

Namespace Microsoft.Practices.CompositeUI

    ''' <summary>Holds the services and shared state of a use case and builds objects that depend on them.</summary>
    Public Class WorkItem
        Private ReadOnly _services As New ServiceCollection()
        Private ReadOnly _state As New Dictionary(Of String, Object)()
        ''' <summary>
        ''' Each WorkItem here has its own topic table and no parent or child WorkItems, so a
        ''' publication reaches only objects built by the same WorkItem, whereas CAB's Global scope
        ''' spans the whole WorkItem tree.
        ''' </summary>
        Private ReadOnly _broker As New EventBrokerService()

        Public Sub New()
            _services.Add(GetType(WorkItem), Me)
        End Sub

        Public ReadOnly Property Services() As ServiceCollection
            Get
                Return _services
            End Get
        End Property

        Public ReadOnly Property State() As Dictionary(Of String, Object)
            Get
                Return _state
            End Get
        End Property

        Public Function BuildNew(Of T)() As T
            Return DirectCast(BuildNew(GetType(T)), T)
        End Function

        ''' <summary>Creates the object, fills its dependencies and joins its published and subscribed topics.</summary>
        Public Function BuildNew(ByVal type As Type) As Object
            If type Is Nothing Then Throw New ArgumentNullException("type")
            Dim ctor As ConstructorInfo = type.GetConstructors().OrderByDescending(Function(c) c.GetParameters().Length).FirstOrDefault()
            If ctor Is Nothing Then
                Throw New InvalidOperationException("Type " & type.FullName & " has no public constructor and cannot be built.")
            End If
            Dim args As Object() = ctor.GetParameters().Select(Function(p) _services.Get(p.ParameterType, True)).ToArray()
            Dim target As Object = Invoke(Function() ctor.Invoke(args))

            Dim props As PropertyInfo() = type.GetProperties(BindingFlags.Public Or BindingFlags.Instance) _
                .Where(Function(p) p.CanWrite AndAlso p.GetSetMethod() IsNot Nothing AndAlso p.GetIndexParameters().Length = 0).ToArray()
            For Each prop As PropertyInfo In props
                If Attribute.IsDefined(prop, GetType(ServiceDependencyAttribute), True) Then
                    Dim value As Object = _services.Get(prop.PropertyType, True)
                    Invoke(Function() SetProperty(prop, target, value))
                End If
            Next
            For Each prop As PropertyInfo In props
                If Attribute.IsDefined(prop, GetType(ObjectBuilder.CreateNewAttribute), True) Then
                    Dim value As Object = BuildNew(prop.PropertyType)
                    Invoke(Function() SetProperty(prop, target, value))
                End If
            Next

            _broker.Register(target)
            Return target
        End Function

        Private Shared Function SetProperty(ByVal prop As PropertyInfo, ByVal target As Object, ByVal value As Object) As Object
            prop.SetValue(target, value)
            Return Nothing
        End Function

        ''' <summary>Runs a reflection call so that callers see the called code's own exception.</summary>
        Private Shared Function Invoke(ByVal action As Func(Of Object)) As Object
            Try
                Return action()
            Catch ex As TargetInvocationException When ex.InnerException IsNot Nothing
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Throw
            End Try
        End Function
    End Class

    ''' <summary>Services of a WorkItem, keyed by the type they were registered under.</summary>
    Public Class ServiceCollection
        Private ReadOnly _items As New Dictionary(Of Type, Object)()

        Public Sub Add(Of TService)(ByVal service As TService)
            Add(GetType(TService), service)
        End Sub

        Public Sub Add(ByVal serviceType As Type, ByVal service As Object)
            If serviceType Is Nothing Then Throw New ArgumentNullException("serviceType")
            If service Is Nothing Then Throw New ArgumentNullException("service")
            If _items.ContainsKey(serviceType) Then
                Throw New ArgumentException("A service of type " & serviceType.FullName & " is already registered.", "serviceType")
            End If
            _items.Add(serviceType, service)
        End Sub

        Public Function [Get](Of TService)() As TService
            Return [Get](Of TService)(False)
        End Function

        Public Function [Get](Of TService)(ByVal ensureExists As Boolean) As TService
            Return DirectCast([Get](GetType(TService), ensureExists), TService)
        End Function

        Public Function [Get](ByVal serviceType As Type, ByVal ensureExists As Boolean) As Object
            If serviceType Is Nothing Then Throw New ArgumentNullException("serviceType")
            Dim service As Object = Nothing
            If Not _items.TryGetValue(serviceType, service) AndAlso ensureExists Then
                ' A missing required service raises InvalidOperationException in this stub, where
                ' CAB raises its ServiceMissingException after also searching the parent WorkItems
                ' that this stub lacks.
                Throw New InvalidOperationException("No service of type " & serviceType.FullName & " is registered in the WorkItem.")
            End If
            Return service
        End Function
    End Class

    ''' <summary>Marks a constructor parameter or property that receives a WorkItem service.</summary>
    <AttributeUsage(AttributeTargets.Parameter Or AttributeTargets.Property)>
    Public Class ServiceDependencyAttribute
        Inherits Attribute
    End Class

End Namespace

Namespace Microsoft.Practices.CompositeUI.SmartParts

    ''' <summary>Marks a view class as a smart part.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class SmartPartAttribute
        Inherits Attribute
    End Class

End Namespace
