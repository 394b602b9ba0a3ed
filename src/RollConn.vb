Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Rollingv2 opens a local connection to a server copy of Encore/Live. It then uses the LAN.ini file to obtain the office id and Brand ID. 
''' The LAN data base will be queried for the web server to connect to. It will query the WAN.ini file to find out the serverpath.
''' The connstring is the connection string to the WAN ini specified webserver. Optionally Rollingv2 can eat the LAN server, which is
''' defined as providing no WAN.ini file and no webserver entry on the LAN.ini file. 
''' The connstring can sit in the setting for RollingV2. It should be logically checked against the live location in registry.
''' </summary>
''' <remarks></remarks>
Public Class RollConn
    Public Shared _InstallDir As String = String.Empty
    Public Shared _Brand As Integer = 1
    Public Shared _lanPath As String = String.Empty
    Public Shared _wanPath As String = String.Empty
    Public Shared _ProgDir As String = String.Empty
    Public Shared _BrandedId As String = ""
    Public Shared _BrandedOffice As Integer = 0
    Public Shared _iniofficeid As String = 0 'This indicates pick up LAN office
    ''' <summary>
    ''' Builds the WAN connection string from the registry and three ini files. E_WS.ini gives
    ''' LANPATH, E_LAN.ini gives OFFICEID and BRANDID, and E_WAN.ini gives WANSQL, WANPATH and
    ''' WANDB. The result is empty when no WANSQL is found, unless _BrandedOffice is already set.
    ''' The login is the WanSqlUser and WanSqlPassword settings.
    ''' </summary>
    Shared Function getConnstring() As String
        'read registry entry Live.
        'eg. HKEY_LOCAL_MACHINE\SOFTWARE\PSG\Live
        Dim localPath = "C:\encore\" 'Default location for OS.
        Dim brand As Int16 = 1
        Dim localser = "encore"

        Dim hklmPSGLive = Microsoft.Win32.Registry.LocalMachine
        hklmPSGLive = hklmPSGLive.OpenSubKey("SOFTWARE\\PSG\\Live")
        If hklmPSGLive IsNot Nothing Then
            Dim value = hklmPSGLive.GetValue("Path")
            If (value IsNot Nothing) Then localPath = value.ToString
            value = hklmPSGLive.GetValue("Brand")
            ' This is an implicit conversion to Int16, so a non-numeric Brand value throws.
            If (value IsNot Nothing) Then brand = value
        End If
        _InstallDir = localPath
        _Brand = brand
        ' Brand 2 looks for a PSGLive folder on the server instead of encore.
        If _Brand = 2 Then localser = "PSGLive" 'Webunit Brand
        Dim connstring = String.Empty
        Dim wansql = String.Empty
        Dim wsIniFullPath As String = My.Computer.FileSystem.CombinePath(localPath, "E_WS.ini")
        Dim ServConnString = String.Empty
        Dim lanIniPath = String.Empty
        Dim servIniFullPath = String.Empty
        If File.Exists(wsIniFullPath) Then
            Dim inifile As New StreamReader(wsIniFullPath)
            Do Until inifile.EndOfStream
                Dim sline = inifile.ReadLine
                ' This prefix check is case-sensitive, unlike the E_LAN.ini checks. If LANPATH
                ' appears twice, the last line wins.
                If Left(sline, 8) = "LANPATH=" Then
                    'read into lan model.
                    servIniFullPath = Right(sline, sline.Length - 8)
                    If (Right(servIniFullPath, 1) <> "\") Then servIniFullPath = servIniFullPath & "\"
                    ServConnString = My.Computer.FileSystem.CombinePath(servIniFullPath, localser)
                    ' If the brand folder is absent, the encore folder is used, and _ProgDir
                    ' records which one was chosen.
                    If Not Directory.Exists(ServConnString) Then
                        'This means the local install of encore on the server is E
                        'Revert to E
                        localser = "encore"
                        ServConnString = My.Computer.FileSystem.CombinePath(servIniFullPath, localser)
                    End If
                    _ProgDir = localser
                    lanIniPath = My.Computer.FileSystem.CombinePath(ServConnString, "E_LAN.ini")
                    ServConnString = My.Computer.FileSystem.CombinePath(ServConnString, "E_WAN.ini")
                    _lanPath = servIniFullPath
                End If
            Loop
            inifile.Close()
        Else
            MsgBox("Missing local " & localser & " folder / ini file", MsgBoxStyle.Information)
        End If
        ' This path is empty when E_WS.ini had no LANPATH line, so the office and brand keep their
        ' previous values.
        If lanIniPath <> "" AndAlso File.Exists(lanIniPath) Then
            Dim inifile As New StreamReader(lanIniPath)
            Do Until inifile.EndOfStream
                Dim sline = inifile.ReadLine
                'Check for and ID number
                If Left(sline, 9).ToUpper = "OFFICEID=" Then
                    Dim officeText As String = Right(sline, sline.Length - 9)
                    Dim officeId As Integer = _iniofficeid
                    ' TryParse writes 0 on failure, so an unreadable OFFICEID gives 0, not the
                    ' previous value.
                    Integer.TryParse(officeText, officeId)
                    _iniofficeid = officeId
                End If
                If Left(sline, 8).ToUpper = "BRANDID=" Then
                    _BrandedId = Right(sline, sline.Length - 8)
                End If
            Loop
            inifile.Close()
        End If
        ' This catalog is used when E_WAN.ini has no WANDB line.
        Dim wandb = "encorepro"
        If ServConnString <> "" Then
            If File.Exists(ServConnString) Then
                Dim inifile As New StreamReader(ServConnString)
                Do Until inifile.EndOfStream
                    ' The whole line is uppercased, so the server, path and database values are
                    ' returned in upper case.
                    Dim sline = inifile.ReadLine.ToUpper
                    If Left(sline, 7) = "WANSQL=" Then
                        wansql = Right(sline, sline.Length - 7)
                    End If
                    If Left(sline, 8) = "WANPATH=" Then
                        _wanPath = Right(sline, sline.Length - 8)
                    End If
                    If Left(sline, 6) = "WANDB=" Then
                        wandb = Right(sline, sline.Length - 6)
                    End If
                Loop
                inifile.Close()
            Else
                MsgBox("Cannot access lan server, check ini paths and connection", MsgBoxStyle.Information)
            End If
        End If
        Dim program = "EncoreService"
        If wansql <> "" Then
            connstring = String.Format("Application Name={0};Data Source={1};User ID={3};Password={4};Initial Catalog={2}", program, wansql, wandb, My.Settings.WanSqlUser, My.Settings.WanSqlPassword)
        End If
        ' With a known office, the Application Name gets a suffix, so office 12 gives
        ' EncoreService-12.
        If _BrandedOffice > 0 Then
            program = String.Format("{0}-{1}", program, _BrandedOffice)
            connstring = String.Format("Application Name={0};Data Source={1};User ID={3};Password={4};Initial Catalog={2}", program, wansql, wandb, My.Settings.WanSqlUser, My.Settings.WanSqlPassword)
        ElseIf _BrandedId <> "" Then
            ' A malformed BRANDID or a failed lookup is ignored. _BrandedOffice then stays 0 and
            ' the string without a suffix is returned.
            Try
                Dim brandGuid = New Guid(_BrandedId)
                _BrandedOffice = ep_u_user_validate(connstring, brandGuid)
            Catch ex As Exception
            End Try
            If _BrandedOffice > 0 Then
                ' All files are read again. _BrandedOffice is now positive, so the first branch is
                ' taken and the recursion stops after one level.
                connstring = getConnstring() 'Connect to encore with the correct office
            End If
        End If
        Return connstring
    End Function

    Public Shared Function ep_u_user_validate(ByVal connstring As String, ByVal brandGuid As Guid) As Integer
        Dim returnvalue As Integer
        Using thisConnection As New System.Data.SqlClient.SqlConnection(connstring)

            Dim command As SqlClient.SqlCommand = New SqlClient.SqlCommand("ep_u_user_validate")
            command.Connection = thisConnection
            command.CommandType = System.Data.CommandType.StoredProcedure
            command.CommandTimeout = 60

            Dim returnParam As SqlParameter = command.Parameters.Add("@intReturnCode", SqlDbType.Int)
            returnParam.Direction = ParameterDirection.ReturnValue
            Dim useridparam As SqlParameter = command.Parameters.AddWithValue("@userid", 0)
            Dim usernameparam As SqlParameter = command.Parameters.AddWithValue("@username", String.Empty)
            Dim officeidparam As SqlParameter = command.Parameters.AddWithValue("@brandid", 0)
            Dim guidparam As SqlParameter = command.Parameters.AddWithValue("@guid", brandGuid)
            useridparam.Direction = System.Data.ParameterDirection.InputOutput
            usernameparam.Direction = System.Data.ParameterDirection.InputOutput
            officeidparam.Direction = System.Data.ParameterDirection.InputOutput
            guidparam.Direction = System.Data.ParameterDirection.Input

            thisConnection.Open()
            command.ExecuteNonQuery()
            thisConnection.Close()
            ' Output parameters are filled once ExecuteNonQuery returns, so reading them after
            ' Close is valid.
            returnvalue = officeidparam.Value
        End Using
        Return returnvalue
    End Function

End Class
