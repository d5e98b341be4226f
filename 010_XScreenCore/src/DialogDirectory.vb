' A dialog for entering a directory record that closes with a DialogResult for the caller to read.
' The constructor fills the group list with "General", the existing directory groups and the call
' provider's own directory, and fills the provider-type list from the call provider's levels.
' Choosing a group switches between the location and notes fields and the provider-type list. OK
' checks that group, name and number are filled in. When DoDuplicateCheck is set, it also asks
' CallingForm whether the number may be accepted, so CallingForm must be assigned before OK is
' pressed.
Imports System.Data
Imports VelroTo.VX

Public Class DialogDirectory

#Region " Private declarations "
    Private _callProvider As CallProvider
    Private _DoDuplicateCheck As Boolean
    Private _CallingForm As FormDirectory
#End Region

#Region " Constructor "
    Public Sub New(callProvider As CallProvider)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Clears any designer-supplied items, so the list holds only the groups added below.
        ComboBoxGroup.Items.Clear()

        _callProvider = callProvider
#Region "Populate combobox with exsiting groups"
        ComboBoxGroup.Items.Add("General")
        If Not Licensing.Lite Then
            Dim dtDirectories As DataTable = Data.Directory.GetDirectories()
            For Each drGroup As DataRow In dtDirectories.Rows
                ' "General" is always added first, so a stored group matching it in any letter
                ' case is skipped to avoid listing it twice.
                If Not String.Equals(CStr(drGroup.Item("directoryGroup")), "General", StringComparison.CurrentCultureIgnoreCase) Then
                    ComboBoxGroup.Items.Add(CType(drGroup.Item("directoryGroup"), String))
                End If
            Next
            If Not String.IsNullOrEmpty(_callProvider.CallProviderDirectoryName) Then
                ComboBoxGroup.Items.Add(_callProvider.CallProviderDirectoryName)
            End If
        Else
            ' Under Lite licensing the only group is "General", and the user cannot change it.
            ComboBoxGroup.Enabled = False
        End If
#End Region

        ' Selecting index 0 ("General") raises SelectedIndexChanged, which enables the location
        ' and notes fields and hides the provider-type controls.
        ComboBoxGroup.SelectedIndex = 0
        Dim ProviderLevels() As String = _callProvider.CallProviderLevels
        ' An empty level array hides the provider-type combo instead of showing an empty list.
        If ProviderLevels.Length > 0 Then ComboCallProviderType.Items.AddRange(ProviderLevels) Else ComboCallProviderType.Visible = False
    End Sub
#End Region

#Region " Form Events "
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Me.ComboBoxGroup.Text.Length = 0 OrElse _
            Me.TextBoxName.Text.Length = 0 OrElse _
            Me.TextBoxNumber.Text.Length = 0 Then
            ' Report that something's missing or exit if everything's OK.
            VelroTo.Common.BBMessageBox.Show(My.Resources.DirectoryOkValidation, _
                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Else
            'check if the number already exists in database
            If Me.DoDuplicateCheck Then
                ' If AcceptDuplicate returns False, the dialog stays open with no DialogResult
                ' set, so the user can correct the number.
                If Not Me.CallingForm.AcceptDuplicate(TextBoxNumber.Text) Then Exit Sub
            End If
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

#Region " Public Properties "
    Public Property DirectoryGroup() As String
        Get
            Return Me.ComboBoxGroup.Text
        End Get
        Set(ByVal Value As String)
            Me.ComboBoxGroup.Text = Value
        End Set
    End Property
    Public Property DoDuplicateCheck() As Boolean
        Get
            Return _DoDuplicateCheck
        End Get
        Set(ByVal Value As Boolean)
            _DoDuplicateCheck = Value
        End Set
    End Property
    Public Property CallingForm() As FormDirectory
        Get
            Return _CallingForm
        End Get
        Set(ByVal Value As FormDirectory)
            _CallingForm = Value
        End Set
    End Property
#End Region

    Private Sub ComboBoxGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxGroup.SelectedIndexChanged
        ' This match is case-sensitive, unlike the "General" check in the constructor. Picking the
        ' provider's directory disables location and notes and shows the provider-type controls
        ' only when the provider has levels.
        If ComboBoxGroup.Text = _callProvider.CallProviderDirectoryName Then
            TextBoxLocation.Enabled = False
            TextBoxNotes.Enabled = False
            labelNotes.Enabled = False
            labelLocation.Enabled = False
            ComboCallProviderType.Visible = (_callProvider.CallProviderLevels.Length > 0)
            labelCallProviderType.Visible = (_callProvider.CallProviderLevels.Length > 0)
        Else
            TextBoxLocation.Enabled = True
            TextBoxNotes.Enabled = True
            labelNotes.Enabled = True
            labelLocation.Enabled = True
            ComboCallProviderType.Visible = False
            labelCallProviderType.Visible = False
        End If
    End Sub
End Class
