Imports System.Runtime.Serialization
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace ClinicServicesDataModule.Interface.BusinessEntities

    ''' <summary>
    ''' A member of the benefit family who takes part in WIC, with the records the clinic keeps.
    ''' </summary>
    <DataContract()> _
    Public Class cParticipant

        ''' <summary>
        ''' A child is over-aged from the fifth birthday on.
        ''' </summary>
        Private Const ChildAgeLimitYears As Integer = 5

        <DataMember()> Public Property ID As Guid
        <DataMember()> Public Property FMem_ID As Guid
        <DataMember()> Public Property MomPart_ID As Guid?
        <DataMember()> Public Property FirstName As String
        <DataMember()> Public Property LastName As String
        <DataMember()> Public Property BirthDt As Date
        <DataMember()> Public Property ExpectedBirthDt As DateTimeOffset?
        ''' <summary>
        ''' P pregnant, B breastfeeding, N not breastfeeding, I infant, C child.
        ''' </summary>
        <DataMember()> Public Property CategoryCd As String
        <DataMember()> Public Property CategoryDc As String
        <DataMember()> Public Property BreastfeedingDescription As String
        <DataMember()> Public Property VOCIn As Boolean
        <DataMember()> Public Property PreCertifiedIn As Boolean
        <DataMember()> Public Property DeceasedIn As Boolean
        <DataMember()> Public Property LastFoodBenefitDt As Date?
        <DataMember()> Public Property FarmersMarketIn As Boolean
        <DataMember()> Public Property FosterIn As Boolean
        <DataMember()> Public Property HighRiskIn As Boolean
        <DataMember()> Public Property SpecialNeedsIn As Boolean
        <DataMember()> Public Property InterpreterIn As Boolean
        <DataMember()> Public Property BreastPumpIn As Boolean
        <DataMember()> Public Property BloodWorkIn As Boolean
        <DataMember()> Public Property MiscarriageIn As Boolean
        <DataMember()> Public Property cPregnancyList As ClientList(Of cPregnancy)
        <DataMember()> Public Property cParticipantStatusList As ClientList(Of cParticipantStatus)
        <DataMember()> Public Property cCertificationList As ClientList(Of cCertification)
        <DataMember()> Public Property cInterviewPPBFList As ClientList(Of cInterviewPPBF)
        <DataMember()> Public Property cInterviewPregnantList As ClientList(Of cInterviewPregnant)
        <DataMember()> Public Property cAnthroList As ClientList(Of cAnthro)

        ''' <summary>
        ''' Used as the display text in the infants pop-up; a missing first or last name
        ''' concatenates as an empty string, leaving a leading or trailing space.
        ''' </summary>
        Public ReadOnly Property FullNameFirstNameFirst As String
            Get
                Return FirstName & " " & LastName
            End Get
        End Property

        Public ReadOnly Property ExpectedBirthDtDate As Date?
            Get
                Return ExpectedBirthDt.GetDateOnly()
            End Get
        End Property

#Region "Category and status"

        Public ReadOnly Property IsPregnant As Boolean
            Get
                ' Every category test compares CategoryCd through IsEqual with one of the
                ' single-letter codes listed on CategoryCd.
                Return CategoryCd.IsEqual("P")
            End Get
        End Property

        Public ReadOnly Property IsBreastfeeding As Boolean
            Get
                Return CategoryCd.IsEqual("B")
            End Get
        End Property

        Public ReadOnly Property IsNotBreastfeeding As Boolean
            Get
                Return CategoryCd.IsEqual("N")
            End Get
        End Property

        Public ReadOnly Property IsInfant As Boolean
            Get
                Return CategoryCd.IsEqual("I")
            End Get
        End Property

        Public ReadOnly Property IsChild As Boolean
            Get
                Return CategoryCd.IsEqual("C")
            End Get
        End Property

        Public ReadOnly Property IsOverAged As Boolean
            Get
                ' Only children can be over-aged. Worked case: for a child born five years before
                ' today, AddYears lands exactly on Today, so the child counts as over-aged from
                ' that day; a child born on 29 February reaches it on 28 February, because
                ' AddYears moves to the month's last day.
                Return IsChild AndAlso BirthDt.AddYears(ChildAgeLimitYears) <= Today
            End Get
        End Property

        Public ReadOnly Property IsVOCApplicationType As Boolean
            Get
                Return VOCIn
            End Get
        End Property

        Public ReadOnly Property IsPreCertifiedApplicationType As Boolean
            Get
                Return PreCertifiedIn
            End Get
        End Property

        ''' <summary>
        ''' The status in effect now, Nothing when none has started.
        ''' </summary>
        Public ReadOnly Property CurrentParticipantStatus As cParticipantStatus
            Get
                ' Statuses starting after the current moment are skipped, and the latest start
                ' among the rest wins; ties keep list order because LINQ ordering is stable. The
                ' time of day counts, since the comparison is with Now rather than Today.
                Return cParticipantStatusList.Where(Function(s) s.EffectiveDt <= Now) _
                    .OrderByDescending(Function(s) s.EffectiveDt).FirstOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' The status that starts last, whether or not it has started.
        ''' </summary>
        Public ReadOnly Property MostRecentParticipantStatus As cParticipantStatus
            Get
                ' Unlike CurrentParticipantStatus, this can return a future-dated status.
                Return cParticipantStatusList.OrderByDescending(Function(s) s.EffectiveDt).FirstOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' True while the participant is not closed (terminated).
        ''' </summary>
        Public ReadOnly Property IsPendingStatus As Boolean
            Get
                Dim status As cParticipantStatus = CurrentParticipantStatus
                ' No status in effect counts as pending, so an empty list or one holding only
                ' future statuses gives True.
                Return status Is Nothing OrElse Not status.WICStatusCd.IsEqual("T")
            End Get
        End Property

        Public ReadOnly Property LatestCertification As cCertification
            Get
                ' Nullable starts sort below any value, so a certification without a start date is
                ' returned only when none has one.
                Return cCertificationList.OrderByDescending(Function(c) c.CertificationStartDt).FirstOrDefault()
            End Get
        End Property

#End Region

#Region "Pregnancy"

        Public ReadOnly Property LatestPregnancyRecord As cPregnancy
            Get
                ' The record with the latest EffectiveDt wins; Nothing for a participant without
                ' pregnancy records.
                Return cPregnancyList.OrderByDescending(Function(p) p.EffectiveDt).FirstOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' The pregnancy in effect: the latest record.
        ''' </summary>
        Public ReadOnly Property CurrentPregnancy As cPregnancy
            Get
                Return LatestPregnancyRecord
            End Get
        End Property

        ''' <summary>
        ''' Weeks of gestation today of a pregnant participant's current pregnancy.
        ''' </summary>
        Public ReadOnly Property WeeksGestation As Integer?
            Get
                ' The category is checked first, so a breastfeeding participant who still has a
                ' pregnancy record gets Nothing.
                If Not IsPregnant OrElse CurrentPregnancy Is Nothing Then Return Nothing
                ' Passing Nothing for the infant makes the count end at the pregnancy's actual
                ' delivery date when set, else today.
                Return CurrentPregnancy.CalcWksGestation(Nothing)
            End Get
        End Property

        ''' <summary>
        ''' The body mass index from the record's pre-pregnancy weight (lbs) and the latest
        ''' measured height (inches), to one decimal; Nothing when either is missing.
        ''' </summary>
        Public Function PregnancyBMIAfterpregnancy(ByVal pregnancy As cPregnancy) As Decimal?
            ' This is the latest measured height overall, not one tied to the pregnancy's dates;
            ' Nothing when no entry has a height.
            Dim height As Decimal? = cAnthroList.Where(Function(a) a.HeightInches.HasValue) _
                .OrderByDescending(Function(a) a.CollectedDt).Select(Function(a) a.HeightInches).FirstOrDefault()
            ' GetValueOrDefault also turns a missing, zero or negative height into Nothing, so the
            ' division below never divides by zero.
            If pregnancy.PrePregnancy Is Nothing OrElse height.GetValueOrDefault() <= 0 Then Return Nothing
            ' The factor 703 converts pounds per square inch to kg/m². Worked case: 150 lbs at 64
            ' inches gives 703 × 150 / 4096 = 25.74, rounded to 25.7.
            Return Math.Round(703D * pregnancy.PrePregnancy.Value / (height.Value * height.Value), 1)
        End Function

        ''' <summary>
        ''' The first pregnancy that starts (at its last menstrual period, else its effective
        ''' date) after the given date, or on it when inclusive.
        ''' </summary>
        Public Function GetFirstPregancyUsingLMP(ByVal fromDate As Date, ByVal inclusive As Boolean) As cPregnancy
            ' Each pregnancy is paired with its start date, and the time is dropped from fromDate.
            ' Worked case: a pregnancy starting exactly on fromDate is returned only when
            ' inclusive is True; otherwise the earliest start after it wins, and Nothing comes
            ' back when none qualifies.
            Return cPregnancyList.Select(Function(p) New With {.Pregnancy = p, .Start = StartOf(p)}) _
                .Where(Function(x) x.Start > fromDate.Date OrElse (inclusive AndAlso x.Start = fromDate.Date)) _
                .OrderBy(Function(x) x.Start).Select(Function(x) x.Pregnancy).FirstOrDefault()
        End Function

        Private Shared Function StartOf(ByVal pregnancy As cPregnancy) As Date
            ' The menstrual date takes priority, with the date part of EffectiveDt as the
            ' fallback.
            If pregnancy.LastMenstrualPeriod IsNot Nothing Then Return pregnancy.LastMenstrualPeriodDate.Value
            Return pregnancy.EffectiveDt.Date
        End Function

#End Region

#Region "Records in a date window"

        Public Function GetBFNonBFInterviewUsingDate(ByVal beginDate As Date, ByVal endDate As Date) As ClientList(Of cInterviewPPBF)
            ' Returns a new list holding the same interview objects, so editing an item changes
            ' the participant's record, but adding to or removing from the list does not.
            Return New ClientList(Of cInterviewPPBF)(cInterviewPPBFList.Where(Function(i) InWindow(i.InterviewDt, beginDate, endDate)))
        End Function

        Public Function GetPregnancyInterviewUsingDate(ByVal beginDate As Date, ByVal endDate As Date) As ClientList(Of cInterviewPregnant)
            Return New ClientList(Of cInterviewPregnant)(cInterviewPregnantList.Where(Function(i) InWindow(i.InterviewDt, beginDate, endDate)))
        End Function

        Public Function GetAnthroUsingCollectedDate(ByVal beginDate As Date, ByVal endDate As Date) As ClientList(Of cAnthro)
            ' Uses the same window rule as the two interview lookups, applied to the collection
            ' date.
            Return New ClientList(Of cAnthro)(cAnthroList.Where(Function(a) InWindow(a.CollectedDt, beginDate, endDate)))
        End Function

        ''' <summary>
        ''' On or after the begin date and before the end date; an end of Date.MinValue leaves
        ''' the window open.
        ''' </summary>
        Private Shared Function InWindow(ByVal value As Date, ByVal beginDate As Date, ByVal endDate As Date) As Boolean
            ' Only dates are compared; times are ignored. Worked case: a window beginning on day 1
            ' and ending on day 10 includes days 1 through 9 and excludes day 10.
            Return value.Date >= beginDate.Date AndAlso (endDate = Date.MinValue OrElse value.Date < endDate.Date)
        End Function

#End Region

    End Class

End Namespace
