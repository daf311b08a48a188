Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports Xunit
Imports TALMEBEX.Infrastructure.Control

''' <summary>
''' One test a job of the Pregnancy panel, driven through the shell as a user drives it.
''' </summary>
Public Class JobTests

    <Fact>
    Public Sub OpenPanel_ShowsHeaderRecordsAndFieldsReadOnlyInPounds()
        Using d As New Driver()
            Assert.Equal("Mary Sample", d.Panel.CurrentParticipant.FullNameFirstNameFirst)
            Assert.Equal("Pregnant", d.Find(Of Label)("lblCategoryData").Text)
            Assert.Equal("04/12/1995", d.Find(Of Label)("lblDOBData").Text)
            Assert.Equal("Active", d.Find(Of Label)("lblWICStatusData").Text)
            Assert.Equal("04/30/2027", d.Find(Of Label)("lblCertEndData").Text)
            Assert.Equal(New String() {"02/01/2024", "07/10/2026"}, d.Find(Of ComboBox)("cboRecords").Items.Cast(Of cPregnancy)().Select(Function(p) p.ShortDate).ToArray())
            Assert.Equal("142", d.Find(Of TextBox)("txtPrePregnancyWeight").Text)
            Assert.Equal("lbs", d.Find(Of Label)("lblWeighttype").Text)
            Assert.True(d.Find(Of TextBox)("txtPrePregnancyWeight").ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub ChooseParticipant_PanelAndAccessFollow()
        Using d As New Driver()
            d.Choose("Linda")
            Assert.Equal("Breastfeeding", d.Find(Of Label)("lblCategoryData").Text)
            Assert.Equal("03/15/2026", d.Find(Of WICDateTimePicker)("DtActualDelDate").Text)
            Assert.Equal(New String() {"Noah Example"}, d.Find(Of ListBox)("lstPopup").Items.Cast(Of cInfantBorn)().Select(Function(i) i.InfantFullName).ToArray())
            Assert.True(d.Find(Of Button)("btnNavigatorAdd").Enabled)
            Assert.True(d.Find(Of Button)("btnNavigatorEdit").Enabled)
            d.Choose("Noah")
            Assert.Equal("Infant", d.Find(Of Label)("lblCategoryData").Text)
            Assert.False(d.Find(Of Button)("btnNavigatorAdd").Enabled)
            Assert.False(d.Find(Of Button)("btnNavigatorEdit").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub MoveBetweenRecords_FieldsBmiAndWeeksFollow()
        Using d As New Driver()
            d.Click("btnNext")
            Assert.Equal("03/08/2027", d.Find(Of WICDateTimePicker)("dtmExpecDelDate").Text)
            Assert.Equal("150", d.Find(Of TextBox)("txtPrePregnancyWeight").Text)
            Assert.Equal("25.7", d.Find(Of Label)("lblPrePregnancyBMIData").Text)
            Assert.Equal(((Today - #6/1/2026#).Days \ 7).ToString(), d.Find(Of Label)("lblWeeksGestationData").Text)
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
            Driver.Pump()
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
        Using d As New Driver(Sub(data) data.Family.Participants(0).cPregnancyList(1).EffectiveDt = DateTimeOffset.Now.AddMonths(-2))
            Dim records As ComboBox = d.Find(Of ComboBox)("cboRecords")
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
            Assert.Equal(Color.Red, d.Find(Of Label)("lblPrePregnancy").ForeColor)
            Assert.Equal(Color.Red, d.Find(Of Label)("lblExpDelDate").ForeColor)
            Assert.NotEqual(Color.Red, d.Find(Of Label)("lblActualDelDate").ForeColor)
            Assert.True(d.Find(Of Button)("btnPrevious").Enabled)
            d.Type("txtPrePregnancyWeight", "")
            Assert.Contains("9001  UserError: Pre-Pregnancy Weight is required.", d.Messages)
            Assert.False(d.Find(Of Button)("btnPrevious").Enabled)
            d.Type("txtPrePregnancyWeight", "151")
            Assert.True(d.Find(Of Button)("btnPrevious").Enabled)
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
            d.EnterDate("dtLastMenstualPeriod", Today.AddDays(-70))
            Assert.Equal(Today.AddDays(210), d.Panel.CurrentPregnancy.ExpectedDeliveryDtDate.Value)
            Assert.Equal(Today.AddDays(210).ToString("MM/dd/yyyy"), d.Find(Of WICDateTimePicker)("dtmExpecDelDate").Text)
            d.Choose("Mary")
            d.Click("btnNext")
            d.Click("btnNavigatorEdit")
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
            Assert.Contains("4415  Information: This pregnancy is complete: Today is more than 60 days after the EDD.", d.Messages)
            d.Choose("Mary")
            d.Click("btnNext")
            d.Click("btnNavigatorEdit")
            d.Type("txtPrePregnancyWeight", "400")
            Assert.Contains("10031  Warning: Pre-Pregnancy Weight is outside the expected range. Please check it.", d.Messages)
            d.Tick("ChkMultifetalGestation", True)
            d.Type("txtExpectedBabiesNr", "1")
            Assert.Contains("10062  UserError: # Expected Babies must be from 2 to 10.", d.Messages)
            Dim saved As String = IO.File.ReadAllText(d.DataFile)
            Dim texts = d.Answer(Sub() d.Click("btnSave"), DialogResult.OK)
            Assert.Equal("# Expected Babies must be from 2 to 10." & Environment.NewLine, texts.Single())
            Assert.Equal(saved, IO.File.ReadAllText(d.DataFile))
        End Using
    End Sub

End Class
