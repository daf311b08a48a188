<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Pregnancy
    Inherits TALMEBEX.ClinicServicesDataModule.BaseClass_ParticipantHeader_HIE_Navigator_Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.grpInfantsBorn = New System.Windows.Forms.GroupBox()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.lstPopup = New System.Windows.Forms.ListBox()
        Me.bsInfantBorn = New System.Windows.Forms.BindingSource(Me.components)
        Me.bsPregnancy = New System.Windows.Forms.BindingSource(Me.components)
        Me.rdEnglish = New System.Windows.Forms.RadioButton()
        Me.rdMetric = New System.Windows.Forms.RadioButton()
        Me.grpPregnancy = New System.Windows.Forms.GroupBox()
        Me.txtExpectedBabiesNr = New System.Windows.Forms.TextBox()
        Me.lblExpectedBabies = New System.Windows.Forms.Label()
        Me.lblPrePregnancyBMIData = New System.Windows.Forms.Label()
        Me.lblWeeksGestationData = New System.Windows.Forms.Label()
        Me.txtprepregweight = New System.Windows.Forms.TextBox()
        Me.ChkMultifetalGestation = New TALMEBEX.Infrastructure.Control.ToggleCheckBox()
        Me.lblPrepregnancyBMI = New System.Windows.Forms.Label()
        Me.lblWeighttype = New System.Windows.Forms.Label()
        Me.txtPrePregnancyWeight = New System.Windows.Forms.TextBox()
        Me.lblPrePregnancy = New System.Windows.Forms.Label()
        Me.lblWeeksGestation = New System.Windows.Forms.Label()
        Me.lblLastMenstrualPeriod = New System.Windows.Forms.Label()
        Me.dtLastMenstualPeriod = New TALMEBEX.Infrastructure.Control.WICDateTimePicker()
        Me.lblExpDelDate = New System.Windows.Forms.Label()
        Me.dtmExpecDelDate = New TALMEBEX.Infrastructure.Control.WICDateTimePicker()
        Me.grpPospartum = New System.Windows.Forms.GroupBox()
        Me.txtActualBabyNr = New System.Windows.Forms.TextBox()
        Me.lblActualBabyNr = New System.Windows.Forms.Label()
        Me.txtwtgained = New System.Windows.Forms.TextBox()
        Me.chkPregnancyTermination = New TALMEBEX.Infrastructure.Control.ToggleCheckBox()
        Me.lblWeightgainedthispreg = New System.Windows.Forms.Label()
        Me.txtWeightGained = New System.Windows.Forms.TextBox()
        Me.lblWeightgainedthispregnancy = New System.Windows.Forms.Label()
        Me.lblActualDelDate = New System.Windows.Forms.Label()
        Me.DtActualDelDate = New TALMEBEX.Infrastructure.Control.WICDateTimePicker()
        Me.extBase = New TALMEBEX.Infrastructure.Control.WICExtender(Me.components)
        Me.hpHelp = New System.Windows.Forms.HelpProvider()
        CType(Me.bsParticipant, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        Me.grpInfantsBorn.SuspendLayout()
        CType(Me.bsInfantBorn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsPregnancy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpPregnancy.SuspendLayout()
        Me.grpPospartum.SuspendLayout()
        Me.SuspendLayout()
        '
        'extBase
        '
        Me.extBase.SetNeverResize(Me.lblCategory, False)
        Me.extBase.SetRequired(Me.lblCategory, False)
        Me.extBase.SetNeverResize(Me.lblCategoryData, False)
        Me.extBase.SetRequired(Me.lblCategoryData, False)
        Me.extBase.SetNeverResize(Me.lblBFDescriptionData, False)
        Me.extBase.SetRequired(Me.lblBFDescriptionData, False)
        Me.extBase.SetNeverResize(Me.lblFMInd, False)
        Me.extBase.SetRequired(Me.lblFMInd, False)
        Me.ttpLabels.SetToolTip(Me.lblFMInd, "Farmers' Market Eligible")
        Me.extBase.SetNeverResize(Me.lblFosterInd, False)
        Me.extBase.SetRequired(Me.lblFosterInd, False)
        Me.ttpLabels.SetToolTip(Me.lblFosterInd, "Foster Child")
        Me.extBase.SetNeverResize(Me.lblHighRiskInd, False)
        Me.extBase.SetRequired(Me.lblHighRiskInd, False)
        Me.ttpLabels.SetToolTip(Me.lblHighRiskInd, "High Risk")
        Me.extBase.SetNeverResize(Me.lblSpecialNeedsInd, False)
        Me.extBase.SetRequired(Me.lblSpecialNeedsInd, False)
        Me.ttpLabels.SetToolTip(Me.lblSpecialNeedsInd, "Special Needs")
        Me.extBase.SetNeverResize(Me.lblInterpreterInd, False)
        Me.extBase.SetRequired(Me.lblInterpreterInd, False)
        Me.ttpLabels.SetToolTip(Me.lblInterpreterInd, "Interpreter Needed")
        Me.extBase.SetNeverResize(Me.lblBreastPumpInd, False)
        Me.extBase.SetRequired(Me.lblBreastPumpInd, False)
        Me.extBase.SetNeverResize(Me.lblBloodWorkInd, False)
        Me.extBase.SetRequired(Me.lblBloodWorkInd, False)
        Me.extBase.SetNeverResize(Me.lblMiscarriageInd, False)
        Me.extBase.SetRequired(Me.lblMiscarriageInd, False)
        Me.ttpLabels.SetToolTip(Me.lblMiscarriageInd, "Miscarriage")
        Me.extBase.SetNeverResize(Me.lblDOB, False)
        Me.extBase.SetRequired(Me.lblDOB, False)
        Me.extBase.SetNeverResize(Me.lblDOBData, False)
        Me.extBase.SetRequired(Me.lblDOBData, False)
        Me.extBase.SetNeverResize(Me.lblGAA, False)
        Me.extBase.SetRequired(Me.lblGAA, False)
        Me.extBase.SetNeverResize(Me.lblGAAData, False)
        Me.extBase.SetRequired(Me.lblGAAData, False)
        Me.extBase.SetNeverResize(Me.lblWeeksGest, False)
        Me.extBase.SetRequired(Me.lblWeeksGest, False)
        Me.extBase.SetNeverResize(Me.lblWeeksGestData, False)
        Me.extBase.SetRequired(Me.lblWeeksGestData, False)
        Me.extBase.SetNeverResize(Me.lblWICStatus, False)
        Me.extBase.SetRequired(Me.lblWICStatus, False)
        Me.extBase.SetNeverResize(Me.lblWICStatusData, False)
        Me.extBase.SetRequired(Me.lblWICStatusData, False)
        Me.extBase.SetNeverResize(Me.lblCertEnd, False)
        Me.extBase.SetRequired(Me.lblCertEnd, False)
        Me.extBase.SetNeverResize(Me.lblCertEndData, False)
        Me.extBase.SetRequired(Me.lblCertEndData, False)
        Me.extBase.SetNeverResize(Me.lblLastFB, False)
        Me.extBase.SetRequired(Me.lblLastFB, False)
        Me.extBase.SetNeverResize(Me.lblLastFBData, False)
        Me.extBase.SetRequired(Me.lblLastFBData, False)
        Me.extBase.SetNeverResize(Me.lblEDD, False)
        Me.extBase.SetRequired(Me.lblEDD, False)
        Me.extBase.SetNeverResize(Me.lblAgeData, False)
        Me.extBase.SetRequired(Me.lblAgeData, False)
        Me.extBase.SetNeverResize(Me.lblEDDData, False)
        Me.extBase.SetRequired(Me.lblEDDData, False)
        '
        'baseNavigatorUserControl
        '
        Me.baseNavigatorUserControl.BindingSource = Me.bsPregnancy
        Me.baseNavigatorUserControl.NavigatorAddIsEnabled = False
        Me.baseNavigatorUserControl.NavigatorAddIsUsed = True
        Me.baseNavigatorUserControl.NavigatorDeleteIsEnabled = False
        Me.baseNavigatorUserControl.NavigatorDeleteIsUsed = True
        Me.baseNavigatorUserControl.NavigatorEditIsEnabled = False
        Me.baseNavigatorUserControl.NavigatorEditIsUsed = True
        Me.baseNavigatorUserControl.NavigatorLabelText = "Record Dates"
        '
        'lblmodifiedDate
        '
        Me.lblmodifiedDate.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsPregnancy, "LocalModifiedDate", True))
        Me.extBase.SetNeverResize(Me.lblmodifiedDate, False)
        Me.extBase.SetRequired(Me.lblmodifiedDate, False)
        '
        'lblModifiedUser
        '
        Me.lblModifiedUser.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsPregnancy, "ModifiedUserName", True))
        Me.extBase.SetNeverResize(Me.lblModifiedUser, False)
        Me.extBase.SetRequired(Me.lblModifiedUser, False)
        '
        'txtFocus
        '
        Me.extBase.SetCanBeNegative(Me.txtFocus, False)
        Me.extBase.SetIntegerLength(Me.txtFocus, CType(0, Byte))
        Me.extBase.SetValueType(Me.txtFocus, TALMEBEX.Infrastructure.Control.AcceptedType.Integer)
        '
        'grpInfantsBorn
        '
        Me.grpInfantsBorn.Controls.Add(Me.btnRemove)
        Me.grpInfantsBorn.Controls.Add(Me.btnAdd)
        Me.grpInfantsBorn.Controls.Add(Me.lstPopup)
        Me.grpInfantsBorn.Location = New System.Drawing.Point(457, 131)
        Me.grpInfantsBorn.Name = "grpInfantsBorn"
        Me.grpInfantsBorn.Size = New System.Drawing.Size(330, 100)
        Me.grpInfantsBorn.TabIndex = 402
        Me.grpInfantsBorn.TabStop = False
        Me.grpInfantsBorn.Text = "Infant(s) Born From This Pregnancy"
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(6, 48)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(70, 23)
        Me.btnRemove.TabIndex = 10
        Me.btnRemove.Text = "&Remove"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(6, 19)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(70, 23)
        Me.btnAdd.TabIndex = 9
        Me.btnAdd.Text = "&Add"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'lstPopup
        '
        Me.lstPopup.DataSource = Me.bsInfantBorn
        Me.lstPopup.FormattingEnabled = True
        Me.lstPopup.HorizontalScrollbar = True
        Me.lstPopup.Location = New System.Drawing.Point(82, 19)
        Me.lstPopup.Name = "lstPopup"
        Me.lstPopup.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstPopup.Size = New System.Drawing.Size(242, 69)
        Me.lstPopup.TabIndex = 11
        '
        'bsInfantBorn
        '
        Me.bsInfantBorn.AllowNew = True
        Me.bsInfantBorn.DataMember = "cInfantBornList"
        Me.bsInfantBorn.DataSource = GetType(TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy)
        '
        'bsPregnancy
        '
        Me.bsPregnancy.AllowNew = False
        Me.bsPregnancy.DataMember = "cPregnancyList"
        Me.bsPregnancy.DataSource = GetType(TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipant)
        '
        'rdEnglish
        '
        Me.rdEnglish.AutoSize = True
        Me.rdEnglish.Location = New System.Drawing.Point(12, 217)
        Me.rdEnglish.Name = "rdEnglish"
        Me.rdEnglish.Size = New System.Drawing.Size(58, 17)
        Me.rdEnglish.TabIndex = 0
        Me.rdEnglish.TabStop = True
        Me.rdEnglish.Text = "English"
        Me.extBase.SetToggle(Me.rdEnglish, False)
        Me.rdEnglish.UseVisualStyleBackColor = True
        '
        'rdMetric
        '
        Me.rdMetric.AutoSize = True
        Me.rdMetric.Location = New System.Drawing.Point(76, 217)
        Me.rdMetric.Name = "rdMetric"
        Me.rdMetric.Size = New System.Drawing.Size(54, 17)
        Me.rdMetric.TabIndex = 1
        Me.rdMetric.TabStop = True
        Me.rdMetric.Text = "Metric"
        Me.extBase.SetToggle(Me.rdMetric, False)
        Me.rdMetric.UseVisualStyleBackColor = True
        '
        'grpPregnancy
        '
        Me.grpPregnancy.Controls.Add(Me.txtExpectedBabiesNr)
        Me.grpPregnancy.Controls.Add(Me.lblExpectedBabies)
        Me.grpPregnancy.Controls.Add(Me.lblPrePregnancyBMIData)
        Me.grpPregnancy.Controls.Add(Me.lblWeeksGestationData)
        Me.grpPregnancy.Controls.Add(Me.txtprepregweight)
        Me.grpPregnancy.Controls.Add(Me.ChkMultifetalGestation)
        Me.grpPregnancy.Controls.Add(Me.lblPrepregnancyBMI)
        Me.grpPregnancy.Controls.Add(Me.lblWeighttype)
        Me.grpPregnancy.Controls.Add(Me.txtPrePregnancyWeight)
        Me.grpPregnancy.Controls.Add(Me.lblPrePregnancy)
        Me.grpPregnancy.Controls.Add(Me.lblWeeksGestation)
        Me.grpPregnancy.Controls.Add(Me.lblLastMenstrualPeriod)
        Me.grpPregnancy.Controls.Add(Me.dtLastMenstualPeriod)
        Me.grpPregnancy.Controls.Add(Me.lblExpDelDate)
        Me.grpPregnancy.Controls.Add(Me.dtmExpecDelDate)
        Me.grpPregnancy.Location = New System.Drawing.Point(12, 249)
        Me.grpPregnancy.Name = "grpPregnancy"
        Me.grpPregnancy.Size = New System.Drawing.Size(402, 193)
        Me.grpPregnancy.TabIndex = 405
        Me.grpPregnancy.TabStop = False
        Me.grpPregnancy.Text = "Prenatal"
        '
        'txtExpectedBabiesNr
        '
        Me.extBase.SetCanBeNegative(Me.txtExpectedBabiesNr, False)
        Me.txtExpectedBabiesNr.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsPregnancy, "ExpectedBabyNr", True))
        Me.extBase.SetIntegerLength(Me.txtExpectedBabiesNr, CType(0, Byte))
        Me.txtExpectedBabiesNr.Location = New System.Drawing.Point(179, 156)
        Me.txtExpectedBabiesNr.MaxLength = 2
        Me.txtExpectedBabiesNr.Name = "txtExpectedBabiesNr"
        Me.txtExpectedBabiesNr.Size = New System.Drawing.Size(23, 20)
        Me.txtExpectedBabiesNr.TabIndex = 60
        Me.txtExpectedBabiesNr.Tag = ""
        Me.txtExpectedBabiesNr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.extBase.SetValueType(Me.txtExpectedBabiesNr, TALMEBEX.Infrastructure.Control.AcceptedType.Decimal)
        '
        'lblExpectedBabies
        '
        Me.lblExpectedBabies.AutoSize = True
        Me.lblExpectedBabies.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExpectedBabies.Location = New System.Drawing.Point(208, 160)
        Me.lblExpectedBabies.Name = "lblExpectedBabies"
        Me.extBase.SetNeverResize(Me.lblExpectedBabies, False)
        Me.extBase.SetRequired(Me.lblExpectedBabies, False)
        Me.lblExpectedBabies.Size = New System.Drawing.Size(110, 13)
        Me.lblExpectedBabies.TabIndex = 62
        Me.lblExpectedBabies.Text = "# of Expected Babies"
        Me.lblExpectedBabies.UseMnemonic = False
        '
        'lblPrePregnancyBMIData
        '
        Me.lblPrePregnancyBMIData.AutoSize = True
        Me.lblPrePregnancyBMIData.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrePregnancyBMIData.Location = New System.Drawing.Point(154, 130)
        Me.lblPrePregnancyBMIData.Name = "lblPrePregnancyBMIData"
        Me.extBase.SetNeverResize(Me.lblPrePregnancyBMIData, False)
        Me.extBase.SetRequired(Me.lblPrePregnancyBMIData, False)
        Me.lblPrePregnancyBMIData.Size = New System.Drawing.Size(0, 13)
        Me.lblPrePregnancyBMIData.TabIndex = 59
        Me.lblPrePregnancyBMIData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPrePregnancyBMIData.UseMnemonic = False
        '
        'lblWeeksGestationData
        '
        Me.lblWeeksGestationData.AutoSize = True
        Me.lblWeeksGestationData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsPregnancy, "WeeksGestationStr", True))
        Me.lblWeeksGestationData.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWeeksGestationData.Location = New System.Drawing.Point(153, 78)
        Me.lblWeeksGestationData.Name = "lblWeeksGestationData"
        Me.extBase.SetNeverResize(Me.lblWeeksGestationData, False)
        Me.extBase.SetRequired(Me.lblWeeksGestationData, False)
        Me.lblWeeksGestationData.Size = New System.Drawing.Size(0, 13)
        Me.lblWeeksGestationData.TabIndex = 58
        Me.lblWeeksGestationData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblWeeksGestationData.UseMnemonic = False
        '
        'txtprepregweight
        '
        Me.extBase.SetCanBeNegative(Me.txtprepregweight, True)
        Me.extBase.SetIntegerLength(Me.txtprepregweight, CType(0, Byte))
        Me.txtprepregweight.Location = New System.Drawing.Point(155, 101)
        Me.txtprepregweight.MaxLength = 4
        Me.txtprepregweight.Name = "txtprepregweight"
        Me.txtprepregweight.Size = New System.Drawing.Size(47, 20)
        Me.txtprepregweight.TabIndex = 4
        Me.txtprepregweight.Tag = ""
        Me.extBase.SetValueType(Me.txtprepregweight, TALMEBEX.Infrastructure.Control.AcceptedType.Decimal)
        '
        'ChkMultifetalGestation
        '
        Me.ChkMultifetalGestation.ActiveControl = False
        Me.ChkMultifetalGestation.AllowNull = True
        Me.ChkMultifetalGestation.AutoSize = True
        Me.ChkMultifetalGestation.ChildControl = Nothing
        Me.ChkMultifetalGestation.ControlName = Nothing
        Me.ChkMultifetalGestation.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Checked", Me.bsPregnancy, "MultifetalIn", True))
        Me.ChkMultifetalGestation.IsReadOnly = False
        Me.ChkMultifetalGestation.Location = New System.Drawing.Point(24, 159)
        Me.ChkMultifetalGestation.Name = "ChkMultifetalGestation"
        Me.ChkMultifetalGestation.ReadOnly = False
        Me.ChkMultifetalGestation.Reverse = False
        Me.ChkMultifetalGestation.Size = New System.Drawing.Size(119, 17)
        Me.ChkMultifetalGestation.TabIndex = 5
        Me.ChkMultifetalGestation.Text = "Multifetal Gestation"
        Me.ChkMultifetalGestation.UseVisualStyleBackColor = True
        '
        'lblPrepregnancyBMI
        '
        Me.lblPrepregnancyBMI.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrepregnancyBMI.Location = New System.Drawing.Point(13, 130)
        Me.lblPrepregnancyBMI.Name = "lblPrepregnancyBMI"
        Me.extBase.SetNeverResize(Me.lblPrepregnancyBMI, False)
        Me.extBase.SetRequired(Me.lblPrepregnancyBMI, False)
        Me.lblPrepregnancyBMI.Size = New System.Drawing.Size(130, 13)
        Me.lblPrepregnancyBMI.TabIndex = 54
        Me.lblPrepregnancyBMI.Text = "Pre-Pregnancy BMI:"
        Me.lblPrepregnancyBMI.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblPrepregnancyBMI.UseMnemonic = False
        '
        'lblWeighttype
        '
        Me.lblWeighttype.AutoSize = True
        Me.lblWeighttype.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWeighttype.Location = New System.Drawing.Point(208, 105)
        Me.lblWeighttype.Name = "lblWeighttype"
        Me.extBase.SetNeverResize(Me.lblWeighttype, False)
        Me.extBase.SetRequired(Me.lblWeighttype, False)
        Me.lblWeighttype.Size = New System.Drawing.Size(20, 13)
        Me.lblWeighttype.TabIndex = 53
        Me.lblWeighttype.Text = "lbs"
        Me.lblWeighttype.UseMnemonic = False
        '
        'txtPrePregnancyWeight
        '
        Me.extBase.SetCanBeNegative(Me.txtPrePregnancyWeight, True)
        Me.txtPrePregnancyWeight.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsPregnancy, "PrePregnancy", True))
        Me.extBase.SetIntegerLength(Me.txtPrePregnancyWeight, CType(0, Byte))
        Me.txtPrePregnancyWeight.Location = New System.Drawing.Point(155, 101)
        Me.txtPrePregnancyWeight.MaxLength = 4
        Me.txtPrePregnancyWeight.Name = "txtPrePregnancyWeight"
        Me.txtPrePregnancyWeight.Size = New System.Drawing.Size(47, 20)
        Me.txtPrePregnancyWeight.TabIndex = 4
        Me.extBase.SetValueType(Me.txtPrePregnancyWeight, TALMEBEX.Infrastructure.Control.AcceptedType.Decimal)
        '
        'lblPrePregnancy
        '
        Me.lblPrePregnancy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrePregnancy.Location = New System.Drawing.Point(19, 104)
        Me.lblPrePregnancy.Name = "lblPrePregnancy"
        Me.extBase.SetNeverResize(Me.lblPrePregnancy, False)
        Me.extBase.SetRequired(Me.lblPrePregnancy, False)
        Me.lblPrePregnancy.Size = New System.Drawing.Size(124, 13)
        Me.lblPrePregnancy.TabIndex = 51
        Me.lblPrePregnancy.Text = "Pre-Pregnancy Weight"
        Me.lblPrePregnancy.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblPrePregnancy.UseMnemonic = False
        '
        'lblWeeksGestation
        '
        Me.lblWeeksGestation.AutoSize = True
        Me.lblWeeksGestation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWeeksGestation.Location = New System.Drawing.Point(52, 78)
        Me.lblWeeksGestation.Name = "lblWeeksGestation"
        Me.extBase.SetNeverResize(Me.lblWeeksGestation, False)
        Me.extBase.SetRequired(Me.lblWeeksGestation, False)
        Me.lblWeeksGestation.Size = New System.Drawing.Size(92, 13)
        Me.lblWeeksGestation.TabIndex = 49
        Me.lblWeeksGestation.Text = "Weeks Gestation:"
        Me.lblWeeksGestation.UseMnemonic = False
        '
        'lblLastMenstrualPeriod
        '
        Me.lblLastMenstrualPeriod.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastMenstrualPeriod.Location = New System.Drawing.Point(16, 50)
        Me.lblLastMenstrualPeriod.Name = "lblLastMenstrualPeriod"
        Me.extBase.SetNeverResize(Me.lblLastMenstrualPeriod, False)
        Me.extBase.SetRequired(Me.lblLastMenstrualPeriod, False)
        Me.lblLastMenstrualPeriod.Size = New System.Drawing.Size(127, 13)
        Me.lblLastMenstrualPeriod.TabIndex = 48
        Me.lblLastMenstrualPeriod.Text = "Last Menstrual Period"
        Me.lblLastMenstrualPeriod.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblLastMenstrualPeriod.UseMnemonic = False
        '
        'dtLastMenstualPeriod
        '
        Me.dtLastMenstualPeriod.AutoSize = True
        Me.dtLastMenstualPeriod.BindType = TALMEBEX.Infrastructure.Control.WICDateTimePicker.BindTypes.Offset
        Me.dtLastMenstualPeriod.CalendarForeColor = System.Drawing.Color.Black
        Me.dtLastMenstualPeriod.CalendarMonthBackground = System.Drawing.Color.FloralWhite
        Me.dtLastMenstualPeriod.CanBeNull = True
        Me.dtLastMenstualPeriod.CustomFormat = "MM/dd/yyyy"
        Me.dtLastMenstualPeriod.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("NullableOffset", Me.bsPregnancy, "LastMenstrualPeriod", True, System.Windows.Forms.DataSourceUpdateMode.Never))
        Me.dtLastMenstualPeriod.DateAsSaved = New System.DateTimeOffset(New Date(1, 1, 1, 0, 0, 0, 0, System.Globalization.CultureInfo.InvariantCulture.Calendar), New System.TimeSpan(0))
        Me.dtLastMenstualPeriod.DateOnly = New Date(CType(0, Long))
        Me.dtLastMenstualPeriod.DateType = TALMEBEX.Infrastructure.Control.WICDateTimePicker.DateTypes.Year
        Me.dtLastMenstualPeriod.ForeColor = System.Drawing.SystemColors.ControlText
        Me.dtLastMenstualPeriod.IncompleteDate = False
        Me.dtLastMenstualPeriod.Location = New System.Drawing.Point(154, 46)
        Me.dtLastMenstualPeriod.Name = "dtLastMenstualPeriod"
        Me.dtLastMenstualPeriod.NullableDateAsSaved = New System.DateTimeOffset(New Date(1, 1, 1, 0, 0, 0, 0, System.Globalization.CultureInfo.InvariantCulture.Calendar), New System.TimeSpan(0))
        Me.dtLastMenstualPeriod.Offset = New System.DateTimeOffset(New Date(1, 1, 1, 0, 0, 0, 0, System.Globalization.CultureInfo.InvariantCulture.Calendar), New System.TimeSpan(-5, 0, 0))
        Me.dtLastMenstualPeriod.ReadOnly = False
        Me.dtLastMenstualPeriod.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.dtLastMenstualPeriod.Size = New System.Drawing.Size(105, 20)
        Me.dtLastMenstualPeriod.SuppressValidation = False
        Me.dtLastMenstualPeriod.TabIndex = 3
        Me.dtLastMenstualPeriod.UseTime = False
        Me.dtLastMenstualPeriod.UseUTC = False
        Me.dtLastMenstualPeriod.UsingShortDate = False
        Me.dtLastMenstualPeriod.Value = New Date(CType(0, Long))
        '
        'lblExpDelDate
        '
        Me.lblExpDelDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExpDelDate.Location = New System.Drawing.Point(10, 25)
        Me.lblExpDelDate.Name = "lblExpDelDate"
        Me.extBase.SetNeverResize(Me.lblExpDelDate, False)
        Me.extBase.SetRequired(Me.lblExpDelDate, False)
        Me.lblExpDelDate.Size = New System.Drawing.Size(133, 13)
        Me.lblExpDelDate.TabIndex = 46
        Me.lblExpDelDate.Text = "Expected Delivery Date"
        Me.lblExpDelDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblExpDelDate.UseMnemonic = False
        '
        'dtmExpecDelDate
        '
        Me.dtmExpecDelDate.AutoSize = True
        Me.dtmExpecDelDate.BindType = TALMEBEX.Infrastructure.Control.WICDateTimePicker.BindTypes.DateOnly
        Me.dtmExpecDelDate.CalendarForeColor = System.Drawing.Color.Black
        Me.dtmExpecDelDate.CalendarMonthBackground = System.Drawing.Color.FloralWhite
        Me.dtmExpecDelDate.CanBeNull = True
        Me.dtmExpecDelDate.CustomFormat = "MM/dd/yyyy"
        Me.dtmExpecDelDate.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("NullableDateonly", Me.bsPregnancy, "ExpectedDeliveryDtDate", True, System.Windows.Forms.DataSourceUpdateMode.Never))
        Me.dtmExpecDelDate.DateAsSaved = New System.DateTimeOffset(New Date(1, 1, 1, 0, 0, 0, 0, System.Globalization.CultureInfo.InvariantCulture.Calendar), New System.TimeSpan(0))
        Me.dtmExpecDelDate.DateOnly = New Date(CType(0, Long))
        Me.dtmExpecDelDate.DateType = TALMEBEX.Infrastructure.Control.WICDateTimePicker.DateTypes.Year
        Me.dtmExpecDelDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.dtmExpecDelDate.IncompleteDate = False
        Me.dtmExpecDelDate.Location = New System.Drawing.Point(154, 21)
        Me.dtmExpecDelDate.Name = "dtmExpecDelDate"
        Me.dtmExpecDelDate.NullableDateAsSaved = New System.DateTimeOffset(New Date(1, 1, 1, 0, 0, 0, 0, System.Globalization.CultureInfo.InvariantCulture.Calendar), New System.TimeSpan(0))
        Me.dtmExpecDelDate.Offset = New System.DateTimeOffset(New Date(1, 1, 1, 0, 0, 0, 0, System.Globalization.CultureInfo.InvariantCulture.Calendar), New System.TimeSpan(-5, 0, 0))
        Me.dtmExpecDelDate.ReadOnly = False
        Me.dtmExpecDelDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.dtmExpecDelDate.Size = New System.Drawing.Size(105, 20)
        Me.dtmExpecDelDate.SuppressValidation = False
        Me.dtmExpecDelDate.TabIndex = 2
        Me.dtmExpecDelDate.UseTime = False
        Me.dtmExpecDelDate.UseUTC = False
        Me.dtmExpecDelDate.UsingShortDate = False
        Me.dtmExpecDelDate.Value = New Date(CType(0, Long))
        '
        'grpPospartum
        '
        Me.grpPospartum.Controls.Add(Me.txtActualBabyNr)
        Me.grpPospartum.Controls.Add(Me.lblActualBabyNr)
        Me.grpPospartum.Controls.Add(Me.txtwtgained)
        Me.grpPospartum.Controls.Add(Me.chkPregnancyTermination)
        Me.grpPospartum.Controls.Add(Me.lblWeightgainedthispreg)
        Me.grpPospartum.Controls.Add(Me.txtWeightGained)
        Me.grpPospartum.Controls.Add(Me.lblWeightgainedthispregnancy)
        Me.grpPospartum.Controls.Add(Me.lblActualDelDate)
        Me.grpPospartum.Controls.Add(Me.DtActualDelDate)
        Me.grpPospartum.Location = New System.Drawing.Point(420, 249)
        Me.grpPospartum.Name = "grpPospartum"
        Me.grpPospartum.Size = New System.Drawing.Size(357, 193)
        Me.grpPospartum.TabIndex = 406
        Me.grpPospartum.TabStop = False
        Me.grpPospartum.Text = "Postpartum"
        '
        'txtActualBabyNr
        '
        Me.extBase.SetCanBeNegative(Me.txtActualBabyNr, False)
        Me.txtActualBabyNr.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsPregnancy, "ActualBabyNr", True))
        Me.extBase.SetIntegerLength(Me.txtActualBabyNr, CType(0, Byte))
        Me.txtActualBabyNr.Location = New System.Drawing.Point(37, 114)
        Me.txtActualBabyNr.MaxLength = 2
        Me.txtActualBabyNr.Name = "txtActualBabyNr"
        Me.txtActualBabyNr.Size = New System.Drawing.Size(23, 20)
        Me.txtActualBabyNr.TabIndex = 63
        Me.txtActualBabyNr.Tag = ""
        Me.txtActualBabyNr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.extBase.SetValueType(Me.txtActualBabyNr, TALMEBEX.Infrastructure.Control.AcceptedType.Decimal)
        '
        'lblActualBabyNr
        '
        Me.lblActualBabyNr.AutoSize = True
        Me.lblActualBabyNr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblActualBabyNr.Location = New System.Drawing.Point(66, 118)
        Me.lblActualBabyNr.Name = "lblActualBabyNr"
        Me.extBase.SetNeverResize(Me.lblActualBabyNr, False)
        Me.extBase.SetRequired(Me.lblActualBabyNr, False)
        Me.lblActualBabyNr.Size = New System.Drawing.Size(191, 13)
        Me.lblActualBabyNr.TabIndex = 64
        Me.lblActualBabyNr.Text = "# of Live Infants From This Pregnancy"
        Me.lblActualBabyNr.UseMnemonic = False
        '
        'txtwtgained
        '
        Me.extBase.SetCanBeNegative(Me.txtwtgained, True)
        Me.extBase.SetIntegerLength(Me.txtwtgained, CType(0, Byte))
        Me.txtwtgained.Location = New System.Drawing.Point(198, 50)
        Me.txtwtgained.MaxLength = 4
        Me.txtwtgained.Name = "txtwtgained"
        Me.txtwtgained.Size = New System.Drawing.Size(47, 20)
        Me.txtwtgained.TabIndex = 7
        Me.extBase.SetValueType(Me.txtwtgained, TALMEBEX.Infrastructure.Control.AcceptedType.Decimal)
        '
        'chkPregnancyTermination
        '
        Me.chkPregnancyTermination.ActiveControl = False
        Me.chkPregnancyTermination.AllowNull = True
        Me.chkPregnancyTermination.AutoSize = True
        Me.chkPregnancyTermination.ChildControl = Nothing
        Me.chkPregnancyTermination.ControlName = Nothing
        Me.chkPregnancyTermination.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Checked", Me.bsPregnancy, "NoLiveBirthIn", True))
        Me.chkPregnancyTermination.IsReadOnly = False
        Me.chkPregnancyTermination.Location = New System.Drawing.Point(37, 82)
        Me.chkPregnancyTermination.Name = "chkPregnancyTermination"
        Me.chkPregnancyTermination.ReadOnly = False
        Me.chkPregnancyTermination.Reverse = False
        Me.chkPregnancyTermination.Size = New System.Drawing.Size(256, 17)
        Me.chkPregnancyTermination.TabIndex = 8
        Me.chkPregnancyTermination.Text = "Pregnancy Termination with No Live Birth (321c)"
        Me.chkPregnancyTermination.UseVisualStyleBackColor = True
        '
        'lblWeightgainedthispreg
        '
        Me.lblWeightgainedthispreg.AutoSize = True
        Me.lblWeightgainedthispreg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWeightgainedthispreg.Location = New System.Drawing.Point(251, 54)
        Me.lblWeightgainedthispreg.Name = "lblWeightgainedthispreg"
        Me.extBase.SetNeverResize(Me.lblWeightgainedthispreg, False)
        Me.extBase.SetRequired(Me.lblWeightgainedthispreg, False)
        Me.lblWeightgainedthispreg.Size = New System.Drawing.Size(20, 13)
        Me.lblWeightgainedthispreg.TabIndex = 56
        Me.lblWeightgainedthispreg.Text = "lbs"
        Me.lblWeightgainedthispreg.UseMnemonic = False
        '
        'txtWeightGained
        '
        Me.extBase.SetCanBeNegative(Me.txtWeightGained, True)
        Me.txtWeightGained.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsPregnancy, "WeightGained", True))
        Me.extBase.SetIntegerLength(Me.txtWeightGained, CType(0, Byte))
        Me.txtWeightGained.Location = New System.Drawing.Point(198, 50)
        Me.txtWeightGained.MaxLength = 4
        Me.txtWeightGained.Name = "txtWeightGained"
        Me.txtWeightGained.Size = New System.Drawing.Size(47, 20)
        Me.txtWeightGained.TabIndex = 7
        Me.extBase.SetValueType(Me.txtWeightGained, TALMEBEX.Infrastructure.Control.AcceptedType.Decimal)
        '
        'lblWeightgainedthispregnancy
        '
        Me.lblWeightgainedthispregnancy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWeightgainedthispregnancy.Location = New System.Drawing.Point(20, 54)
        Me.lblWeightgainedthispregnancy.Name = "lblWeightgainedthispregnancy"
        Me.extBase.SetNeverResize(Me.lblWeightgainedthispregnancy, False)
        Me.extBase.SetRequired(Me.lblWeightgainedthispregnancy, False)
        Me.lblWeightgainedthispregnancy.Size = New System.Drawing.Size(167, 13)
        Me.lblWeightgainedthispregnancy.TabIndex = 54
        Me.lblWeightgainedthispregnancy.Text = "Weight Gained This Pregnancy"
        Me.lblWeightgainedthispregnancy.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblWeightgainedthispregnancy.UseMnemonic = False
        '
        'lblActualDelDate
        '
        Me.lblActualDelDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblActualDelDate.Location = New System.Drawing.Point(65, 25)
        Me.lblActualDelDate.Name = "lblActualDelDate"
        Me.extBase.SetNeverResize(Me.lblActualDelDate, False)
        Me.extBase.SetRequired(Me.lblActualDelDate, False)
        Me.lblActualDelDate.Size = New System.Drawing.Size(122, 13)
        Me.lblActualDelDate.TabIndex = 48
        Me.lblActualDelDate.Text = "Actual Delivery Date"
        Me.lblActualDelDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblActualDelDate.UseMnemonic = False
        '
        'DtActualDelDate
        '
        Me.DtActualDelDate.AutoSize = True
        Me.DtActualDelDate.BindType = TALMEBEX.Infrastructure.Control.WICDateTimePicker.BindTypes.DateOnly
        Me.DtActualDelDate.CalendarForeColor = System.Drawing.Color.Black
        Me.DtActualDelDate.CalendarMonthBackground = System.Drawing.Color.FloralWhite
        Me.DtActualDelDate.CanBeNull = True
        Me.DtActualDelDate.CustomFormat = "MM/dd/yyyy"
        Me.DtActualDelDate.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("NullableDateonly", Me.bsPregnancy, "ActualDeliveryDtDate", True, System.Windows.Forms.DataSourceUpdateMode.Never))
        Me.DtActualDelDate.DateAsSaved = New System.DateTimeOffset(New Date(1, 1, 1, 0, 0, 0, 0, System.Globalization.CultureInfo.InvariantCulture.Calendar), New System.TimeSpan(0))
        Me.DtActualDelDate.DateOnly = New Date(CType(0, Long))
        Me.DtActualDelDate.DateType = TALMEBEX.Infrastructure.Control.WICDateTimePicker.DateTypes.Year
        Me.DtActualDelDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DtActualDelDate.IncompleteDate = False
        Me.DtActualDelDate.Location = New System.Drawing.Point(198, 21)
        Me.DtActualDelDate.Name = "DtActualDelDate"
        Me.DtActualDelDate.NullableDateAsSaved = New System.DateTimeOffset(New Date(1, 1, 1, 0, 0, 0, 0, System.Globalization.CultureInfo.InvariantCulture.Calendar), New System.TimeSpan(0))
        Me.DtActualDelDate.Offset = New System.DateTimeOffset(New Date(1, 1, 1, 0, 0, 0, 0, System.Globalization.CultureInfo.InvariantCulture.Calendar), New System.TimeSpan(-5, 0, 0))
        Me.DtActualDelDate.ReadOnly = False
        Me.DtActualDelDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DtActualDelDate.Size = New System.Drawing.Size(105, 20)
        Me.DtActualDelDate.SuppressValidation = False
        Me.DtActualDelDate.TabIndex = 6
        Me.DtActualDelDate.UseTime = False
        Me.DtActualDelDate.UseUTC = False
        Me.DtActualDelDate.UsingShortDate = False
        Me.DtActualDelDate.Value = New Date(CType(0, Long))
        '
        'hpHelp
        '
        Me.hpHelp.HelpNamespace = "TALMEBEX_Help.chm"
        '
        'Pregnancy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(800, 500)
        Me.Controls.Add(Me.grpPospartum)
        Me.Controls.Add(Me.grpInfantsBorn)
        Me.Controls.Add(Me.rdEnglish)
        Me.Controls.Add(Me.rdMetric)
        Me.Controls.Add(Me.grpPregnancy)
        Me.HeaderText = "Pregnancy"
        Me.hpHelp.SetHelpKeyword(Me, "/Clinic_Services_Panels/Assessment_Panels/Pregnancy_Panel.htm")
        Me.hpHelp.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "Pregnancy"
        Me.hpHelp.SetShowHelp(Me, True)
        Me.Text = "Pregnancy"
        Me.Controls.SetChildIndex(Me.grpPregnancy, 0)
        Me.Controls.SetChildIndex(Me.rdMetric, 0)
        Me.Controls.SetChildIndex(Me.rdEnglish, 0)
        Me.Controls.SetChildIndex(Me.grpInfantsBorn, 0)
        Me.Controls.SetChildIndex(Me.grpPospartum, 0)
        Me.Controls.SetChildIndex(Me.pnlHeader, 0)
        Me.Controls.SetChildIndex(Me.lblModifiedUser, 0)
        Me.Controls.SetChildIndex(Me.lblmodifiedDate, 0)
        Me.Controls.SetChildIndex(Me.txtFocus, 0)
        Me.Controls.SetChildIndex(Me.baseNavigatorUserControl, 0)
        CType(Me.bsParticipant, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        Me.grpInfantsBorn.ResumeLayout(False)
        CType(Me.bsInfantBorn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsPregnancy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpPregnancy.ResumeLayout(False)
        Me.grpPregnancy.PerformLayout()
        Me.grpPospartum.ResumeLayout(False)
        Me.grpPospartum.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpInfantsBorn As System.Windows.Forms.GroupBox
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents lstPopup As System.Windows.Forms.ListBox
    Friend WithEvents rdEnglish As System.Windows.Forms.RadioButton
    Friend WithEvents rdMetric As System.Windows.Forms.RadioButton
    Friend WithEvents grpPregnancy As System.Windows.Forms.GroupBox
    Friend WithEvents grpPospartum As System.Windows.Forms.GroupBox
    Friend WithEvents lblWeeksGestation As System.Windows.Forms.Label
    Friend WithEvents lblLastMenstrualPeriod As System.Windows.Forms.Label
    Friend WithEvents dtLastMenstualPeriod As TALMEBEX.Infrastructure.Control.WICDateTimePicker
    Friend WithEvents lblExpDelDate As System.Windows.Forms.Label
    Friend WithEvents dtmExpecDelDate As TALMEBEX.Infrastructure.Control.WICDateTimePicker
    Friend WithEvents txtPrePregnancyWeight As System.Windows.Forms.TextBox
    Friend WithEvents lblPrePregnancy As System.Windows.Forms.Label
    Friend WithEvents lblWeighttype As System.Windows.Forms.Label
    Friend WithEvents extBase As TALMEBEX.Infrastructure.Control.WICExtender
    Friend WithEvents lblPrepregnancyBMI As System.Windows.Forms.Label
    Friend WithEvents ChkMultifetalGestation As TALMEBEX.Infrastructure.Control.ToggleCheckBox
    Friend WithEvents lblActualDelDate As System.Windows.Forms.Label
    Friend WithEvents DtActualDelDate As TALMEBEX.Infrastructure.Control.WICDateTimePicker
    Friend WithEvents lblWeightgainedthispreg As System.Windows.Forms.Label
    Friend WithEvents txtWeightGained As System.Windows.Forms.TextBox
    Friend WithEvents lblWeightgainedthispregnancy As System.Windows.Forms.Label
    Friend WithEvents chkPregnancyTermination As TALMEBEX.Infrastructure.Control.ToggleCheckBox
    Friend WithEvents bsPregnancy As System.Windows.Forms.BindingSource
    Friend WithEvents bsInfantBorn As System.Windows.Forms.BindingSource
    Friend WithEvents txtprepregweight As System.Windows.Forms.TextBox
    Friend WithEvents txtwtgained As System.Windows.Forms.TextBox
    Friend WithEvents hpHelp As System.Windows.Forms.HelpProvider
    Friend WithEvents lblPrePregnancyBMIData As System.Windows.Forms.Label
    Friend WithEvents lblWeeksGestationData As System.Windows.Forms.Label
    Friend WithEvents txtExpectedBabiesNr As System.Windows.Forms.TextBox
    Friend WithEvents lblExpectedBabies As System.Windows.Forms.Label
    Friend WithEvents txtActualBabyNr As System.Windows.Forms.TextBox
    Friend WithEvents lblActualBabyNr As System.Windows.Forms.Label
End Class
