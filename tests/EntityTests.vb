Imports TALMEBEX.ClinicServicesDataModule
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Xunit

''' <summary>The rules of the entities and of the data service, on plain objects and copies of the data file.</summary>
Public Class EntityTests

    ''' <summary>
    ''' The data file is looked up next to the test assembly. Tests that only read it load it
    ''' directly, and the save test works on a temporary copy so this shared file is never written.
    ''' </summary>
    Private Shared ReadOnly DataFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ClinicData.xml")

    ''' <summary>
    ''' Sets all five child lists to empty ClientLists so that the query methods and the Add calls
    ''' below never meet a Nothing list. If born is omitted, BirthDt gets Nothing, which for Date is
    ''' Date.MinValue.
    ''' </summary>
    Private Shared Function Person(ByVal category As String, Optional ByVal born As Date = Nothing) As cParticipant
        Return New cParticipant With {.CategoryCd = category, .BirthDt = born, .cPregnancyList = New ClientList(Of cPregnancy),
            .cParticipantStatusList = New ClientList(Of cParticipantStatus), .cAnthroList = New ClientList(Of cAnthro),
            .cInterviewPPBFList = New ClientList(Of cInterviewPPBF), .cInterviewPregnantList = New ClientList(Of cInterviewPregnant)}
    End Function

    ''' <summary>
    ''' Each computation reads only its own source field, so both can be set at once and disagree.
    ''' An LMP of 1/10/2026 gives an EDD 280 days later, 10/17/2026, while an EDD of 3/1/2027 gives
    ''' an LMP 280 days earlier, 5/25/2026.
    ''' </summary>
    <Fact>
    Public Sub DeliveryDateAndLastMenstrualPeriod_Are280DaysApart()
        Dim p As New cPregnancy()
        ' With neither date set, both computations return Nothing rather than a default date.
        Assert.Null(p.ComputeExpDelDate())
        Assert.Null(p.ComputeLastMenstDate())
        p.LastMenstrualPeriodDate = #1/10/2026#
        Assert.Equal(#10/17/2026#, p.ComputeExpDelDate().Value.Date)
        p.ExpectedDeliveryDtDate = #3/1/2027#
        Assert.Equal(#5/25/2026#, p.ComputeLastMenstDate().Value.Date)
    End Sub

    ''' <summary>
    ''' Gestation is counted in whole weeks from the LMP to the infant's birth if given, else to the
    ''' actual delivery, else to today. For example, 104 days is 14 weeks with 6 days dropped.
    ''' </summary>
    <Fact>
    Public Sub WeeksGestation_RunFromLmpToInfantBirthElseDeliveryElseToday()
        Dim p As New cPregnancy With {.LastMenstrualPeriodDate = Today.AddDays(-104)}
        Dim mom As cParticipant = Person("P")
        mom.cPregnancyList.Add(p)
        Assert.Equal(14, p.CalcWksGestation(Nothing))
        Assert.Equal(14, mom.WeeksGestation)
        ' WeeksGestation on the participant answers only for the pregnant category. Once the
        ' category becomes "B" it is Nothing even though the record still has an LMP.
        mom.CategoryCd = "B"
        Assert.Null(mom.WeeksGestation)
        ' A delivery 35 days ago ends the span: 104 − 35 = 69 days, which is 9 weeks.
        p.ActualDeliveryDtDate = Today.AddDays(-35)
        Assert.Equal(9, p.CalcWksGestation(Nothing))
        ' The infant's birth date overrides the delivery date: 104 − 42 = 62 days gives 8 weeks. A
        ' birth on the LMP day gives 0, and a birth one day before it gives a negative span, which
        ' returns Nothing.
        Assert.Equal(8, p.CalcWksGestation(New cParticipant With {.BirthDt = Today.AddDays(-42)}))
        Assert.Equal(0, p.CalcWksGestation(New cParticipant With {.BirthDt = Today.AddDays(-104)}))
        Assert.Null(p.CalcWksGestation(New cParticipant With {.BirthDt = Today.AddDays(-105)}))
        p.LastMenstrualPeriod = Nothing
        Assert.Null(p.CalcWksGestation(Nothing))
    End Sub

    ''' <summary>
    ''' The BMI uses the height from the latest-collected anthro record that has a height. Here that
    ''' is 64 in (3/1), whatever order the records were added in, and the 5/1 record without a
    ''' height is skipped. 703 × 150 ÷ 64² = 25.74, rounded to 25.7. The 60 in and 58 in records
    ''' would give 29.3 and 31.3.
    ''' </summary>
    <Fact>
    Public Sub PregnancyBmi_UsesLatestMeasuredHeight()
        Dim mom As cParticipant = Person("P")
        Dim p As New cPregnancy With {.PrePregnancy = 150}
        Assert.Null(mom.PregnancyBMIAfterpregnancy(p))
        mom.cAnthroList.Add(New cAnthro With {.CollectedDt = #1/1/2026#, .HeightInches = 60})
        mom.cAnthroList.Add(New cAnthro With {.CollectedDt = #3/1/2026#, .HeightInches = 64})
        mom.cAnthroList.Add(New cAnthro With {.CollectedDt = #2/1/2026#, .HeightInches = 58})
        mom.cAnthroList.Add(New cAnthro With {.CollectedDt = #5/1/2026#})
        Assert.Equal(25.7D, mom.PregnancyBMIAfterpregnancy(p))
        p.PrePregnancy = Nothing
        Assert.Null(mom.PregnancyBMIAfterpregnancy(p))
    End Sub

    ''' <summary>
    ''' Weights are stored in pounds (PrepregnancyWtLB, WeightGain) and the other properties convert
    ''' them, rounded to one decimal. 150 lb × 0.45359237 = 68.04, giving 68.0 kg, and 30 lb gives
    ''' 13.6 kg.
    ''' </summary>
    <Fact>
    Public Sub Weights_AreStoredInPoundsAndConvertToKilogramsBothWays()
        Dim p As New cPregnancy With {.PrepregnancyWtLB = 150, .WeightGain = 30}
        Assert.Equal(150D, p.PrePregnancy)
        Assert.Equal(30D, p.WeightGained)
        Assert.Equal(68.0D, p.PrePregnancyKg)
        Assert.Equal(13.6D, p.WeightGainedKg)
        ' 68.0 kg converts to about 149.9 lb, yet 150 remains. Writing back the kilogram value
        ' already shown leaves the stored pounds as they were.
        p.PrePregnancyKg = 68.0D
        Assert.Equal(150D, p.PrepregnancyWtLB)
        ' New kilogram values are converted back: 70 kg gives 154.3 lb and 10 kg gives 22.0 lb.
        p.PrePregnancyKg = 70D
        p.WeightGainedKg = 10D
        Assert.Equal(154.3D, p.PrepregnancyWtLB)
        Assert.Equal(22.0D, p.WeightGain)
        p.WeightGainedKg = Nothing
        Assert.Null(p.WeightGained)
    End Sub

    <Fact>
    Public Sub LoadedRecord_TracksEditsAgainstItsOriginalValues()
        ' A freshly loaded record, and its family, report neither new nor changed.
        Dim family As cBenefitFamily = New ClinicDataService(DataFile).BenefitFamily
        Dim p As cPregnancy = family.Participants(0).LatestPregnancyRecord
        Dim raised As New List(Of String)
        AddHandler p.PropertyChanged, Sub(s, e) raised.Add(e.PropertyName)
        Assert.False(p.isNew OrElse p.isChanged OrElse family.IsChanged)
        ' Change is judged against the loaded values and not against the act of assigning. Writing
        ' back equal values, clearing an already empty delivery date, and setting the weight to
        ' the 150 the record already holds raise no event and leave isChanged false.
        p.ExpectedDeliveryDtDate = p.ExpectedDeliveryDtDate
        p.LastMenstrualPeriodDate = p.LastMenstrualPeriodDate
        p.ActualDeliveryDtDate = Nothing
        p.PrePregnancy = 150
        Assert.False(p.isChanged)
        Assert.Empty(raised)
        ' The Date wrapper stores a DateTimeOffset built from the date, and the event names the
        ' underlying ExpectedDeliveryDt property.
        p.ExpectedDeliveryDtDate = #3/1/2027#
        Assert.Equal(New DateTimeOffset(#3/1/2027#), p.ExpectedDeliveryDt.Value)
        Assert.True(p.isChanged AndAlso family.IsChanged)
        Assert.Equal("ExpectedDeliveryDt", raised.Single())
        ' ExpectedDeliveryDtAsSaved still holds the loaded 3/8/2027 until AcceptChanges runs.
        Assert.Equal(#3/8/2027#, p.ExpectedDeliveryDtAsSaved.Value.Date)
        ' AcceptChanges makes the current values the new originals, so the record and the family
        ' both report unchanged again.
        p.AcceptChanges()
        Assert.False(p.isChanged OrElse family.IsChanged)
        Assert.Equal(p.ExpectedDeliveryDt, CType(p.OriginalValues("ExpectedDeliveryDt"), DateTimeOffset?))
        ' Adding to a child list also marks the record changed.
        p.cInfantBornList.Add(New cInfantBorn With {.InfantFullName = "Ian Sample"})
        Assert.True(p.isChanged)
    End Sub

    <Fact>
    Public Sub DateQueries_WindowIsBeginInclusiveEndExclusiveAndNextPregnancyStartsAtLmp()
        Dim p As cParticipant = Person("B")
        For Each day As Date In {#1/1/2026#, #2/1/2026#, #3/1/2026#}
            p.cInterviewPPBFList.Add(New cInterviewPPBF With {.InterviewDt = day})
            p.cInterviewPregnantList.Add(New cInterviewPregnant With {.InterviewDt = day})
            p.cAnthroList.Add(New cAnthro With {.CollectedDt = day})
        Next
        ' The interview and anthro windows include the begin date and exclude the end date, so 1/1
        ' to 3/1 returns 1/1 and 2/1.
        Assert.Equal({#1/1/2026#, #2/1/2026#}, p.GetBFNonBFInterviewUsingDate(#1/1/2026#, #3/1/2026#).Select(Function(i) i.InterviewDt))
        ' An end of Date.MinValue leaves the window open-ended, and the begin date 1/2 drops only
        ' 1/1.
        Assert.Equal({#2/1/2026#, #3/1/2026#}, p.GetPregnancyInterviewUsingDate(#1/2/2026#, Date.MinValue).Select(Function(i) i.InterviewDt))
        Assert.Equal({#2/1/2026#}, p.GetAnthroUsingCollectedDate(#2/1/2026#, #3/1/2026#).Select(Function(a) a.CollectedDt))
        Dim first As New cPregnancy With {.LastMenstrualPeriodDate = #1/10/2026#, .EffectiveDt = New DateTimeOffset(#3/1/2026#)}
        Dim noLmp As New cPregnancy With {.EffectiveDt = New DateTimeOffset(#2/1/2026#)}
        Dim last As New cPregnancy With {.LastMenstrualPeriodDate = #6/1/2026#, .EffectiveDt = New DateTimeOffset(#6/5/2026#)}
        ' A pregnancy starts at its LMP, or at its EffectiveDt when it has no LMP, and the
        ' earliest qualifying start wins whatever the list order. True accepts a start on the
        ' given date, while False needs one strictly after it. For 1/10 with False, noLmp (2/1)
        ' beats last (6/1), and nothing starts after 6/1.
        p.cPregnancyList = New ClientList(Of cPregnancy)({last, noLmp, first})
        Assert.Same(first, p.GetFirstPregancyUsingLMP(#1/10/2026#, True))
        Assert.Same(noLmp, p.GetFirstPregancyUsingLMP(#1/10/2026#, False))
        Assert.Same(last, p.GetFirstPregancyUsingLMP(#2/1/2026#, False))
        Assert.Null(p.GetFirstPregancyUsingLMP(#6/1/2026#, False))
    End Sub

    <Fact>
    Public Sub CategoriesAgeAndStatus_DecideWhoIsCurrentAndPending()
        ' Codes are compared ignoring case and surrounding blanks, so "p " counts as P. Each code
        ' sets exactly one of the five flags, in the order of "PBNIC".
        For Each code As String In {"P", "B", "N", "I", "C"}
            Dim x As cParticipant = Person(code.ToLower() & " ")
            Dim flags As Boolean() = {x.IsPregnant, x.IsBreastfeeding, x.IsNotBreastfeeding, x.IsInfant, x.IsChild}
            Assert.Equal(code, String.Concat("PBNIC".Where(Function(c, i) flags(i))))
        Next
        ' A child turns over-aged on the day it is exactly 5 years old, not a day before. The
        ' pregnant woman aged 30 is not over-aged.
        Dim aged As cParticipant = Person("C", Today.AddYears(-5))
        Dim child As cParticipant = Person("C", Today.AddYears(-5).AddDays(1))
        Dim mom As cParticipant = Person("P", Today.AddYears(-30))
        Dim dead As cParticipant = Person("I")
        dead.DeceasedIn = True
        Assert.True(aged.IsOverAged)
        Assert.False(child.IsOverAged OrElse mom.IsOverAged)
        Dim family As New cBenefitFamily With {.Participants = New ClientList(Of cParticipant)({aged, child, mom, dead})}
        ' CurrentParticipants drops the over-aged and the deceased and keeps the others in list
        ' order.
        Assert.Equal({child, mom}, family.CurrentParticipants)
        Assert.Equal({aged, child, mom, dead}, family.CurrentParticipantsIncludingDeceasedAndOveraged)
        ' Without any status record the participant counts as pending.
        Assert.True(mom.IsPendingStatus)
        Dim active As New cParticipantStatus With {.WICStatusCd = "A", .EffectiveDt = Today.AddDays(-10)}
        Dim closing As New cParticipantStatus With {.WICStatusCd = "T", .EffectiveDt = Today.AddDays(5)}
        ' The current status is the latest one effective on or before today, and the most recent
        ' is the latest overall, whatever the list order. The participant stays pending while the
        ' latest status still lies in the future and stops once it takes effect.
        mom.cParticipantStatusList = New ClientList(Of cParticipantStatus)({closing, active})
        Assert.Same(active, mom.CurrentParticipantStatus)
        Assert.Same(closing, mom.MostRecentParticipantStatus)
        Assert.True(mom.IsPendingStatus)
        closing.EffectiveDt = Today.AddDays(-1)
        Assert.Same(closing, mom.CurrentParticipantStatus)
        Assert.False(mom.IsPendingStatus)
    End Sub

    <Fact>
    Public Sub Lookups_MatchEveryPropertyAndCodesIgnoreCaseAndBlanks()
        Dim infants As New ClientList(Of cInfantBorn)
        ' Builds Emma 3/15, Noah 3/16, Noah 3/15 and a second Noah 3/15.
        For Each item As String In {"Emma15", "Noah16", "Noah15", "Noah15"}
            infants.Add(New cInfantBorn With {.InfantFullName = item.Substring(0, 4), .BirthDate = New Date(2026, 3, CInt(item.Substring(4)))})
        Next
        ' Every key in the table must match. Items 2 and 3 both do, and the first of them is
        ' returned as the same object.
        Assert.Same(infants(2), infants.FindFirstInTheList(New Hashtable From {{"InfantFullName", "Noah"}, {"BirthDate", #3/15/2026#}}))
        ' A name match alone is not enough, so Emma on 3/16 finds nothing.
        Assert.Null(infants.FindFirstInTheList(New Hashtable From {{"InfantFullName", "Emma"}, {"BirthDate", #3/16/2026#}}))
        ' IsEqual trims and ignores case (" p " equals "P"). Two Nothing values are equal, while
        ' Nothing and "" are unequal in either order.
        Assert.Equal("True False True False False", String.Join(" ", " p ".IsEqual("P"), "P".IsEqual("B"),
            WICExtensions.IsEqual(Nothing, Nothing), WICExtensions.IsEqual(Nothing, ""), "".IsEqual(Nothing)))
    End Sub

    <Fact>
    Public Sub DataService_CopiesMessagesAndSavesValuesStampingOnlyNewAndChangedRecords()
        ' The service saves into a temporary copy, and Finally deletes it even when an assertion
        ' fails.
        Dim file As String = IO.Path.GetTempFileName()
        Try
            IO.File.Copy(DataFile, file, True)
            Dim service As New ClinicDataService(file)
            ' GetErrorMessage hands out a separate object each time. Editing one leaves the next
            ' call's text, with its {0} placeholder, unchanged.
            service.GetErrorMessage(9001).PublicErrorDc = "formatted"
            Dim message As cErrorMessage = service.GetErrorMessage(9001)
            Assert.Equal("{0} is required. UserError", message.PublicErrorDc & " " & message.MessageBoxType.ToString())
            Dim mary As cParticipant = service.BenefitFamily.Participants(0)
            Dim latest As cPregnancy = mary.LatestPregnancyRecord
            Dim added As New cPregnancy(True, mary.ID) With {.PrePregnancy = 155}
            ' The −5 hour offset is checked below in round-trip "o" format, so the save must keep
            ' the offset and not only the local time.
            Dim edd As New DateTimeOffset(2027, 3, 9, 0, 0, 0, TimeSpan.FromHours(-5))
            latest.ExpectedDeliveryDt = edd
            latest.LastMenstrualPeriod = Nothing
            mary.cPregnancyList.Add(added)
            ' Lowered by a second so that a stamp taken in the same second still falls inside the
            ' range. The stamps are compared with UTC time.
            Dim before As Date = Date.UtcNow.AddSeconds(-1)
            service.SaveBenefitFamily()
            Assert.False(added.isNew OrElse added.isChanged OrElse latest.isChanged)
            ' A second service reloads the file, so the checks see what was written and not the
            ' objects in memory.
            Dim saved As ClientList(Of cPregnancy) = New ClinicDataService(file).BenefitFamily.Participants(0).cPregnancyList
            Assert.Equal(edd.ToString("o"), saved(1).ExpectedDeliveryDt.Value.ToString("o"))
            Assert.Null(saved(1).LastMenstrualPeriod)
            Assert.Equal(155D, saved(2).PrePregnancy)
            ' The untouched first record keeps the stamp and user from the file. Only the changed
            ' and the new record get the current UTC time and Environment.UserName.
            Assert.Equal(#2/1/2024 3:00:00 PM# & " jdoe", saved(0).ModifyDt & " " & saved(0).ModifiedUserName)
            For Each p As cPregnancy In {saved(1), saved(2)}
                Assert.InRange(p.ModifyDt, before, Date.UtcNow)
                Assert.Equal(Environment.UserName, p.ModifiedUserName)
            Next
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
