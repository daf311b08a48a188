' Shows and edits a participant's pregnancy records, with the infants born from each pregnancy
' listed beneath. bsParticipant feeds bsPregnancy, and bsPregnancy feeds bsInfantBorn. The
' presenter is injected through Presenter, which points its View back at this form. OnLoad then
' calls OnViewReady and locks the panel. From then on, binding-source events recompute several
' things: the unit-specific weight bindings, BMI, weeks of gestation, security flags and
' validation. The _validate flag is raised only by Edit, Add or a confirmed add, and navigation
' clears it. While it is down, validation, date recomputation and risk edits all stay dormant. The
' date handlers rely on the presenter to keep expected delivery and last menstrual period
' consistent.
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Control
Imports System.ComponentModel
Imports Microsoft.Practices.ObjectBuilder
Imports Microsoft.Practices.CompositeUI.SmartParts
Imports TALMEBEX.ClinicServicesDataModule


' Declare smartpart attribute to indicate smartpart is being used
<SmartPart()> _
Partial Public Class Pregnancy
    Inherits BaseClass_ParticipantHeader_HIE_Navigator_Form
    Implements IPregnancyView

    ' The presenter of this view interface
    Dim _presenter As PregnancyViewPresenter = Nothing

    Private metricchanged As Boolean = False
    Private englishchanged As Boolean = False
    Private _userEnteredValue As Integer
    Private _userEnteredUnits As String
    ''' <summary>
    ''' False while BindData rewires the binding sources and True once the chain is complete.
    ''' </summary>
    Private _bBindData As Boolean = False
    ''' <summary>
    ''' True after a move to the next or previous record, so the next bsPregnancy_CurrentChanged
    ''' also rebinds the weight boxes and disables the infant buttons. BindWeightBoxes sets it back
    ''' to False.
    ''' </summary>
    Private _bCheckChanged As Boolean = True
    Private _readOnly As Boolean = True 'added for defect 2903 to set the extender to the correct state in makeReadonly
    ''' <summary>
    ''' Both flags are set by OnAddingPregnancy. addresult becomes True when the user declines to
    ''' add a record within 12 months of the last one. OnListChangedPregnancy then drops the row the
    ''' binding source appended anyway.
    ''' </summary>
    Private addbtnclicked As Boolean = False
    Private addresult As Boolean = False
    Private checked As Boolean = False
    ''' <summary>
    ''' The record SetSecurity judges permissions against: its insert date picks the access rules,
    ''' and it must be the participant's latest pregnancy to be editable. Nothing means no specific
    ''' record.
    ''' </summary>
    Private _currentItem As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy
    ''' <summary>
    ''' Gates presenter validation, BMI recalculation, date recomputation and multifetal risk edits.
    ''' It is True only while adding or editing, and every navigation path resets it to False.
    ''' </summary>
    Private _validate As Boolean = False
    ''' <summary>
    ''' Last expected delivery date seen by dtmExpecDelDate_Validated, used to detect a real change.
    ''' Date.MinValue means it has not yet been seeded from the saved value.
    ''' </summary>
    Dim oldvalue As Date = Date.MinValue
    'defect 5198. The last menstrual period is 280 days before the expected delivery date.
    Private Const MINUS_NORMAL_DAYS_GEST As Integer = -280


    ' Call create new attribute to create an instance of the presenter
    <CreateNew()> _
    Public WriteOnly Property Presenter() As PregnancyViewPresenter
        Set(ByVal value As PregnancyViewPresenter)
            ' OnLoad calls OnViewReady and most handlers dereference _presenter, so the View
            ' back-link has to be in place before the form loads.
            _presenter = value
            _presenter.View = Me
        End Set
    End Property

    ''' <summary>
    ''' Links the primary binder to the shared navigator control, and clears TopLevel so the form
    ''' can be hosted as a child control rather than its own window.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' Attach the Navigator to the Binder
        bngPrimary.MychildNavigator = baseNavigatorUserControl
        ' Set the top level property.
        Me.TopLevel = False
    End Sub

    ' Override OnLoad and call OnViewReady method
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

        MyBase.OnLoad(e)
        ' Runs after the base load so the presenter works against a form whose base binding
        ' sources are already set up.
        _presenter.OnViewReady()

        ' Opens locked. Fields only become editable through Edit, or a confirmed Add that
        ' validates.
        MakeReadOnly(True)

        ' If this changes the radio state, rdEnglish_CheckedChanged runs and binds the weight
        ' boxes to the pound properties.
        rdEnglish.Checked = True
        'hide the delete button and bring the bound weight text boxes to the front
        Me.baseNavigatorUserControl.NavigatorDeleteIsUsed = False
        ' The bound weight boxes and the unbound placeholder boxes sit on top of each other.
        ' BindWeightBoxes switches their visibility depending on whether a record exists. Starting
        ' with the bound pair in front keeps the editable boxes reachable.
        Me.txtPrePregnancyWeight.BringToFront()
        Me.txtWeightGained.BringToFront()

        Me.txtprepregweight.SendToBack()
        Me.txtwtgained.SendToBack()

    End Sub


    Public Overloads ReadOnly Property CurrentParticipant() As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipant Implements IPregnancyView.CurrentParticipant
        Get
            Return MyBase.CurrentParticipant
        End Get
    End Property

    Public ReadOnly Property CurrentPregnancy() As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy Implements IPregnancyView.CurrentPregnancy
        Get
            Dim _pregnancy As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy = Nothing
            ' Returns Nothing when the participant has no pregnancy records, or while Mono's
            ' BindingSource reports a new list before it has a position.
            If (Not Me.bsPregnancy Is Nothing AndAlso Me.bsPregnancy.Position >= 0 AndAlso Not Me.bsPregnancy.Current Is Nothing) Then
                _pregnancy = DirectCast(Me.bsPregnancy.Current, TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy)
            End If

            Return _pregnancy
        End Get
    End Property

    Public Overloads Sub BindData() Implements IPregnancyView.BindData
        ' Cleared first so that the radio toggle and source rewiring below cannot trigger
        ' presenter validation. ValidateItem does nothing while _validate is False.
        _validate = False
        Me.baseNavigatorUserControl.ResetCurrent()
        _bBindData = False
        ' Both sources are emptied to detach them from the previous participant's lists before
        ' the parent chain is wired again (Mono takes no DataMember on a Type source).
        ' bsParticipant, then bsPregnancy, then bsInfantBorn.
        Me.bsInfantBorn.DataSource = Nothing
        Me.bsPregnancy.DataSource = Nothing

        ' Attach the binding sources together. bsParticipant initialized in basee class, but bsPregnacy need defined in this class

        Me.bsPregnancy.DataMember = "cPregnancyList"                            'Criteria: Public property in parent bindingsource.
        ' DataMember is assigned while DataSource is Nothing, so the list property is resolved
        ' once against bsParticipant. Hanging bsInfantBorn off bsPregnancy makes the infant list
        ' follow whichever pregnancy is current.
        Me.bsPregnancy.DataSource = Me.bsParticipant                         'Criteria: This form's BindingSource property
        Me.bsInfantBorn.DataMember = "cInfantBornList"
        Me.bsInfantBorn.DataSource = Me.bsPregnancy
        ' The navigator lists pregnancies by their ShortDate text and identifies them by ID. The
        ' infant list box does the same with InfantFullName and ID.
        Me.baseNavigatorUserControl.DisplayMember = ("ShortDate")
        Me.baseNavigatorUserControl.ValueMember = ("ID")
        Me.lstPopup.DisplayMember = "InfantFullName"
        Me.lstPopup.ValueMember = "ID"
        ' Turning English off and back on raises CheckedChanged even when it was already checked.
        ' This forces BindWeightBoxes to rebind to the newly current record in pounds.
        Me.rdEnglish.Checked = False
        Me.rdEnglish.Checked = True
        Me.baseNavigatorUserControl.EnableNavigation = True
        _bBindData = True
    End Sub

    ''' <summary>
    ''' Rebinds everything, then selects a participant and one of their pregnancies by ID using
    ''' linear scans. If an ID is not found, that source keeps its current position. _pregnancy then
    ''' stays the freshly constructed empty record, and the weight boxes bind to it.
    ''' </summary>
    Public Overloads Sub BindData(ByVal partid As System.Guid, ByVal pregnancyid As System.Guid) Implements IPregnancyView.BindData
        Me.BindData()
        Dim _pregnancy As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy
        For i As Integer = 0 To Me.bsParticipant.Count - 1
            If (DirectCast(bsParticipant(i), TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipant)).ID = partid Then
                ' Moving the participant first switches bsPregnancy to that participant's list, so
                ' the second loop searches the right pregnancies.
                Me.bsParticipant.Position = i
                Exit For
            End If
        Next
        For i As Integer = 0 To Me.bsPregnancy.Count - 1
            If (DirectCast(bsPregnancy(i), TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy)).ID = pregnancyid Then
                Me.bsPregnancy.Position = i
                _pregnancy = Me.bsPregnancy.Current
                Exit For
            End If
        Next
        BindWeightBoxes(_pregnancy)

    End Sub

    ''' <summary>
    ''' Fires both when English is checked and when it is unchecked. Each time, the weight boxes are
    ''' rebound to the current record in the unit now selected. Validation runs only when the base
    ''' form allows it and the record is new or modified.
    ''' </summary>
    Private Sub rdEnglish_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdEnglish.CheckedChanged

        BindWeightBoxes(CurrentPregnancy)

        If _enableValidate AndAlso Not Me.CurrentPregnancy Is Nothing AndAlso (CurrentPregnancy.isNew Or CurrentPregnancy.isChanged) Then
            ValidateItem()

        End If

    End Sub

    ''' <summary>
    ''' Rebinds the two weight boxes to the pound or kilogram properties of pregnancyRecord, after
    ''' first saving any typed text into the old binding. With no record, it shows the unbound
    ''' placeholders instead. Each bound box is expected to already carry one binding, since
    ''' DataBindings(0) is read before the clear.
    ''' </summary>
    Private Sub BindWeightBoxes(ByVal pregnancyRecord As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy)
        'this is to fix the weight gained problem in pregnancy panel, defect 5185
        If Not pregnancyRecord Is Nothing Then
            ' BMI and header labels are refreshed before rebinding, so they reflect the record as
            ' it stands.
            CalculatePrePregnancyBmi()
            UpdateParticipantHeaderData()

            txtprepregweight.Visible = False
            txtwtgained.Visible = False

            txtWeightGained.Visible = True
            txtPrePregnancyWeight.Visible = True

            ' The boxes are still bound to the unit that was active before the radio change. So
            ' the comparison uses the opposite unit's properties. Example: the user types 150 in
            ' pounds and switches to metric. rdEnglish is now unchecked, and "150" differs from
            ' WeightGained's text. WriteValue then stores 150 into WeightGained before the box is
            ' rebound to WeightGainedKg.
            If Not rdEnglish.Checked Then

                If Not txtWeightGained.Text.Equals(pregnancyRecord.WeightGained.ToString) Then
                    txtWeightGained.DataBindings(0).WriteValue()
                End If
                If Not txtPrePregnancyWeight.Text.Equals(pregnancyRecord.PrePregnancy.ToString) Then
                    txtPrePregnancyWeight.DataBindings(0).WriteValue()
                End If

            Else

                If Not txtWeightGained.Text.Equals(pregnancyRecord.WeightGainedKg.ToString) Then
                    txtWeightGained.DataBindings(0).WriteValue()
                End If
                If Not txtPrePregnancyWeight.Text.Equals(pregnancyRecord.PrePregnancyKg.ToString) Then
                    txtPrePregnancyWeight.DataBindings(0).WriteValue()
                End If
            End If

            ' Old bindings must be removed before adding new ones, or the Text property would end
            ' up bound twice.
            txtWeightGained.DataBindings.Clear()
            txtPrePregnancyWeight.DataBindings.Clear()

            Dim weightGainedBinding As Binding
            Dim prePregnancyBinding As Binding

            ' Only rdMetric selects kilograms. When neither radio button is checked, pounds are
            ' used.
            If rdMetric.Checked Then

                weightGainedBinding = New WicBinding("Text", pregnancyRecord, "WeightGainedKg", True)
                prePregnancyBinding = New WicBinding("Text", pregnancyRecord, "PrePregnancyKg", True)
                lblWeighttype.Text = "kg"
                lblWeightgainedthispreg.Text = "kg"

            Else

                weightGainedBinding = New WicBinding("Text", pregnancyRecord, "WeightGained", True)
                prePregnancyBinding = New WicBinding("Text", pregnancyRecord, "PrePregnancy", True)
                lblWeighttype.Text = "lbs"
                lblWeightgainedthispreg.Text = "lbs"

            End If
            'binding with respect to conversion

            txtWeightGained.DataBindings.Add(weightGainedBinding)
            txtPrePregnancyWeight.DataBindings.Add(prePregnancyBinding)

            ' The next bsPregnancy_CurrentChanged on this record will only validate, without
            ' rebinding again.
            _bCheckChanged = False
        Else
            ' With no record, the unbound placeholder boxes are shown so the panel layout stays
            ' filled.
            txtwtgained.Visible = True
            txtprepregweight.Visible = True

            txtWeightGained.Visible = False
            txtPrePregnancyWeight.Visible = False
        End If
    End Sub

    Protected Overrides Sub OnAddNewItemClick()
        MyBase.OnAddNewItemClick()

        ' The infant Add button is offered only when the participant is breastfeeding or not
        ' breastfeeding. Remove is enabled, and focus moves to txtFocus.
        Me.btnAdd.Enabled = Me.CurrentParticipant.IsBreastfeeding OrElse Me.CurrentParticipant.IsNotBreastfeeding
        Me.btnRemove.Enabled = True
        SetFocus()

    End Sub

    Protected Overrides Sub OnEditItemClick()
        MyBase.OnEditItemClick()
        ' Unlocks the fields and turns validation on. The Edit button is disabled while editing.
        ' The weight boxes are rebound to the record being edited.
        MakeReadOnly(False)

        _validate = True

        Me.btnAdd.Enabled = Me.CurrentParticipant.IsBreastfeeding OrElse Me.CurrentParticipant.IsNotBreastfeeding
        Me.btnRemove.Enabled = Me.lstPopup.Items.Count > 0
        Me.baseNavigatorUserControl.NavigatorEditIsEnabled = False

        BindWeightBoxes(CurrentPregnancy)

        ' Navigation away is allowed only if the record passes validation, so an invalid edit
        ' keeps the user on the record.
        Me.baseNavigatorUserControl.EnableNavigation = ValidateData()

    End Sub

    Private Sub bsParticipant_CurrentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles bsParticipant.CurrentChanged
        ' Mono reads the infants at the records' old position while the new participant's
        ' records come in, so they are detached until the move is done.
        Me.bsInfantBorn.DataSource = Nothing
        ' A participant change always ends editing. bsInfantBorn is reattached in
        ' bsParticipant_PositionChanged.
        MakeReadOnly(True)

        If Not Me.bsPregnancy.Current Is Nothing Then
            ' Uses the two-argument Validate overload. Its result is not used here.
            _presenter.Validate(DirectCast(Me.bsParticipant.Current, TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipant), _
                                DirectCast(Me.bsPregnancy.Item(Me.bsPregnancy.Position), TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy))
        End If

    End Sub

    Private Sub OnListChangedPregnancy(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles bsPregnancy.ListChanged
        ' This is the declined-add case. AddingNew left NewObject unset, so the binding source
        ' created and appended a default item itself. That item is the last row, and RemoveAt
        ' takes it back out.
        If addbtnclicked = True AndAlso addresult = True Then

            Me.baseNavigatorUserControl.ResetCurrent()
            Me.bsPregnancy.List.RemoveAt(Me.bsPregnancy.Count - 1)
            ' After the removal, the panel is unlocked only if the record now current passes
            ' validation. The Edit button is restored and the infant buttons are disabled.
            If ValidateData() Then
                MakeReadOnly(False)
            Else
                MakeReadOnly(True)
            End If

            Me.baseNavigatorUserControl.NavigatorEditIsEnabled = True
            Me.btnAdd.Enabled = False
            Me.btnRemove.Enabled = False
            addresult = False

        End If

        ' Any property edit on a record, while validation is allowed, revalidates and recomputes
        ' weeks of gestation. It also clears the add flags, so an edit after a declined add is not
        ' mistaken for another decline.
        If _enableValidate AndAlso e.ListChangedType = ListChangedType.ItemChanged Then

            'Bug #1767 refresh gistation and validate data
            addbtnclicked = False
            addresult = False
            ValidateItem()
            _presenter.CalculateWeeksGestation(CurrentPregnancy)
            RefreshUIGestationValues()
        End If
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        ' The current record is captured before SetSecurity so the initial permissions reflect the
        ' selected pregnancy. The base OnShown then runs with those flags set.
        _currentItem = Me.CurrentPregnancy
        SetSecurity()
        MyBase.OnShown(e)
    End Sub


    ''' ***********************************************************************
    ''' <summary>
    ''' Calculate the BMI using the current pregnancy.
    ''' </summary>
    ''' <remarks>
    ''' This method calculates and updates the BMI of the PrePregnancyBMI
    ''' field.
    ''' </remarks>
    ''' ***********************************************************************
    Public Sub CalculatePrePregnancyBmi() Implements IPregnancyView.CalculatePrePregnancyBmi

        ' BMI is shown only when both a record and a participant exist and the participant is
        ' pregnant, breastfeeding or not breastfeeding. The participant computes the value from
        ' the pregnancy. When it has one, the value is also written back to the record's
        ' PrePregnancyBMI. Every other path blanks the label.
        If (Not Me.CurrentPregnancy Is Nothing) AndAlso (Not Me.CurrentParticipant Is Nothing) Then
            If (Me.CurrentParticipant.IsPregnant OrElse Me.CurrentParticipant.IsBreastfeeding OrElse Me.CurrentParticipant.IsNotBreastfeeding) Then
                Dim dBmi As Decimal? = Me.CurrentParticipant.PregnancyBMIAfterpregnancy(Me.CurrentPregnancy)
                If dBmi.HasValue Then
                    ' Update participant object.
                    Me.CurrentPregnancy.PrePregnancyBMI = dBmi.Value

                    ' Format the participant object.
                    Me.lblPrePregnancyBMIData.Text = dBmi.Value
                Else
                    Me.lblPrePregnancyBMIData.Text = String.Empty
                End If
            Else
                Me.lblPrePregnancyBMIData.Text = String.Empty
            End If
        Else
            Me.lblPrePregnancyBMIData.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Infant or child participants get a disabled navigator. Add is allowed only for a pending
    ''' participant in one of the three maternal categories, and AllowNew mirrors it. Edit
    ''' additionally needs at least one pregnancy record.
    ''' </summary>
    Private Sub EnableDisableControls()
        'Disable navigator if the current person is an active child
        If (Not Me.CurrentParticipant Is Nothing) Then
            If (Me.CurrentParticipant.IsInfant Or Me.CurrentParticipant.IsChild) Then

                Me.baseNavigatorUserControl.Enabled = False
            Else
                Me.baseNavigatorUserControl.Enabled = True
            End If
            If (Not Me.CurrentParticipant.IsPendingStatus) Then             'Disallow Add for a closed participant
                Me.baseNavigatorUserControl.NavigatorAddIsEnabled = False
            Else
                Me.baseNavigatorUserControl.NavigatorAddIsEnabled = (Me.CurrentParticipant.IsPregnant OrElse Me.CurrentParticipant.IsBreastfeeding OrElse Me.CurrentParticipant.IsNotBreastfeeding)
            End If
            If (Not Me.baseNavigatorUserControl.NavigatorAddIsEnabled) Then
                Me.bsPregnancy.AllowNew = False
            Else
                Me.bsPregnancy.AllowNew = True
            End If
            Me.baseNavigatorUserControl.NavigatorEditIsEnabled = Me.bsPregnancy.Count > 0 AndAlso (Me.CurrentParticipant.IsPregnant OrElse Me.CurrentParticipant.IsBreastfeeding OrElse Me.CurrentParticipant.IsNotBreastfeeding)
        End If

    End Sub

    Protected Overrides Sub ParticipantHeaderCurrentChanged()
        MyBase.ParticipantHeaderCurrentChanged()
        ' The first entry of the pregnancy list becomes the security item. An empty list or a
        ' missing participant falls back to record-independent access.
        If Not Me.CurrentParticipant Is Nothing AndAlso Me.CurrentParticipant.cPregnancyList.Count > 0 Then
            Me._currentItem = Me.CurrentParticipant.cPregnancyList(0)
        Else
            Me._currentItem = Nothing
        End If
        SetSecurity()
    End Sub

    Protected Overrides Sub SetSecurity()
        ' Mono's BindingSource raises this while InitializeComponent sets it up, before the presenter is given.
        If _presenter Is Nothing Then Exit Sub
        Dim isIntakeStatus As Boolean = False
        Dim _currentPs As cParticipantStatus = Nothing
        If Not Me.CurrentParticipant Is Nothing Then
            _currentPs = Me.CurrentParticipant.CurrentParticipantStatus
        End If
        Dim unitAccess As IUnitAccess
        If Not Me._currentItem Is Nothing Then

            If Not Me.CurrentParticipant Is Nothing Then
                ' Any record other than the participant's latest pregnancy counts as non-editable.
                ' Only the newest record can be changed.
                isIntakeStatus = Not (Me._currentItem Is Me.CurrentParticipant.LatestPregnancyRecord)
            End If
            ' With a record, access is judged against the record's insert time converted to local
            ' time. Without one, access is requested for the unit alone.
            unitAccess = _presenter.GetAccess("AS Pregnancy", Me._currentItem.InsertDt.ToLocalTime)
        Else
            unitAccess = Me._presenter.GetAccess("AS Pregnancy")
        End If
        If Not unitAccess Is Nothing Then
            ' Add needs unit rights plus a pending participant in one of the three maternal
            ' categories.
            Me._canAdd = unitAccess.CanAdd AndAlso Not Me.CurrentParticipant Is Nothing AndAlso Me.CurrentParticipant.IsPendingStatus AndAlso (Me.CurrentParticipant.IsPregnant OrElse _
                Me.CurrentParticipant.IsBreastfeeding OrElse Me.CurrentParticipant.IsNotBreastfeeding)
            ' Edit needs all of the following: unit rights, the latest record, a current
            ' participant status whose WICStatusCd is not "T", and one of the three maternal
            ' categories. Delete comes straight from the unit rights.
            Me._canEdit = unitAccess.CanEdit AndAlso Not isIntakeStatus AndAlso (Not _currentPs Is Nothing) AndAlso Not _currentPs.WICStatusCd.IsEqual("T") AndAlso Not Me.CurrentParticipant Is Nothing _
            AndAlso (Me.CurrentParticipant.IsPregnant OrElse Me.CurrentParticipant.IsBreastfeeding OrElse Me.CurrentParticipant.IsNotBreastfeeding)
            Me._canDelete = unitAccess.CanDelete
        Else
            ' Without an access object, all three permissions are denied.
            Me._canAdd = False
            Me._canEdit = False
            Me._canDelete = False

        End If
        ' Construct security to test existing _currentitem data(if there is a current item defined).
        MyBase.SetSecurity()
    End Sub

    Private Sub OnAddingPregnancy(ByVal sender As Object, ByVal e As System.ComponentModel.AddingNewEventArgs) Handles bsPregnancy.AddingNew

        ' A new record is about to become current, so the bound weight boxes are brought in front
        ' of the placeholders.
        Me.txtprepregweight.SendToBack()
        Me.txtwtgained.SendToBack()
        Me.txtPrePregnancyWeight.BringToFront()
        Me.txtWeightGained.BringToFront()

        addbtnclicked = True
        Dim currentpart As cParticipant = DirectCast(Me.bsParticipant.Current, cParticipant)
        Dim monthsfromlastrecord As Integer = 0
        Dim currentdate As Date = Date.Today
        Dim latestPregnancy As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy = currentpart.LatestPregnancyRecord

        ' If you open a new pregnancy record the system looks at the previous record and counts the months since the previous record. 
        'If it has been 12 months or more you simply add without prompting the user. 

        If Not latestPregnancy Is Nothing Then
            ' DateDiff by month counts month boundaries crossed and ignores the day. From the last
            ' day of one month to the first day of the next counts as 1. Eleven boundaries
            ' triggers the prompt below. Twelve or more adds silently.
            monthsfromlastrecord = DateDiff(DateInterval.Month, latestPregnancy.EffectiveDt.Date, currentdate)
        End If
        ' An empty list never prompts. A non-empty list without a latest record keeps the month
        ' count at 0, and so always prompts.
        If Me.bsPregnancy.List.Count > 0 Then
            'if length time between 2 records is not 12 months then prompt user.
            If monthsfromlastrecord < 12 Then

                ' On confirmation, a presenter-created record for this participant becomes the new
                ' item and validation turns on. On refusal, NewObject stays Nothing and addresult
                ' is set. OnListChangedPregnancy then removes whatever row the binding source
                ' appends.
                If _presenter.GetConfirmation() Then
                    _validate = True
                    e.NewObject = _presenter.CreatePregnancy(currentpart.ID)
                    Me.btnAdd.Enabled = Me.CurrentParticipant.IsBreastfeeding OrElse Me.CurrentParticipant.IsNotBreastfeeding
                    BindWeightBoxes(e.NewObject)
                Else
                    addresult = True

                End If

            Else
                _validate = True
                e.NewObject = _presenter.CreatePregnancy(currentpart.ID)
                BindWeightBoxes(e.NewObject)

            End If
        Else
            'else add without prompting.
            _validate = True
            e.NewObject = _presenter.CreatePregnancy(currentpart.ID)
            BindWeightBoxes(e.NewObject)

        End If

        'Assigned as navigation through the pregnancy record was not picking up the infant added through the list
        'box when add was chosen (defect 2697).
        If Not e.NewObject Is Nothing Then
            ' Remove is enabled only if the new record already carries infants.
            Me.btnRemove.Enabled = e.NewObject.cInfantBornList.Count > 0
        End If
    End Sub

    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        ' Selected infants are first recorded in the pregnancy's deleted list, then removed from
        ' the bound list. Remove is disabled once no infants remain, and ResetBindings refreshes
        ' the list box.
        If Me._presenter.ConfirmDeletion("Infant") Then

            For Each _infantDeleted In Me.lstPopup.SelectedItems
                CurrentPregnancy.cInfantBornDeletedList.Add(_infantDeleted)
            Next
            For Each _infant As cInfantBorn In Me.lstPopup.SelectedItems
                Me.bsInfantBorn.List.Remove(_infant)
            Next
            If Me.bsInfantBorn.List.Count = 0 Then
                Me.btnRemove.Enabled = False
            End If
            Me.bsInfantBorn.ResetBindings(False)
        End If
    End Sub

    Public Sub SetFocus() Implements IPregnancyView.SetFocus
        ' Gives focus to txtFocus. The Add and CurrentChanged paths use this to move focus off the
        ' navigator for a new record.
        Me.txtFocus.Focus()
    End Sub

    ''' <summary>
    ''' Sets editability and required markers together. Expected babies can be edited only while
    ''' multifetal gestation is checked and enabled. Actual baby count stays locked whenever
    ''' termination is checked. Example: unlocking a breastfeeding participant marks live infants,
    ''' actual delivery date and weight gained as required, but not expected delivery, last
    ''' menstrual period or pre-pregnancy weight.
    ''' </summary>
    Protected Overrides Sub MakeReadOnly(ByVal value As Boolean)
        'Set the panel's controls to read only or editable

        _readOnly = value
        Me.dtmExpecDelDate.ReadOnly = value
        Me.txtPrePregnancyWeight.ReadOnly = value
        Me.txtWeightGained.ReadOnly = value
        Me.dtLastMenstualPeriod.ReadOnly = value

        'Defect 4045.
        Me.ChkMultifetalGestation.Enabled = Not value
        If Me.ChkMultifetalGestation.Enabled = True AndAlso ChkMultifetalGestation.Checked = True Then
            Me.txtExpectedBabiesNr.ReadOnly = value
        Else
            Me.txtExpectedBabiesNr.ReadOnly = True
        End If

        'Defect 4054.
        If Me.chkPregnancyTermination.Checked Then
            Me.txtActualBabyNr.ReadOnly = True
        Else
            Me.txtActualBabyNr.ReadOnly = value
        End If

        'Defect 4094
        Me.DtActualDelDate.ReadOnly = value
        Me.chkPregnancyTermination.Enabled = Not value

        Me.btnAdd.Enabled = Not value
        Me.btnRemove.Enabled = Not value

        'Fix for Defect #2903 set the required state
        'When the currentparticipant is breastfeeding or not breastfeeding
        'the ActualBabyNr (#of Live Infants From this Pregnancy) is required.
        If Not Me.CurrentParticipant Is Nothing AndAlso (Me.CurrentParticipant.IsBreastfeeding OrElse Me.CurrentParticipant.IsNotBreastfeeding) Then
            Me.extBase.SetRequired(Me.lblActualBabyNr, Not value)
        Else
            Me.extBase.SetRequired(Me.lblActualBabyNr, False)
        End If
        If Not Me.CurrentParticipant Is Nothing AndAlso Me.CurrentParticipant.IsPregnant Then

            Me.extBase.SetRequired(Me.lblExpDelDate, Not value)
            Me.extBase.SetRequired(Me.lblLastMenstrualPeriod, Not value)
            Me.extBase.SetRequired(Me.lblPrePregnancy, Not value)
        Else
            Me.extBase.SetRequired(Me.lblExpDelDate, False)
            Me.extBase.SetRequired(Me.lblLastMenstrualPeriod, False)
            Me.extBase.SetRequired(Me.lblPrePregnancy, False)
        End If
        If Not Me.CurrentParticipant Is Nothing AndAlso Not Me.CurrentParticipant.IsPregnant Then
            Me.extBase.SetRequired(Me.lblActualDelDate, Not value)
            Me.extBase.SetRequired(Me.lblWeightgainedthispregnancy, Not value)
        Else
            Me.extBase.SetRequired(Me.lblActualDelDate, False)
            Me.extBase.SetRequired(Me.lblWeightgainedthispregnancy, False)
        End If
        ' Placeholder boxes are never editable or tabbable, whatever value is passed.
        Me.txtwtgained.ReadOnly = True
        Me.txtprepregweight.ReadOnly = True

        Me.txtwtgained.TabStop = False
        Me.txtprepregweight.TabStop = False
        ' The expected-babies marker is always cleared here. ChkMultifetalGestation_CheckedChanged
        ' sets it again while the box is checked during an edit.
        Me.extBase.SetRequired(Me.lblExpectedBabies, False)

    End Sub

    Private Sub bsParticipant_PositionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles bsParticipant.PositionChanged
        ' Mono's BindingSource raises this while InitializeComponent sets it up, before the presenter is given.
        If _presenter Is Nothing Then Exit Sub
        ' Reattaches the infant source that bsParticipant_CurrentChanged detached, now that the
        ' new participant's pregnancies are in place. Weight bindings and gestation are then
        ' refreshed, and validation is turned off for the new participant.
        If Me.bsInfantBorn.DataSource Is Nothing Then
            Me.bsInfantBorn.DataMember = "cInfantBornList"
            Me.bsInfantBorn.DataSource = Me.bsPregnancy
        End If
        BindWeightBoxes(CurrentPregnancy)
        _presenter.CalculateWeeksGestation(CurrentPregnancy)
        RefreshUIGestationValues()
        _validate = False
    End Sub

    Private Sub RefreshUIGestationValues()
        ' Re-reads both gestation labels from the record after the presenter recalculates them.
        ' lblWeeksGestationData is expected to have a binding, while lblWeeksGestData is checked
        ' first.
        Me.lblWeeksGestationData.DataBindings(0).ReadValue()
        If lblWeeksGestData.DataBindings.Count > 0 Then
            Me.lblWeeksGestData.DataBindings(0).ReadValue()
        End If

    End Sub

    ''' <summary>
    ''' Shows the modifier and date of the most recently modified pregnancy. The comparison is
    ''' strict, so on a tie the earlier record wins. An empty list leaves both labels blank.
    ''' </summary>
    Private Sub PopulateModDateAndUser()
        Dim count As Integer = 0
        Dim _moduser As String = String.Empty
        Dim _moddate As Date = Date.MinValue
        Dim _moddateString As String = String.Empty

        Do While count <= Me.bsPregnancy.Count - 1
            Dim _pregnancy As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy = DirectCast(Me.bsPregnancy.Item(count), TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy)
            If _pregnancy.ModifyDt > _moddate Then
                _moddate = _pregnancy.ModifyDt
                _moduser = _pregnancy.ModifiedUserName
                _moddateString = _pregnancy.ModifiedDate
            End If
            count += 1
        Loop
        Me.lblmodifiedDate.Text = _moddateString
        Me.lblModifiedUser.Text = _moduser

    End Sub

    Public ReadOnly Property Participants() As ClientList(Of cParticipant) Implements IPregnancyView.Participants
        Get
            ' DirectCast throws if bsParticipant is bound to anything other than a ClientList of
            ' participants.
            Return DirectCast(Me.bsParticipant.DataSource, ClientList(Of cParticipant))
        End Get
    End Property

    Protected Overrides Sub OnMoveNextItemClick()
        MyBase.OnMoveNextItemClick()
        ' Moving between records ends validation and makes the next CurrentChanged rebind the
        ' weight boxes.
        _validate = False
        _bCheckChanged = True
    End Sub

    Protected Overrides Sub OnMovePreviousItemClick()
        MyBase.OnMovePreviousItemClick()
        _validate = False
        _bCheckChanged = True
    End Sub

    Private Sub bsPregnancy_CurrentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles bsPregnancy.CurrentChanged
        ' Mono's BindingSource raises this while InitializeComponent sets it up, before the presenter is given.
        If _presenter Is Nothing Then Exit Sub

        ' Only when validation is allowed and a record exists. After a move, the record is
        ' validated and rebound and the infant buttons are disabled. Otherwise it is only
        ' validated. A new record receives focus, and the EDD label is written in month/day/year
        ' form or blanked.
        If _enableValidate AndAlso Not Me.CurrentPregnancy Is Nothing Then
            If _bCheckChanged Then

                ValidateItem()
                BindWeightBoxes(CurrentPregnancy)
                Me.btnAdd.Enabled = False
                Me.btnRemove.Enabled = False
            Else
                ValidateItem()
            End If

            If CurrentPregnancy.isNew Then Me.txtFocus.Focus()

            'If the expected delivery date exist then populate the label
            If CurrentPregnancy.ExpectedDeliveryDt.HasValue Then

                Me.lblEDDData.Text = CurrentPregnancy.ExpectedDeliveryDt.Value.ToString("MM/dd/yyyy")
            Else

                'Set the label to blank if the field is empty
                Me.lblEDDData.Text = String.Empty

            End If
        Else

            ' With no record, or validation not allowed, leftover presenter messages are cleared.
            _presenter.ClearMessages()

        End If

    End Sub

    ''' <summary>
    ''' Merges the infants the presenter returned into the current pregnancy. bsPregnancy.Current
    ''' must exist, because the loop below writes to it directly.
    ''' </summary>
    Public Sub PopulateInfantBorn() Implements IPregnancyView.PopulateInfantBorn
        Dim _infantBorn As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInfantBorn

        'add implementation.. then use the business layer to add or remove new infants
        If (Not _presenter.InfantBornList Is Nothing) Then
            'Key: grab the current pregnancy entity - it will be updated directly below
            Dim _currentPreg As cPregnancy = DirectCast(Me.bsPregnancy.Current, cPregnancy)

            For Each _infantBorn In _presenter.InfantBornList
                Me.bsInfantBorn.List.Add(_infantBorn)
            Next

            ' Only the first infant is processed, because every path through the loop ends in Exit
            ' For. Its birth date becomes the actual delivery date.
            For Each _infant As cInfantBorn In _presenter.InfantBornList

                ' Update pregnancy entity with new data
                _currentPreg.ActualDeliveryDt = _infant.BirthDate
                _currentPreg.ActualDeliveryDtDate = _infant.BirthDate
                Me.DtActualDelDate.DataBindings(0).ReadValue()

                ' Find the match based on the infant's family member id
                ' Retrieve the correct participant back from the deserialized committed participant information
                Dim query = From part In _presenter.Data.CurrentParticipants
                            Where part.FMem_ID = _infant.FmemId
                            Select part
                ' Looks up the infant's participant by family member id. With no match, the
                ' expected-date update and the gestation refresh are skipped.
                Dim _thepart As cParticipant = query.FirstOrDefault()

                If ((_thepart) Is Nothing) Then
                    'nothing has been entered yet, or somehow the infant has not yet been created
                    Exit For
                End If

                ' The pregnancy's expected delivery date is replaced only when the infant's
                ' participant has an expected birth date that differs from it. The last menstrual
                ' period is then rederived from it: for example, an expected delivery day D gives
                ' a period start of D minus 280 days, exactly 40 weeks earlier.
                If _thepart.ExpectedBirthDt.HasValue AndAlso Not _currentPreg.ExpectedDeliveryDt.NullableDTOConvertAndEquals(_thepart.ExpectedBirthDt) Then
                    'replace the prior value - if a change was created
                    _currentPreg.ExpectedDeliveryDt = _thepart.ExpectedBirthDt
                    _currentPreg.ExpectedDeliveryDtDate = _thepart.ExpectedBirthDtDate
                    _currentPreg.LastMenstrualPeriod = _currentPreg.ExpectedDeliveryDt.Value.Date.AddDays(MINUS_NORMAL_DAYS_GEST) ' change expected delivery date to last menstrual period by subtraction ( expected delivery time+ 40 weeks = 280 days) 
                    _currentPreg.LastMenstrualPeriodDate = _currentPreg.LastMenstrualPeriod.Value.Date
                    Me.dtmExpecDelDate.DataBindings(0).ReadValue()
                    dtLastMenstualPeriod.DataBindings(0).ReadValue()

                End If

                _presenter.CalculateWeeksGestation(CurrentPregnancy)
                RefreshUIGestationValues()

                Exit For
            Next

            ' For every infant now listed in the pregnancy record, update the cparticipant record for that child with the mom's id of him/herself.
            For Each _theBaby In _presenter.Data.CurrentParticipants
                For Each _infantbornListed In _presenter.InfantBornList
                    If _infantbornListed.InfantFullName.Equals(_theBaby.FullNameFirstNameFirst) Then
                        'set the momid
                        _theBaby.MomPart_ID = Me.CurrentParticipant.ID
                    End If
                Next
            Next

            Me.bsInfantBorn.ResetBindings(False)
        End If
    End Sub

    Public Sub BindParticipantHeaderData() Implements IPregnancyView.BindParticipantHeaderData
        MyBase.BindParticipantData()
    End Sub

    ''' <summary>
    ''' List-change events are silenced before the references are dropped. Because the Handles
    ''' clauses use these WithEvents fields, assigning Nothing also detaches the handlers from the
    ''' old sources.
    ''' </summary>
    Private Sub PrepareToClose() Implements IPregnancyView.PrepareToClose
        If Not Me.bsInfantBorn Is Nothing Then
            Me.bsInfantBorn.RaiseListChangedEvents = False
            Me.bsInfantBorn = Nothing
        End If

        If Not Me.bsPregnancy Is Nothing Then
            Me.bsPregnancy.RaiseListChangedEvents = False
            Me.bsPregnancy = Nothing
        End If
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' Needs a current pregnancy, because its ID is passed to the presenter's popup. Remove is
        ' enabled and the record revalidated only if the list box holds infants afterwards.
        Dim _preg As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy = DirectCast(Me.bsPregnancy.Current, TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy)
        'Key: code on call to the presenter will remove any validation messages

        'IBugzAddressed 1701, this fix will lead the way to create the infant and relationships
        _presenter.RaiseEventPopUp(_preg.ID)

        'Key: if an item has been added, activate the remove infant button

        If Me.lstPopup.Items.Count > 0 Then
            Me.btnRemove.Enabled = True
            ValidateItem()
        End If
    End Sub

    Private Sub ValidateItem()

        ' The navigation state follows the validation result. The metric flag tells the presenter
        ' which weight properties the user is entering. BMI is recalculated whenever _validate is
        ' on, even without a record; CalculatePrePregnancyBmi then just blanks the label.
        If Not Me.CurrentPregnancy Is Nothing AndAlso _validate Then
            Me.baseNavigatorUserControl.EnableNavigation = _presenter.Validate(DirectCast(Me.bsParticipant.Current, TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipant), _
                                                         CurrentPregnancy, _
                                                         Me.rdMetric.Checked)

            UpdateParticipantHeaderData()

        End If

        'Calculate bmi if validate is true.
        If _validate Then
            CalculatePrePregnancyBmi()
        End If

    End Sub

    Public Sub UpdateParticipantHeaderData() Implements IPregnancyView.UpdateParticipantHeaderData
        ' Refreshes the gestation label and the month/day/year EDD label. With no record, both
        ' labels keep their previous text.
        If Not Me.CurrentPregnancy Is Nothing Then
            Me.lblWeeksGestData.DataBindings(0).ReadValue()

            If CurrentPregnancy.ExpectedDeliveryDt.HasValue Then
                Me.lblEDDData.Text = CurrentPregnancy.ExpectedDeliveryDt.Value.ToString("MM/dd/yyyy")
            Else
                Me.lblEDDData.Text = String.Empty
            End If
        End If
    End Sub
    Private Function ValidateData() As Boolean
        ' Defaults to True, so callers enable navigation when there is no record or validation is
        ' off.
        Dim _enable As Boolean = True

        If Not Me.bsPregnancy.Current Is Nothing AndAlso _validate Then

            _enable = _presenter.Validate(DirectCast(Me.bsParticipant.Current, TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipant), _
                                 CurrentPregnancy, Me.rdMetric.Checked)

        End If

        Return _enable

    End Function

    Private Sub bsPregnancy_PositionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles bsPregnancy.PositionChanged
        ' Every pregnancy move makes the new record the security item and recomputes permissions,
        ' BMI and header labels. Gestation and weight bindings are refreshed only when a record
        ' exists.
        If Not CurrentPregnancy Is Nothing Then
            Me._currentItem = CurrentPregnancy
            SetSecurity()
            CalculatePrePregnancyBmi()
            _presenter.CalculateWeeksGestation(CurrentPregnancy)

            RefreshUIGestationValues()

            UpdateParticipantHeaderData()
            BindWeightBoxes(CurrentPregnancy)
        Else
            Me._currentItem = Nothing
            SetSecurity()
            CalculatePrePregnancyBmi()
            UpdateParticipantHeaderData()
        End If

    End Sub

    Private Sub dtmExpecDelDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtmExpecDelDate.Validated
        'Key:  should set the last menstrual period in the database in such a way that the days gestation calculation takes effect
        ' The ExpectedDeliveryDt is only being used by the last menstrual date computation in the presenter - it is NOT SAVED

        'ComputeLastMentDate will first check the LMP data and LMP as saved data - cannot be null
        If (Not Me.CurrentPregnancy Is Nothing) AndAlso _validate Then

            ' Date.MinValue stands for a missing date in both locals, so the comparisons below can
            ' treat the two dates uniformly.
            Dim expdeliv As Date
            If CurrentPregnancy.ExpectedDeliveryDt Is Nothing Then
                expdeliv = Date.MinValue
            Else
                expdeliv = CurrentPregnancy.ExpectedDeliveryDt.GetDateTime.Value
            End If

            Dim lastmensperiod As Date
            If CurrentPregnancy.LastMenstrualPeriod Is Nothing Then
                lastmensperiod = Date.MinValue
            Else
                lastmensperiod = CurrentPregnancy.LastMenstrualPeriod.GetDateTime.Value
            End If

            '(5200) Confirmation message when the Expected Delivery Date in the first pregnancy record 
            'is changed; the system recalculates the dates after confirmation only
            If CurrentPregnancy.ExpectedDeliveryDtAsSaved IsNot Nothing And oldvalue.Equals(Date.MinValue) Then
                oldvalue = CurrentPregnancy.ExpectedDeliveryDtAsSaved.GetDateTime.Value

            End If

            ' With both dates present and the expected delivery date changed, the user confirms
            ' before the presenter recomputes the period start. Example: the saved date is X, the
            ' user enters Y, and a period start exists. The user is prompted. Declining leaves the
            ' period start untouched, but oldvalue still becomes Y, so the same edit does not
            ' prompt again.
            If (Not expdeliv.Equals(Date.MinValue)) AndAlso (Not lastmensperiod.Equals(Date.MinValue)) AndAlso _
                Not oldvalue.Date.Equals(expdeliv.Date) Then


                If Not _presenter.GetConfirmationOnDateChange Then

                Else
                    _presenter.ComputeLastMentDate(CurrentPregnancy, expdeliv, lastmensperiod)

                End If
                oldvalue = (CurrentPregnancy.ExpectedDeliveryDt.Value).Date
            Else
                ' With either date missing, or no change, the presenter fills in the values
                ' without asking. oldvalue follows the expected delivery date when one exists.
                _presenter.ChangeDateValues(CurrentPregnancy, expdeliv, lastmensperiod)
                If CurrentPregnancy.ExpectedDeliveryDt Is Nothing Then
                Else
                    oldvalue = CurrentPregnancy.ExpectedDeliveryDt.Value.Date
                End If

            End If

            ' Both date controls re-read the record because the presenter may have changed either
            ' date. Then the record is validated and gestation recomputed.
            Me.dtmExpecDelDate.DataBindings(0).ReadValue()
            Me.dtLastMenstualPeriod.DataBindings(0).ReadValue()

            ValidateItem()

            _presenter.CalculateWeeksGestation(CurrentPregnancy)
            RefreshUIGestationValues()
        End If

    End Sub

    Private Sub dtLastMenstualPeriod_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtLastMenstualPeriod.Validated
        ' Unlike the expected-date handler, a period change never asks for confirmation. The
        ' presenter reconciles both dates directly. It runs only while some control is active.
        If (Not Me.CurrentPregnancy Is Nothing) AndAlso Not Me.ActiveControl Is Nothing AndAlso _validate Then
            Dim expdeliv As Date
            If CurrentPregnancy.ExpectedDeliveryDt Is Nothing Then
                expdeliv = Date.MinValue
            Else
                expdeliv = CurrentPregnancy.ExpectedDeliveryDt.GetDateTime.Value
            End If

            Dim lastmensperiod As Date
            If CurrentPregnancy.LastMenstrualPeriod Is Nothing Then
                lastmensperiod = Date.MinValue
            Else
                lastmensperiod = CurrentPregnancy.LastMenstrualPeriod.GetDateTime.Value
            End If

            _presenter.ChangeDateValues(CurrentPregnancy, expdeliv, lastmensperiod)
            Me.dtmExpecDelDate.DataBindings(0).ReadValue()
            Me.dtLastMenstualPeriod.DataBindings(0).ReadValue()

            ValidateItem()

            _presenter.CalculateWeeksGestation(CurrentPregnancy)
            RefreshUIGestationValues()
        End If
    End Sub
    Private Sub ChkMultifetalGestation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkMultifetalGestation.CheckedChanged
        ' a checked condition in pregnant or in pregant bf perio means  high risk for pregnancy details panel (id 335) should be marked
        '  while checked =false condition will dis-mark 335 risk in pregnancy detail panel.
        'The 335 risk administered from the intake panel.
        Dim _breastfeedingInterview As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPPBF)
        Dim _pregnantInterview As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPregnant)

        ' marganize the validate flag to void setting for down level pregnancy panels 
        If _validate = True AndAlso Not Me.CurrentParticipant Is Nothing AndAlso Not Me.CurrentPregnancy Is Nothing Then

            ' Defines the span of this pregnancy. It starts at its period start, or its effective
            ' date when none is recorded. It ends at the next pregnancy's period start or
            ' effective date. With no next pregnancy, _LMPEnd stays Date.MinValue.
            Dim _LMPBegin As Date = Date.MinValue

            Dim _LMPEnd As Date = Date.MinValue
            'calling risk procedure of htnpd  the parameters are the order separated with coma.
            Dim _riskPPBFId As System.Guid = _presenter.GetRiskId("335")

            If Not Me.CurrentPregnancy.LastMenstrualPeriod Is Nothing AndAlso Not Me.CurrentPregnancy.LastMenstrualPeriod.Value.Equals(System.DateTime.MinValue) Then
                _LMPBegin = Me.CurrentPregnancy.LastMenstrualPeriod.Value.Date

            Else
                _LMPBegin = Me.CurrentPregnancy.EffectiveDt.Date
            End If

            Dim _nextPregnancy As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy = Me.CurrentParticipant.GetFirstPregancyUsingLMP(_LMPBegin, False)
            If Not _nextPregnancy Is Nothing Then
                If Not _nextPregnancy.LastMenstrualPeriod Is Nothing AndAlso Not _nextPregnancy.LastMenstrualPeriod.Value.Equals(System.DateTime.MinValue) Then
                    _LMPEnd = _nextPregnancy.LastMenstrualPeriod.Value.DateTime
                Else
                    _LMPEnd = _nextPregnancy.EffectiveDt.Date
                End If

            End If

            ' Both interview lists are fetched for the same span. Only the list matching the
            ' participant's category is used below.
            _breastfeedingInterview = CurrentParticipant.GetBFNonBFInterviewUsingDate(_LMPBegin, _LMPEnd)
            _pregnantInterview = CurrentParticipant.GetPregnancyInterviewUsingDate(_LMPBegin, _LMPEnd)

            If ChkMultifetalGestation.Checked = True Then
                ' Checking the box clears any inadequate or excessive weight-gain flags on
                ' anthropometric records collected in the span.
                Dim _listedPriorAnthros As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAnthro)

                ' clear the inadequate and excessive weight gain values of the prior anthros
                _listedPriorAnthros = CurrentParticipant.GetAnthroUsingCollectedDate(_LMPBegin, _LMPEnd)
                For Each _listedPriorAnthro As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAnthro In _listedPriorAnthros
                    'only clear the values that are set
                    If _listedPriorAnthro.InadequateWeightGainIn.HasValue Then
                        _listedPriorAnthro.InadequateWeightGainIn = Nothing
                    End If
                    If _listedPriorAnthro.ExcessiveWeightGainIn.HasValue Then
                        _listedPriorAnthro.ExcessiveWeightGainIn = Nothing
                    End If
                Next

                ' Adds the risk to each interview in the span that lacks it, using a PRC_ID lookup
                ' so a risk is never added twice. Postpartum interviews are also marked as having
                ' complications.
                If CurrentParticipant.IsBreastfeeding OrElse CurrentParticipant.IsNotBreastfeeding Then
                    For Each _interviewPPBF As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPPBF In _breastfeedingInterview
                        Dim search As System.Collections.Hashtable = New System.Collections.Hashtable()
                        search.Add("PRC_ID", _riskPPBFId)
                        If _interviewPPBF.cPPBFInterviewRiskList.FindFirstInTheList(search) Is Nothing Then
                            _interviewPPBF.ComplicationsIn = True
                            'no match found - add(or re-add) the risk
                            Dim _cRiskPPBFInterview As cPPBFInterviewRisk = New cPPBFInterviewRisk(True, _interviewPPBF.ID, _riskPPBFId)
                            _interviewPPBF.cPPBFInterviewRiskList.Add(_cRiskPPBFInterview)
                        End If
                    Next
                ElseIf CurrentParticipant.IsPregnant Then
                    For Each _interviewPregnant As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPregnant In _pregnantInterview
                        Dim search As System.Collections.Hashtable = New System.Collections.Hashtable()
                        search.Add("PRC_ID", _riskPPBFId)
                        If _interviewPregnant.cPregnantInterviewRiskList.FindFirstInTheList(search) Is Nothing Then
                            Dim _cPregnantInterviewRisk As cPregnantInterviewRisk = New cPregnantInterviewRisk(True, _interviewPregnant.ID, _riskPPBFId)
                            _interviewPregnant.cPregnantInterviewRiskList.Add(_cPregnantInterviewRisk)
                        End If
                    Next

                End If
            End If
            If Not ChkMultifetalGestation.Checked Then
                If CurrentParticipant.IsBreastfeeding OrElse CurrentParticipant.IsNotBreastfeeding Then
                    For Each _interviewPPBF As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPPBF In _breastfeedingInterview
                        ' Each matching risk is moved to the deleted list. Exit For follows the
                        ' Remove because changing a collection during For Each would invalidate
                        ' the enumerator.
                        For Each _interviewRisk As cPPBFInterviewRisk In _interviewPPBF.cPPBFInterviewRiskList
                            If _interviewRisk.PRC_ID.Equals(_riskPPBFId) Then
                                _interviewPPBF.cPPBFInterviewRiskDeletedList.Add(_interviewRisk)
                                _interviewPPBF.cPPBFInterviewRiskList.Remove(_interviewRisk)

                                Exit For

                            End If
                        Next

                    Next
                ElseIf CurrentParticipant.IsPregnant Then
                    For Each _interviewPregnant As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPregnant In _pregnantInterview
                        For Each _interviewRisk As cPregnantInterviewRisk In _interviewPregnant.cPregnantInterviewRiskList
                            If _interviewRisk.PRC_ID.Equals(_riskPPBFId) Then
                                _interviewPregnant.cPregnantInterviewRiskDeletedList.Add(_interviewRisk)
                                _interviewPregnant.cPregnantInterviewRiskList.Remove(_interviewRisk)

                                Exit For

                            End If
                        Next
                    Next
                    For Each _interviewPregnant As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPregnant In _pregnantInterview
                        For Each _deletedRisk As cPregnantInterviewRisk In _interviewPregnant.cPregnantInterviewRiskDeletedList
                            If _deletedRisk.PRC_ID.Equals(_riskPPBFId) Then
                                _interviewPregnant.cPregnantInterviewRiskList.Remove(_deletedRisk)
                                _interviewPregnant.cPregnantInterviewRiskList.Remove(_deletedRisk)

                            End If
                        Next
                    Next


                End If

            End If
            ' Expected babies become editable and required while the box is checked. Unchecking
            ' empties the field and drops the marker.
            If Me.ChkMultifetalGestation.ReadOnly = False Then
                If Me.ChkMultifetalGestation.Checked = True Then
                    Me.txtExpectedBabiesNr.ReadOnly = False
                    Me.extBase.SetRequired(Me.lblExpectedBabies, True)
                ElseIf Me.ChkMultifetalGestation.Checked = False Then
                    Me.txtExpectedBabiesNr.ReadOnly = True
                    Me.txtExpectedBabiesNr.Text = ""
                    Me.extBase.SetRequired(Me.lblExpectedBabies, False)
                End If
            Else
                'Defect 4828
                Me.txtExpectedBabiesNr.ReadOnly = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Termination clears and locks the live-infant count and drops its required marker. Clearing
    ''' termination unlocks it and requires it only for a non-pregnant participant. Unlike most
    ''' handlers here, this runs whenever a record exists, even outside an edit.
    ''' </summary>
    Private Sub chkPregnancyTermination_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPregnancyTermination.CheckedChanged
        If Not Me.CurrentPregnancy Is Nothing Then

            BindWeightBoxes(CurrentPregnancy)

            If Me.chkPregnancyTermination.Checked Then
                'Defect 4054.
                Me.txtActualBabyNr.Text = String.Empty
                Me.txtActualBabyNr.ReadOnly = True
                Me.extBase.SetRequired(Me.lblActualBabyNr, False)
            Else
                Me.txtActualBabyNr.ReadOnly = False
                If Not Me.CurrentParticipant Is Nothing AndAlso Not Me.CurrentParticipant.IsPregnant Then
                    Me.extBase.SetRequired(Me.lblActualBabyNr, True)
                Else
                    Me.extBase.SetRequired(Me.lblActualBabyNr, False)
                End If
            End If
        End If

    End Sub

#Region "HIE Section"
    Protected Overrides Function InvokeHIEService() As System.Tuple(Of Byte, String)
        ' Pairs the presenter's participant XML with the code 8, the same code passed to
        ' DisplayHIEData below.
        Dim _xml As String = _presenter.GetParticipantHIEData()
        Dim svr As Byte = 8
        Return New Tuple(Of Byte, String)(svr, _xml)
    End Function

    ''' <summary>
    ''' The three-table overload does nothing here. Only the single-table result is handled.
    ''' </summary>
    Protected Overrides Sub InvokeHIEDisplayPopup(ByVal data As System.Tuple(Of System.Data.DataTable, System.Data.DataTable, System.Data.DataTable))
    End Sub
    ''' <summary>
    ''' After the popup, the date part of any expected delivery date is copied across and the period
    ''' start is recomputed by the record itself. ResetCurrentItem then pushes the changed values to
    ''' the bound controls.
    ''' </summary>
    Protected Overrides Sub InvokeHIEDisplayPopup(ByVal data As DataTable)
        'To create a line of code that pulls in a pop up window with the data populated
        _presenter.DisplayHIEData(8, data)

        'The math in this function might be different than how the edd was originally calculated.
        'taking complete minus 1 one day diff.
        If Not Me.CurrentPregnancy Is Nothing Then

            'Populate Pregnancy fields from result data
            If (Me.CurrentPregnancy.ExpectedDeliveryDt.HasValue) Then
                Me.CurrentPregnancy.ExpectedDeliveryDtDate = Me.CurrentPregnancy.ExpectedDeliveryDt.Value.Date
                Me.CurrentPregnancy.LastMenstrualPeriod = Me.CurrentPregnancy.ComputeLastMenstDate
            End If
        End If

        Me.bsPregnancy.ResetCurrentItem()

    End Sub
#End Region

End Class
