''' <summary>
''' Runs an install as a chain of BackgroundWorker steps. Each DoWork handler does one stage on a
''' worker thread and blocks until its file work or child processes finish. The stages share only
''' module-level paths and the archive name DayZ_Private.zip under Path_Temp: step 2 downloads it,
''' step 3 removes its alternate data streams, and step 4 extracts it into Path_ArmA. Step 5 runs
''' the PHP install script with Path_XAMPP as its working folder. Steps 6 and 6B each start mysqld,
''' wait for its port, and feed one SQL file to the client through a temporary batch file.
''' </summary>
Module Progress
#Region "1_DirectoryCreation"
    Public WithEvents Progress_1_DirectoryCreation As New System.ComponentModel.BackgroundWorker
    Private Sub Progress_1_DirectoryCreation_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Progress_1_DirectoryCreation.DoWork
        Progress_1_DirectoryCreation.WorkerSupportsCancellation = True
        ' Each folder is checked before it is created, so a rerun over an existing tree changes
        ' nothing.
        If Not System.IO.Directory.Exists(Path_XAMPP) Then
            System.IO.Directory.CreateDirectory(Path_XAMPP)
        End If
        If Not System.IO.Directory.Exists(Path_XAMPP & "\apache") Then
            System.IO.Directory.CreateDirectory(Path_XAMPP & "\apache")
        End If
        If Not System.IO.Directory.Exists(Path_XAMPP & "\htdocs") Then
            System.IO.Directory.CreateDirectory(Path_XAMPP & "\htdocs")
        End If
        If Not System.IO.Directory.Exists(Path_XAMPP & "\install") Then
            System.IO.Directory.CreateDirectory(Path_XAMPP & "\install")
        End If
        If Not System.IO.Directory.Exists(Path_XAMPP & "\mysql") Then
            System.IO.Directory.CreateDirectory(Path_XAMPP & "\mysql")
        End If
        If Not System.IO.Directory.Exists(Path_XAMPP & "\perl") Then
            System.IO.Directory.CreateDirectory(Path_XAMPP & "\perl")
        End If
        If Not System.IO.Directory.Exists(Path_XAMPP & "\php") Then
            System.IO.Directory.CreateDirectory(Path_XAMPP & "\php")
        End If
        ' Path_ConfigFiles is created from its own value, not as a subfolder of Path_XAMPP like
        ' the others.
        If Not System.IO.Directory.Exists(Path_ConfigFiles) Then
            System.IO.Directory.CreateDirectory(Path_ConfigFiles)
        End If
        If Not System.IO.Directory.Exists(Path_XAMPP & "\tmp") Then
            System.IO.Directory.CreateDirectory(Path_XAMPP & "\tmp")
        End If
    End Sub
#End Region
#Region "2_DownloadingFiles"
    Public WithEvents Progress_2_DownloadingFiles As New System.ComponentModel.BackgroundWorker
    Private Sub Progress_2_DownloadingFiles_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Progress_2_DownloadingFiles.DoWork
        Progress_2_DownloadingFiles.WorkerSupportsCancellation = True
        ' The arguments pass no user name or password. showUI True shows the library's progress
        ' dialog, the connection timeout is 5000 ms, and overwrite True replaces an archive left
        ' by an earlier run.
        My.Computer.Network.DownloadFile(My.Settings.Url_DayZ_Private, Path_Temp & "DayZ_Private.zip", Nothing, Nothing, True, 5000, True)
    End Sub
#End Region
#Region "3_UnblockingFiles"
    Public WithEvents Progress_3_UnblockingFiles As New System.ComponentModel.BackgroundWorker
    Private Sub Progress_3_UnblockingFiles_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Progress_3_UnblockingFiles.DoWork
        Dim UnblockFiles As New Process
        UnblockFiles.StartInfo.FileName = Path_Controlcenter & "\streams.exe"
        ' streams -d deletes the archive's alternate data streams, which include the zone mark
        ' Windows attaches to downloaded files.
        UnblockFiles.StartInfo.Arguments = "-d " & ControlChars.Quote & Path_Temp & "DayZ_Private.zip" & ControlChars.Quote
        UnblockFiles.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        UnblockFiles.Start()
        ' DoWork returns only after the tool exits, so the worker's completion means the archive
        ' has been processed.
        UnblockFiles.WaitForExit()
    End Sub
#End Region
#Region "4_ExtractingFiles"
    Public WithEvents Progress_4_ExtractingFiles As New System.ComponentModel.BackgroundWorker
    Private Sub Progress_4_ExtractingFiles_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Progress_4_ExtractingFiles.DoWork
        Progress_4_ExtractingFiles.WorkerSupportsCancellation = True
        Functions.ExtractZip(Path_Temp & "DayZ_Private.zip", Path_ArmA)
        ' Takes the first top-level folder in Path_ArmA whose name contains DayZ_Private and
        ' copies it into Path_ArmA itself. If no folder matches, indexing with (0) throws.
        Functions.CopyFolder(My.Computer.FileSystem.GetDirectories(Path_ArmA, FileIO.SearchOption.SearchTopLevelOnly, "*DayZ_Private*")(0), Path_ArmA, True, True)
        ' The same search is repeated to find that folder again, and it is deleted recursively
        ' after its contents are copied out.
        System.IO.Directory.Delete(My.Computer.FileSystem.GetDirectories(Path_ArmA, FileIO.SearchOption.SearchTopLevelOnly, "*DayZ_Private*")(0), True)
    End Sub
#End Region
#Region "5_ConfiguringXAMPP"
    Public WithEvents Progress_5_Configuring As New System.ComponentModel.BackgroundWorker
    Private Sub Progress_5_Configuring_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Progress_5_Configuring.DoWork
        Progress_5_Configuring.WorkerSupportsCancellation = True
        If System.IO.File.Exists(Path_XAMPP & "\install\install.sys") Then
            System.IO.File.Delete(Path_XAMPP & "\install\install.sys")
        End If
        Using XAMPP_BAT As New System.IO.StreamWriter(Path_Temp & "\xampp.bat", True)
            ' The relative paths php\php.exe and install\install.php resolve against the
            ' WorkingDirectory set below to Path_XAMPP. -n skips php.ini, and output_buffering=0
            ' turns off output buffering.
            XAMPP_BAT.WriteLine("php\php.exe -n -d output_buffering=0 -q install\install.php usb")
        End Using
        Dim ConfigXAMPP As New Process
        ConfigXAMPP.StartInfo.FileName = Path_Temp & "\xampp.bat"
        ConfigXAMPP.StartInfo.WorkingDirectory = Path_XAMPP
        ConfigXAMPP.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        ConfigXAMPP.Start()
        ConfigXAMPP.WaitForExit()
        System.IO.File.Delete(Path_Temp & "\xampp.bat")
    End Sub
#End Region
#Region "6_DatabaseCreation"
    ''' <summary>
    ''' Waits until mysqld listens on Database_Port, for up to a minute, before the client connects.
    ''' </summary>
    Private Sub WaitForMySQL()
        For Second As Integer = 1 To 60
            Try
                ' The TcpClient constructor connects at once. Reaching the next line means the
                ' port accepted the connection, and the connection is closed immediately.
                Using Probe As New System.Net.Sockets.TcpClient("localhost", Database_Port)
                End Using
                Exit For
            Catch ex As System.Net.Sockets.SocketException
                ' A refused connect raises SocketException, and the loop waits a second before
                ' retrying. A server that first accepts on the third try therefore costs about two
                ' seconds. After the 60th failure the loop ends without error and the caller
                ' carries on.
                System.Threading.Thread.Sleep(1000)
            End Try
        Next
    End Sub
    Public WithEvents Progress_6_DatabaseCreation As New System.ComponentModel.BackgroundWorker
    Private Sub Progress_6_DatabaseCreation_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Progress_6_DatabaseCreation.DoWork
        Progress_6_DatabaseCreation.WorkerSupportsCancellation = True
        Dim StartMySQL As New Process
        StartMySQL.StartInfo.FileName = Path_XAMPP & "\mysql\bin\mysqld.exe"        'Spawn MySQL Server
        StartMySQL.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        ' mysqld is started without waiting for it to exit, and it keeps running after this
        ' handler returns.
        StartMySQL.Start()
        ' Starting the client before the port accepts connections would make the SQL import fail
        ' to connect.
        WaitForMySQL()
        Dim DatabaseHelper As New Process
        Using DatabaseCreator As New System.IO.StreamWriter(Path_Temp & "\installdatabase.bat", True)
            ' The < redirection needs a command shell, so the client call is written to a batch
            ' file instead of being passed as Process arguments. The client connects as root with
            ' an empty password on Database_Port and reads Path_MySQL_DatabaseFull as its input.
            DatabaseCreator.WriteLine(ControlChars.Quote & Path_MySQL_Executable & ControlChars.Quote & " --host=localhost --user=root --password= --port=" & Database_Port & " < " & ControlChars.Quote & Path_MySQL_DatabaseFull & ControlChars.Quote)
        End Using
        DatabaseHelper.StartInfo.FileName = Path_Temp & "\installdatabase.bat"
        DatabaseHelper.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        DatabaseHelper.Start()
        DatabaseHelper.WaitForExit()
        ' The batch file is removed only after the import process has exited.
        System.IO.File.Delete(Path_Temp & "\installdatabase.bat")
    End Sub
#End Region
#Region "6B_DatabaseUpdate"
    Public WithEvents Progress_6_DatabaseUpdate As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Follows the same sequence as Progress_6_DatabaseCreation, except that the SQL input is
    ''' Path_MySQL_DatabaseUpdate and the batch file is updatedatabase.bat.
    ''' </summary>
    Private Sub Progress_6_DatabaseUpdate_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Progress_6_DatabaseUpdate.DoWork
        Progress_6_DatabaseUpdate.WorkerSupportsCancellation = True
        Dim StartMySQL As New Process
        StartMySQL.StartInfo.FileName = Path_XAMPP & "\mysql\bin\mysqld.exe"        'Spawn MySQL Server
        StartMySQL.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        StartMySQL.Start()
        WaitForMySQL()
        Dim DatabaseHelper As New Process
        Using DatabaseUpdate As New System.IO.StreamWriter(Path_Temp & "\updatedatabase.bat", True)
            DatabaseUpdate.WriteLine(ControlChars.Quote & Path_MySQL_Executable & ControlChars.Quote & " --host=localhost --user=root --password= --port=" & Database_Port & " < " & ControlChars.Quote & Path_MySQL_DatabaseUpdate & ControlChars.Quote)
        End Using
        DatabaseHelper.StartInfo.FileName = Path_Temp & "\updatedatabase.bat"
        DatabaseHelper.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        DatabaseHelper.Start()
        DatabaseHelper.WaitForExit()
        ' The batch file is removed only after the update process has exited.
        System.IO.File.Delete(Path_Temp & "\updatedatabase.bat")
    End Sub
#End Region
End Module
