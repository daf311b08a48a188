Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.ClinicServicesDataModule
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

''' <summary>
''' The shell window: the panel, the message pane and the family commands.
''' </summary>
Public Class ShellForm
    Inherits Form

    ''' <summary>
    ''' Set by the WorkItem setter below. chkShowAll_CheckedChanged writes into this WorkItem's
    ''' State, so the form has to be built through a WorkItem, as CreateShell does with BuildNew,
    ''' before the box can be toggled safely.
    ''' </summary>
    Private _workItem As WorkItem
    ''' <summary>
    ''' Holds the form that ShowPanel passes in. It fills whatever space the top command strip and
    ''' the bottom message pane leave.
    ''' </summary>
    Private ReadOnly pnlPanel As New Panel With {.Name = "pnlPanel", .Dock = DockStyle.Fill}
    Private ReadOnly lstMessages As New ListBox With {.Name = "lstMessages", .Dock = DockStyle.Bottom, .Height = 90}
    Private WithEvents btnSave As New Button With {.Name = "btnSave", .Text = "&Save", .Location = New Point(6, 4)}
    Private WithEvents btnRefresh As New Button With {.Name = "btnRefresh", .Text = "&Refresh Family", .Location = New Point(86, 4), .Width = 100}
    Private WithEvents chkShowAll As New CheckBox With {.Name = "chkShowAll", .Text = "Show over-aged and deceased", .Location = New Point(196, 6), .Width = 200}
    Private WithEvents btnClose As New Button With {.Name = "btnClose", .Text = "&Close", .Location = New Point(406, 4)}

    <EventPublication("Save", PublicationScope.Global)> _
    Public Event SaveRequested As EventHandler

    <EventPublication("RefreshFamily", PublicationScope.Global)> _
    Public Event RefreshFamilyRequested As EventHandler

    <EventPublication(BaseClass_ParticipantHeader_HIE_Navigator_Form.ShowOverAgeAndDeceasedKey, PublicationScope.Global)> _
    Public Event ShowOverAgeAndDeceased As EventHandler

    ''' <summary>
    ''' The payload pairs a String with a Boolean. OnFormClosing raises this event with an empty
    ''' string and False.
    ''' </summary>
    <EventPublication("ChangingCSUIArea", PublicationScope.Global)> _
    Public Event ChangingCSUIArea As EventHandler(Of EventArgs(Of String, Boolean))

    Public Sub New()
        Dim commands As New Panel With {.Dock = DockStyle.Top, .Height = 32}
        commands.Controls.AddRange(New Control() {btnSave, btnRefresh, chkShowAll, btnClose})
        ' pnlPanel is added first, which puts it at the top of the z-order, so WinForms docks it
        ' last. It then fills only the space left after the Top command strip and the Bottom
        ' message list. If it were added after them, the other two would dock over it.
        Controls.AddRange(New Control() {pnlPanel, lstMessages, commands})
        ClientSize = New Size(960, 700)
        Text = "TALMEBEX Clinic Services"
    End Sub

    <ServiceDependency()> _
    Public WriteOnly Property WorkItem() As WorkItem
        Set(ByVal value As WorkItem)
            _workItem = value
        End Set
    End Property

    ''' <summary>
    ''' Shows the panel inside the shell.
    ''' </summary>
    Public Sub ShowPanel(ByVal panel As Form)
        ' A top-level Form cannot be added to another control's Controls collection, so it is
        ' turned into a borderless child that fills pnlPanel.
        panel.TopLevel = False
        panel.FormBorderStyle = FormBorderStyle.None
        panel.Dock = DockStyle.Fill
        pnlPanel.Controls.Add(panel)
        ' The child form starts out hidden and needs Show, which also raises its Load and Shown
        ' events.
        panel.Show()
    End Sub

    ''' <summary>
    ''' The event is marshalled to the UI thread so the ListBox can be changed directly. Each call
    ''' replaces everything in the pane, so an empty list, such as the one PrepareToClose sends,
    ''' leaves the pane blank.
    ''' </summary>
    <EventSubscription("DisplayErrorMessages", Thread:=ThreadOption.UserInterface)> _
    Public Sub OnDisplayErrorMessages(ByVal sender As Object, ByVal e As EventArgs(Of ClientList(Of cErrorMessage)))
        lstMessages.Items.Clear()
        For Each message As cErrorMessage In e.Data
            ' Each line reads as the id, two spaces, the MessageBoxType name, a colon, then the
            ' message text.
            lstMessages.Items.Add(message.ErrorMessageId & "  " & message.MessageBoxType.ToString() & ": " & message.PublicErrorDc)
        Next
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        RaiseEvent SaveRequested(Me, EventArgs.Empty)
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRefresh.Click
        RaiseEvent RefreshFamilyRequested(Me, EventArgs.Empty)
    End Sub

    Private Sub chkShowAll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkShowAll.CheckedChanged
        ' The flag is stored before the event is raised, so a subscriber that reads State, as
        ' BindParticipantData does, sees the new value.
        _workItem.State(BaseClass_ParticipantHeader_HIE_Navigator_Form.ShowOverAgeAndDeceasedKey) = chkShowAll.Checked
        RaiseEvent ShowOverAgeAndDeceased(Me, EventArgs.Empty)
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        ' Closing here goes through OnFormClosing, so the close button also raises
        ' ChangingCSUIArea.
        Close()
    End Sub

    ''' <summary>
    ''' Leaving closes the panel: its presenter moves the certification dates, offers to save
    ''' and prepares the panel to close.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' The event is raised before the base call, which runs the FormClosing handlers. It
        ' therefore goes out even if one of those handlers later cancels the close.
        RaiseEvent ChangingCSUIArea(Me, New EventArgs(Of String, Boolean)(String.Empty, False))
        MyBase.OnFormClosing(e)
    End Sub

End Class
