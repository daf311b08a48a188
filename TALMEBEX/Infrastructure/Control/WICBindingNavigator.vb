Namespace Infrastructure.Control

    ''' <summary>
    ''' A BindingNavigator that follows the BindingSource of a NavigatorUserControl.
    ''' </summary>
    Public Class WICBindingNavigator
        Inherits BindingNavigator

        Private _childNavigator As NavigatorUserControl

        Public Sub New()
            MyBase.New(True)
        End Sub

        ''' <summary>The navigator whose BindingSource this one uses.</summary>
        Public Property MychildNavigator As NavigatorUserControl
            Get
                Return _childNavigator
            End Get
            Set(ByVal value As NavigatorUserControl)
                _childNavigator = value
                If value IsNot Nothing Then Me.BindingSource = value.BindingSource
            End Set
        End Property

    End Class

End Namespace
