' Shared helpers for reading and writing the registry through WScript.Shell, fetching a web page
' as text, unpacking a zip archive, copying a folder tree, and saving user settings to XML.
' ExtractZip stores the archive's first entry name in the module-level ExtractedFolder, so callers
' read that field after extraction to find the unpacked top folder. ConfigWrite writes the public
' values from the Variables module, plus Paths.Path_ArmA, into Settings.xml under
' Paths.Path_Controlcenter. The registry and web helpers catch errors and report them through
' their return values.
Imports Ionic.Zip
Imports System.Net
Imports System.Xml
Imports System.IO
Module Functions
    Public ExtractedFolder As String
    Public Function RegRead(path As String) As String
        ' Any registry or COM error jumps to bye, so a missing key returns Nothing instead of
        ' throwing.
        On Error GoTo bye
        Return CreateObject("WScript.Shell").RegRead(path)
bye:
        Return Nothing
    End Function
    Public Function RegWrite(path As String, value As String, Optional ByVal type As String = "REG_SZ") As Boolean
        ' A failed write, such as access denied, returns False; True means the shell call finished
        ' without error.
        On Error GoTo bye
        CreateObject("WScript.Shell").RegWrite(path, value, type)
        Return True
bye:
        Return False
    End Function
    ''' <summary>
    ''' With no declared return type this returns Object. Any request or read failure returns the
    ''' text "Not available", which looks the same as a page whose body is exactly that text.
    ''' </summary>
    Public Function WebRead(page As String)
        Try
            Dim request As WebRequest
            Dim response As WebResponse
            Dim reader As StreamReader
            request = WebRequest.Create(page)
            request.Method = "GET"
            response = request.GetResponse()
            ' Using disposes the response and closes its stream after ReadToEnd has produced the
            ' text.
            Using response
                reader = New StreamReader(response.GetResponseStream())
                Return reader.ReadToEnd()
            End Using
        Catch ex As Exception
            Return "Not available"
        End Try
    End Function
    Public Sub ExtractZip(ByVal zipFilename As String, ByVal ExtractDir As String)
        Using zip As ZipFile = ZipFile.Read(zipFilename)
            ' The first entry is taken as the top folder, so "Server/" becomes "Server". Every
            ' slash is removed, so a first entry "a/b.txt" becomes "ab.txt".
            ExtractedFolder = zip(0).FileName.Replace("/", "")
            zip.ExtractAll(ExtractDir, ExtractExistingFileAction.OverwriteSilently)
        End Using
    End Sub
    Public Sub CopyFolder(ByVal sSrcPath As String, _
     ByVal sDestPath As String, _
     Optional ByVal bSubFolder As Boolean = True, _
     Optional ByVal bOverWrite As Boolean = True)

        Dim sFileName As String
        Dim sFolderName As String
        Dim sSubFolders() As String
        Dim nIdx As Int32

        ' CreateDirectory also creates any missing parent folders.
        If Not Directory.Exists(sDestPath) Then
            Directory.CreateDirectory(sDestPath)
        End If

        Dim files() As String = Directory.GetFiles(sSrcPath)

        For nIdx = 0 To files.Length - 1
            sFileName = Path.GetFileName(files(nIdx))
            ' Chr(92) is the backslash separator. When bOverWrite is False, only files that are
            ' missing from the destination are copied.
            If bOverWrite Or Not File.Exists(sDestPath & Chr(92) & sFileName) Then
                File.Copy(files(nIdx), sDestPath & Chr(92) & sFileName, True)
            End If
        Next

        If bSubFolder Then
            sSubFolders = Directory.GetDirectories(sSrcPath)
            For nIdx = 0 To sSubFolders.Length - 1
                ' Path strings are compared exactly, so a destination inside the source is not
                ' copied into itself again.
                If sSubFolders(nIdx) <> sDestPath Then
                    sFolderName = Path.GetFileName(sSubFolders(nIdx))
                    ' Nested calls always pass True for bSubFolder, so every depth is copied once
                    ' the top call asks for subfolders.
                    CopyFolder(sSubFolders(nIdx), sDestPath & Chr(92) & sFolderName, True, bOverWrite)
                End If
            Next
        End If
    End Sub
    Public Sub ConfigWrite()
        Dim settings As XmlWriterSettings = New XmlWriterSettings
        settings.Indent = True
        ' An existing Settings.xml is replaced.
        Dim writer As XmlWriter = XmlWriter.Create(Paths.Path_Controlcenter + "\Settings.xml", settings)
        With writer
            .WriteStartDocument()
            .WriteComment("This file contains DayZ Server Controlcenter user settings. Please do not modify them per hand!")
            .WriteStartElement("Configuration")
            .WriteStartElement("Path_ArmA")
            .WriteString(Paths.Path_ArmA)
            .WriteEndElement()
            .WriteStartElement("Path_Backup")
            ' Path_Backup and Config_MaxVehicles are written as fixed values, "" and "500".
            .WriteString("")
            .WriteEndElement()
            .WriteStartElement("Directory_Server")
            .WriteString(Directory_Server)
            .WriteEndElement()
            .WriteStartElement("Password_Root")
            .WriteString(Password_Root)
            .WriteEndElement()
            .WriteStartElement("Password_DayZ")
            .WriteString(Password_DayZ)
            .WriteEndElement()
            .WriteStartElement("Database_Name")
            .WriteString(Database_Name)
            .WriteEndElement()
            .WriteStartElement("Database_Port")
            .WriteString(Database_Port)
            .WriteEndElement()
            .WriteStartElement("Database_Instance")
            .WriteString(Database_Instance)
            .WriteEndElement()
            .WriteStartElement("Config_MaxVehicles")
            .WriteString("500")
            .WriteEndElement()
            .WriteEndElement()
            .WriteEndDocument()
            ' Close flushes the buffered XML to the file.
            .Close()
        End With
    End Sub
End Module
