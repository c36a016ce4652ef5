Imports DayZ_Server_Setup
Imports Xunit

Public Class SetupTests
    Private Shared Function Open_Setup() As Setup
        ' RunWorkerCompleted comes back through the window's message loop, as in the program.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim Window As New Setup
        Window.Show()
        Return Window
    End Function

    ''' <summary>
    ''' Clicks the button, then pumps messages until Install is enabled again (which End_Run does at
    ''' the end of every run) or two minutes pass, and returns the status left on the label.
    ''' </summary>
    Private Shared Function Click_Until_Settled(ByVal Window As Setup, ByVal Button As Button) As String
        Button.PerformClick()
        Dim Deadline As Date = Now.AddMinutes(2)
        Do While Not Window.Button_Install.Enabled AndAlso Now < Deadline
            ' Lets the completion events that were posted to the window run on this thread.
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return Window.Label_Status.Text
    End Function

    Private Shared Function Query(ByVal ArmA As String, ByVal Sql As String) As String
        Dim Client As New Process
        ' Runs the installed mysql client as root with no password, and -N drops the column
        ' headers, so the output is only the rows, one per line.
        Client.StartInfo = New ProcessStartInfo(ArmA & "/xampp/mysql/bin/mysql.exe", "--user=root -N -e """ & Sql & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Client.Start()
        Return Client.StandardOutput.ReadToEnd()
    End Function

    <Fact>
    Public Sub Install_With_No_Folder_Asks_For_It_And_Runs_Nothing()
        Using Window As Setup = Open_Setup()
            Window.Button_Install.PerformClick()
            Assert.Equal("Please enter your ArmA 2 folder first.", Window.Label_Status.Text)
            ' The empty-folder check returns before any worker starts or any button is disabled.
            Assert.False(Progress_1_DirectoryCreation.IsBusy)
            Assert.True(Window.Button_Update.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Install_Whose_Download_Fails_Stops_After_Step_2()
        ' Aims the download at a local port with nothing expected to listen, so step 2 throws.
        Global.DayZ_Server_Setup.My.MySettings.Default("Url_DayZ_Private") = "http://127.0.0.1:9/DayZ_Private.zip"
        ' Deleted first, so the check below shows that this run wrote no settings.
        IO.File.Delete(Path_Controlcenter & "\Settings.xml")
        Dim ArmA As String = IO.Path.Combine(IO.Path.GetTempPath(), "DayZ_Setup_" & Guid.NewGuid().ToString("N"))
        Using Window As Setup = Open_Setup()
            Window.TextBox_Path_ArmA.Text = ArmA
            Dim Status As String = Click_Until_Settled(Window, Window.Button_Install)
            Assert.StartsWith("Step 2 of 6 failed: ", Status)
        End Using
        Assert.True(IO.Directory.Exists(ArmA & "\xampp\mysql"))
        Assert.True(IO.Directory.Exists(ArmA & "\config"))
        ' Next_Step reaches ConfigWrite only after the last step, so a failed install must leave
        ' no Settings.xml.
        Assert.False(IO.File.Exists(Path_Controlcenter & "\Settings.xml"))
        IO.Directory.Delete(ArmA, True)
    End Sub

    <Fact>
    Public Sub Install_Then_Update_End_Done_On_The_Stand_In_Host()
        ' The download address and target drive come from environment variables set outside the
        ' test.
        Global.DayZ_Server_Setup.My.MySettings.Default("Url_DayZ_Private") = Environment.GetEnvironmentVariable("DOWNLOAD")
        Dim ArmA As String = Environment.GetEnvironmentVariable("DRIVE") & "/ArmA2"
        Environment.SetEnvironmentVariable("STARTUP_DELAY", "3")
        Using Window As Setup = Open_Setup()
            Window.TextBox_Path_ArmA.Text = ArmA
            Assert.Equal("Done.", Click_Until_Settled(Window, Window.Button_Install))
            Assert.True(IO.Directory.Exists(ArmA & "\xampp\htdocs"))
            Assert.True(IO.File.Exists(ArmA & "\@DayZ_Blizzard\placeholder.txt"))
            ' After install, no folder named like the downloaded archive may remain in the ArmA 2
            ' folder.
            Assert.Empty(IO.Directory.GetDirectories(ArmA, "*DayZ_Private*"))
            Assert.Equal(ArmA & "/xampp", IO.File.ReadAllText(ArmA & "\xampp\install\install.sys"))
            ' With -N, the two tables come back as one name per line.
            Assert.Equal("survivor" & vbLf & "vehicle" & vbLf, Query(ArmA, "SHOW TABLES FROM dayz"))
            Dim Settings As XElement = XElement.Load(Path_Controlcenter & "\Settings.xml")
            Assert.Equal(ArmA, Settings.Element("Path_ArmA").Value)
            Assert.Equal(Directory_Server, Settings.Element("Directory_Server").Value)
            Assert.Equal(Password_DayZ, Settings.Element("Password_DayZ").Value)
            Assert.Equal(Database_Name, Settings.Element("Database_Name").Value)
            Assert.Equal(Database_Port, Settings.Element("Database_Port").Value)

            ' The same window runs Update on workers that Install also used.
            Assert.Equal("Done.", Click_Until_Settled(Window, Window.Button_Update))
            ' Update's database step must have added a damage column to the vehicle table.
            Assert.Contains("damage", Query(ArmA, "SHOW COLUMNS FROM dayz.vehicle"))
        End Using
    End Sub
End Class
