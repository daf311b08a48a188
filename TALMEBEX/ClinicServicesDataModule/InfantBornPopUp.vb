Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace ClinicServicesDataModule

    ''' <summary>
    ''' Lists the family's infants for the user to choose those born from a pregnancy, and
    ''' hands the choice back to the panel.
    ''' </summary>
    Public Class InfantBornPopUp
        Inherits Form

        ''' <summary>
        ''' Filled by the DataService setter through dependency injection; OnInfantPopUp reads the
        ''' benefit family and writes the chosen infants through it.
        ''' </summary>
        Private _service As IClinicServicesDataModuleService
        ''' <summary>
        ''' Each item is a cParticipant shown by its FullNameFirstNameFirst; CheckOnClick lets one
        ''' click toggle the check, and the checked items become the result.
        ''' </summary>
        Private ReadOnly lstInfants As New CheckedListBox With {.Name = "lstInfants", .Dock = DockStyle.Fill, .CheckOnClick = True, _
                                                              .DisplayMember = "FullNameFirstNameFirst"}

        ''' <summary>
        ''' Raised only after the service's InfantBornList has been replaced, so any global
        ''' subscriber can read the new list while handling it.
        ''' </summary>
        <EventPublication("InfantResult", PublicationScope.Global)> _
        Public Event InfantResult As EventHandler

        Public Sub New()
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
            Dim btnCancel As New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim btnOK As New Button With {.Name = "btnOK", .Text = "OK", .DialogResult = DialogResult.OK}
            ' With right-to-left flow the first control sits at the right edge, so Cancel ends up
            ' rightmost and OK to its left.
            buttons.Controls.AddRange(New Control() {btnCancel, btnOK})
            ' The Fill list goes in first because WinForms docks controls from the end of the
            ' collection, so the bottom bar claims its 34 pixels before the list takes the rest.
            Controls.AddRange(New Control() {lstInfants, buttons})
            ' Enter confirms and Esc cancels through these two buttons' dialog results.
            AcceptButton = btnOK
            CancelButton = btnCancel
            Text = "Infant(s) Born From This Pregnancy"
            Size = New Size(320, 260)
            StartPosition = FormStartPosition.CenterParent
        End Sub

        <ServiceDependency()> _
        Public WriteOnly Property DataService() As IClinicServicesDataModuleService
            Set(ByVal value As IClinicServicesDataModuleService)
                _service = value
            End Set
        End Property

        ''' <summary>
        ''' Offers the family's infants not yet listed on the pregnancy; the chosen ones become
        ''' the data service's infant born list.
        ''' </summary>
        <EventSubscription("InfantPopUp", Thread:=ThreadOption.UserInterface)> _
        Public Sub OnInfantPopUp(ByVal sender As Object, ByVal e As EventArgs(Of Guid))
            Dim family As cBenefitFamily = _service.BenefitFamily
            ' Family member IDs already recorded as born from the pregnancy whose ID the event
            ' carries, searched across every participant; ToList evaluates the query once before
            ' the loop. If no pregnancy matches, the list is empty and every current infant is
            ' offered.
            Dim listed As IEnumerable(Of Guid) = family.Participants.SelectMany(Function(p) p.cPregnancyList) _
                .Where(Function(p) p.ID = e.Data).SelectMany(Function(p) p.cInfantBornList).Select(Function(i) i.FmemId).ToList()
            ' The same form serves each event, so the previous run's items are removed first.
            lstInfants.Items.Clear()
            For Each infant As cParticipant In family.CurrentParticipants.Where(Function(p) p.IsInfant AndAlso Not listed.Contains(p.FMem_ID))
                lstInfants.Items.Add(infant)
            Next
            ' Cancel or closing the form leaves the service's list as it was and raises nothing.
            If ShowDialog() <> DialogResult.OK Then Return
            ' The service list is replaced, not appended to; each checked infant gets a fresh
            ' record ID, and with nothing checked an empty list is still stored and announced.
            _service.InfantBornList = New ClientList(Of cInfantBorn)(lstInfants.CheckedItems.Cast(Of cParticipant)().Select( _
                Function(p) New cInfantBorn With {.ID = Guid.NewGuid(), .FmemId = p.FMem_ID, .BirthDate = p.BirthDt, .InfantFullName = p.FullNameFirstNameFirst}))
            RaiseEvent InfantResult(Me, EventArgs.Empty)
        End Sub

    End Class

End Namespace
