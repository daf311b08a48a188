Imports System.ComponentModel

Namespace Infrastructure.Control

    ''' <summary>
    ''' Record navigator of a panel: label, "&lt;", a list of the records, "&gt;", Add, Edit, Delete.
    ''' Choosing a record in the list moves the BindingSource; the buttons only raise events,
    ''' and the owner form moves the BindingSource or edits in answer to them.
    ''' </summary>
    Public Class NavigatorUserControl
        Inherits UserControl

        Public Event AddNewItemClick As EventHandler
        Public Event EditItemClick As EventHandler
        Public Event DeleteItemClick As EventHandler
        Public Event MoveNextItemClick As EventHandler
        Public Event MovePreviousItemClick As EventHandler

        Friend ReadOnly lblNavigator As New Label With {.AutoSize = True, .Margin = New Padding(3, 8, 3, 0)}
        Friend WithEvents btnPrevious As Button = NewButton("btnPrevious", "<", 26)
        Friend ReadOnly cboRecords As New ComboBox With {.Name = "cboRecords", .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 130, .Margin = New Padding(3, 5, 3, 0)}
        Friend WithEvents btnNext As Button = NewButton("btnNext", ">", 26)
        Friend WithEvents btnAdd As Button = NewButton("btnNavigatorAdd", "Add", 60)
        Friend WithEvents btnEdit As Button = NewButton("btnNavigatorEdit", "Edit", 60)
        Friend WithEvents btnDelete As Button = NewButton("btnNavigatorDelete", "Delete", 60)

        Private WithEvents _bindingSource As System.Windows.Forms.BindingSource
        Private _displayMember As String = String.Empty
        Private _valueMember As String = String.Empty
        Private _enableNavigation As Boolean = True
        Private _resetting As Boolean = False

        Public Sub New()
            Dim row As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False}
            row.Controls.AddRange(New System.Windows.Forms.Control() {lblNavigator, btnPrevious, cboRecords, btnNext, btnAdd, btnEdit, btnDelete})
            Controls.Add(row)
            Size = New Size(560, 32)
            UpdateNavigation()
        End Sub

        Private Shared Function NewButton(ByVal name As String, ByVal text As String, ByVal width As Integer) As Button
            Return New Button With {.Name = name, .Text = text, .Width = width, .Height = 23, .Margin = New Padding(3, 4, 3, 0)}
        End Function

        ''' <summary>The records; the list shows them and choosing one moves its position.</summary>
        Public Property BindingSource As System.Windows.Forms.BindingSource
            Get
                Return _bindingSource
            End Get
            Set(ByVal value As System.Windows.Forms.BindingSource)
                _bindingSource = value
                cboRecords.DataSource = value
                ApplyMembers()
                UpdateNavigation()
            End Set
        End Property

        Public WriteOnly Property DisplayMember As String
            Set(ByVal value As String)
                _displayMember = If(value, String.Empty)
                ApplyMembers()
            End Set
        End Property

        Public WriteOnly Property ValueMember As String
            Set(ByVal value As String)
                _valueMember = If(value, String.Empty)
                ApplyMembers()
            End Set
        End Property

        Public WriteOnly Property NavigatorLabelText As String
            Set(ByVal value As String)
                lblNavigator.Text = value
            End Set
        End Property

        ''' <summary>When False the list and the move buttons are disabled.</summary>
        Public WriteOnly Property EnableNavigation As Boolean
            Set(ByVal value As Boolean)
                _enableNavigation = value
                UpdateNavigation()
            End Set
        End Property

        Public Property NavigatorAddIsEnabled As Boolean
            Get
                Return btnAdd.Enabled
            End Get
            Set(ByVal value As Boolean)
                btnAdd.Enabled = value
            End Set
        End Property

        Public WriteOnly Property NavigatorEditIsEnabled As Boolean
            Set(ByVal value As Boolean)
                btnEdit.Enabled = value
            End Set
        End Property

        Public WriteOnly Property NavigatorDeleteIsEnabled As Boolean
            Set(ByVal value As Boolean)
                btnDelete.Enabled = value
            End Set
        End Property

        Public WriteOnly Property NavigatorAddIsUsed As Boolean
            Set(ByVal value As Boolean)
                btnAdd.Visible = value
            End Set
        End Property

        Public WriteOnly Property NavigatorEditIsUsed As Boolean
            Set(ByVal value As Boolean)
                btnEdit.Visible = value
            End Set
        End Property

        Public WriteOnly Property NavigatorDeleteIsUsed As Boolean
            Set(ByVal value As Boolean)
                btnDelete.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' Shows the BindingSource's current record again and updates the buttons. Only reads the
        ''' BindingSource, so it is safe inside its ListChanged handler or while it is rebound.
        ''' </summary>
        Public Sub ResetCurrent()
            If _resetting Then Return
            _resetting = True
            Try
                Dim position As Integer = If(_bindingSource Is Nothing, -1, _bindingSource.Position)
                ' The list shares the BindingSource's CurrencyManager, so this never moves it.
                If position >= 0 AndAlso position < cboRecords.Items.Count AndAlso cboRecords.SelectedIndex <> position Then
                    cboRecords.SelectedIndex = position
                End If
                UpdateNavigation()
            Finally
                _resetting = False
            End Try
        End Sub

        ' Sets the list's members once the records have them; a Type data source may not have them yet.
        Private Sub ApplyMembers()
            Try
                If cboRecords.DisplayMember <> _displayMember Then cboRecords.DisplayMember = _displayMember
                If cboRecords.ValueMember <> _valueMember Then cboRecords.ValueMember = _valueMember
            Catch ex As ArgumentException
                ' Applied again when the BindingSource's list is reset.
            End Try
        End Sub

        ' "<" only when not on the first record, ">" only when not on the last.
        Private Sub UpdateNavigation()
            Dim position As Integer = -1
            Dim count As Integer = 0
            If _bindingSource IsNot Nothing Then
                position = _bindingSource.Position
                count = _bindingSource.Count
            End If
            cboRecords.Enabled = _enableNavigation
            btnPrevious.Enabled = _enableNavigation AndAlso position > 0
            btnNext.Enabled = _enableNavigation AndAlso position >= 0 AndAlso position < count - 1
        End Sub

        Private Sub BindingSource_PositionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _bindingSource.PositionChanged
            UpdateNavigation()
        End Sub

        Private Sub BindingSource_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs) Handles _bindingSource.ListChanged
            If e.ListChangedType = ListChangedType.Reset OrElse e.ListChangedType = ListChangedType.PropertyDescriptorChanged Then ApplyMembers()
            ' Mono's list shows no record once its records come back after an empty list.
            ResetCurrent()
        End Sub

        Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrevious.Click
            RaiseEvent MovePreviousItemClick(Me, EventArgs.Empty)
        End Sub

        Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
            RaiseEvent MoveNextItemClick(Me, EventArgs.Empty)
        End Sub

        Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdd.Click
            RaiseEvent AddNewItemClick(Me, EventArgs.Empty)
        End Sub

        Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEdit.Click
            RaiseEvent EditItemClick(Me, EventArgs.Empty)
        End Sub

        Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
            RaiseEvent DeleteItemClick(Me, EventArgs.Empty)
        End Sub

    End Class

End Namespace
