Imports Microsoft.Practices.CompositeUI

Namespace Infrastructure.Interface

    ''' <summary>
    ''' Base of the panels' presenters: the view it drives and the WorkItem that built it.
    ''' </summary>
    Public MustInherit Class Presenter(Of TView)

        Private _view As TView
        Private _workItem As WorkItem

        Public Property View() As TView
            Get
                Return _view
            End Get
            Set(ByVal value As TView)
                _view = value
            End Set
        End Property

        <ServiceDependency()> _
        Public Property WorkItem() As WorkItem
            Get
                Return _workItem
            End Get
            Set(ByVal value As WorkItem)
                _workItem = value
            End Set
        End Property

        ''' <summary>
        ''' Runs once the view has loaded.
        ''' </summary>
        Public Overridable Sub OnViewReady()
        End Sub

    End Class

    Public Class EventArgs(Of T)
        Inherits System.EventArgs

        Private ReadOnly _data As T

        Public Sub New(ByVal data As T)
            _data = data
        End Sub

        Public ReadOnly Property Data() As T
            Get
                Return _data
            End Get
        End Property
    End Class

    Public Class EventArgs(Of T1, T2)
        Inherits System.EventArgs

        Private ReadOnly _data1 As T1
        Private ReadOnly _data2 As T2

        Public Sub New(ByVal data1 As T1, ByVal data2 As T2)
            _data1 = data1
            _data2 = data2
        End Sub

        Public ReadOnly Property Data1() As T1
            Get
                Return _data1
            End Get
        End Property

        Public ReadOnly Property Data2() As T2
            Get
                Return _data2
            End Get
        End Property
    End Class

    ''' <summary>
    ''' What the user may do in a unit (a panel) of the application.
    ''' </summary>
    Public Interface IUnitAccess
        ReadOnly Property CanAdd() As Boolean
        ReadOnly Property CanEdit() As Boolean
        ReadOnly Property CanDelete() As Boolean
    End Interface

    ''' <summary>
    ''' A unit's access as the reference data gives it. EditWindowDays, when set, is how long
    ''' after its insertion a record may still be edited or deleted.
    ''' </summary>
    <Runtime.Serialization.DataContract()> _
    Public Class UnitAccess
        Implements IUnitAccess

        <Runtime.Serialization.DataMember()> Public Property UnitName As String
        <Runtime.Serialization.DataMember()> Public Property CanAdd As Boolean Implements IUnitAccess.CanAdd
        <Runtime.Serialization.DataMember()> Public Property CanEdit As Boolean Implements IUnitAccess.CanEdit
        <Runtime.Serialization.DataMember()> Public Property CanDelete As Boolean Implements IUnitAccess.CanDelete
        <Runtime.Serialization.DataMember()> Public Property EditWindowDays As Integer?
    End Class

    ''' <summary>
    ''' A validation rule's result: Message holds the error message id, Parameters its
    ''' String.Format arguments.
    ''' </summary>
    Public Class WICValidationResult
        Inherits Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult

        Private ReadOnly _parameters As Object()

        Public Sub New(ByVal message As String, ByVal ParamArray parameters As Object())
            MyBase.New(message)
            _parameters = parameters
        End Sub

        Public ReadOnly Property Parameters() As Object()
            Get
                Return _parameters
            End Get
        End Property
    End Class

End Namespace

Namespace Infrastructure.Interface.Services

    ''' <summary>
    ''' Translates between business entities and the entities of outside services. The Pregnancy
    ''' panel's entities are the service's own, so nothing is translated.
    ''' </summary>
    Public Interface IEntityTranslatorService
    End Interface

    Public Class EntityTranslatorService
        Implements IEntityTranslatorService
    End Class

    ''' <summary>
    ''' Gives the reference data's access for a unit, Nothing when the unit has none.
    ''' </summary>
    Public Interface IUnitAccessService
        Function GetUnitAccess(ByVal unitName As String) As UnitAccess
    End Interface

End Namespace
