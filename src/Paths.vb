''' <summary>
''' Gives every folder and file path the setup uses: the program's own folder and the temp folder
''' are fixed at start, while the XAMPP, config, mysql.exe and SQL script paths are rebuilt from
''' Path_ArmA on each read, so they follow whatever folder was last assigned.
''' </summary>
Module Paths
    ''' <summary>
    ''' The ArmA 2 folder that the user gives; the paths below follow it.
    ''' </summary>
    Public Path_ArmA As String
    Public Path_Controlcenter As String = AppDomain.CurrentDomain.BaseDirectory
    Public Path_Temp As String = IO.Path.GetTempPath()
    Public ReadOnly Property Path_XAMPP As String
        Get
            ' Before Path_ArmA is assigned it is Nothing, which & treats as empty, so this gives
            ' just "\xampp".
            Return Path_ArmA & "\xampp"
        End Get
    End Property
    Public ReadOnly Property Path_ConfigFiles As String
        Get
            Return Path_ArmA & "\config"
        End Get
    End Property
    Public ReadOnly Property Path_MySQL_Executable As String
        Get
            Return Path_XAMPP & "\mysql\bin\mysql.exe"
        End Get
    End Property
    Public ReadOnly Property Path_MySQL_DatabaseFull As String
        Get
            Return Path_ArmA & "\SQL\database_full.sql"
        End Get
    End Property
    Public ReadOnly Property Path_MySQL_DatabaseUpdate As String
        Get
            Return Path_ArmA & "\SQL\database_update.sql"
        End Get
    End Property
End Module
