' A Windows Forms smart part whose presenter is injected by ObjectBuilder and which hands control
' to that presenter when the form loads. The Presenter setter links the presenter back to this
' view. The presenter must therefore be assigned before OnLoad runs.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.CompositeUI.SmartParts
Imports Microsoft.Practices.ObjectBuilder

<SmartPart()> _
Partial Public Class PregnancyView
    Implements IPregnancyView


    ''' <summary>
    ''' Stays Nothing until the Presenter setter runs, and OnLoad uses it directly.
    ''' </summary>
    Private _presenter As PregnancyViewPresenter = Nothing

    ''' <summary>
    ''' CreateNew makes the ObjectBuilder container build a new PregnancyViewPresenter for this view
    ''' and pass it to this setter.
    ''' </summary>
    <CreateNew()> _
    Public WriteOnly Property Presenter() As PregnancyViewPresenter
        Set(ByVal value As PregnancyViewPresenter)
            _presenter = value
            ' Gives the presenter its back-reference, so calls such as OnViewReady can reach this
            ' view through IPregnancyView.
            _presenter.View = Me
        End Set
    End Property


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' The presenter is told before the base OnLoad raises the Load event, so its setup runs
        ' ahead of any Load handlers.
        _presenter.OnViewReady()
        MyBase.OnLoad(e)
    End Sub

#Region " IPregnancyView Methods and Properties "

    Public Sub BindData() Implements IPregnancyView.BindData

    End Sub

    Public Sub SetFocus() Implements IPregnancyView.SetFocus

    End Sub

    Public ReadOnly Property Participants() As ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipant) Implements IPregnancyView.Participants
        Get
            Return Nothing
        End Get
    End Property

    Public Sub PopulateInfantBorn() Implements IPregnancyView.PopulateInfantBorn

    End Sub

    Public Sub BindParticipantHeaderData() Implements IPregnancyView.BindParticipantHeaderData

    End Sub

    Public Sub BindData(ByVal partid As System.Guid, ByVal pregnancy As System.Guid) Implements IPregnancyView.BindData

    End Sub

    Private Sub PrepareToClose() Implements IPregnancyView.PrepareToClose

    End Sub

    Public Sub CalculatePrePregnancyBmi() Implements IPregnancyView.CalculatePrePregnancyBmi

    End Sub

    Public Sub UpdateParticipantHeaderData() Implements IPregnancyView.UpdateParticipantHeaderData

    End Sub

    Public ReadOnly Property CurrentParticipant() As cParticipant Implements IPregnancyView.CurrentParticipant
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property CurrentPregnancy() As cPregnancy Implements IPregnancyView.CurrentPregnancy
        Get
            Return Nothing
        End Get
    End Property
#End Region
End Class
