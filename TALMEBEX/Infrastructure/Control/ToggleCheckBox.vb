Namespace Infrastructure.Control

    ''' <summary>
    ''' A check box that can be made read-only: a click then leaves Checked as it is.
    ''' </summary>
    Public Class ToggleCheckBox
        Inherits CheckBox

        Public Property ActiveControl As Boolean
        Public Property AllowNull As Boolean
        Public Property ChildControl As System.Windows.Forms.Control
        Public Property ControlName As String
        Public Property IsReadOnly As Boolean
        Public Property [ReadOnly] As Boolean
        ' Stored only.
        Public Property Reverse As Boolean

        ' A read-only box still raises Click, but AutoCheck is off for it so Checked stays.
        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            If Not [ReadOnly] OrElse Not AutoCheck Then
                MyBase.OnClick(e)
                Return
            End If
            AutoCheck = False
            Try
                MyBase.OnClick(e)
            Finally
                AutoCheck = True
            End Try
        End Sub

    End Class

End Namespace
