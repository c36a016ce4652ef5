''' <summary>
''' Global defaults that ConfigWrite saves. On first use of the module, Version_Controlcenter reads
''' Version.txt from the working directory.
''' </summary>
Module Variables
    Public Directory_Server As String = "@DayZ_Blizzard"
    Public Version_Controlcenter As String = IO.File.ReadAllText("Version.txt")
    Public Version_Beta As String = "95883"
    Public Password_Root As String = ""
    Public Password_DayZ As String = "123456"
    Public Database_Name As String = "dayz"
    Public Database_Port As String = "3306"
    Public Database_Instance As String = "1"
End Module
