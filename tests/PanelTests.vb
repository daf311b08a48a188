Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports Xunit
Imports TALMEBEX.Infrastructure.Control

''' <summary>
''' The Pregnancy panel's tasks, driven through the shell as a user drives them.
''' </summary>
Public Class PanelTests

    ''' <summary>
    ''' On start the first participant, Mary, is shown with her records oldest first. The first
    ''' record, 02/01/2024, is in view in pounds and stays read-only until Edit is clicked.
    ''' </summary>
    <Fact>
    Public Sub OpenPanel_ShowsHeaderRecordsAndFieldsReadOnlyInPounds()
        Using d As New Driver()
            Assert.Equal("Mary Sample", d.Panel.CurrentParticipant.FullNameFirstNameFirst)
            Assert.Equal("Pregnant", d.Find(Of Label)("lblCategoryData").Text)
            Assert.Equal("04/12/1995", d.Find(Of Label)("lblDOBData").Text)
            Assert.Equal("Active", d.Find(Of Label)("lblWICStatusData").Text)
            Assert.Equal("04/30/2027", d.Find(Of Label)("lblCertEndData").Text)
            ' The record combo holds the cPregnancy objects themselves, shown by ShortDate, and
            ' header dates use MM/dd/yyyy.
            Assert.Equal(New String() {"02/01/2024", "07/10/2026"}, d.Find(Of ComboBox)("cboRecords").Items.Cast(Of cPregnancy)().Select(Function(p) p.ShortDate).ToArray())
            Assert.Equal("142", d.Find(Of TextBox)("txtPrePregnancyWeight").Text)
            Assert.Equal("lbs", d.Find(Of Label)("lblWeighttype").Text)
            Assert.True(d.Find(Of TextBox)("txtPrePregnancyWeight").ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub ChooseParticipant_PanelAndAccessFollow()
        Using d As New Driver()
            ' Moving Mary to her second record first shows, when she is chosen again, that the
            ' panel reopens at her first record rather than keeping the position.
            d.Click("btnNext")
            d.Choose("Linda")
            Assert.Equal(24.4D, d.Participant("Mary").cPregnancyList(0).PrePregnancyBMI)
            Assert.Equal("Breastfeeding", d.Find(Of Label)("lblCategoryData").Text)
            ' Linda's breastfeeding record shows its actual delivery date and its infants born
            ' list.
            Assert.Equal("03/15/2026", d.Find(Of WICDateTimePicker)("DtActualDelDate").Text)
            Assert.Equal(New String() {"Noah Example"}, d.Find(Of ListBox)("lstPopup").Items.Cast(Of cInfantBorn)().Select(Function(i) i.InfantFullName).ToArray())
            ' Add and Edit are enabled for a woman and disabled for an infant.
            Assert.True(d.Find(Of Button)("btnNavigatorAdd").Enabled)
            Assert.True(d.Find(Of Button)("btnNavigatorEdit").Enabled)
            d.Choose("Noah")
            Assert.Equal("Infant", d.Find(Of Label)("lblCategoryData").Text)
            Assert.False(d.Find(Of Button)("btnNavigatorAdd").Enabled)
            Assert.False(d.Find(Of Button)("btnNavigatorEdit").Enabled)
            ' For an infant the pregnancy fields are blanked, not left holding the previous
            ' participant's values.
            For Each field As String In New String() {"dtmExpecDelDate", "DtActualDelDate", "txtActualBabyNr", "lblWeeksGestationData", "lblmodifiedDate"}
                Assert.Equal("", d.Find(Of Control)(field).Text.Trim())
            Next
            d.Choose("Mary")
            Assert.Equal("02/01/2024", d.Find(Of ComboBox)("cboRecords").Text)
            ' Coming back to Linda rebinds her single infant without duplicating it.
            d.Choose("Linda")
            Assert.Equal(1, d.Find(Of ListBox)("lstPopup").Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub MoveBetweenRecords_FieldsBmiAndWeeksFollow()
        Using d As New Driver()
            d.Click("btnNext")
            ' Mary's later record shows EDD 3/8/2027 and 150 lb with BMI 25.7. Its weeks are
            ' counted to today from the LMP of 6/1/2026, with integer division.
            Assert.Equal("03/08/2027", d.Find(Of WICDateTimePicker)("dtmExpecDelDate").Text)
            Assert.Equal("150", d.Find(Of TextBox)("txtPrePregnancyWeight").Text)
            Assert.Equal("25.7", d.Find(Of Label)("lblPrePregnancyBMIData").Text)
            Assert.Equal(((Today - #6/1/2026#).Days \ 7).ToString(), d.Find(Of Label)("lblWeeksGestationData").Text)
            ' The earlier record shows 142 lb with BMI 24.4. Its fixed 39 weeks show that its span
            ' ends at a recorded date and not today.
            d.Click("btnPrevious")
            Assert.Equal("142", d.Find(Of TextBox)("txtPrePregnancyWeight").Text)
            Assert.Equal("24.4", d.Find(Of Label)("lblPrePregnancyBMIData").Text)
            Assert.Equal("39", d.Find(Of Label)("lblWeeksGestationData").Text)
        End Using
    End Sub

    <Fact>
    Public Sub Metric_WeightBoxesShowKilogramsOfTheSameValues()
        Using d As New Driver()
            d.Find(Of RadioButton)("rdMetric").Checked = True
            ' Checked is set directly and not through the driver's click helper, so Pump runs
            ' before the boxes are read.
            Driver.Pump()
            ' The boxes convert the stored pounds: 142 × 0.45359237 = 64.41, shown as 64.4.
            ' Switching back shows the same 142 because the stored value itself is never changed.
            Assert.Equal("64.4", d.Find(Of TextBox)("txtPrePregnancyWeight").Text)
            Assert.Equal("12.7", d.Find(Of TextBox)("txtWeightGained").Text)
            Assert.Equal("kg", d.Find(Of Label)("lblWeighttype").Text)
            d.Find(Of RadioButton)("rdEnglish").Checked = True
            Driver.Pump()
            Assert.Equal("142", d.Find(Of TextBox)("txtPrePregnancyWeight").Text)
            Assert.Equal("lbs", d.Find(Of Label)("lblWeightgainedthispreg").Text)
        End Using
    End Sub

    <Fact>
    Public Sub AddRecord_ConfirmsUnderTwelveMonthsAndCreatesThroughPresenter()
        ' The setup action moves Mary's latest record to two months ago before the panel starts,
        ' so Add falls inside the 12-month window and asks for confirmation.
        Using d As New Driver(Sub(data) data.Family.Participants(0).cPregnancyList(1).EffectiveDt = DateTimeOffset.Now.AddMonths(-2))
            Dim records As ComboBox = d.Find(Of ComboBox)("cboRecords")
            ' Cancel leaves the two records in place. OK adds a third record that is new, belongs
            ' to Mary's ID, becomes the current record and opens its fields for editing.
            Dim texts = d.Answer(Sub() d.Click("btnNavigatorAdd"), DialogResult.Cancel)
            Assert.Equal("The latest Pregnancy Date is less than 12 months old. Add a new pregnancy record?", texts.Single())
            Assert.Equal(2, records.Items.Count)
            d.Answer(Sub() d.Click("btnNavigatorAdd"), DialogResult.OK)
            Assert.Equal(3, records.Items.Count)
            Dim added = d.Panel.CurrentPregnancy
            Assert.True(added.isNew)
            Assert.Equal(d.Participant("Mary").ID, added.ParticipantID)
            Assert.False(d.Find(Of TextBox)("txtPrePregnancyWeight").ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub EditRecord_OpensFieldsMarksRequiredAndLocksNavigationWhileInvalid()
        Using d As New Driver()
            d.Click("btnNext")
            d.Click("btnNavigatorEdit")
            Assert.False(d.Find(Of TextBox)("txtPrePregnancyWeight").ReadOnly)
            ' Required fields get red labels. For Mary's record these are the pre-pregnancy weight
            ' and the EDD, not the actual delivery date.
            Assert.Equal(Color.Red, d.Find(Of Label)("lblPrePregnancy").ForeColor)
            Assert.Equal(Color.Red, d.Find(Of Label)("lblExpDelDate").ForeColor)
            Assert.NotEqual(Color.Red, d.Find(Of Label)("lblActualDelDate").ForeColor)
            Assert.True(d.Find(Of Button)("btnPrevious").Enabled)
            ' Clearing a required field posts message 9001 naming the field to the pane and
            ' disables record navigation. Entering a value enables it again.
            d.Type("txtPrePregnancyWeight", "")
            Assert.Contains("9001  UserError: Pre-Pregnancy Weight is required.", d.Messages)
            Assert.False(d.Find(Of Button)("btnPrevious").Enabled)
            d.Type("txtPrePregnancyWeight", "151")
            Assert.True(d.Find(Of Button)("btnPrevious").Enabled)
            ' For Sofia's record the required set differs: the actual delivery date is required
            ' and the weight is not. The record combo is locked while the record is invalid.
            d.Choose("Sofia")
            d.Click("btnNavigatorEdit")
            Assert.Equal(Color.Red, d.Find(Of Label)("lblActualDelDate").ForeColor)
            Assert.NotEqual(Color.Red, d.Find(Of Label)("lblPrePregnancy").ForeColor)
            Assert.Contains("9001  UserError: Actual Delivery Date is required.", d.Messages)
            Assert.False(d.Find(Of ComboBox)("cboRecords").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub EddAndLmp_EachComputesTheOtherAndAChangedEddAsksFirst()
        Using d As New Driver()
            d.Choose("Linda")
            d.Answer(Sub() d.Click("btnNavigatorAdd"), DialogResult.OK)
            ' An LMP 70 days ago gives an EDD 280 days after it, today + 210. The date is written
            ' both to the record and to its picker.
            d.EnterDate("dtLastMenstualPeriod", Today.AddDays(-70))
            Assert.Equal(Today.AddDays(210), d.Panel.CurrentPregnancy.ExpectedDeliveryDtDate.Value)
            Assert.Equal(Today.AddDays(210).ToString("MM/dd/yyyy"), d.Find(Of WICDateTimePicker)("dtmExpecDelDate").Text)
            d.Choose("Mary")
            d.Click("btnNext")
            d.Click("btnNavigatorEdit")
            ' Changing the EDD of an existing record asks first. No keeps the LMP at 6/1/2026,
            ' even though 3/15/2027 − 280 would be 6/8/2026. Yes gives 3/22/2027 − 280 =
            ' 6/15/2026, and the weeks are recounted from it.
            Dim texts = d.Answer(Sub() d.EnterDate("dtmExpecDelDate", #3/15/2027#), DialogResult.No)
            Assert.Equal("The Expected Delivery Date has changed. Recalculate the Last Menstrual Period from it?", texts.Single())
            Assert.Equal(#6/1/2026#, d.Panel.CurrentPregnancy.LastMenstrualPeriodDate.Value)
            d.Answer(Sub() d.EnterDate("dtmExpecDelDate", #3/22/2027#), DialogResult.Yes)
            Assert.Equal(#6/15/2026#, d.Panel.CurrentPregnancy.LastMenstrualPeriodDate.Value)
            Assert.Equal("06/15/2026", d.Find(Of WICDateTimePicker)("dtLastMenstualPeriod").Text)
            Assert.Equal(((Today - #6/15/2026#).Days \ 7).ToString(), d.Find(Of Label)("lblWeeksGestationData").Text)
        End Using
    End Sub

    <Fact>
    Public Sub ValidationMessages_ListedInThePaneAndUserErrorsBlockSave()
        Using d As New Driver()
            d.Choose("Linda")
            d.Click("btnNavigatorEdit")
            ' Pane lines read as the number, two spaces, the type, a colon and the text.
            Assert.Contains("4415  Information: This pregnancy is complete: Today is more than 60 days after the EDD.", d.Messages)
            d.Choose("Mary")
            d.Click("btnNext")
            d.Click("btnNavigatorEdit")
            ' An out-of-range weight posts only a warning, while one expected baby with multifetal
            ' ticked posts user error 10062.
            d.Type("txtPrePregnancyWeight", "400")
            Assert.Contains("10031  Warning: Pre-Pregnancy Weight is outside the expected range. Please check it.", d.Messages)
            d.Tick("ChkMultifetalGestation", True)
            d.Type("txtExpectedBabiesNr", "1")
            Assert.Contains("10062  UserError: # Expected Babies must be from 2 to 10.", d.Messages)
            ' The file text is read first so that it can be compared with the text after a blocked
            ' save.
            Dim saved As String = IO.File.ReadAllText(d.DataFile)
            Dim texts = d.Answer(Sub() d.Click("btnSave"), DialogResult.OK)
            ' The save dialog lists only the user errors, one per line, and the file stays as it
            ' was.
            Assert.Equal("# Expected Babies must be from 2 to 10." & Environment.NewLine, texts.Single())
            Assert.Equal(saved, IO.File.ReadAllText(d.DataFile))
        End Using
    End Sub

    <Fact>
    Public Sub PrePregnancyBmi_ComputedFromTheWeightEntered()
        Using d As New Driver()
            d.Click("btnNext")
            d.Click("btnNavigatorEdit")
            ' The BMI label and the record both follow the typed weight. The height that gives
            ' 25.7 for 150 lb gives 30.9 for 180 lb.
            d.Type("txtPrePregnancyWeight", "180")
            Assert.Equal("30.9", d.Find(Of Label)("lblPrePregnancyBMIData").Text)
            Assert.Equal(30.9D, d.Panel.CurrentPregnancy.PrePregnancyBMI.Value)
        End Using
    End Sub

    <Fact>
    Public Sub MultifetalGestation_AddsAndRemovesRisk335InTheLmpWindow()
        Using d As New Driver()
            ' GetRiskId looks up the Guid for risk code "335". The assertions compare by that
            ' Guid.
            Dim risk335 As Guid = d.Presenter.GetRiskId("335")
            Dim mary As cParticipant = d.Participant("Mary")
            d.Click("btnNext")
            d.Click("btnNavigatorEdit")
            ' Ticking adds the risk to Mary's single pregnant interview and leaves her anthro
            ' record's InadequateWeightGainIn empty. Unticking removes the risk and moves it to
            ' cPregnantInterviewRiskDeletedList.
            d.Tick("ChkMultifetalGestation", True)
            Dim interview As cInterviewPregnant = mary.cInterviewPregnantList.Single()
            Assert.Contains(risk335, interview.cPregnantInterviewRiskList.Select(Function(r) r.PRC_ID))
            Assert.Null(mary.cAnthroList.Single().InadequateWeightGainIn)
            d.Tick("ChkMultifetalGestation", False)
            Assert.DoesNotContain(risk335, interview.cPregnantInterviewRiskList.Select(Function(r) r.PRC_ID))
            Assert.Equal(risk335, interview.cPregnantInterviewRiskDeletedList.Single().PRC_ID)
            ' For Sofia the risk goes to her postpartum interview instead, and ComplicationsIn is
            ' set to True.
            d.Choose("Sofia")
            d.Click("btnNavigatorEdit")
            d.Tick("ChkMultifetalGestation", True)
            Dim postpartum As cInterviewPPBF = d.Participant("Sofia").cInterviewPPBFList.Single()
            Assert.Equal(risk335, postpartum.cPPBFInterviewRiskList.Single().PRC_ID)
            Assert.True(postpartum.ComplicationsIn.Value)
        End Using
    End Sub

    <Fact>
    Public Sub NoLiveBirth_ClearsAndLocksTheLiveInfantsCount()
        Using d As New Driver()
            d.Choose("Linda")
            d.Click("btnNavigatorEdit")
            Assert.False(d.Find(Of TextBox)("txtActualBabyNr").ReadOnly)
            ' Ticking the termination box empties the live infants count and makes it read-only.
            d.Tick("chkPregnancyTermination", True)
            Assert.Equal("", d.Find(Of TextBox)("txtActualBabyNr").Text)
            Assert.True(d.Find(Of TextBox)("txtActualBabyNr").ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub AddInfantsBorn_PopUpListsTheFamilysInfantsAndTheChosenFillTheRecord()
        Using d As New Driver()
            d.Choose("Sofia")
            d.Click("btnNavigatorEdit")
            Dim offered As String() = Nothing
            ' OnDialog receives the popup before the answer is given. It records the infants
            ' offered and checks Emma.
            d.OnDialog = Sub(popup)
                             Dim infants As CheckedListBox = DirectCast(popup.Controls.Find("lstInfants", True).Single(), CheckedListBox)
                             offered = infants.Items.Cast(Of cParticipant)().Select(Function(p) p.FirstName).ToArray()
                             infants.SetItemChecked(Array.IndexOf(offered, "Emma"), True)
                         End Sub
            ' btnAdd is looked up inside grpInfantsBorn, so any other btnAdd on the panel is not
            ' clicked.
            d.Answer(Sub() d.Click("btnAdd", d.Find(Of GroupBox)("grpInfantsBorn")), DialogResult.OK)
            ' Both of the family's infants are offered, Noah first. Choosing Emma adds her to the
            ' record and sets the delivery date to 9/28/2026, the EDD to 10/5/2026, the LMP 280
            ' days earlier, and Emma's MomPart_ID to Sofia.
            Assert.Equal(New String() {"Noah", "Emma"}, offered)
            Assert.Equal("Emma Sample", d.Find(Of ListBox)("lstPopup").Items.Cast(Of cInfantBorn)().Single().InfantFullName)
            Dim record As cPregnancy = d.Panel.CurrentPregnancy
            Assert.Equal(#9/28/2026#, record.ActualDeliveryDtDate.Value)
            Assert.Equal(#10/5/2026#, record.ExpectedDeliveryDtDate.Value)
            Assert.Equal(#10/5/2026#.AddDays(-280), record.LastMenstrualPeriodDate.Value)
            Assert.Equal(d.Participant("Sofia").ID, d.Participant("Emma").MomPart_ID.Value)
        End Using
    End Sub

    <Fact>
    Public Sub RemoveInfants_AfterConfirmationMoveToTheDeletedList()
        Using d As New Driver()
            d.Choose("Linda")
            d.Click("btnNavigatorEdit")
            Dim infants As ListBox = d.Find(Of ListBox)("lstPopup")
            infants.SelectedIndex = 0
            Dim remove As Action = Sub() d.Click("btnRemove")
            ' Removal asks first. No keeps the infant, while Yes removes it from the list and
            ' moves it to cInfantBornDeletedList.
            Assert.Equal("Remove the selected Infant(s)?", d.Answer(remove, DialogResult.No).Single())
            Assert.Equal(1, infants.Items.Count)
            d.Answer(remove, DialogResult.Yes)
            Assert.Equal(0, infants.Items.Count)
            Assert.Equal("Noah Example", d.Panel.CurrentPregnancy.cInfantBornDeletedList.Single().InfantFullName)
        End Using
    End Sub

    <Fact>
    Public Sub SaveRecord_MovesCertificationEndAndWritesTheFileThatARestartShows()
        Using d As New Driver()
            d.Click("btnNext")
            d.Click("btnNavigatorEdit")
            d.Type("txtPrePregnancyWeight", "155")
            d.Answer(Sub() d.EnterDate("dtmExpecDelDate", #4/1/2027#), DialogResult.Yes)
            ' After Save the same participant and record stay selected and the record reports
            ' unchanged.
            d.Click("btnSave")
            Assert.Equal("Mary Sample", d.Panel.CurrentParticipant.FullNameFirstNameFirst)
            Assert.Equal("07/10/2026", d.Panel.CurrentPregnancy.ShortDate)
            Assert.False(d.Panel.CurrentPregnancy.isChanged)
            ' Disposing the shell and starting again reads everything back from the file. The new
            ' weight and EDD are there, and the certification end now shows 05/31/2027.
            d.Shell.Dispose()
            d.Start()
            d.Click("btnNext")
            Assert.Equal("155", d.Find(Of TextBox)("txtPrePregnancyWeight").Text)
            Assert.Equal("04/01/2027", d.Find(Of WICDateTimePicker)("dtmExpecDelDate").Text)
            Assert.Equal("05/31/2027", d.Find(Of Label)("lblCertEndData").Text)
        End Using
    End Sub

    <Fact>
    Public Sub LeavePanel_MovesCertificationOffersToSaveAndPreparesToClose()
        Using d As New Driver()
            d.Click("btnNext")
            d.Click("btnNavigatorEdit")
            d.Type("txtPrePregnancyWeight", "400")
            Dim pane As ListBox = d.Find(Of ListBox)("lstMessages")
            Assert.NotEmpty(pane.Items)
            ' Closing with changes offers to save. Yes clears the message pane and writes the 400
            ' lb weight. The certification end in the file is still 4/30/2027 because the EDD was
            ' not changed.
            Dim texts = d.Answer(Sub() d.Click("btnClose"), DialogResult.Yes)
            Assert.Equal("Save the changes made to this family?", texts.Single())
            Assert.Empty(pane.Items)
            ' Driver.Load reads the file apart from the open panel.
            Dim mary As cParticipant = Driver.Load(d.DataFile).Family.Participants.First()
            Assert.Equal(400D, mary.LatestPregnancyRecord.PrePregnancy.Value)
            Assert.Equal(#4/30/2027#, mary.LatestCertification.CertificationEndDt.Value.Date)
        End Using
    End Sub

    <Fact>
    Public Sub ShowOverAgedAndDeceased_HeaderListsThemOnlyWhileToggled()
        Using d As New Driver()
            ' Ava is listed only while chkShowAll is ticked. The chosen participant, Rosa, stays
            ' selected through both rebinds.
            Dim names As Func(Of String()) = Function() d.Find(Of ComboBox)("cboParticipant").Items.Cast(Of cParticipant)().Select(Function(p) p.FirstName).ToArray()
            Assert.DoesNotContain("Ava", names())
            d.Choose("Rosa")
            d.Find(Of CheckBox)("chkShowAll").Checked = True
            Driver.Pump()
            Assert.Contains("Ava", names())
            Assert.Equal("Rosa", d.Panel.CurrentParticipant.FirstName)
            d.Find(Of CheckBox)("chkShowAll").Checked = False
            Driver.Pump()
            Assert.DoesNotContain("Ava", names())
            Assert.Equal("Rosa", d.Panel.CurrentParticipant.FirstName)
        End Using
    End Sub

    <Fact>
    Public Sub RefreshFamily_RebindsThePanel()
        Using d As New Driver()
            d.Find(Of RadioButton)("rdMetric").Checked = True
            ' Refresh rebinds the family, switches back to English units and shows the first
            ' record's 142 again.
            d.Click("btnRefresh")
            Assert.True(d.Find(Of RadioButton)("rdEnglish").Checked)
            Assert.Equal("142", d.Find(Of TextBox)("txtPrePregnancyWeight").Text)
        End Using
    End Sub

    <Fact>
    Public Sub HieLookUp_ShowsTheParticipantsRecordsAndRecomputesTheLmp()
        ' The setup puts Mary's later record's LMP at 5/20/2026, which is off from its EDD.
        Using d As New Driver(Sub(data) data.Family.Participants(0).cPregnancyList(1).LastMenstrualPeriod = #5/20/2026#)
            d.Click("btnNext")
            Dim rows As Integer
            ' Counts only the data rows of the grid, leaving out the empty new-row line.
            d.OnDialog = Sub(popup) rows = DirectCast(popup.Controls.Find("grdHIE", True).Single(), DataGridView).Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow)
            Dim texts = d.Answer(Sub() d.Click("btnHIE"), DialogResult.OK)
            Assert.Equal("HIE Records (server 8)", texts.Single())
            Assert.Equal(2, rows)
            ' After OK the LMP is recomputed from the EDD: 3/8/2027 − 280 = 6/1/2026.
            Assert.Equal(#6/1/2026#, d.Panel.CurrentPregnancy.LastMenstrualPeriodDate.Value)
        End Using
    End Sub

End Class
