' Runs one connector request chosen by command-line arguments and records any failure in a status
' file for the launcher to read. InitPoSConnector loads the mapped configuration, resolves server
' URLs through serverinfo, opens the base database, loads customer credentials and the synced
' database list, then builds a clsUpload that carries out the requested purpose. A restored local
' database stops the process with exit code 115 before any request runs. Bad argument counts end
' the process with exit code 101, and unexpected exceptions end it with exit code 1.
Imports System.Configuration
Imports log4net
Imports System.Reflection

Public Class clsInit
    ''' <summary>
    ''' Win32 call that creates or updates a key in a section of an INI file, creating the file if
    ''' needed.
    ''' </summary>
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Private ReadOnly log As ILog = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)

    Shared Sub InovokeMain()
        wsMain()
    End Sub

    Sub invokeBackupGenerator()
        wsMain()
    End Sub

    ''' <summary>
    ''' Initialize this Connector
    ''' Call this method from UI Launcher only by passing arguments
    ''' 0 = PName
    ''' 1 : Purpose
    ''' </summary>
    ''' <remarks></remarks>
    Function InitPoSConnector(arguments As String()) As KeyValuePair(Of Integer, String)
        Dim posConnectorConfigPath As String
        Dim upload As clsUpload

        Try
            log.Info("Started")
            log.Info(arguments.Count)

            posConnectorConfigPath = My.Application.Info.DirectoryPath & "\Mainconfig.exe.config"
            Config = ConfigurationManager.OpenMappedMachineConfiguration(New ConfigurationFileMap(posConnectorConfigPath))

            ' Index 1 is read as the product name and index 2 as the purpose, so at least three
            ' arguments are needed; with fewer, the method returns code 101 and writes no status
            ' file.
            If arguments.Count < 3 Then Return New KeyValuePair(Of Integer, String)(101, "")

            'Set Product Name and Set Purpose (Init last sync or init lock request process)
            solbenia_productName = arguments(1)
            Dim purpose = arguments(2)
            log.Info("Product Name :" + arguments(1))
            log.Info("Purpose :" + purpose)
            log.Info("Initializing connection object....")

            'Set connection object
            Call initializeConnectionObject(solbenia_productName)
            ' IsInternetOn builds its URL from webSyncServerPath, which is set here.
            Dim serverpath = New serverinfo()
            Dim obj = serverpath.getPath()
            upgradeServerPath = obj.upgradeURL
            webSyncServerPath = obj.websyncURL
            env = obj.env
            '******************************************
            baseDbName = fndecript(getLocalData("MainDB", "LOCAL"), "DECRYPTION_KEY_PLACEHOLDER")
            conObj = New classConnection(baseDbName)
            log.Info("connection created....")

            '******************************************

            'Get CustomerId apikey and fill to global variable
            customerInfo()
            log.Info("Reading customer info....")

            '******************************************

            'Connection server and get the last timestamp into local db
            log.Info("Connect server and get last timestamp....")


            ' customerId and apiKey come from the customerInfo call above, so that call has to run
            ' before this constructor.
            upload = New clsUpload(solbenia_productName, customerId, apiKey, versionInfo, "sync")


            Dim dblistobj As dblistDataLayer = New dblistDataLayer(solbenia_productName)
            dbList = dblistobj.getdblist()

            ' Any row with request id 101 marks the local database as restored. For example, a
            ' count of 1 writes status 115 to the INI file and exits with code 115, so no purpose
            ' below runs.
            Dim restore As Long = conObj.GetValueFromTbl("SELECT COUNT(MRP_REQUEST_ID) FROM MED_REQUEST_PROCESS WHERE MRP_REQUEST_ID = 101", True, Nothing, 30)
            log.Info("Local DB Restore Check : [MED_REQUEST_PROCESS 101 rows count] : " + CStr(restore))
            If restore <> 0 Then
                log.Info("Local DB Restore Check : MED_REQUEST_PROCESS 101 rows count] : " + CStr(restore))
                log.Info("Websync process blocked due to system found that local db restoration has been done.")
                writeIniValue(My.Application.Info.DirectoryPath & "\LastConnectorStatus.ini", "result", "StatusCode", 115)
                writeIniValue(My.Application.Info.DirectoryPath & "\LastConnectorStatus.ini", "result", "StatusMessage", "Websync process blocked due to system found that local db restoration has been done.")
                writeIniValue(My.Application.Info.DirectoryPath & "\LastConnectorStatus.ini", "result", "Operation", purpose)
                Environment.Exit(115)
            End If

            ' INIT_LAST_SYNC and any unlisted purpose leave the result at its default of Key 0, so
            ' nothing is written. INIT_UNSYNC accepts three or more arguments, while the others
            ' need an exact count.
            Select Case purpose
                Case "INIT_LAST_SYNC"

                Case "INIT_UNSYNC"
                    InitPoSConnector = upload.InitUnsyncData()

                Case "INIT_LOCK"
                    If arguments.Count <> 5 Then
                        Environment.Exit(101)
                    End If

                    '*******************************

                    '1.Set service status to LOCK
                    '2.send lock request to upload
                    InitPoSConnector = upload.RequestLock(arguments(3), arguments(4))

                Case "CHK_LOCK_STS"
                    If arguments.Count <> 3 Then
                        Environment.Exit(101)
                    End If

                    InitPoSConnector = upload.GetLockStatus()

                Case "DATA_RESET_INIT"
                    If arguments.Count <> 5 Then
                        Environment.Exit(101)
                    End If

                    ' The two extra arguments are passed here in the reverse of the order used by
                    ' the lock and patch requests.
                    InitPoSConnector = upload.RequestdataCleanupLock(arguments(4), arguments(3))
                Case "INIT_PATCH"
                    If arguments.Count <> 5 Then
                        Environment.Exit(101)
                    End If

                    InitPoSConnector = upload.RequestServerPatch(arguments(3), arguments(4))
            End Select

            ' Only a non-zero key counts as failure, and the three keys overwrite whatever an
            ' earlier run left in the result section.
            If InitPoSConnector.Key <> 0 Then
                log.Error("Operation failed")
                log.Error(InitPoSConnector.Key)
                log.Error(InitPoSConnector.Value)
                writeIniValue(My.Application.Info.DirectoryPath & "\LastConnectorStatus.ini", "result", "StatusCode", InitPoSConnector.Key)
                writeIniValue(My.Application.Info.DirectoryPath & "\LastConnectorStatus.ini", "result", "StatusMessage", InitPoSConnector.Value)
                writeIniValue(My.Application.Info.DirectoryPath & "\LastConnectorStatus.ini", "result", "Operation", purpose)
            End If

        Catch ex As Exception
            ' The exception is logged with its stack, and the process exits instead of returning a
            ' result.
            log.Error(ex.Message, ex)
            Environment.Exit(1)
        Finally
            upload = Nothing
        End Try
    End Function
    Sub writeIniValue(ByVal iniPath As [String], ByVal section As [String], ByVal key As [String], ByVal value As [String])
        WritePrivateProfileString(section, key, value, iniPath)
    End Sub
End Class
