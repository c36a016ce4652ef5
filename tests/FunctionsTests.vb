Imports DayZ_Server_Setup
Imports Xunit

' The setup's tests start processes, and under Mono GetProcessState throws for one that ends while it looks.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class FunctionsTests
    <Fact>
    Public Sub RegWrite_Then_RegRead_Gives_The_Value_Back_And_A_Missing_Value_Gives_Nothing()
        ' A fresh GUID subkey keeps values from earlier runs from satisfying the reads, and the
        ' trailing backslash lets value names be appended directly.
        Dim Key As String = "HKCU\Software\DayZ_Server_Setup_Tests\" & Guid.NewGuid().ToString("N") & "\"
        Assert.True(Functions.RegWrite(Key & "Path_ArmA", "C:\ArmA 2"))
        Assert.Equal("C:\ArmA 2", Functions.RegRead(Key & "Path_ArmA"))
        ' A value that was never written must come back as Nothing rather than as an exception.
        Assert.Null(Functions.RegRead(Key & "Missing"))
        ' Deleting the parent tree also clears subkeys left by earlier runs.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\DayZ_Server_Setup_Tests")
    End Sub

    <Fact>
    Public Sub WebRead_Gives_The_Page_Or_Not_Available()
        ' Random.Next(1000) gives 0 to 999, so the port lies between 18080 and 19079.
        Dim Port As Integer = 18080 + New Random().Next(1000)
        Using Listener As New Net.HttpListener
            Listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
            Listener.Start()
            Dim Serving As Task = Task.Run(
                Sub()
                    ' Answers exactly the two WebRead calls below, then ends so that Serving.Wait
                    ' returns.
                    For Each Served As Integer In {1, 2}
                        Dim Context As Net.HttpListenerContext = Listener.GetContext()
                        Dim Page As Byte() = Text.Encoding.UTF8.GetBytes("95883")
                        ' Other paths still get the same body, but with status 404, so "Not
                        ' available" has to come from the status and not from the body.
                        If Context.Request.Url.AbsolutePath <> "/version.txt" Then Context.Response.StatusCode = 404
                        Context.Response.OutputStream.Write(Page, 0, Page.Length)
                        Context.Response.Close()
                    Next
                End Sub)
            Assert.Equal("95883", Functions.WebRead("http://127.0.0.1:" & Port & "/version.txt"))
            Assert.Equal("Not available", Functions.WebRead("http://127.0.0.1:" & Port & "/missing.txt"))
            Serving.Wait()
        End Using
    End Sub

    <Fact>
    Public Sub GetProcessState_Finds_A_Running_Process_Only()
        ' The test's own process is surely running, so its name must be found.
        Assert.True(Tools.GetProcessState(Process.GetCurrentProcess().ProcessName))
        Assert.False(Tools.GetProcessState("No_Such_Process_" & Guid.NewGuid().ToString("N")))
    End Sub
End Class
