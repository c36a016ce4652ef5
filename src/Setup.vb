''' <summary>
''' Lets the user give the ArmA 2 folder and run either the six-step install or the four-step update
''' as a chain of BackgroundWorkers. Run_Steps stores the folder in Path_ArmA, disables both buttons
''' and hooks Step_Completed to each worker. Next_Step starts one worker at a time, and each
''' completion either moves the chain on or ends it at the first error. End_Run unhooks the handlers
''' and enables the buttons again, so a new run can start only after the previous one has ended.
''' </summary>
Public Class Setup
    Inherits Form
    Friend WithEvents TextBox_Path_ArmA As New TextBox
    Friend WithEvents Button_Install As New Button
    Friend WithEvents Button_Update As New Button
    Friend WithEvents Label_Status As New Label
    ''' <summary>
    ''' The steps of the running Install or Update; each starts when the one before has completed.
    ''' </summary>
    Private Steps() As BackgroundWorker
    Private Step_Index As Integer
    ''' <summary>
    ''' Decides whether Functions.ConfigWrite runs after the last step succeeds; only Install sets
    ''' it.
    ''' </summary>
    Private Step_ConfigWrite As Boolean

    Public Sub New()
        Text = "DayZ Server Setup"
        ClientSize = New Size(420, 110)
        TextBox_Path_ArmA.SetBounds(12, 12, 396, 20)
        Button_Install.SetBounds(12, 40, 100, 25)
        Button_Install.Text = "Install"
        Button_Update.SetBounds(118, 40, 100, 25)
        Button_Update.Text = "Update"
        Label_Status.SetBounds(12, 75, 396, 30)
        Label_Status.Text = "Enter your ArmA 2 folder."
        Controls.AddRange({TextBox_Path_ArmA, Button_Install, Button_Update, Label_Status})
    End Sub

    Private Sub Button_Install_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Install.Click
        Run_Steps(True, Progress_1_DirectoryCreation, Progress_2_DownloadingFiles, Progress_3_UnblockingFiles, Progress_4_ExtractingFiles, Progress_5_Configuring, Progress_6_DatabaseCreation)
    End Sub

    Private Sub Button_Update_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Update.Click
        Run_Steps(False, Progress_2_DownloadingFiles, Progress_3_UnblockingFiles, Progress_4_ExtractingFiles, Progress_6_DatabaseUpdate)
    End Sub

    Private Sub Run_Steps(ByVal ConfigWrite As Boolean, ByVal ParamArray Workers() As BackgroundWorker)
        If TextBox_Path_ArmA.Text = "" Then
            Label_Status.Text = "Please enter your ArmA 2 folder first."
            Return
        End If
        Path_ArmA = TextBox_Path_ArmA.Text
        Steps = Workers
        ' Starts at -1 so that the increment in Next_Step makes the first index 0.
        Step_Index = -1
        Step_ConfigWrite = ConfigWrite
        Button_Install.Enabled = False
        Button_Update.Enabled = False
        For Each Worker As BackgroundWorker In Steps
            ' Install and Update share three workers, so without the RemoveHandler in End_Run a
            ' second run would call Step_Completed twice per completion.
            AddHandler Worker.RunWorkerCompleted, AddressOf Step_Completed
        Next
        Next_Step()
    End Sub

    Private Sub Next_Step()
        Step_Index += 1
        If Step_Index < Steps.Length Then
            Label_Status.Text = "Step " & Step_Index + 1 & " of " & Steps.Length & " is running..."
            Steps(Step_Index).RunWorkerAsync()
            Return
        End If
        If Step_ConfigWrite Then
            Functions.ConfigWrite()
        End If
        End_Run("Done.")
    End Sub

    Private Sub Step_Completed(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing Then
            ' Step_Index still points at the failed worker, so a download failure during Install
            ' reads "Step 2 of 6 failed: ..." and no later step starts.
            End_Run("Step " & Step_Index + 1 & " of " & Steps.Length & " failed: " & e.Error.Message)
        Else
            Next_Step()
        End If
    End Sub

    Private Sub End_Run(ByVal Status As String)
        For Each Worker As BackgroundWorker In Steps
            RemoveHandler Worker.RunWorkerCompleted, AddressOf Step_Completed
        Next
        Label_Status.Text = Status
        Button_Install.Enabled = True
        Button_Update.Enabled = True
    End Sub
End Class
