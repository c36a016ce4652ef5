' Wraps small operations used elsewhere in the program: reading and writing registry values
' through the Windows Script Host shell object, fetching a web page as text, unpacking a zip
' archive, copying a directory tree, writing an XML settings file and checking for a running
' process. RegRead, RegWrite and WebRead report failure through their return values rather than
' throwing. ExtractZip is the only writer of ExtractedFolder, so that field holds a value only
' after ExtractZip has run.
Imports System.Xml
Imports System.IO
Imports Ionic.Zip

Module Tools
    ''' <summary>
    ''' Top-level name taken from the archive's first entry.
    ''' </summary>
    Public ExtractedFolder As String

    Public Function RegRead(ByVal path As String) As String
        ' Any failure, such as a missing key or value, jumps to Errors, so the caller receives
        ' Nothing instead of an exception.
        On Error GoTo Errors
        Return CreateObject("WScript.Shell").RegRead(path)
Errors:
        Return Nothing
    End Function

    Public Function RegWrite(ByVal path As String, ByVal value As String, Optional ByVal type As String = "REG_SZ") As Boolean
        ' Any error raised by the shell call lands at Errors and yields False; the value type
        ' defaults to a plain string (REG_SZ).
        On Error GoTo Errors
        CreateObject("WScript.Shell").RegWrite(path, value, type)
        Return True
Errors:
        Return False
    End Function

    ''' <summary>
    ''' Returns the page body, or the literal text "Not available" on any failure, so a page whose
    ''' content is exactly that text cannot be told apart from an error.
    ''' </summary>
    Public Function WebRead(ByVal page As String) As Object
        Try
            'Create the request for the page
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(page)
            'Set the method of submitting the request
            request.Method = "GET"
            'Get the response
            Using response As System.Net.WebResponse = request.GetResponse
                'Create a reader for the response
                Dim reader As New System.IO.StreamReader(response.GetResponseStream)
                'Read the entire response returned by the server
                Return reader.ReadToEnd
            End Using
        Catch ex As Exception
            'An error : page does not exist                    
            Return "Not available"
        End Try
    End Function
    Public Sub ExtractZip(ByVal zipFilename As String, ByVal ExtractDir As String)
        Using zip As ZipFile = ZipFile.Read(zipFilename)
            ' Expects at least one entry, with the top folder first: "MyMod/" becomes "MyMod", but
            ' every slash is removed, so "a/b/" becomes "ab".
            ExtractedFolder = zip(0).FileName.Replace("/", "")
            zip.ExtractAll(ExtractDir, ExtractExistingFileAction.OverwriteSilently)
        End Using
    End Sub

    Public Sub CopyFolder(ByVal sSrcPath As String, ByVal sDestPath As String, _
        Optional ByVal bSubFolder As Boolean = True, _
        Optional ByVal bOverWrite As Boolean = True)
        Dim sFileName As String
        If Not (IO.Directory.Exists(sDestPath)) Then
            IO.Directory.CreateDirectory(sDestPath)
        End If
        For Each sFile As String In IO.Directory.GetFiles(sSrcPath)
            sFileName = Path.GetFileName(sFile)
            ' With bOverWrite False, files already in the destination are skipped.
            If bOverWrite = True Or Not (IO.File.Exists(sDestPath & "\" & sFileName)) Then
                IO.File.Copy(sFile, sDestPath & "\" & sFileName, True)
            End If
        Next
        If bSubFolder = True Then
            Dim sDirName As String
            For Each sDir As String In IO.Directory.GetDirectories(sSrcPath)
                ' Skips the destination when it lies inside the source, so the new copy is not
                ' copied into itself; the match is an exact string comparison.
                If sDir <> sDestPath Then
                    sDirName = Path.GetFileName(sDir)
                    CopyFolder(sDir, sDestPath & "\" & sDirName, True, bOverWrite)
                End If
            Next
        End If
    End Sub

    Public Sub ConfigWrite()
        Dim xml As XmlWriterSettings = New XmlWriterSettings()
        xml.Indent = True
        Dim writer As XmlWriter
        ' Creates or replaces Setup.xml, producing a Settings element holding one Path_ArmA
        ' element.
        writer = XmlWriter.Create(Paths.Path_Controlcenter + "\Setup.xml", xml)
        With writer
            .WriteStartDocument()
            .WriteComment("This file contains settings the setup wizard passes to the Controlcenter. Please do not modify them per hand!")
            .WriteStartElement("Settings")
            .WriteStartElement("Path_ArmA")
            .WriteString(Paths.Path_ArmA)
            .WriteEndElement()
            .WriteEndElement()
            .WriteEndDocument()
            .Close()
        End With
    End Sub
    Public Function GetProcessState(ByVal name As String) As Boolean
        For Each prog As Process In Process.GetProcesses
            ' Case-sensitive prefix match: asking for "game" also returns True for a process named
            ' "gameserver".
            If prog.ProcessName.StartsWith(name) Then
                Return True
            End If
        Next
        Return False
    End Function
End Module
