''' <summary>Task Scheduler Entry Form </summary>
Public Class TaskSchedulerEntry

#Region "Public Members"

    ''' <summary>
    ''' The caller sets these fields before showing the form and reads them back after an OK result.
    ''' Cancelling leaves them as they were passed in.
    ''' </summary>
    Public Username As String
    Public Password As String
    Public UserID As String
    Public StartTime As Date
    Public MachineName As String
    Public TaskName As String
    Public TaskDescription As String

    ' Get passed in variables
    Public AllowTaskName As Boolean
    Public AllowTaskDescription As Boolean

#End Region

#Region "Load"

    ''' <summary>Load/Initialize Form</summary>
    Private Sub TaskSchedulerEntry_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Copies the passed-in fields into the controls so the dialog opens pre-filled.
        With Me
            .txtUserName.Text = Username
            .txtPassword.Text = Password
            .txtUserID.Text = UserID
            .dtpTimeStart.Value = StartTime
            .txtMachineName.Text = MachineName
            .txtTaskName.Text = TaskName
            .txtTaskDescription.Text = TaskDescription
        End With
    End Sub

#End Region

#Region "Commit Form - Click OK"

    ''' <summary>Save entered values.</summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        With Me
            ' Names are trimmed, but Password and UserID are kept exactly as typed.
            .Username = .txtUserName.Text.Trim
            .Password = .txtPassword.Text
            .UserID = .txtUserID.Text
            .StartTime = .dtpTimeStart.Value
            .MachineName = .txtMachineName.Text.Trim
            .TaskName = .txtTaskName.Text.Trim
            .TaskDescription = .txtTaskDescription.Text.Trim
            ' Setting DialogResult before Close makes a modal ShowDialog caller see OK.
            .DialogResult = Windows.Forms.DialogResult.OK
            .Close()
        End With
    End Sub

#End Region

#Region "Shown"

    ''' <summary>
    ''' This runs after Load. A disabled field still shows its passed-in value, and btnOK still
    ''' copies that value back.
    ''' </summary>
    Private Sub TaskSchedulerEntry_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Set defaults
        txtTaskName.Enabled = AllowTaskName
        txtTaskName.TabStop = AllowTaskName
        txtTaskDescription.Enabled = AllowTaskDescription
        txtTaskDescription.TabStop = AllowTaskDescription
    End Sub

#End Region

End Class
