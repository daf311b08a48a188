Imports System.ComponentModel

Namespace Infrastructure.Control

    ''' <summary>
    ''' A Binding that carries nullable values both ways: an empty control gives Nothing in
    ''' the data source, and Nothing in the data source shows as empty (blank text, unchecked).
    ''' </summary>
    Public Class WicBinding
        Inherits Binding

        Public Sub New(ByVal propertyName As String, ByVal dataSource As Object, ByVal dataMember As String, ByVal formattingEnabled As Boolean)
            MyBase.New(propertyName, dataSource, dataMember, formattingEnabled)
            ' Mono's constructor drops formattingEnabled, so it is set again.
            Me.FormattingEnabled = formattingEnabled
            WatchList(dataSource)
        End Sub

        Public Sub New(ByVal propertyName As String, ByVal dataSource As Object, ByVal dataMember As String, ByVal formattingEnabled As Boolean, ByVal updateMode As DataSourceUpdateMode)
            MyBase.New(propertyName, dataSource, dataMember, formattingEnabled, updateMode)
            Me.FormattingEnabled = formattingEnabled
            WatchList(dataSource)
        End Sub

        ' Mono's CurrencyManager does not refresh controls when the current item changes
        ' (INotifyPropertyChanged, ResetCurrentItem), so the binding reads it again itself.
        Private Sub WatchList(ByVal dataSource As Object)
            Dim list As IBindingList = TryCast(dataSource, IBindingList)
            If list IsNot Nothing Then AddHandler list.ListChanged, AddressOf DataSource_ListChanged
        End Sub

        Private Sub DataSource_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            ' Mono goes on showing the last record once the list is empty; .NET shows it empty.
            If Me.Control IsNot Nothing AndAlso Not Removed AndAlso BindingManagerBase IsNot Nothing AndAlso BindingManagerBase.Count = 0 Then
                Dim field As PropertyDescriptor = TypeDescriptor.GetProperties(Me.Control).Find(PropertyName, True)
                Dim blank As New ConvertEventArgs(Nothing, field.PropertyType)
                OnFormat(blank)
                field.SetValue(Me.Control, blank.Value)
                Return
            End If
            ' Only a change of this binding's field, or of the whole item, is read; a focused
            ' control is left alone, so what the user is typing is not overwritten.
            If e.ListChangedType <> ListChangedType.ItemChanged OrElse Not IsBinding OrElse Me.Control.ContainsFocus OrElse Removed Then Return
            If e.NewIndex <> BindingManagerBase.Position Then Return
            If e.PropertyDescriptor Is Nothing OrElse e.PropertyDescriptor.Name = BindingMemberInfo.BindingField Then ReadValue()
        End Sub

        ' Nothing from the data source: blank text or unchecked.
        Protected Overrides Sub OnFormat(ByVal cevent As ConvertEventArgs)
            MyBase.OnFormat(cevent)
            ' Mono goes on showing data through a binding that another has replaced: the control
            ' keeps what it shows.
            If Removed Then
                cevent.Value = TypeDescriptor.GetProperties(Me.Control).Find(PropertyName, True).GetValue(Me.Control)
                Return
            End If
            If IsNull(cevent.Value) Then
                If cevent.DesiredType Is GetType(String) Then
                    cevent.Value = String.Empty
                ElseIf cevent.DesiredType Is GetType(Boolean) Then
                    cevent.Value = False
                End If
            End If
        End Sub

        ' An empty control value (Nothing, DBNull, blank text) becomes Nothing for a nullable
        ' or reference type; text stays text for a String property.
        Protected Overrides Sub OnParse(ByVal cevent As ConvertEventArgs)
            MyBase.OnParse(cevent)
            ' Mono writes every binding, changed or not, and goes on writing a binding that another
            ' has replaced: these give the data source its own value back.
            Dim current As Object = TypeDescriptor.GetProperties(BindingManagerBase.Current).Find(BindingMemberInfo.BindingField, True).GetValue(BindingManagerBase.Current)
            Dim shown As Object = current
            If TypeOf cevent.Value Is String Then
                shown = If(current Is Nothing, String.Empty, Convert.ToString(current))
            ElseIf TypeOf cevent.Value Is Boolean AndAlso current Is Nothing Then
                shown = False
            End If
            If Removed OrElse Equals(cevent.Value, shown) Then
                cevent.Value = current
                Return
            End If
            Dim type As Type = cevent.DesiredType
            Dim blank As Boolean = IsNull(cevent.Value) OrElse (type IsNot GetType(String) AndAlso TypeOf cevent.Value Is String AndAlso String.IsNullOrWhiteSpace(CStr(cevent.Value)))
            If blank AndAlso type IsNot Nothing AndAlso (Not type.IsValueType OrElse Nullable.GetUnderlyingType(type) IsNot Nothing) Then
                cevent.Value = Nothing
            End If
        End Sub

        ''' <summary>
        ''' True once another binding serves this one's control property.
        ''' </summary>
        Private ReadOnly Property Removed() As Boolean
            Get
                Dim holder As Binding = Me.Control.DataBindings(PropertyName)
                Return holder IsNot Nothing AndAlso holder IsNot Me
            End Get
        End Property

        Private Shared Function IsNull(ByVal value As Object) As Boolean
            Return value Is Nothing OrElse TypeOf value Is DBNull
        End Function

    End Class

End Namespace
