Imports System.ComponentModel

Namespace Infrastructure.Interface.BusinessEntities

    ''' <summary>
    ''' A list of business entities that binds: BindingSources and list controls follow its
    ''' changes, and it raises ItemChanged when an item that notifies changes.
    ''' </summary>
    Public Class ClientList(Of T)
        Inherits BindingList(Of T)

        Private _pending As Queue(Of ListChangedEventArgs)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' A new list holding the given items.
        ''' </summary>
        Public Sub New(ByVal items As IEnumerable(Of T))
            MyBase.New(items.ToList())
        End Sub

        ''' <summary>
        ''' Changes that the handlers of a change notification make are notified after it, not
        ''' inside it: a .NET BindingSource does not pass them on inside, Mono's does.
        ''' </summary>
        Protected Overrides Sub OnListChanged(ByVal e As ListChangedEventArgs)
            If _pending IsNot Nothing Then
                _pending.Enqueue(e)
                Return
            End If
            _pending = New Queue(Of ListChangedEventArgs)({e})
            Try
                While _pending.Count > 0
                    MyBase.OnListChanged(_pending.Dequeue())
                End While
            Finally
                _pending = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' The first item whose properties equal every value of the table (property name to
        ''' value), Nothing when none does.
        ''' </summary>
        Public Function FindFirstInTheList(ByVal search As Hashtable) As T
            Return Me.FirstOrDefault(Function(item) search.Keys.Cast(Of String)().All( _
                Function(name) Equals(GetType(T).GetProperty(name).GetValue(item, Nothing), search(name))))
        End Function

    End Class

End Namespace
