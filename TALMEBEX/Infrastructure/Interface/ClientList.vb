Imports System.ComponentModel

Namespace Infrastructure.Interface.BusinessEntities

    ''' <summary>
    ''' A list of business entities that binds: BindingSources and list controls follow its
    ''' changes, and it raises ItemChanged when an item that notifies changes.
    ''' </summary>
    Public Class ClientList(Of T)
        Inherits BindingList(Of T)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' A new list holding the given items.
        ''' </summary>
        Public Sub New(ByVal items As IEnumerable(Of T))
            MyBase.New(items.ToList())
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
