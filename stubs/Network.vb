' Stand-in for a member of Visual Basic's run-time library that fails under Mono: there,
' My.Computer.Network.DownloadFile with showUI True throws a NullReferenceException in its progress
' dialog. This Network hands the seven-argument DownloadFile on to the real one, with showUI False
' under Mono only.
Namespace My
    Partial Friend Class MyComputer
        Private ReadOnly Mono_Network As New Mono_Safe_Network

        Public Shadows ReadOnly Property Network As Mono_Safe_Network
            Get
                Return Mono_Network
            End Get
        End Property
    End Class

    Friend Class Mono_Safe_Network
        Inherits Microsoft.VisualBasic.Devices.Network

        Public Overloads Sub DownloadFile(ByVal address As String, ByVal destinationFileName As String, ByVal userName As String, ByVal password As String, ByVal showUI As Boolean, ByVal connectionTimeout As Integer, ByVal overwrite As Boolean)
            MyBase.DownloadFile(address, destinationFileName, userName, password, showUI AndAlso Type.GetType("Mono.Runtime") Is Nothing, connectionTimeout, overwrite)
        End Sub
    End Class
End Namespace
