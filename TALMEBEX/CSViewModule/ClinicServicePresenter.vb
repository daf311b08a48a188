Imports System.Xml.Linq
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.ClinicServicesDataModule
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.CSViewModule.Enumerations
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services

Namespace CSViewModule.Enumerations

    ''' <summary>
    ''' Why the family's alerts must be brought up to date.
    ''' </summary>
    Public Enum FamilyAlertUpdateData
        PregnancyModified
    End Enum

End Namespace

Namespace CSViewModule

    ''' <summary>
    ''' Base of the clinic services panels' presenters: answers the shell's Save, Refresh family
    ''' and leave-the-panel requests and gives the panels their messages, access and HIE data.
    ''' </summary>
    Public MustInherit Class ClinicServicePresenter(Of TView)
        Inherits Presenter(Of TView)

        ''' <summary>
        ''' Id of the reference data's delete confirmation.
        ''' </summary>
        Private Const DeleteConfirmationMessageId As Integer = 10001

        <EventPublication("DisplayErrorMessages", PublicationScope.Global)> _
        Public Event ErrorMessagesDisplaying As EventHandler(Of EventArgs(Of ClientList(Of cErrorMessage)))

        Protected MustOverride Function Save() As Boolean
        Protected MustOverride Sub OnRefreshFamily()

        <EventSubscription("Save", Thread:=ThreadOption.UserInterface)> _
        Public Sub OnSaveRequested(ByVal sender As Object, ByVal e As EventArgs)
            Save()
        End Sub

        <EventSubscription("RefreshFamily", Thread:=ThreadOption.UserInterface)> _
        Public Sub OnRefreshFamilyRequested(ByVal sender As Object, ByVal e As EventArgs)
            OnRefreshFamily()
        End Sub

        ''' <summary>
        ''' The user leaves the panel: pending changes of the family may be saved first.
        ''' </summary>
        Public Overridable Sub OnChangingCSUIArea(ByVal sender As Object, ByVal e As EventArgs(Of String, Boolean))
            If DataService.BenefitFamily.IsChanged AndAlso _
                MessageBox.Show("Save the changes made to this family?", "Save", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Save()
            End If
            PrepareToClose()
        End Sub

        Protected Overridable Sub PrepareToClose()
            DisplayErrorMessages(New ClientList(Of cErrorMessage))
        End Sub

        Private ReadOnly Property DataService() As IClinicServicesDataModuleService
            Get
                Return WorkItem.Services.Get(Of IClinicServicesDataModuleService)(True)
            End Get
        End Property

        ''' <summary>
        ''' Shows the messages in the shell's message pane; an empty list clears it.
        ''' </summary>
        Protected Sub DisplayErrorMessages(ByVal messages As ClientList(Of cErrorMessage))
            RaiseEvent ErrorMessagesDisplaying(Me, New EventArgs(Of ClientList(Of cErrorMessage))(messages))
        End Sub

        Protected Sub UpdateFamilyAlerts(ByVal reason As FamilyAlertUpdateData)
            If Not DataService.BenefitFamily.AlertUpdates.Contains(reason) Then DataService.BenefitFamily.AlertUpdates.Add(reason)
        End Sub

        Public Function GetAccess(ByVal unit As String) As IUnitAccess
            Return WorkItem.Services.Get(Of IUnitAccessService)(True).GetUnitAccess(unit)
        End Function

        ''' <summary>
        ''' The unit's access for a record inserted at the given time: edit and delete are
        ''' refused once the unit's edit window has passed.
        ''' </summary>
        Public Function GetAccess(ByVal unit As String, ByVal insertDate As DateTimeOffset) As IUnitAccess
            Dim access As UnitAccess = DirectCast(GetAccess(unit), UnitAccess)
            If access Is Nothing OrElse access.EditWindowDays Is Nothing OrElse _
                insertDate >= DateTimeOffset.Now.AddDays(-access.EditWindowDays.Value) Then
                Return access
            End If
            Return New UnitAccess With {.UnitName = access.UnitName, .CanAdd = access.CanAdd}
        End Function

        Public Function ConfirmDeletion(ByVal itemName As String) As Boolean
            Dim message As cErrorMessage = WorkItem.Services.Get(Of IErrorMessageService)(True).GetErrorMessage(DeleteConfirmationMessageId)
            Return MessageBox.Show(String.Format(message.PublicErrorDc, itemName), "Confirmation", _
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
        End Function

        Public Function GetMonthLastDay(ByVal day As Date) As Date
            Return New Date(day.Year, day.Month, Date.DaysInMonth(day.Year, day.Month))
        End Function

        ''' <summary>
        ''' The participant the panel's header shows, as the HIE exchange's request.
        ''' </summary>
        Public Function GetParticipantHIEData() As String
            Dim participant As cParticipant = DirectCast(CObj(View), BaseClass_ParticipantHeader_HIE_Navigator_Form).CurrentParticipant
            Return <Participant ID=<%= participant.ID %> FirstName=<%= participant.FirstName %>
                       LastName=<%= participant.LastName %> BirthDate=<%= participant.BirthDt.ToString("yyyy-MM-dd") %>/>.ToString()
        End Function

        Public Sub DisplayHIEData(ByVal server As Byte, ByVal data As DataTable)
            Using popup As New Form With {.Text = "HIE Records (server " & server & ")", .Size = New Size(720, 260), .StartPosition = FormStartPosition.CenterParent}
                popup.Controls.Add(New DataGridView With {.Name = "grdHIE", .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .DataSource = data})
                popup.ShowDialog()
            End Using
        End Sub

    End Class

End Namespace
