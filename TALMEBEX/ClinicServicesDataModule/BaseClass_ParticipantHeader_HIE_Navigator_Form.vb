Imports HealthInformationExchange
Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Infrastructure.Control
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace ClinicServicesDataModule

    ''' <summary>
    ''' Base of the clinic services panels: the participant header, where the user chooses the
    ''' participant, the record navigator and the HIE look-up.
    ''' </summary>
    Public Class BaseClass_ParticipantHeader_HIE_Navigator_Form
        Inherits Form

        ''' <summary>
        ''' The WorkItem state key, also the shell's topic, that says whether deceased and
        ''' over-aged participants are listed.
        ''' </summary>
        Public Const ShowOverAgeAndDeceasedKey As String = "ShowOverAgeAndDeceased"

        ''' <summary>
        ''' Injected through DataService. BindParticipantData reads BenefitFamily from it during
        ''' OnLoad, so injection must happen before the form loads.
        ''' </summary>
        Private _service As IClinicServicesDataModuleService
        ''' <summary>
        ''' Used only by btnHIE_Click, to send the request that InvokeHIEService returns.
        ''' </summary>
        Private _hieExchange As HIEExchangeClient
        ''' <summary>
        ''' Injected through WorkItem. Its State may hold the show-all flag under
        ''' ShowOverAgeAndDeceasedKey, which BindParticipantData reads.
        ''' </summary>
        Private _workItem As WorkItem

        ''' <summary>
        ''' Set once the panel is shown; until then the panel does not validate.
        ''' </summary>
        Protected _enableValidate As Boolean
        ''' <summary>
        ''' The base class never sets these three flags, so they stay False until a derived form
        ''' assigns them. SetSecurity then applies them.
        ''' </summary>
        Protected _canAdd As Boolean
        Protected _canEdit As Boolean
        Protected _canDelete As Boolean

        ''' <summary>
        ''' The participant list the header shows. It feeds cboParticipant, and the navigator's
        ''' records may be chained to it through a DataMember.
        ''' </summary>
        Protected WithEvents bsParticipant As BindingSource
        ''' <summary>
        ''' The record navigator. Its add, edit and move clicks are routed to the overridable
        ''' On...ItemClick methods below.
        ''' </summary>
        Protected WithEvents baseNavigatorUserControl As NavigatorUserControl
        Protected WithEvents btnHIE As Button
        Protected bngPrimary As WICBindingNavigator
        Protected pnlHeader As Panel
        Protected ttpLabels As ToolTip
        Protected cboParticipant As ComboBox
        ''' <summary>
        ''' Positioned off-screen at one pixel square, so it can take focus without being seen.
        ''' </summary>
        Protected txtFocus As TextBox
        Protected lblmodifiedDate As Label
        Protected lblModifiedUser As Label
        Protected lblHeaderText, lblCategory, lblCategoryData, lblBFDescriptionData, lblDOB, lblDOBData, lblAgeData, _
            lblGAA, lblGAAData, lblWICStatus, lblWICStatusData, lblCertEnd, lblCertEndData, lblLastFB, lblLastFBData, _
            lblEDD, lblEDDData, lblWeeksGest, lblWeeksGestData, lblFMInd, lblFosterInd, lblHighRiskInd, _
            lblSpecialNeedsInd, lblInterpreterInd, lblBreastPumpInd, lblBloodWorkInd, lblMiscarriageInd As Label

        Public Sub New()
            bsParticipant = New BindingSource()
            ttpLabels = New ToolTip()
            ' Has to exist before any HeaderLabel call, because HeaderLabel adds each label to
            ' pnlHeader.
            pnlHeader = New Panel With {.Name = "pnlHeader", .Dock = DockStyle.Top, .Height = 92, .BackColor = Color.Gainsboro}
            ' DisplayMember names a property of cParticipant. The combo lists whatever
            ' bsParticipant holds once BindParticipantData sets its DataSource.
            cboParticipant = New ComboBox With {.Name = "cboParticipant", .DropDownStyle = ComboBoxStyle.DropDownList, _
                                                .Location = New Point(8, 8), .Width = 190, .DisplayMember = "FullNameFirstNameFirst"}
            btnHIE = New Button With {.Name = "btnHIE", .Text = "HIE", .Location = New Point(700, 6), .Size = New Size(60, 23)}
            pnlHeader.Controls.AddRange(New Control() {cboParticipant, btnHIE})
            lblHeaderText = HeaderLabel("lblHeaderText", "", 560, 10)
            ' The bold font is derived from the form's own Font, so it keeps the same family and
            ' size.
            lblHeaderText.Font = New Font(Font, FontStyle.Bold)
            lblCategory = HeaderLabel("lblCategory", "Category:", 210, 10)
            lblCategoryData = HeaderLabel("lblCategoryData", "", 275, 10)
            lblBFDescriptionData = HeaderLabel("lblBFDescriptionData", "", 400, 10)
            lblDOB = HeaderLabel("lblDOB", "DOB:", 8, 38)
            lblDOBData = HeaderLabel("lblDOBData", "", 50, 38)
            lblAgeData = HeaderLabel("lblAgeData", "", 130, 38)
            lblGAA = HeaderLabel("lblGAA", "GAA:", 210, 38)
            lblGAAData = HeaderLabel("lblGAAData", "", 250, 38)
            lblWICStatus = HeaderLabel("lblWICStatus", "WIC Status:", 330, 38)
            lblWICStatusData = HeaderLabel("lblWICStatusData", "", 405, 38)
            lblCertEnd = HeaderLabel("lblCertEnd", "Cert End:", 500, 38)
            lblCertEndData = HeaderLabel("lblCertEndData", "", 560, 38)
            lblLastFB = HeaderLabel("lblLastFB", "Last FB:", 650, 38)
            lblLastFBData = HeaderLabel("lblLastFBData", "", 705, 38)
            lblEDD = HeaderLabel("lblEDD", "EDD:", 8, 64)
            lblEDDData = HeaderLabel("lblEDDData", "", 50, 64)
            lblWeeksGest = HeaderLabel("lblWeeksGest", "Weeks Gest:", 130, 64)
            lblWeeksGestData = HeaderLabel("lblWeeksGestData", "", 210, 64)
            ' Weeks of gestation is the only header value bound to bsParticipant.
            ' ParticipantHeaderCurrentChanged fills the other data labels by hand.
            lblWeeksGestData.DataBindings.Add(New WicBinding("Text", bsParticipant, "WeeksGestation", True))
            lblFMInd = HeaderLabel("lblFMInd", "FM", 330, 64)
            lblFosterInd = HeaderLabel("lblFosterInd", "FC", 360, 64)
            lblHighRiskInd = HeaderLabel("lblHighRiskInd", "HR", 390, 64)
            lblSpecialNeedsInd = HeaderLabel("lblSpecialNeedsInd", "SN", 420, 64)
            lblInterpreterInd = HeaderLabel("lblInterpreterInd", "INT", 450, 64)
            lblBreastPumpInd = HeaderLabel("lblBreastPumpInd", "BP", 485, 64)
            lblBloodWorkInd = HeaderLabel("lblBloodWorkInd", "BW", 515, 64)
            lblMiscarriageInd = HeaderLabel("lblMiscarriageInd", "MC", 545, 64)

            ' Placed at y 97, just below the 92-pixel header docked at the top.
            baseNavigatorUserControl = New NavigatorUserControl With {.Name = "baseNavigatorUserControl", .Location = New Point(12, 97)}
            ' Created hidden and never shown by this class.
            bngPrimary = New WICBindingNavigator With {.Name = "bngPrimary", .Visible = False}
            txtFocus = New TextBox With {.Name = "txtFocus", .Location = New Point(-100, -100), .Size = New Size(1, 1)}
            lblmodifiedDate = New Label With {.Name = "lblmodifiedDate", .AutoSize = True, .Location = New Point(12, 470)}
            lblModifiedUser = New Label With {.Name = "lblModifiedUser", .AutoSize = True, .Location = New Point(200, 470)}
            ' pnlHeader is the only docked control. The navigator and the modified labels use
            ' fixed positions beneath it.
            Controls.AddRange(New Control() {pnlHeader, baseNavigatorUserControl, bngPrimary, txtFocus, lblmodifiedDate, lblModifiedUser})
        End Sub

        Private Function HeaderLabel(ByVal name As String, ByVal text As String, ByVal x As Integer, ByVal y As Integer) As Label
            ' AutoSize lets each label grow to fit its text, so x and y only fix its top-left
            ' corner.
            Dim label As New Label With {.Name = name, .Text = text, .AutoSize = True, .Location = New Point(x, y)}
            pnlHeader.Controls.Add(label)
            Return label
        End Function

#Region "Services"

        <ServiceDependency()> _
        Public WriteOnly Property DataService() As IClinicServicesDataModuleService
            Set(ByVal value As IClinicServicesDataModuleService)
                _service = value
            End Set
        End Property

        <ServiceDependency()> _
        Public WriteOnly Property HIEExchange() As HIEExchangeClient
            Set(ByVal value As HIEExchangeClient)
                _hieExchange = value
            End Set
        End Property

        <ServiceDependency()> _
        Public WriteOnly Property WorkItem() As WorkItem
            Set(ByVal value As WorkItem)
                _workItem = value
            End Set
        End Property

#End Region

        Public Property HeaderText() As String
            Get
                ' Reads and writes lblHeaderText, the bold label at the right of the header.
                Return lblHeaderText.Text
            End Get
            Set(ByVal value As String)
                lblHeaderText.Text = value
            End Set
        End Property

        Public ReadOnly Property CurrentParticipant() As cParticipant
            Get
                ' Mono's BindingSource reports a new list before it has a position.
                If bsParticipant.Position < 0 Then Return Nothing
                Return TryCast(bsParticipant.Current, cParticipant)
            End Get
        End Property

        ''' <summary>
        ''' The list is bound before base.OnLoad raises Load, so Load handlers in derived forms
        ''' already see the participants and the current one.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            BindParticipantData()
            MyBase.OnLoad(e)
        End Sub

        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            ' Validation is enabled before base.OnShown raises Shown, so Shown handlers already
            ' run with _enableValidate True.
            _enableValidate = True
            MyBase.OnShown(e)
        End Sub

        ''' <summary>
        ''' Lists the family's participants in the header, with the deceased and over-aged when
        ''' the shell says so, keeping the chosen participant where it is still listed.
        ''' </summary>
        Protected Sub BindParticipantData()
            ' The current participant is captured before the DataSource is replaced, because
            ' replacing it moves the position.
            Dim chosen As cParticipant = CurrentParticipant
            Dim showAll As Object = Nothing
            Dim participants As ClientList(Of cParticipant) = _service.BenefitFamily.CurrentParticipants
            ' If the shell has never toggled the box, TryGetValue fails and only
            ' CurrentParticipants are listed. When the flag is present, its stored value is a
            ' Boolean.
            If _workItem.State.TryGetValue(ShowOverAgeAndDeceasedKey, showAll) AndAlso CBool(showAll) Then
                ' The wider list is copied into a new ClientList, so bsParticipant does not bind
                ' to the collection the family returns.
                participants = New ClientList(Of cParticipant)(_service.BenefitFamily.CurrentParticipantsIncludingDeceasedAndOveraged)
            End If
            ' Mono reads the new list at the old position before it moves it into the list.
            If bsParticipant.Count > 0 Then bsParticipant.Position = 0
            bsParticipant.DataSource = participants
            cboParticipant.DataSource = bsParticipant
            ' When the earlier choice is still in the list, it is selected again. Otherwise the
            ' position is left wherever the new DataSource puts it.
            If participants.Contains(chosen) Then bsParticipant.Position = participants.IndexOf(chosen)
        End Sub

        Private Sub bsParticipant_CurrentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles bsParticipant.CurrentChanged
            ' Mono raises this before the records follow the chosen participant, and keeps their
            ' old position: they are joined again here, so that every handler sees her own
            ' records, from the first.
            Dim records As BindingSource = baseNavigatorUserControl.BindingSource
            ' Only a records source whose DataSource is bsParticipant itself is re-joined. The
            ' DataMember is saved first because clearing the DataSource can reset it, and the
            ' member is restored before the source so the child list resolves on the new current
            ' participant.
            If records IsNot Nothing AndAlso records.DataSource Is bsParticipant Then
                Dim member As String = records.DataMember
                records.DataSource = Nothing
                records.DataMember = member
                records.DataSource = bsParticipant
            End If
            ' Runs after the re-join, so an override of ParticipantHeaderCurrentChanged finds the
            ' navigator already on the new participant's records.
            ParticipantHeaderCurrentChanged()
        End Sub

        ''' <summary>
        ''' Shows the chosen participant in the header.
        ''' </summary>
        Protected Overridable Sub ParticipantHeaderCurrentChanged()
            ' Every data label is cleared first. A participant lacking a value, or no participant
            ' at all, then shows blanks instead of the previous participant's values.
            Dim participant As cParticipant = CurrentParticipant
            For Each label As Label In New Label() {lblCategoryData, lblBFDescriptionData, lblDOBData, lblAgeData, lblGAAData, _
                                                    lblWICStatusData, lblCertEndData, lblLastFBData, lblEDDData}
                label.Text = String.Empty
            Next
            If participant IsNot Nothing Then
                lblCategoryData.Text = participant.CategoryDc
                lblBFDescriptionData.Text = participant.BreastfeedingDescription
                lblDOBData.Text = participant.BirthDt.ToString("MM/dd/yyyy")
                lblAgeData.Text = AgeText(participant.BirthDt)
                ' GAA is shown only for infants and children who have an expected birth date, and
                ' it is measured from that date instead of the real birth date.
                If (participant.IsInfant OrElse participant.IsChild) AndAlso participant.ExpectedBirthDtDate.HasValue Then
                    lblGAAData.Text = AgeText(participant.ExpectedBirthDtDate.Value)
                End If
                If participant.CurrentParticipantStatus IsNot Nothing Then lblWICStatusData.Text = participant.CurrentParticipantStatus.WICStatusDc
                If participant.LatestCertification IsNot Nothing AndAlso participant.LatestCertification.CertificationEndDt.HasValue Then
                    lblCertEndData.Text = participant.LatestCertification.CertificationEndDt.Value.ToString("MM/dd/yyyy")
                End If
                If participant.LastFoodBenefitDt.HasValue Then lblLastFBData.Text = participant.LastFoodBenefitDt.Value.ToString("MM/dd/yyyy")
                If participant.CurrentPregnancy IsNot Nothing AndAlso participant.CurrentPregnancy.ExpectedDeliveryDt.HasValue Then
                    lblEDDData.Text = participant.CurrentPregnancy.ExpectedDeliveryDt.Value.ToString("MM/dd/yyyy")
                End If
            End If
            ' With no current participant, every indicator label is hidden.
            lblFMInd.Visible = participant IsNot Nothing AndAlso participant.FarmersMarketIn
            lblFosterInd.Visible = participant IsNot Nothing AndAlso participant.FosterIn
            lblHighRiskInd.Visible = participant IsNot Nothing AndAlso participant.HighRiskIn
            lblSpecialNeedsInd.Visible = participant IsNot Nothing AndAlso participant.SpecialNeedsIn
            lblInterpreterInd.Visible = participant IsNot Nothing AndAlso participant.InterpreterIn
            lblBreastPumpInd.Visible = participant IsNot Nothing AndAlso participant.BreastPumpIn
            lblBloodWorkInd.Visible = participant IsNot Nothing AndAlso participant.BloodWorkIn
            lblMiscarriageInd.Visible = participant IsNot Nothing AndAlso participant.MiscarriageIn
        End Sub

        ''' <summary>
        ''' Age from the date: months under two years, else years.
        ''' </summary>
        Private Shared Function AgeText(ByVal fromDate As Date) As String
            ' DateDiff counts month boundaries crossed, which can be one more than the full months
            ' elapsed. For a birth on the 20th, checked on the 10th of the same month two years
            ' later, DateDiff gives 24. Adding 24 months lands past today, so months drops to 23
            ' and the text is 23 mos.
            Dim months As Integer = CInt(DateDiff(DateInterval.Month, fromDate, Today))
            If fromDate.AddMonths(months) > Today Then months -= 1
            ' Under 24 months the age is shown in months. A date after today gives a negative
            ' count, which also lands here.
            If months < 24 Then Return months & " mos"
            ' Integer division drops the remainder: 30 months shows as 2 yrs.
            Return months \ 12 & " yrs"
        End Function

#Region "Navigator and security"

        ''' <summary>
        ''' Applies the access in _canAdd, _canEdit and _canDelete to the navigator.
        ''' </summary>
        Protected Overridable Sub SetSecurity()
            ' Edit and delete need at least one record in the navigator's source. Add does not, so
            ' it depends only on _canAdd.
            Dim hasRecord As Boolean = baseNavigatorUserControl.BindingSource IsNot Nothing AndAlso baseNavigatorUserControl.BindingSource.Count > 0
            baseNavigatorUserControl.NavigatorAddIsEnabled = _canAdd
            baseNavigatorUserControl.NavigatorEditIsEnabled = _canEdit AndAlso hasRecord
            baseNavigatorUserControl.NavigatorDeleteIsEnabled = _canDelete AndAlso hasRecord
        End Sub

        ''' <summary>
        ''' Empty in the base class. OnAddNewItemClick calls it with False after a record is added.
        ''' </summary>
        Protected Overridable Sub MakeReadOnly(ByVal value As Boolean)
        End Sub

        ''' <summary>
        ''' Adds a record through the navigator's BindingSource; an added record becomes the
        ''' current one (Mono's AddNew leaves the position) and opens for editing.
        ''' </summary>
        Protected Overridable Sub OnAddNewItemClick()
            Dim records As BindingSource = baseNavigatorUserControl.BindingSource
            ' The count is taken first so the code can tell whether AddNew really grew the list.
            ' AllowNew is forced on because AddNew throws InvalidOperationException when it is
            ' off.
            Dim count As Integer = records.Count
            records.AllowNew = True
            records.AddNew()
            If records.Count > count Then
                ' This assumes the new record is appended at the end: it moves to the last index,
                ' for example 3 when the list grows from 3 to 4.
                records.Position = records.Count - 1
                MakeReadOnly(False)
            End If
        End Sub

        ''' <summary>
        ''' Empty in the base class, so the edit button does nothing unless a derived form overrides
        ''' this.
        ''' </summary>
        Protected Overridable Sub OnEditItemClick()
        End Sub

        Protected Overridable Sub OnMoveNextItemClick()
            ' MoveNext and MovePrevious stay put at the ends of the list rather than wrapping
            ' around.
            baseNavigatorUserControl.BindingSource.MoveNext()
        End Sub

        Protected Overridable Sub OnMovePreviousItemClick()
            baseNavigatorUserControl.BindingSource.MovePrevious()
        End Sub

        Private Sub Navigator_AddNewItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles baseNavigatorUserControl.AddNewItemClick
            OnAddNewItemClick()
        End Sub

        Private Sub Navigator_EditItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles baseNavigatorUserControl.EditItemClick
            OnEditItemClick()
        End Sub

        Private Sub Navigator_MoveNextItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles baseNavigatorUserControl.MoveNextItemClick
            OnMoveNextItemClick()
        End Sub

        Private Sub Navigator_MovePreviousItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles baseNavigatorUserControl.MovePreviousItemClick
            OnMovePreviousItemClick()
        End Sub

#End Region

#Region "HIE"

        ''' <summary>
        ''' The HIE server to ask and the request to send it; Nothing asks nothing.
        ''' </summary>
        Protected Overridable Function InvokeHIEService() As Tuple(Of Byte, String)
            ' The base returns Nothing, so the HIE button does nothing until a derived form
            ' supplies a server and a request.
            Return Nothing
        End Function

        ''' <summary>
        ''' Both InvokeHIEDisplayPopup overloads do nothing in the base class. Which one
        ''' btnHIE_Click reaches depends on the type that _hieExchange.Query returns.
        ''' </summary>
        Protected Overridable Sub InvokeHIEDisplayPopup(ByVal data As Tuple(Of DataTable, DataTable, DataTable))
        End Sub

        Protected Overridable Sub InvokeHIEDisplayPopup(ByVal data As DataTable)
        End Sub

        Private Sub btnHIE_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHIE.Click
            Dim request As Tuple(Of Byte, String) = InvokeHIEService()
            ' Item1 is the server number and Item2 is the request text passed to Query, for
            ' example the Participant XML that GetParticipantHIEData builds.
            If request IsNot Nothing Then InvokeHIEDisplayPopup(_hieExchange.Query(request.Item1, request.Item2))
        End Sub

#End Region

    End Class

End Namespace
