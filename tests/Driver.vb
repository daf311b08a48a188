Imports System.Reflection
Imports System.Runtime.Serialization
Imports TALMEBEX.ClinicServicesDataModule
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Control
Imports TALMEBEX.Shell
Imports TALMEBEX.SystemAdminClinicServices.Pregnancy

''' <summary>
''' Starts the shell as Sub Main joins it, on a copy of the shipped data file (changed first
''' where a test needs it), and drives it as a user: clicks, fields, message boxes.
''' </summary>
Friend NotInheritable Class Driver
    Implements IDisposable

    Private Shared ReadOnly Serializer As New DataContractSerializer(GetType(cClinicData))
    Public ReadOnly DataFile As String = IO.Path.GetTempFileName()
    Public Shell As ShellForm
    Public Panel As Pregnancy
    ''' <summary>
    ''' What the user does in each dialog before answering it.
    ''' </summary>
    Public OnDialog As Action(Of Form)

    Public Sub New(Optional ByVal change As Action(Of cClinicData) = Nothing)
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ClinicData.xml"), DataFile, True)
        If change IsNot Nothing Then
            Dim data As cClinicData = Load(DataFile)
            change(data)
            Using writer As IO.Stream = IO.File.Create(DataFile)
                Serializer.WriteObject(writer, data)
            End Using
        End If
        Start()
    End Sub

    ''' <summary>
    ''' Opens the shell on the data file, as a restart does.
    ''' </summary>
    Public Sub Start()
        Shell = Program.CreateShell(DataFile)
        Shell.Show()
        Pump()
        Panel = Shell.Controls.Find("Pregnancy", True).OfType(Of Pregnancy)().Single()
    End Sub

    Public Shared Function Load(ByVal file As String) As cClinicData
        Using reader As IO.Stream = IO.File.OpenRead(file)
            Return DirectCast(Serializer.ReadObject(reader), cClinicData)
        End Using
    End Function

    Public ReadOnly Property Presenter As PregnancyViewPresenter
        Get
            Return DirectCast(GetType(Pregnancy).GetField("_presenter", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Panel), PregnancyViewPresenter)
        End Get
    End Property

    Public Function Find(Of T As Control)(ByVal name As String) As T
        Return DirectCast(Shell.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>
    ''' Clicks the named button (the first one found: the navigator's come before the panel's).
    ''' </summary>
    Public Sub Click(ByVal name As String, Optional ByVal inside As Control = Nothing)
        Dim button As Button = DirectCast(If(inside, Shell).Controls.Find(name, True).First(), Button)
        button.Focus()
        button.PerformClick()
        Pump()
    End Sub

    Public Sub Choose(ByVal firstName As String)
        Dim list As ComboBox = Find(Of ComboBox)("cboParticipant")
        list.SelectedIndex = list.Items.Cast(Of cParticipant)().ToList().FindIndex(Function(p) p.FirstName = firstName)
        Pump()
    End Sub

    ''' <summary>
    ''' Types the text into the box and leaves it.
    ''' </summary>
    Public Sub Type(ByVal name As String, ByVal text As String)
        Enter(Of Control)(name, Sub(box) box.Text = text)
    End Sub

    Public Sub Tick(ByVal name As String, ByVal checked As Boolean)
        Enter(Of CheckBox)(name, Sub(box) box.Checked = checked)
    End Sub

    ''' <summary>
    ''' Enters the date into the picker and leaves it.
    ''' </summary>
    Public Sub EnterDate(ByVal name As String, ByVal value As Date?)
        Enter(Of WICDateTimePicker)(name, Sub(picker) picker.NullableDateonly = value)
    End Sub

    Private Sub Enter(Of T As Control)(ByVal name As String, ByVal change As Action(Of T))
        Dim field As T = Find(Of T)(name)
        field.Focus()
        change(field)
        Pump()
        Find(Of Control)("txtFocus").Focus()
        Pump()
    End Sub

    Public ReadOnly Property Messages As String()
        Get
            Return Find(Of ListBox)("lstMessages").Items.Cast(Of String)().ToArray()
        End Get
    End Property

    Public ReadOnly Property Participant(ByVal firstName As String) As cParticipant
        Get
            Return Panel.Participants.Single(Function(p) p.FirstName = firstName)
        End Get
    End Property

    ''' <summary>
    ''' Runs the action and answers each message box or dialog it opens: with the answers in
    ''' turn, else with the last. Returns the texts of the message boxes.
    ''' </summary>
    Public Function Answer(ByVal action As Action, ByVal ParamArray answers As DialogResult()) As List(Of String)
        Dim texts As New List(Of String)
        Dim answered As New List(Of Form)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal)
                                       If dialog Is Nothing OrElse answered.Contains(dialog) Then Return
                                       answered.Add(dialog)
                                       Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       texts.Add(If(text Is Nothing, dialog.Text, CStr(text.GetValue(dialog))))
                                       If text Is Nothing AndAlso OnDialog IsNot Nothing Then OnDialog(dialog)
                                       dialog.DialogResult = answers(Math.Min(texts.Count, answers.Length) - 1)
                                   End Sub
            timer.Start()
            action()
            Pump()
        End Using
        Return texts
    End Function

    Public Shared Sub Pump()
        For i As Integer = 1 To 3
            Application.DoEvents()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Shell.IsDisposed Then Answer(Sub() Shell.Close(), DialogResult.No)
        Shell.Dispose()
        IO.File.Delete(DataFile)
    End Sub

End Class
