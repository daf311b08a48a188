Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface
Imports Xunit

''' <summary>The Pregnancy presenter's rules (access, certification dates, validation, save) in the running program.</summary>
Public Class PresenterRuleTests

    ' Validates; gives the verdict and the pane's message ids and priorities, e.g. "False: 9001  UserError".
    Private Shared Function Check(ByVal d As Driver, ByVal who As String, ByVal p As cPregnancy) As String
        ' Returns the verdict, then each pane message cut at its first colon, each with a leading
        ' space; with no messages the result is just "True:".
        Dim valid As Boolean = d.Presenter.Validate(d.Participant(who), p, False)
        ' Pumps pending UI work after validation so the pane's message list holds what Validate
        ' raised before it is read.
        Driver.Pump()
        Return valid & ":" & String.Concat(d.Messages.Select(Function(m) " " & m.Substring(0, m.IndexOf(":"c))))
    End Function

    ' A new record of the participant, complete for her category.
    Private Shared Function Record(ByVal d As Driver, ByVal who As String) As cPregnancy
        ' The weight values sit inside the 80–350 range that Validate_Pregnant checks, so a fresh
        ' record raises no weight warning.
        Dim p As New cPregnancy(True, d.Participant(who).ID) With {.PrePregnancy = 150, .WeightGained = 30, .ActualBabyNr = 1}
        ' Mary is the pregnant participant and needs due and menstrual dates; everyone else is
        ' postpartum and needs a delivery date instead.
        If who = "Mary" Then
            p.ActualBabyNr = Nothing
            ' 280 days is the furthest due date accepted; 281 fails with 10033 in
            ' Validate_Pregnant.
            p.ExpectedDeliveryDt = p.EffectiveDt.AddDays(280)
            p.LastMenstrualPeriod = p.EffectiveDt
        Else
            ' A delivery a week ago is within both the 6- and 12-month limits that
            ' Validate_Postpartum checks.
            p.ActualDeliveryDtDate = Today.AddDays(-7)
        End If
        Return p
    End Function

    <Fact>
    Public Sub Helpers_GiveMonthEndsAndRefuseEditAndDeleteOutsideTheEditWindow()
        ' CanDelete is switched on for the first unit access so the full True True True grant can
        ' be seen.
        Using d As New Driver(Sub(data) data.UnitAccess(0).CanDelete = True)
            Assert.Equal(#2/29/2024#, d.Presenter.GetMonthLastDay(#2/1/2024#))
            Assert.Equal(#2/28/2025#, d.Presenter.GetMonthLastDay(#2/28/2025#))
            ' The time of day is dropped: 3 PM on 15 April gives midnight on 30 April.
            Assert.Equal(#4/30/2026#, d.Presenter.GetMonthLastDay(#4/15/2026 3:00:00 PM#))
            Assert.Equal(#12/31/2026#, d.Presenter.GetMonthLastDay(#12/31/2026#))
            Dim access As Func(Of IUnitAccess, String) = Function(a) String.Join(" ", a.CanAdd, a.CanEdit, a.CanDelete)
            Assert.Equal("True True True", access(d.Presenter.GetAccess("AS Pregnancy")))
            ' Records under a year old keep full access; at 366 days only adding remains.
            Assert.Equal("True True True", access(d.Presenter.GetAccess("AS Pregnancy", DateTimeOffset.Now.AddDays(-364))))
            Assert.Equal("True False False", access(d.Presenter.GetAccess("AS Pregnancy", DateTimeOffset.Now.AddDays(-366))))
            Assert.Null(d.Presenter.GetAccess("AS Other"))
        End Using
    End Sub

    <Fact>
    Public Sub Navigator_AddsAndEditsOnlyWhereTheParticipantAndRecordAllow()
        ' Linda's first record is dated 400 days back, past the edit window; every other record is
        ' 30 days old.
        Using d As New Driver(Sub(data) data.Family.Participants.SelectMany(Function(p) p.cPregnancyList).ToList().ForEach(
                                  Sub(p) p.InsertDt = DateTimeOffset.Now.AddDays(If(p Is data.Family.Participants(1).cPregnancyList(0), -400, -30))))
            Dim buttons As Func(Of String) = Function() d.Find(Of Button)("btnNavigatorAdd").Enabled & " " & d.Find(Of Button)("btnNavigatorEdit").Enabled
            Assert.Equal("True False", buttons())
            d.Click("btnNext")
            Assert.Equal("True True", buttons())
            d.Click("btnPrevious")
            Assert.Equal("True False", buttons())
            ' Linda's old record can be added to but not edited; Rosa, Noah and Liam allow
            ' neither.
            For Each expected As String In {"Linda True False", "Sofia True True", "Rosa False False", "Noah False False", "Liam False False"}
                d.Choose(expected.Split(" "c)(0))
                Assert.Equal(expected, d.Panel.CurrentParticipant.FirstName & " " & buttons())
            Next
        End Using
    End Sub

    <Theory>
    <InlineData("CALENDAR", "2027-03-31")>
    <InlineData("ROLLING", "2027-02-28")>
    Public Sub Save_MovesTheCertificationEndOfAChangedPregnancyByTheFoodIssuanceCycle(ByVal cycle As String, ByVal expected As String)
        Using d As New Driver(Sub(data) data.SystemParameters.Single(Function(p) p.Name = "FI.FoodIssuanceCycle").CharacterValue = cycle)
            ' Reloads the data file, so the dates are those Save wrote, not those in memory.
            Dim ends As Func(Of String) = Function() (From c In {Driver.Load(d.DataFile).Family.Participants(0).LatestCertification}
                Select String.Format("{0:yyyy-MM-dd} {1:yyyy-MM-dd}", c.CertificationEndDt, c.CategoricalEligibilityEndDt)).Single()
            Assert.Empty(d.Answer(Sub() d.Click("btnSave"), DialogResult.OK))
            ' Saving without changes leaves both end dates where they were.
            Assert.Equal("2027-04-30 2027-04-30", ends())
            ' With a due date of 18 January 2027, CALENDAR gives an end of 31 March and ROLLING an
            ' end of 28 February, and both end dates move together.
            d.Participant("Mary").LatestPregnancyRecord.ExpectedDeliveryDtDate = #1/18/2027#
            Assert.Empty(d.Answer(Sub() d.Click("btnSave"), DialogResult.OK))
            Assert.Equal(expected & " " & expected, ends())
        End Using
    End Sub

    <Fact>
    Public Sub Validate_Pregnant_RequiresDatesAndWeightAndChecksEddAndBabies()
        Using d As New Driver()
            ' A blank record raises three 9001 required-field errors.
            Assert.Equal("False: 9001  UserError 9001  UserError 9001  UserError", Check(d, "Mary", New cPregnancy(True, d.Participant("Mary").ID)))
            Dim p As cPregnancy = Record(d, "Mary")
            Assert.Equal("True:", Check(d, "Mary", p))
            p.ExpectedDeliveryDt = p.EffectiveDt.AddDays(281)
            Assert.Equal("False: 10033  UserError", Check(d, "Mary", p))
            p = Record(d, "Mary")
            For Each weight As Decimal In {79.9D, 80D, 350D, 350.1D}
                p.PrePregnancy = weight
                ' 80 and 350 pass silently; 79.9 and 350.1 only warn with 10031, so the record
                ' stays valid.
                Assert.Equal(If(weight = 80 OrElse weight = 350, "True:", "True: 10031  Warning"), Check(d, "Mary", p))
            Next
            p = Record(d, "Mary")
            p.MultifetalIn = True
            p.ExpectedBabyNr = 1
            ' A multifetal pregnancy expecting one baby fails with 10062.
            Assert.Equal("False: 10062  UserError", Check(d, "Mary", p))
            p.ExpectedBabyNr = 2
            Assert.Equal("True:", Check(d, "Mary", p))
            p.MultifetalIn = False
            p.ActualBabyNr = 2
            Assert.Equal("False: 9133  UserError", Check(d, "Mary", p))
            ' Validation clears ExpectedBabyNr once MultifetalIn is False, even though it was 2
            ' before.
            Assert.Null(p.ExpectedBabyNr)
        End Using
    End Sub

    <Fact>
    Public Sub Validate_Postpartum_RequiresADeliveryDateNoOlderThanTheCategoryAllows()
        ' Linda's stored record is given a delivery 13 months ago, beyond her 12-month limit, and
        ' no due date.
        Using d As New Driver(Sub(data)
                                  Dim linda As cPregnancy = data.Family.Participants(1).cPregnancyList(0)
                                  linda.ActualDeliveryDt = New DateTimeOffset(Today.AddMonths(-13))
                                  linda.ExpectedDeliveryDt = Nothing
                              End Sub)
            Dim p As cPregnancy = Record(d, "Linda")
            p.ActualDeliveryDt = Nothing
            Assert.Equal("False: 9001  UserError", Check(d, "Linda", p))
            For Each who As String In {"Linda", "Sofia"}
                ' Linda's category allows a delivery up to 12 months old and Sofia's up to 6;
                ' exactly that many months passes, and one day more fails with 9603.
                Dim months As Integer = If(who = "Linda", 12, 6)
                p = Record(d, who)
                p.ActualDeliveryDtDate = Today.AddMonths(-months)
                Assert.Equal("True:", Check(d, who, p))
                p.ActualDeliveryDtDate = Today.AddMonths(-months).AddDays(-1)
                Assert.Equal("False: 9603  UserError", Check(d, who, p))
                Assert.Equal("9603  UserError: Actual Delivery Date cannot be more than " & months & " months before today.", d.Messages.Single())
            Next
            Dim loaded As cPregnancy = d.Participant("Linda").LatestPregnancyRecord
            ' The stored record, delivered 13 months ago, stays valid and only reports 4415, where
            ' a new record would fail with 9603.
            Assert.Equal("True: 4415  Information", Check(d, "Linda", loaded))
            Assert.Equal("4415  Information: This pregnancy is complete: ADD is completed.", d.Messages.Single())
        End Using
    End Sub

End Class
