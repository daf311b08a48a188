' Presents the pregnancy screen for a clinic-services family. It gives the view the family's
' benefit data, the infant-born list and weight limits read from system parameters, validates a
' pregnancy, shows the resulting messages and saves the family. Validate fills two pieces of
' shared state: the errors list shown to the user and the _strErrormsg text. Save refuses to run
' while that text is non-empty, so Validate must run before Save for its checks to block saving.
' Before saving, and when the user moves to another clinic-services area, ChangeCertificationDates
' moves certification end dates of participants whose current pregnancy changed. Event-broker
' subscriptions rebind parts of the view, and the presenter publishes an infant pop-up event keyed
' by pregnancy ID.
Imports System.Windows.Forms
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.CSViewModule
Imports TALMEBEX.CSViewModule.Enumerations
Imports TALMEBEX.ErrorMessageController.Interface
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.LAClinicCountiesController.Interface.BusinessEntities
Imports TALMEBEX.LAClinicCountiesController.Interface.Services
Imports TALMEBEX.RiskController.Interface.BusinessEntities
Imports TALMEBEX.RiskController.Interface.Services
Imports TALMEBEX.SystemParameterController.Interface.Services

Public Class PregnancyViewPresenter
    Inherits ClinicServicePresenter(Of IPregnancyView)

#Region "Declaration"

    Private _translator As IEntityTranslatorService
    Private _service As IClinicServicesDataModuleService
    ''' <summary>
    ''' Source of the weight ranges and the food-issuance cycle; the properties below read through
    ''' it, so it must be injected before they are used.
    ''' </summary>
    Private _systemParmService As ISystemParameterService
    Private _clinicList As New ClientList(Of cClinicList)
    Private _coderiskService As IRiskService

    ''' <summary>
    ''' Blocking text from the last full Validate; Save shows it and refuses to save while it has
    ''' any characters. Messages added only to errors are displayed but do not block saving.
    ''' </summary>
    Private _strErrormsg As Text.StringBuilder
    ''' <summary>
    ''' Upper bounds for # Expected Babies and # Live Infants, paired with the Min constants below:
    ''' a multifetal pregnancy needs 2..10 expected babies, and any live-infant count must lie in
    ''' 1..10.
    ''' </summary>
    Dim MaxExpectedBabyval As Integer = 10
    Dim MaxActualBabyval As Integer = 10
    ''' <summary>
    ''' Messages from the most recent validation, replaced by either Validate overload and passed to
    ''' DisplayErrorMessages; the full Validate also derives its result from it.
    ''' </summary>
    Dim errors As ClientList(Of cErrorMessage)

    Const MinExpectedBabyval As Integer = 2
    Const MinActualBabyval As Integer = 1
#End Region

#Region "Events"

    ''' <summary>
    ''' Raised by RaiseEventPopUp under the global topic InfantPopUp, carrying a pregnancy ID.
    ''' </summary>
    <EventPublication("InfantPopUp", PublicationScope.Global)> _
    Public Event InfantBornPopUp As EventHandler(Of EventArgs(Of System.Guid))

    <EventPublication("ChangingCSUIArea", PublicationScope.Global)> _
    Public Event ChangingCSUIArea As EventHandler(Of EventArgs(Of String, Boolean))
#End Region

#Region "Event Broker"

    ''' <summary>
    ''' Rebinds the participant header when the ShowOverAgeAndDeceased topic fires; the broker
    ''' delivers it on the UI thread.
    ''' </summary>
    <EventSubscription("ShowOverAgeAndDeceased", Thread:=ThreadOption.UserInterface)> _
    Public Sub OnShowingOverAgeAndDeceased(ByVal sender As Object, ByVal e As EventArgs)
        View.BindParticipantHeaderData()
    End Sub

    ''' <summary>
    ''' Refreshes the view's infant-born list when the InfantResult topic fires, on the UI thread.
    ''' </summary>
    <EventSubscription("InfantResult", Thread:=ThreadOption.UserInterface)> _
    Public Sub PopulateInfantList(ByVal sender As Object, ByVal e As EventArgs)
        View.PopulateInfantBorn()
    End Sub

    ''' <summary>
    ''' Stop the changes to the current Certification and allow user to proceed to different area
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    <EventSubscription("ChangingCSUIArea", _
    Thread:=ThreadOption.UserInterface)> _
    Public Overrides Sub OnChangingCSUIArea(ByVal sender As Object, _
                                        ByVal e As TALMEBEX.Infrastructure.Interface.EventArgs(Of String, Boolean))
        ' Certification end dates are adjusted before the base class handles the area change, the
        ' same step Save runs before saving.
        ChangeCertificationDates()
        MyBase.OnChangingCSUIArea(sender, e)
    End Sub
#End Region

#Region "Properities"
    <ServiceDependency()> _
    Public WriteOnly Property SystemParmService() As ISystemParameterService
        Set(ByVal value As ISystemParameterService)
            _systemParmService = value
        End Set
    End Property

    ''' <summary>
    ''' Injected risk service, used only by GetRiskId.
    ''' </summary>
    <ServiceDependency()> _
    Public WriteOnly Property RiskService() As IRiskService
        Set(ByVal value As IRiskService)
            _coderiskService = value
        End Set
    End Property
#End Region

#Region "Initialization"
    Public Sub New(<ServiceDependency()> ByVal service As IClinicServicesDataModuleService, _
                   <ServiceDependency()> ByVal translator As IEntityTranslatorService)
        _service = service
        _translator = translator
    End Sub

    ''' <summary>
    ''' A family refresh rebinds the whole view.
    ''' </summary>
    Protected Overrides Sub OnRefreshFamily()
        View.BindData()
    End Sub

    ''' <summary>
    ''' The benefit family held by the data service; CalculateWeeksGestation searches its
    ''' participants.
    ''' </summary>
    Public ReadOnly Property Data() As cBenefitFamily
        Get
            Return _service.BenefitFamily
        End Get
    End Property

    ''' <summary>
    ''' Each read fetches the parameter anew, and Validate reads Min and Max separately, so each
    ''' range check makes two lookups.
    ''' </summary>
    Public ReadOnly Property PrePregnancyWeightMax() As Decimal
        Get
            Return _systemParmService.GetSystemParameter("ClinicServices.PregnantPrepregnancyWeightWarning").PairMax.Value
        End Get
    End Property

    Public Function InfantBornList() As ClientList(Of cInfantBorn)
        Return _service.InfantBornList
    End Function

    ''' <summary>
    ''' True when the service holds an infant-born list, even an empty one.
    ''' </summary>
    Public Function InfantList() As Boolean
        Return _service.InfantBornList IsNot Nothing
    End Function

    Public ReadOnly Property PrePregnancyWeightMin() As Decimal
        Get
            Return _systemParmService.GetSystemParameter("ClinicServices.PregnantPrepregnancyWeightWarning").PairMin.Value
        End Get
    End Property

    Public ReadOnly Property WeightGainedMax() As Decimal
        Get
            Return _systemParmService.GetSystemParameter("ClinicServices.PregnantWeightGainedWarning").PairMax.Value
        End Get
    End Property

    Public ReadOnly Property WeightGainedMin() As Decimal
        Get
            Return _systemParmService.GetSystemParameter("ClinicServices.PregnantWeightGainedWarning").PairMin.Value
        End Get
    End Property

    ''' <summary>
    ''' ChangeCertificationDates compares this with CALENDAR and ROLLING to choose how end dates are
    ''' derived.
    ''' </summary>
    Public ReadOnly Property FoodIssuanceCycle() As String
        Get
            Return _systemParmService.GetSystemParameter("FI.FoodIssuanceCycle").CharacterValue
        End Get
    End Property

    ''' <summary>
    ''' BMI, header data and weeks of gestation are computed before BindData, so the bound controls
    ''' show the computed values.
    ''' </summary>
    Public Overrides Sub OnViewReady()
        MyBase.OnViewReady()
        View.CalculatePrePregnancyBmi()
        View.UpdateParticipantHeaderData()
        CalculateWeeksGestation(View.CurrentPregnancy)
        View.BindData()

    End Sub

    ''' <summary>
    ''' Create a new Pregnancy for the Data model.
    ''' </summary>
    ''' <returns>A new cPregnancy object</returns>
    ''' <remarks></remarks>
    Public Function CreatePregnancy(ByVal participantid As System.Guid) As cPregnancy
        ' Family alerts are marked pregnancy-modified right after construction, before the caller
        ' does anything with the object.
        Dim pregnancy = New cPregnancy(True, participantid)
        UpdateFamilyAlerts(FamilyAlertUpdateData.PregnancyModified)
        Return pregnancy
    End Function

    ''' <summary>
    ''' Saves only when the last full Validate left no blocking text; otherwise it shows that text
    ''' in an information box and returns False without saving.
    ''' </summary>
    Protected Overrides Function Save() As Boolean
        View.SetFocus()
        Dim result As Boolean = True
        ' Before any Validate has run the field is Nothing; an empty builder then lets Save
        ' proceed.
        If _strErrormsg Is Nothing Then
            _strErrormsg = New Text.StringBuilder
        End If
        If _strErrormsg.Length > 0 Then
            MessageBox.Show(_strErrormsg.ToString(), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            result = False
        Else
            ' Participant and pregnancy are captured before saving so the view can reselect them
            ' by ID after the rebind.
            Dim oldselectedParticipant = View.CurrentParticipant
            Dim oldCurrentPregnancy = View.CurrentPregnancy
            ' Certification dates are adjusted first so their new end dates are written by
            ' SaveBenefitFamily.
            ChangeCertificationDates()
            _service.SaveBenefitFamily()
            ' With no participant selected the view rebinds with defaults; with a participant but
            ' no current pregnancy, no rebind happens.
            If oldselectedParticipant Is Nothing Then
                View.BindData()
            Else
                If oldCurrentPregnancy IsNot Nothing Then
                    View.BindData(oldselectedParticipant.ID, oldCurrentPregnancy.ID)
                End If

            End If

        End If

        Return result
    End Function

    Protected Overrides Sub PrepareToClose()
        MyBase.PrepareToClose()
        View.PrepareToClose()
    End Sub

#End Region
#Region "Public Method"

#Region "If pregnancy did not start this month then default weeks gestation"
    ''' <summary>
    ''' Finds the first family member, deceased and overaged included, whose FMem_ID matches any
    ''' entry of the infant-born list, and passes it to CalcWksGestation. With no list or no match
    ''' it passes Nothing. A Nothing pregnancy is ignored.
    ''' </summary>
    Public Sub CalculateWeeksGestation(ByVal currentPregnancy As cPregnancy)
        If currentPregnancy IsNot Nothing Then
            Dim matchedParticipant As cParticipant = Nothing
            If (InfantBornList() IsNot Nothing) Then
                matchedParticipant = (From part In Data.CurrentParticipantsIncludingDeceasedAndOveraged _
                                      From infant In InfantBornList() _
                                      Where part.FMem_ID = infant.FmemId _
                                      Select part).FirstOrDefault()
            End If
            If matchedParticipant IsNot Nothing Then
                currentPregnancy.WeeksGestation = currentPregnancy.CalcWksGestation(matchedParticipant)
            Else
                currentPregnancy.WeeksGestation = currentPregnancy.CalcWksGestation(Nothing)
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Returns the risk's ID only when the code is found and its Status equals "A"; an unknown code
    ''' or any other status yields Guid.Empty.
    ''' </summary>
    Public Function GetRiskId(ByVal riskid As String) As Guid
        Dim guidriskid As Guid = Guid.Empty
        Dim riskcode As cParticipantRiskCode = _coderiskService.GetRisk(riskid)
        If riskcode IsNot Nothing AndAlso riskcode.Status.Equals("A") Then
            guidriskid = riskcode.ID
        End If
        Return guidriskid
    End Function

    ''' <summary>
    ''' Shows message 10034 with "Pregnancy Date" in its placeholder; returns True only for OK, and
    ''' False for Cancel or for closing the box.
    ''' </summary>
    Public Function GetConfirmation() As Boolean
        Dim errormsgService As IErrorMessageService = WorkItem.Services.Get(Of IErrorMessageService)(True)
        Dim _errormessage As cErrorMessage = errormsgService.GetErrorMessage(10034)
        _errormessage.PublicErrorDc = String.Format(_errormessage.PublicErrorDc, "Pregnancy Date")
        Return MessageBox.Show(_errormessage.PublicErrorDc, "Warning", _
                               MessageBoxButtons.OKCancel, MessageBoxIcon.Warning).Equals(DialogResult.OK)
    End Function

    ''' <summary>
    ''' Same pattern with message 10049 and a Yes/No box; only Yes returns True.
    ''' </summary>
    Public Function GetConfirmationOnDateChange() As Boolean
        Dim errormsgService As IErrorMessageService = WorkItem.Services.Get(Of IErrorMessageService)(True)
        Dim _errormessage As cErrorMessage = errormsgService.GetErrorMessage(10049)
        _errormessage.PublicErrorDc = String.Format(_errormessage.PublicErrorDc, "Expected Delivery Date")
        Return MessageBox.Show(_errormessage.PublicErrorDc, "Confirmation", _
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question).Equals(DialogResult.Yes)
    End Function

    ''' <summary>
    ''' Full validation run before saving. It starts fresh state, runs the Enterprise Library
    ''' validators on the pregnancy, then adds rule checks that depend on the participant's
    ''' category. Messages appended to _strErrormsg block Save. The return is False when any
    ''' collected message has UserError priority, and every message is displayed either way.
    ''' </summary>
    Public Function Validate(currentparticipant As cParticipant, pregnancy As cPregnancy,
                             ByVal metricchecked As Boolean) As Boolean
        Dim isValid As Boolean = True
        _strErrormsg = New Text.StringBuilder
        Dim errormsgService As IErrorMessageService = WorkItem.Services.Get(Of IErrorMessageService)()
        errors = New ClientList(Of cErrorMessage)

        ' Each result's Message is passed to Convert.ToInt32, so it must hold a numeric error
        ' number or a FormatException is thrown; the result's Parameters fill the message
        ' placeholders.
        Dim results = Microsoft.Practices.EnterpriseLibrary.Validation.Validation.Validate(pregnancy)

        For Each result As WICValidationResult In results
            Dim _error As cErrorMessage = errormsgService.GetErrorMessage(Convert.ToInt32(result.Message))
            _error.PublicErrorDc = String.Format(_error.PublicErrorDc, result.Parameters)

            errors.Add(_error)
            ' From this loop only UserError messages become blocking text; the checks below append
            ' their own text directly.
            If _error.MessageBoxType.Value = ErrorPriority.UserError Then
                _strErrormsg.AppendLine(_error.PublicErrorDc)
            End If
        Next

        ' The participant's weeks of gestation are copied onto the pregnancy before the checks.
        pregnancy.WeeksGestation = currentparticipant.WeeksGestation
        'validate based on participant pregnant or not pregnant
        If currentparticipant.IsPregnant Then
            'validate based on participant pregnancy exists
            If pregnancy.ExpectedDeliveryDt IsNot Nothing Then
                ' The expected delivery date may be at most 280 days after the effective date; an
                ' EDD 281 days after it adds message 10033.
                Dim explastallowed = pregnancy.EffectiveDt.AddDays(280)
                If pregnancy.ExpectedDeliveryDt > explastallowed Then
                    Dim _error As cErrorMessage = errormsgService.GetErrorMessage(10033)
                    _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "Expected Delivery Date")
                    errors.Add(_error)
                    _strErrormsg.AppendLine(_error.PublicErrorDc)
                End If
            End If

        End If

        ' An out-of-range pre-pregnancy weight is listed but not appended to the blocking text.
        ' Bounds are inclusive, so a weight equal to the minimum or the maximum passes.
        If pregnancy.PrepregnancyWtLB IsNot Nothing Then
            If ((pregnancy.PrepregnancyWtLB >= PrePregnancyWeightMin) _
                AndAlso (pregnancy.PrepregnancyWtLB <= PrePregnancyWeightMax)) = False Then
                Dim _error As cErrorMessage = errormsgService.GetErrorMessage(10031)
                _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "Pre-Pregnancy Weight")
                errors.Add(_error)
            End If
        End If

        ' Weight gain is checked the same way, inclusive at both ends and without blocking text.
        If pregnancy.WeightGain IsNot Nothing Then
            If ((pregnancy.WeightGain >= WeightGainedMin) _
               AndAlso (pregnancy.WeightGain <= WeightGainedMax)) = False Then
                Dim _error As cErrorMessage = errormsgService.GetErrorMessage(10032)
                _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "Weight Gained this Pregnancy")
                errors.Add(_error)
            End If
        End If

        'Breast Feeding 
        If currentparticipant.IsBreastfeeding Or currentparticipant.IsNotBreastfeeding Then

            ' Breastfeeding and non-breastfeeding participants must have an actual delivery date.
            If pregnancy.ActualDeliveryDt Is Nothing Then
                Dim _error As cErrorMessage = errormsgService.GetErrorMessage(9001)
                _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "Actual Delivery Date")
                errors.Add(_error)
                _strErrormsg.AppendLine(_error.PublicErrorDc)
            Else
                ' The age check runs only when the ADD differs from the originally loaded value or
                ' there was no original value, so an unchanged saved date is not rejected as too
                ' old.
                Dim actualdeliverydt As DateTimeOffset? = CType(pregnancy.OriginalValues("ActualDeliveryDt"), DateTimeOffset?)
                If (actualdeliverydt IsNot Nothing) AndAlso (actualdeliverydt.Equals(pregnancy.ActualDeliveryDt) = True) Then
                    'WIC Bug 3539 If condition
                Else
                    'WIC Bug 3539 If condition ends
                    If currentparticipant.IsBreastfeeding Then
                        ' Breastfeeding allows an ADD up to 12 months back and not breastfeeding
                        ' allows 6. A non-breastfeeding participant entering an ADD seven months
                        ' ago gets message 9603 with 6 as its second argument.
                        If pregnancy.ActualDeliveryDtDate < Today.AddMonths(-12) Then
                            Dim _error As cErrorMessage = errormsgService.GetErrorMessage(9603)
                            _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "Actual Delivery Date", 12)
                            errors.Add(_error)
                            _strErrormsg.AppendLine(_error.PublicErrorDc)
                        End If
                    End If
                    If currentparticipant.IsNotBreastfeeding Then
                        If pregnancy.ActualDeliveryDtDate < Today.AddMonths(-6) Then
                            Dim _error As cErrorMessage = errormsgService.GetErrorMessage(9603)
                            _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "Actual Delivery Date", 6)
                            errors.Add(_error)
                            _strErrormsg.AppendLine(_error.PublicErrorDc)
                        End If
                    End If

                End If

            End If

            ' Weight gained is required unless the participant has the VOC application type.
            If Not currentparticipant.IsVOCApplicationType Then
                If pregnancy.WeightGained Is Nothing Then
                    Dim _error As cErrorMessage = errormsgService.GetErrorMessage(9001)
                    _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "Weight Gained This Pregnancy")
                    errors.Add(_error)
                    _strErrormsg.AppendLine(_error.PublicErrorDc)
                End If
            End If
            ' # Live Infants is required unless No Live Birth is True; a Nothing flag counts as
            ' not set.
            If pregnancy.ActualBabyNr Is Nothing AndAlso _
                Not (pregnancy.NoLiveBirthIn IsNot Nothing AndAlso pregnancy.NoLiveBirthIn.Value = True) Then
                Dim _error As cErrorMessage = errormsgService.GetErrorMessage(9001)
                _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "# Live Infants From This Pregnancy")
                errors.Add(_error)
                _strErrormsg.AppendLine(_error.PublicErrorDc)
            End If
        End If

        'Pregnant based on Dt
        If currentparticipant.IsPregnant Then
            ' For pregnant participants, a checked No Live Birth requires an actual delivery date.
            If pregnancy.NoLiveBirthIn IsNot Nothing AndAlso pregnancy.NoLiveBirthIn.Value = True Then
                If pregnancy.ActualDeliveryDt Is Nothing Then
                    Dim _error As cErrorMessage = errormsgService.GetErrorMessage(9001)
                    _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "Actual Delivery Date")
                    errors.Add(_error)
                    _strErrormsg.AppendLine(_error.PublicErrorDc)
                End If
            End If
            ' EDD and LMP are required for every pregnant participant.
            If pregnancy.ExpectedDeliveryDt Is Nothing Then
                Dim _error As cErrorMessage = errormsgService.GetErrorMessage(9001)
                _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "Expected Delivery Date")
                errors.Add(_error)
                _strErrormsg.AppendLine(_error.PublicErrorDc)
            End If
            If pregnancy.LastMenstrualPeriod Is Nothing Then
                Dim _error As cErrorMessage = errormsgService.GetErrorMessage(9001)
                _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "Last Menstrual Period")
                errors.Add(_error)
                _strErrormsg.AppendLine(_error.PublicErrorDc)
            End If


            If Not currentparticipant.IsVOCApplicationType OrElse Not currentparticipant.IsPreCertifiedApplicationType Then
                If pregnancy.PrePregnancy Is Nothing Then
                    Dim _error As cErrorMessage = errormsgService.GetErrorMessage(9001)
                    _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "Pre-Pregnancy Weight")
                    errors.Add(_error)
                    _strErrormsg.AppendLine(_error.PublicErrorDc)
                End If
            End If
        End If

        ' A multifetal pregnancy needs # Expected Babies from 2 to 10 inclusive; 1 or Nothing adds
        ' message 10062 formatted with "2" and "10".
        If pregnancy.MultifetalIn Then
            If pregnancy.ExpectedBabyNr Is Nothing OrElse _
                (pregnancy.ExpectedBabyNr.Value > MaxExpectedBabyval Or _
                pregnancy.ExpectedBabyNr.Value < MinExpectedBabyval) Then
                Dim _error As cErrorMessage = errormsgService.GetErrorMessage(10062)
                _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "# Expected Babies", MinExpectedBabyval.ToString, MaxExpectedBabyval.ToString)
                errors.Add(_error)
                _strErrormsg.AppendLine(_error.PublicErrorDc)
            End If
        Else
            'txtno of actual expected is enableD then currentpregnancu.expectedbabynr=nothing
            pregnancy.ExpectedBabyNr = Nothing
            'expected baby no and no live infants can not be entered together
            If pregnancy.ActualBabyNr Is Nothing OrElse Not pregnancy.ActualBabyNr > 1 Then
            Else
                ' Reached only for a non-multifetal pregnancy, whose expected count was just
                ' cleared, with more than one live infant, such as 2; this message is added
                ' without formatting.
                Dim _error As cErrorMessage = errormsgService.GetErrorMessage(9133)
                errors.Add(_error)
                _strErrormsg.AppendLine(_error.PublicErrorDc)
            End If
        End If

        ' Any entered live-infant count must lie in 1..10; 0 adds message 10062 formatted with "1"
        ' and "10".
        If pregnancy.ActualBabyNr IsNot Nothing AndAlso _
            (pregnancy.ActualBabyNr.Value > MaxActualBabyval Or _
            pregnancy.ActualBabyNr.Value < MinActualBabyval) Then
            Dim _error As cErrorMessage = errormsgService.GetErrorMessage(10062)
            _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "# Live Infants From This Pregnancy", MinActualBabyval.ToString, MaxActualBabyval.ToString)
            errors.Add(_error)
            _strErrormsg.AppendLine(_error.PublicErrorDc)
        End If



        ' For an already saved pregnancy, the first completion reason that holds is formatted into
        ' message 4415: EDD more than 60 days past, then an actual delivery date, then No Live
        ' Birth checked. The message is listed but never appended to the blocking text.
        If pregnancy.isNew = False Then
            Dim completeStr As String = String.Empty
            Dim isCompleted As Boolean = False

            If pregnancy.ExpectedDeliveryDt IsNot Nothing Then
                ' With the EDD 61 days ago, today is past EDD + 60, so the pregnancy counts as
                ' completed.
                If Today.Date > pregnancy.ExpectedDeliveryDt.Value.AddDays(60) Then
                    isCompleted = True
                    completeStr = "Today is more than 60 days after the EDD"
                End If
            End If

            If isCompleted = False Then
                If pregnancy.ActualDeliveryDt IsNot Nothing Then
                    ' Any actual delivery date later than the minimum date value counts as
                    ' completed.
                    If pregnancy.ActualDeliveryDt.Value > CType(Date.MinValue, DateTimeOffset) Then
                        isCompleted = True
                        completeStr = "ADD is completed"
                    End If
                End If
            End If
            If isCompleted = False Then
                If pregnancy.NoLiveBirthIn IsNot Nothing Then
                    If pregnancy.NoLiveBirthIn.Value = True Then
                        isCompleted = True
                        completeStr = "No Live Birth is checked"
                    End If
                End If
            End If
            If isCompleted = True Then
                Dim _error As cErrorMessage = errormsgService.GetErrorMessage(4415)
                _error.PublicErrorDc = String.Format(_error.PublicErrorDc, completeStr)
                errors.Add(_error)
            End If
        End If
        ' Validity is decided over the whole list, including entries never added to the blocking
        ' text; the first UserError entry ends the scan.
        For Each _error As cErrorMessage In errors
            If _error.MessageBoxType.Value = ErrorPriority.UserError Then
                isValid = False
                Exit For
            End If
        Next
        DisplayErrorMessages(errors)


        Return isValid
    End Function

    ''' <summary>
    ''' Resets the text that blocks Save and shows an empty list. The errors field keeps its last
    ''' contents, because the list shown here is a new one.
    ''' </summary>
    Public Sub ClearMessages()
        _strErrormsg = New Text.StringBuilder
        DisplayErrorMessages(New ClientList(Of cErrorMessage))
    End Sub

    ''' <summary>
    ''' This proc changes the certification Date for different scenario.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ChangeCertificationDates()
        ' Only participants whose current pregnancy reports changes are touched; participants
        ' without a current pregnancy are skipped.
        For Each _participant As cParticipant In View.Participants
            Dim currPregnancy As cPregnancy
            currPregnancy = _participant.CurrentPregnancy
            If currPregnancy IsNot Nothing Then
                If currPregnancy.isChanged Then
                    ' Rule one: for an active (status "A") pregnant participant with an EDD and a
                    ' latest certification, both end dates follow the EDD. CALENDAR passes EDD +
                    ' 42 days to GetMonthLastDay, and ROLLING uses EDD + 41 days as it is. Any
                    ' other cycle leaves the dates alone.
                    If currPregnancy.ExpectedDeliveryDt IsNot Nothing _
                        AndAlso _participant.LatestCertification IsNot Nothing AndAlso _participant.MostRecentParticipantStatus IsNot Nothing _
                        AndAlso (_participant.IsPregnant) _
                        AndAlso _participant.MostRecentParticipantStatus.WICStatusCd.IsEqual("A") Then 'issue with pregnant infant
                        If FoodIssuanceCycle.IsEqual("CALENDAR") Then
                            _participant.LatestCertification.CertificationEndDt = GetMonthLastDay(currPregnancy.ExpectedDeliveryDt.Value.DateTime.AddDays(42))
                            _participant.LatestCertification.CategoricalEligibilityEndDt = GetMonthLastDay(currPregnancy.ExpectedDeliveryDt.Value.DateTime.AddDays(42))
                        ElseIf FoodIssuanceCycle.IsEqual("ROLLING") Then
                            _participant.LatestCertification.CertificationEndDt = currPregnancy.ExpectedDeliveryDt.Value.AddDays(41)
                            _participant.LatestCertification.CategoricalEligibilityEndDt = currPregnancy.ExpectedDeliveryDt.Value.AddDays(41)
                        End If

                    End If

                    ' Rule two runs after rule one and overrides it when both hold. A checked No
                    ' Live Birth with an actual delivery date, for an active pregnant or
                    ' not-breastfeeding participant, moves the end dates from the ADD instead.
                    If currPregnancy.NoLiveBirthIn IsNot Nothing Then
                        If currPregnancy.NoLiveBirthIn.Equals(True) Then
                            If currPregnancy.ActualDeliveryDt IsNot Nothing _
                                AndAlso _participant.LatestCertification IsNot Nothing _
                                AndAlso _participant.MostRecentParticipantStatus IsNot Nothing Then
                                If _participant.IsPregnant OrElse _participant.IsNotBreastfeeding Then
                                    If _participant.MostRecentParticipantStatus.WICStatusCd.IsEqual("A") Then
                                        Dim newEndDate As Date = Date.MinValue
                                        If FoodIssuanceCycle.IsEqual("CALENDAR") Then
                                            newEndDate = GetMonthLastDay(currPregnancy.ActualDeliveryDt.Value.DateTime.AddDays(42))
                                        Else
                                            FoodIssuanceCycle.IsEqual("ROLLING")
                                            ' Every cycle other than CALENDAR takes this branch,
                                            ' using only the date part of the ADD plus 41 days.
                                            newEndDate = currPregnancy.ActualDeliveryDt.Value.Date.AddDays(41)
                                        End If
                                        ' An end date before today is discarded and the
                                        ' certification stays unchanged; today or later is
                                        ' applied.
                                        If DateTimeOffset.Compare(CType(newEndDate.Date, DateTimeOffset), CType(Date.Today.Date, DateTimeOffset)) >= 0 Then
                                            ' The stored value is the end date at 04:00, converted
                                            ' to DateTimeOffset with the machine's local offset.
                                            Dim certificationDate As DateTimeOffset = CType((newEndDate.AddMinutes(240)), DateTimeOffset)
                                            _participant.LatestCertification.CertificationEndDt = certificationDate
                                            _participant.LatestCertification.CategoricalEligibilityEndDt = certificationDate
                                        End If
                                    End If
                                End If

                            End If

                        End If

                    End If
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Fills whichever of EDD and LMP is passed as Date.MinValue by computing it from the
    ''' pregnancy. A Nothing argument never equals Date.MinValue, so expecteddate = Date.MinValue
    ''' with Menstrualdate = Nothing still recomputes the EDD. When both are Date.MinValue, nothing
    ''' changes.
    ''' </summary>
    Public Sub ChangeDateValues(pregnancy As cPregnancy, expecteddate As Date?, Menstrualdate As Date?)


        If expecteddate.Equals(Date.MinValue) And Menstrualdate.Equals(Date.MinValue) = False Then
            pregnancy.ExpectedDeliveryDt = pregnancy.ComputeExpDelDate
            pregnancy.ExpectedDeliveryDtDate = pregnancy.ExpectedDeliveryDt.GetDateOnly
        End If
        If Menstrualdate.Equals(Date.MinValue) And expecteddate.Equals(Date.MinValue) = False Then
            pregnancy.LastMenstrualPeriod = pregnancy.ComputeLastMenstDate
        End If
    End Sub

    Public Sub ComputeLastMentDate(pregnancy As cPregnancy, expecteddate As Date?, Menstrualdate As Date?)
        ' Always recomputes the LMP from the pregnancy; both date arguments go unused.
        pregnancy.LastMenstrualPeriod = pregnancy.ComputeLastMenstDate
    End Sub

    ''' <summary>
    ''' Lighter check for adults: the pre-pregnancy weight range only when pregnant, the weight-gain
    ''' range always, then the list is displayed. It does not touch _strErrormsg, so it never blocks
    ''' Save. For infants and children it calls ClearMessages, which does empty the blocking text.
    ''' </summary>
    Public Sub Validate(participant As cParticipant, pregnancy As cPregnancy)
        If participant.IsInfant = False AndAlso participant.IsChild = False Then
            errors = New ClientList(Of cErrorMessage)
            Dim errormsgService As IErrorMessageService = WorkItem.Services.Get(Of IErrorMessageService)()
            If participant.IsPregnant Then
                If pregnancy.PrepregnancyWtLB IsNot Nothing Then
                    If ((pregnancy.PrepregnancyWtLB >= PrePregnancyWeightMin) _
                        AndAlso (pregnancy.PrepregnancyWtLB <= PrePregnancyWeightMax)) = False Then
                        Dim _error As cErrorMessage = errormsgService.GetErrorMessage(10031)
                        _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "Pre-Pregnancy Weight")
                        errors.Add(_error)
                    End If
                End If
            End If
            If pregnancy.WeightGain IsNot Nothing Then
                If ((pregnancy.WeightGain >= WeightGainedMin) _
                   AndAlso (pregnancy.WeightGain <= WeightGainedMax)) = False Then
                    Dim _error As cErrorMessage = errormsgService.GetErrorMessage(10032)
                    _error.PublicErrorDc = String.Format(_error.PublicErrorDc, "Weight Gained this Pregnancy")
                    errors.Add(_error)
                End If
            End If

            DisplayErrorMessages(errors)
        Else
            ClearMessages()
        End If
    End Sub

    Public Sub RaiseEventPopUp(ByVal pregnancyId As System.Guid)
        ' Publishes the InfantPopUp topic to global subscribers with the given pregnancy ID.
        RaiseEvent InfantBornPopUp(Me, New EventArgs(Of System.Guid)(pregnancyId))
    End Sub

#End Region

End Class
