Imports System.ComponentModel

Namespace Infrastructure.Control

    ''' <summary>
    ''' A date picker that can be empty. Empty shows as blank; a date shows in CustomFormat.
    ''' Bind NullableDateonly (Date?) or NullableOffset (DateTimeOffset?). On Validated the
    ''' control first writes its own bindings to the data source, so bindings with
    ''' DataSourceUpdateMode.Never are written when the user leaves the field.
    ''' </summary>
    Public Class WICDateTimePicker
        Inherits DateTimePicker

        Public Enum BindTypes
            DateOnly
            Offset
        End Enum

        Public Enum DateTypes
            Year
        End Enum

        ' A quoted blank: a format with no date parts, so nothing is shown.
        Private Const BlankFormat As String = "' '"

        Private _value As Date? = Nothing
        Private _format As String = "MM/dd/yyyy"
        Private _syncing As Boolean = False

        Public Event NullableDateonlyChanged As EventHandler
        Public Event NullableOffsetChanged As EventHandler

        Public Sub New()
            MyBase.Format = DateTimePickerFormat.Custom
            ShowValue()
        End Sub

        Public Property BindType As BindTypes
        Public Property CanBeNull As Boolean
        Public Property DateType As DateTypes
        Public Property IncompleteDate As Boolean
        Public Property SuppressValidation As Boolean
        Public Property UseTime As Boolean
        Public Property UseUTC As Boolean
        Public Property UsingShortDate As Boolean

        ''' <summary>Format used to show a date; an empty value always shows blank.</summary>
        Public Shadows Property CustomFormat As String
            Get
                Return _format
            End Get
            Set(ByVal value As String)
                _format = If(String.IsNullOrEmpty(value), "MM/dd/yyyy", value)
                ShowValue()
            End Set
        End Property

        ''' <summary>When True the user cannot change the value; it stays readable.</summary>
        Public Property [ReadOnly] As Boolean

        ''' <summary>The date, or Nothing when empty.</summary>
        <Bindable(True)> _
        Public Property NullableDateonly As Date?
            Get
                Return _value
            End Get
            Set(ByVal value As Date?)
                SetValue(value)
            End Set
        End Property

        ''' <summary>The date at local midnight with the local offset, or Nothing when empty.</summary>
        <Bindable(True)> _
        Public Property NullableOffset As DateTimeOffset?
            Get
                If _value.HasValue Then Return New DateTimeOffset(_value.Value)
                Return Nothing
            End Get
            Set(ByVal value As DateTimeOffset?)
                If value.HasValue Then SetValue(value.Value.DateTime) Else SetValue(Nothing)
            End Set
        End Property

        ''' <summary>The date; Date.MinValue means empty.</summary>
        Public Shadows Property Value As Date
            Get
                Return _value.GetValueOrDefault()
            End Get
            Set(ByVal value As Date)
                SetValue(value)
            End Set
        End Property

        ''' <summary>Same as Value.</summary>
        Public Property DateOnly As Date
            Get
                Return Me.Value
            End Get
            Set(ByVal value As Date)
                Me.Value = value
            End Set
        End Property

        ''' <summary>The value as an offset; DateTimeOffset.MinValue (year 1) means empty.</summary>
        Public Property Offset As DateTimeOffset
            Get
                Return Me.NullableOffset.GetValueOrDefault(DateTimeOffset.MinValue)
            End Get
            Set(ByVal value As DateTimeOffset)
                Me.NullableOffset = value
            End Set
        End Property

        ''' <summary>Same as Offset.</summary>
        Public Property DateAsSaved As DateTimeOffset
            Get
                Return Me.Offset
            End Get
            Set(ByVal value As DateTimeOffset)
                Me.Offset = value
            End Set
        End Property

        ''' <summary>Same as Offset.</summary>
        Public Property NullableDateAsSaved As DateTimeOffset
            Get
                Return Me.Offset
            End Get
            Set(ByVal value As DateTimeOffset)
                Me.Offset = value
            End Set
        End Property

        ' Stores a new value (dates before MinDate mean empty), shows it and raises the change events.
        Private Sub SetValue(ByVal value As Date?)
            If value.HasValue AndAlso value.Value < MyBase.MinDate Then value = Nothing
            If value.HasValue Then
                ' Unspecified kind, so NullableOffset gets the local offset of that date.
                value = Date.SpecifyKind(If(UseTime, value.Value, value.Value.Date), DateTimeKind.Unspecified)
            End If
            If Nullable.Equals(_value, value) Then Return
            _value = value
            ShowValue()
            OnNullableDateonlyChanged(EventArgs.Empty)
            OnNullableOffsetChanged(EventArgs.Empty)
        End Sub

        ' Puts the stored value on screen: blank format when empty.
        Private Sub ShowValue()
            _syncing = True
            Try
                If _value.HasValue Then
                    MyBase.Value = If(_value.Value > MyBase.MaxDate, MyBase.MaxDate, _value.Value)
                    MyBase.CustomFormat = _format
                Else
                    MyBase.CustomFormat = BlankFormat
                End If
                ' Mono does not repaint when only CustomFormat changes.
                Invalidate()
            Finally
                _syncing = False
            End Try
        End Sub

        Protected Overridable Sub OnNullableDateonlyChanged(ByVal e As EventArgs)
            RaiseEvent NullableDateonlyChanged(Me, e)
        End Sub

        Protected Overridable Sub OnNullableOffsetChanged(ByVal e As EventArgs)
            RaiseEvent NullableOffsetChanged(Me, e)
        End Sub

        ' A date chosen by the user becomes the value, unless read-only, which puts the old one back.
        Protected Overrides Sub OnValueChanged(ByVal eventargs As EventArgs)
            If Not _syncing Then
                If [ReadOnly] Then ShowValue() Else SetValue(MyBase.Value)
            End If
            MyBase.OnValueChanged(eventargs)
        End Sub

        ' Closing the calendar on the date it already showed still fills an empty picker.
        Protected Overrides Sub OnCloseUp(ByVal eventargs As EventArgs)
            If Not [ReadOnly] AndAlso Not _value.HasValue Then SetValue(MyBase.Value)
            MyBase.OnCloseUp(eventargs)
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            If [ReadOnly] Then
                e.SuppressKeyPress = True
            ElseIf CanBeNull AndAlso (e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back) Then
                SetValue(Nothing)
                e.SuppressKeyPress = True
            ElseIf Not _value.HasValue AndAlso IsEditKey(e.KeyCode) Then
                ' Typing into an empty picker starts from the date it holds underneath.
                SetValue(MyBase.Value)
            End If
            MyBase.OnKeyDown(e)
        End Sub

        Private Shared Function IsEditKey(ByVal key As Keys) As Boolean
            Return (key >= Keys.D0 AndAlso key <= Keys.D9) OrElse (key >= Keys.NumPad0 AndAlso key <= Keys.NumPad9) _
                OrElse key = Keys.Up OrElse key = Keys.Down
        End Function

        ' Writes this control's bindings to the data source before Validated is raised.
        Protected Overrides Sub OnValidated(ByVal e As EventArgs)
            If Not [ReadOnly] Then
                For Each b As Binding In DataBindings
                    b.WriteValue()
                Next
            End If
            MyBase.OnValidated(e)
        End Sub

    End Class

End Namespace
