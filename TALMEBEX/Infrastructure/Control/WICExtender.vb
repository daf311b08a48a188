Imports System.ComponentModel
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Infrastructure.Control

    ''' <summary>The kind of number a text box accepts.</summary>
    Public Enum AcceptedType
        [Integer]
        [Decimal]
    End Enum

    ''' <summary>
    ''' Extra settings for the controls of a panel: required labels are shown in red, and
    ''' number text boxes accept only the keys of their AcceptedType.
    ''' </summary>
    <ProvideProperty("Required", GetType(System.Windows.Forms.Control))> _
    Public Class WICExtender
        Inherits Component
        Implements IExtenderProvider

        Private ReadOnly _required As New Dictionary(Of System.Windows.Forms.Control, Color)
        Private ReadOnly _neverResize As New Dictionary(Of System.Windows.Forms.Control, Boolean)
        Private ReadOnly _toggle As New Dictionary(Of System.Windows.Forms.Control, Boolean)
        Private ReadOnly _canBeNegative As New Dictionary(Of System.Windows.Forms.Control, Boolean)
        Private ReadOnly _integerLength As New Dictionary(Of System.Windows.Forms.Control, Byte)
        Private ReadOnly _valueType As New Dictionary(Of System.Windows.Forms.Control, AcceptedType)
        Private ReadOnly _filtered As New HashSet(Of TextBox)

        Public Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Function CanExtend(ByVal extendee As Object) As Boolean Implements IExtenderProvider.CanExtend
            Return TypeOf extendee Is System.Windows.Forms.Control
        End Function

        Public Function GetRequired(ByVal control As System.Windows.Forms.Control) As Boolean
            Return _required.ContainsKey(control)
        End Function

        ''' <summary>Shows the control in red while required; clearing puts back the colour it had when marked.</summary>
        Public Sub SetRequired(ByVal control As System.Windows.Forms.Control, ByVal value As Boolean)
            If value = GetRequired(control) Then Return
            If value Then
                _required(control) = control.ForeColor
                control.ForeColor = Color.Red
            Else
                control.ForeColor = _required(control)
                _required.Remove(control)
            End If
        End Sub

        Public Sub SetNeverResize(ByVal control As System.Windows.Forms.Control, ByVal value As Boolean)
            _neverResize(control) = value
        End Sub

        Public Sub SetToggle(ByVal control As System.Windows.Forms.Control, ByVal value As Boolean)
            _toggle(control) = value
        End Sub

        Public Sub SetCanBeNegative(ByVal control As System.Windows.Forms.Control, ByVal value As Boolean)
            _canBeNegative(control) = value
            Filter(control)
        End Sub

        ''' <summary>Most digits allowed before the decimal point; 0 means no limit.</summary>
        Public Sub SetIntegerLength(ByVal control As System.Windows.Forms.Control, ByVal value As Byte)
            _integerLength(control) = value
            Filter(control)
        End Sub

        Public Sub SetValueType(ByVal control As System.Windows.Forms.Control, ByVal value As AcceptedType)
            _valueType(control) = value
            Filter(control)
        End Sub

        ' Starts filtering the keys typed into a text box (once per box).
        Private Sub Filter(ByVal control As System.Windows.Forms.Control)
            Dim box As TextBox = TryCast(control, TextBox)
            If box IsNot Nothing AndAlso _filtered.Add(box) Then AddHandler box.KeyPress, AddressOf TextBox_KeyPress
        End Sub

        ' Rejects a typed character when the text it would give is not a number of the box's type.
        ' Settings are read here, so the order of the Set calls does not matter.
        Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            Dim box As TextBox = DirectCast(sender, TextBox)
            If Char.IsControl(e.KeyChar) OrElse Not _valueType.ContainsKey(box) Then Return

            Dim negative As Boolean = False
            Dim length As Byte = 0
            _canBeNegative.TryGetValue(box, negative)
            _integerLength.TryGetValue(box, length)

            Dim point As String = Regex.Escape(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            Dim digits As String = If(length > 0, "\d{0," & length & "}", "\d*")
            Dim pattern As String = "^" & If(negative, "-?", "") & digits & If(_valueType(box) = AcceptedType.Decimal, "(" & point & "\d*)?", "") & "$"

            Dim text As String = box.Text.Remove(box.SelectionStart, box.SelectionLength).Insert(box.SelectionStart, e.KeyChar)
            If Not Regex.IsMatch(text, pattern) Then e.Handled = True
        End Sub

    End Class

End Namespace
