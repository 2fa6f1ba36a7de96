' Acquires a Sentinel RMS licence for the feature set up in InitLMConstants and records what kind
' of licence was granted. SentinelLM runs the sequence: reset the log file, fill the feature
' tables, then LicenseManager tries a standalone licence, then servers listed in LMHost.ini, then
' a default network search. Every attempt goes through GetLicense, which shares the RMSDKCore
' object, LMHandle and the LMLicense record with the rest of the module. LicenseInfo then checks
' the granted feature, sets KeyFound and either names the licence type or drops the handle, and
' LicenseError turns the final ErrorNum into a message.
Imports SentinelRMSCore
Imports SentinelRMSCore.Structs

Module modLMInterface
    ''' <summary>
    ''' Shared by every library call; ReleaseLicense sets it to Nothing, and GetLicense creates a
    ''' new one when it finds it empty.
    ''' </summary>
    Private Obj_RMSDKCore As New RMSDKCore

    Private Const LS_SUCCESS As Integer = 0
    ''' <summary>
    ''' Passed as the server name to ask for a standalone licence; WriteErrorLog compares the server
    ''' against it in lower case to label log entries.
    ''' </summary>
    Private Const VLS_STANDALONE As String = "no-net"

    Private Const LS_INSUFFICIENTUNITS As UInteger = 3355447298UI
    Private Const LS_NOLICENSESAVAILABLE As UInteger = 3355447302UI
    Private Const LS_LICENSE_EXPIRED As UInteger = 3355447309UI
    Private Const LS_NO_NETWORK As UInteger = 3355447304UI
    Private Const LS_NORESOURCES As UInteger = 3355447303UI

    '   *** Locking Criteria***
    Friend Const VLS_LOCK_ETHERNET As Integer = 16  'Ethernet locking.
    Friend Const VLS_LOCK_CPU_INFO As Integer = 4096  'CPU Id Locking.  Can be combined with VLS_LOCK_ETHERNET 
    Friend Const VLS_LOCK_PORTABLE_SERV As Integer = 128
    Friend Const VLS_LOCK_UUID As Integer = 8192  '  This is locking to Windows OS UUID.
    Friend Const VLS_DEMO_MODE As Integer = 2
    Friend Const VLS_NO_EXPIRATION As Integer = -1
    Private OS64Flag As Boolean

    ''' <summary>
    ''' Filled in by GetLicense and GetFeatureInfo. ErrorNum 0 means accepted, 4 stops any further
    ''' search, 10 means the search failed everywhere, and 60, 90, 100 and 110 are rejections set by
    ''' GetFeatureInfo.
    ''' </summary>
    Friend LMLicense As LMLicenseInfo
    Friend KeyFound As Boolean

    ''' <summary>
    ''' Starts as 2018 from InitLMConstants and is overwritten with the version of whichever feature
    ''' was granted.
    ''' </summary>
    Friend LicenseVersion As String
    Friend TypeOfLicense As String

    Friend Const DemoLicense As Short = 0
    Friend Const TrialLicense As Short = 1     ' Type of licenses
    Friend Const CommuterLicense As Short = 2
    Friend Const NormalLicense As Short = 3

    '   *** PUT FEATURE NAMES AND PROGRAM LEVEL IN PARALLEL ARRAYS ***
    Private NumberFeatures As Long
    Friend ProgramLevel As Long

    ''' <summary>
    ''' Parallel arrays indexed from 1 to NumberFeatures; slot 0 is left unused.
    ''' </summary>
    Private FeatureNames() As String, FeatureLevels() As Long, LicenseVersions() As String

    Private Const NumberVersions As Short = 1
    Private VersionNumbers(NumberVersions) As String

    Friend LogFileNumber As Integer

    Private LogFileName As String

    Private LevelFileName As String
    Private LmHostFileName As String     'Holds name of LMHOST.ini file
    Friend ExecutableFilePath As String   'Folder of EvlaRix.dll, ending with a separator

    Private Const NUMBER_OF_SERVERS As Short = 10
    Private Server_List(NUMBER_OF_SERVERS) As String

    Private server As String
    ''' <summary>
    ''' Written by reference by LSRequest; nonzero means a licence is held, and LicenseInfo and
    ''' LicenseError branch on it.
    ''' </summary>
    Friend LMHandle As Integer
    'Feature name 
    Friend FeatureName As String
    'Feature version
    Private FeatureVersion As String
    Private Units As UInteger
    Private AllLicensesInUse As Boolean
    Private Publisher As String

    'Constants needed for LS_INIT_DATA strucrture 
    Private LS_DEFAULT_UNITS As Integer
    Private VLS_OFF As Integer
    Private VLS_ON As Integer

    Private Const STANDALONE_MODE As Short = 1

    Private Status As Integer
    Private hlSafeNetdll As Integer
    Private hlRMSdll As Integer
    Public LocalApplicationDataPath As String

    ' The sums of the vendor text are not shipped. Enc never returns a negative number, so no
    ' vendor text matches these and every licence fails the vendor check.
    Private Const VendorAns As Double = -1
    Private Const MP As Double = -1

    '+ new records
    Structure SYSTEM_INFO
        Dim dwOemID As Integer
        Dim dwPageSize As Integer
        Dim lpMinimumApplicationAddress As Integer
        Dim lpMaximumApplicationAddress As Integer
        Dim dwActiveProcessorMask As Integer
        Dim dwNumberOrfProcessors As Integer
        Dim dwProcessorType As Integer
        Dim dwAllocationGranularity As Integer
        Dim dwReserved As Integer
    End Structure

    ''' <summary>
    ''' Reads LMHost.ini from the executable folder line by line, treating each trimmed non-blank
    ''' line as a server and trying every feature on it in order. Returns True on the first grant,
    ''' after setting ProgramLevel and LicenseVersion, and also when LMLicense.ErrorNum becomes 4,
    ''' which stops the search. Returns False when the file is absent or every server fails; errors
    ''' before the file opens end at ErrHandler with False, and read errors show a message and close
    ''' the file.
    ''' </summary>
    Private Function DefinedServer() As Boolean
        Dim I As Short
        Dim J As Short
        Dim ServerName As String
        Dim Server_File_Num As String

        On Error GoTo ErrHandler
        DefinedServer = False
        ' Search for file
        LmHostFileName = ""
        If My.Computer.FileSystem.FileExists(ExecutableFilePath & "LMHost.ini") Then
            LmHostFileName = ExecutableFilePath & "LMHost.ini"
        End If

        If LmHostFileName <> "" Then
            Server_File_Num = FreeFile()
            FileOpen(Server_File_Num, LmHostFileName, OpenMode.Input)
            On Error GoTo CantReadServerFile
            ' Read file to get server names 
            Do
                ' Loop Until tests EOF only after a read, so an empty file makes LineInput fail at
                ' once and takes the CantReadServerFile path.
                ServerName = Trim(LineInput(Server_File_Num))
                If ServerName <> "" Then
                    For J = 1 To NumberFeatures
                        ' ServerName goes in by reference, so a grant can replace it with the name
                        ' the library reports for the contacted server.
                        If GetLicense(FeatureNames(J), LicenseVersions(J), ServerName) Then
                            ProgramLevel = FeatureLevels(J)
                            LicenseVersion = LicenseVersions(J)
                            GoTo FoundLicense
                        Else
                            ' Not found with this feature and version, see why
                            If LMLicense.ErrorNum = 4 Then
                                ' User trying to use product that exceeds licensing
                                '  no good to look for other programs
                                GoTo FoundLicense
                            End If
                        End If

                    Next J

                End If
            Loop Until EOF(Server_File_Num)
            FileClose(Server_File_Num)
            Exit Function
FoundLicense:
            DefinedServer = True
            FileClose(Server_File_Num)
            Exit Function

        End If

        Exit Function
CantReadServerFile:
        MsgBox("Unable to read LMHost.ini file")
        FileClose(Server_File_Num)
        Exit Function
ErrHandler:

    End Function
    ''' <summary>
    ''' The order matters: LicenseManager reads the tables InitLMConstants fills and may log to the
    ''' file name OpenSentinelLMLogFile sets.
    ''' </summary>
    Public Sub SentinelLM()

        OpenSentinelLMLogFile()
        InitLMConstants()
        LicenseManager()

    End Sub

    ''' <summary>
    ''' KeyFound is set first, but LicenseManager always ends in LicenseInfo, which overwrites it
    ''' with the outcome of the check.
    ''' </summary>
    Public Sub MainLM()

        KeyFound = True
        SentinelLM()

    End Sub

    ''' <summary>
    ''' Also zeros LMHandle, so a handle from an earlier run is forgotten before the search starts.
    ''' </summary>
    Private Sub InitLMConstants()


        LS_DEFAULT_UNITS = -1      ' default units 
        VLS_OFF = 0
        VLS_ON = 1
        LMHandle = 0
        LMLicense.ShowMessage = True

        NumberFeatures = 1

        ' All three arrays are sized from NumberFeatures; raising it requires filling the extra
        ' slots below.
        ReDim FeatureNames(NumberFeatures), FeatureLevels(NumberFeatures), LicenseVersions(NumberFeatures)
        'Define features
        FeatureNames(1) = "CSIxR"
        FeatureLevels(1) = 1   'Runs with a license of level n or higher

        'Define Version of License we are trying to acquire
        LicenseVersion = "2018"
        LicenseVersions(1) = LicenseVersion

        VersionNumbers(1) = "2018"
    End Sub

    ''' <summary>
    ''' Asks the library for one unit of Feature at Version from the named server, from the
    ''' standalone marker no-net, or, with an empty server, wherever the library searches by
    ''' default. The library receives copies of the inputs. On a network grant the ByRef server is
    ''' replaced by the name from VLSgetContactServer, which also changes the caller's variable. On
    ''' success LMHandle holds the licence and FeatureName and FeatureVersion remember it for
    ''' GetFeatureInfo. A library exception is logged and returns False, and error code 4 is copied
    ''' into LMLicense.ErrorNum so callers stop searching.
    ''' </summary>
    Private Function GetLicense(ByRef Feature As String, ByRef Version As String, ByRef server As String) As Boolean
        Dim Handle As Integer
        Dim SavedFeatureName As String
        Dim SavedFeatureVersion As String
        Dim SavedServer As String
        Dim GetServer As System.Text.StringBuilder
        Dim error_ls As Object
        Dim ls_init_data As Object

        SavedFeatureName = New System.Text.StringBuilder(Feature).ToString()
        SavedFeatureVersion = New System.Text.StringBuilder(Version).ToString()
        SavedServer = New System.Text.StringBuilder(server).ToString()
        GetServer = New System.Text.StringBuilder("", 256)
        ls_init_data = Nothing

        GetLicense = False

        Try
            If Obj_RMSDKCore Is Nothing Then
                Obj_RMSDKCore = New RMSDKCore()
            End If

            ' VLS_OFF is 0 here, so the library's own error handling is switched off before it is
            ' initialised.
            Call Obj_RMSDKCore.VLSerrorHandle(VLS_OFF)



            If Obj_RMSDKCore.VLSinitialize() = 0 Then
                If SavedServer <> "" Then
                    Status = Obj_RMSDKCore.VLSsetContactServer(SavedServer)
                End If

                ' Status is overwritten by the request below, so the result of this call is not
                ' checked.
                Status = Obj_RMSDKCore.VLSdisableLocalRenewal()

                Units = 1
                Status = Obj_RMSDKCore.LSRequest("LSANY", Publisher, SavedFeatureName, SavedFeatureVersion, Units, Nothing, ls_init_data, LMHandle)

                If Status = LS_SUCCESS Then
                    GetLicense = True
                    FeatureName = Feature
                    FeatureVersion = Version
                    ' For the standalone marker the name is kept, so LMLicense.ServerName reads
                    ' no-net.
                    If server <> VLS_STANDALONE Then
                        Call Obj_RMSDKCore.VLSgetContactServer(GetServer)
                        server = GetServer.ToString
                    End If
                    LMLicense.ServerName = server
                End If
            End If


        Catch e As RMSException.RMSLicenseCoreException
            Call WriteErrorLog(e.getErrorMessage(), "LSRequest", Feature, Version, server)
            Dim e_n As UInteger
            e_n = e.getErrorCode()
            If e_n = 4 Then
                '  error is no resources, don't look for anything else 
                LMLicense.ErrorNum = 4
            End If

        End Try

    End Function

    ''' <summary>
    ''' Searches in three stages and always ends at LicenseInfo: every feature standalone, then
    ''' servers from LMHost.ini through DefinedServer, then every feature with an empty server.
    ''' Cleanup runs after the standalone loop and again before the last loop. ErrorNum 4 from the
    ''' later stages ends the search early; finishing the last loop without a grant sets ErrorNum to
    ''' 10. A grant copies ProgramLevel and LicenseVersion from the matching array slot.
    ''' </summary>
    Private Sub LicenseManager()

        Dim TryServer As String
        Dim Feature As Short
        LMLicense.ErrorNum = 0
        For Feature = 1 To NumberFeatures
            TryServer = VLS_STANDALONE
            'standalone first
            If GetLicense(FeatureNames(Feature), LicenseVersions(Feature), TryServer) Then
                ProgramLevel = FeatureLevels(Feature)
                LicenseVersion = LicenseVersions(Feature)
                GoTo FoundLicense
            End If
        Next Feature
        Call Cleanup()
        'network next
        If DefinedServer() Then
        ElseIf LMLicense.ErrorNum = 4 Then
            'pass through
        Else
            Call Cleanup()
            For Feature = 1 To NumberFeatures
                TryServer = ""
                If GetLicense(FeatureNames(Feature), LicenseVersions(Feature), TryServer) Then
                    ProgramLevel = FeatureLevels(Feature)
                    LicenseVersion = LicenseVersions(Feature)
                    GoTo FoundLicense
                Else
                    'Not found with this feature and version, see why
                    If LMLicense.ErrorNum = 4 Then
                        'User trying to use product that exceeds licensing
                        ' no good to look for other programs
                        GoTo FoundLicense
                    End If
                End If
            Next Feature
            LMLicense.ErrorNum = 10
        End If
FoundLicense:

        LicenseInfo()

    End Sub

    ''' <summary>
    ''' Reads the held feature's details into LMLicense and applies the acceptance rules, leaving
    ''' ErrorNum 0 only for a licence that passes. A trial gets only its remaining days. Any other
    ''' licence faces an Else-If chain: vendor-text checksum (60), then death_day of -1 (90). After
    ''' that, a locked network licence over 1000 units gets 110, and a locked licence that is not a
    ''' commuter needs an accepted lock criterion (100, which overwrites 110). A nonzero status or a
    ''' library exception is stored in ErrorNum with LMError set.
    ''' </summary>
    Private Sub GetFeatureInfo()
        Dim TotalTime As Integer
        Dim TimeRemaining As Integer
        Dim VlsData As VLSFeatureInfo = New VLSFeatureInfo
        Dim VlsVmInfo As VLSVMInfo = New VLSVMInfo

        ' Both structures carry their own size, taken from Marshal.SizeOf, before they are handed
        ' to the library.
        VlsVmInfo.structSz = Runtime.InteropServices.Marshal.SizeOf(VlsVmInfo)

        With LMLicense
            .NumberDaysLeft = 0
            .Duration = 0
            .Locked = False

            VlsData.structSz = Runtime.InteropServices.Marshal.SizeOf(VlsData)

            Try
                Status = Obj_RMSDKCore.VLSgetFeatureInfo(FeatureName, FeatureVersion, 1, VlsData)

                If (Status = 0) Then
                    If VlsData.is_standalone = 1 Then
                        .StandaloneLicense = True
                    End If


                    If VlsData.lic_type = 1 Then
                        .TypeOfLicense = TrialLicense
                    ElseIf .StandaloneLicense And VlsData.isCommuter = 2 Then
                        .TypeOfLicense = CommuterLicense
                    Else
                        .TypeOfLicense = NormalLicense
                    End If

                    If .TypeOfLicense = TrialLicense Then
                        If Obj_RMSDKCore.VLSgetTrialPeriodLeft(FeatureName, FeatureVersion, TotalTime) = 0 Then
                            ' Int truncates, so 200000 seconds becomes 2 days, not 2.31.
                            .NumberDaysLeft = Int(TotalTime / 86400) 'convert to days
                            .num_licenses = VlsData.num_licenses
                        End If
                    ElseIf Not (Enc(VlsData.vendor_info) = VendorAns) And Not (Enc(VlsData.vendor_info) = MP) Then
                        .ErrorNum = 60
                    ElseIf VlsData.death_day = -1 Then
                        .ErrorNum = 90 'Dont allow this someday expired license
                    Else
                        If Obj_RMSDKCore.VLSgetFeatureTimeLeftFromHandle(LMHandle, TimeRemaining) = 0 Then
                            ' No truncation here: the Double is rounded when stored in the Integer
                            ' field, so 129600 seconds (1.5 days) becomes 2.
                            .NumberDaysLeft = CDbl(TimeRemaining) / CDbl(86400) 'convert to days
                            Dim DurationDays As Integer = (VlsData.death_day - VlsData.birth_day) / 86400
                        End If

                        ' A value of 2 counts as unlocked; any other value counts as locked.
                        If VlsData.is_node_locked = 2 Then
                            .Locked = False
                        Else
                            .Locked = True
                            'Using portable feature typically locks to CPU
                        End If

                        If .Locked Then
                            If .StandaloneLicense Then
                                ' cl_lock_info is split at its first dash into criterion and code,
                                ' so 2010-ABC gives locking_crit 2010 and locking_code ABC; a
                                ' leading character code of 0 leaves both fields unchanged.
                                If Asc(Mid(VlsData.cl_lock_info, 1, 1)) <> 0 Then 'if CPUID, need to strip out "-"
                                    .locking_code = Trim(Mid(VlsData.cl_lock_info, InStr(1, VlsData.cl_lock_info, "-") + 1))
                                    .locking_crit = CInt(Mid(VlsData.cl_lock_info, 1, InStr(1, VlsData.cl_lock_info, "-") - 1))
                                End If
                            Else
                                ' server_locking_info is cut at its first $ and then split at its
                                ' first dash, so 3010-XYZ$rest gives criterion 3010 and code XYZ.
                                .locking_code = Trim(Mid(VlsData.server_locking_info, 1, InStr(1, VlsData.server_locking_info, "$") - 1))
                                .locking_crit = CInt(Mid(.locking_code, 1, InStr(1, .locking_code, "-") - 1))
                                .locking_code = Mid(.locking_code, InStr(1, .locking_code, "-") + 1)

                                .num_licenses = VlsData.num_licenses
                                If .num_licenses > 1000 Then .ErrorNum = 110 ' # of licenses must be 1000

                            End If
                            If Not .TypeOfLicense = CommuterLicense Then
                                ' Hex gives each flag's hex digits and CInt reads them as decimal,
                                ' so the accepted values are 2010, 3010 and 80. These are the hex
                                ' forms of UUID plus Ethernet (8192+16), UUID plus CPU plus
                                ' Ethernet (8192+4096+16) and the portable flag (128). A criterion
                                ' therefore matches only when the licence text spells those hex
                                ' digits.
                                If Not (.locking_crit = CInt(Hex(&H2010)) OrElse .locking_crit = CInt(Hex(&H3010)) OrElse .locking_crit = CInt(Hex(VLS_LOCK_PORTABLE_SERV))) Then
                                    .ErrorNum = 100 ' Must be locked to IP, MAC, or CPUID
                                End If
                            End If
                        End If
                    End If
                Else
                    'Start up error
                    .LMError = True
                    .ErrorNum = Status
                End If

            Catch e As RMSException.RMSLicenseCoreException
                .ErrorNum = CStr(e.getErrorCode())
                .LMError = True
            End Try

        End With
    End Sub


    ''' <summary>
    ''' Sums the character codes of s, so AB gives 65 + 66 = 131; the sum ignores order, so any
    ''' rearrangement of the same characters gives the same value.
    ''' </summary>
    Private Function Enc(ByVal s As String) As Double

        Dim T As Double, I As Integer


        T = 0
        For I = 1 To Len(s)
            T = T + Asc(Mid(s, I, 1))
        Next I

        Enc = T
    End Function
    ''' <summary>
    ''' Runs the feature checks only while a handle is held, then sets KeyFound from ErrorNum. On 0
    ''' it fills the readable licence type. Otherwise ReleaseLicense zeros LMHandle, which is what
    ''' lets LicenseError build its message.
    ''' </summary>
    Public Sub LicenseInfo()
        If LMHandle Then GetFeatureInfo()
        If LMLicense.ErrorNum = 0 Then
            KeyFound = True
            GetTypeOfLicense()

        Else
            KeyFound = False
            ReleaseLicense()
        End If
    End Sub

    ''' <summary>
    ''' Builds a message only while LMHandle is 0; with a handle held it shows nothing and returns
    ''' False. ErrorNum selects the text: 0, 4, 10 and 70 use fixed wording, while 11, 20 and
    ''' unknown codes include the number. The SentinelLM prefix appears in the messages for 0, 20
    ''' and unknown codes when LMError is set. Returns True exactly when a message box was shown.
    ''' </summary>
    Public Function LicenseError() As Boolean
        Dim msg As String
        Dim startup As String
        msg = ""

        startup = ""
        If LMLicense.LMError Then
            startup = "SentinelLM "
        End If
        If LMHandle = 0 Then
            Select Case LMLicense.ErrorNum
                Case 0
                    msg = "Licensing Error!" & vbNewLine & startup & "Unable to get License!"
                Case 4
                    msg = "Unable to find a license.  Please check that you have a valid " &
                          vbNewLine & "Standalone license or that a valid Network license is available." &
                          vbNewLine & "To help find a network license add LMHost.ini file with server " &
                          vbNewLine & "name to application folder or set system environment variable " &
                          vbNewLine & "to server name."
                Case 10
                    If AllLicensesInUse Then
                        msg = "License Not Found! " & vbNewLine & "All Network licenses are in use."
                    Else
                        msg = "Standalone license not found and general broadcast for a Network license failed."
                    End If

                Case 11
                    If AllLicensesInUse Then
                        msg = "License Not Found! " & vbNewLine & "All Network licenses are in use."
                    Else
                        msg = msg & "Error # " & LMLicense.ErrorNum
                    End If

                Case 20
                    msg = "License Update Failed!" & vbNewLine & startup & "Error # " & LMLicense.ErrorNum & vbNewLine &
                           "Program will terminate."
                Case 70
                    msg = "This License is not supported on a virtual machine.  Please contact license@vendor.example for a virtual machine License."
                Case Else
                    msg = "License Not Recognized!" & vbNewLine & startup & "Error # " & LMLicense.ErrorNum & vbNewLine &
                           "Program will terminate."
            End Select
        End If
        If msg = "" Then
            LicenseError = False
        Else
            LicenseError = True
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End If

    End Function

    ''' <summary>
    ''' Forces a collection and waits for pending finalizers after dropping the library object;
    ''' LMHandle is zeroed even if either call throws.
    ''' </summary>
    Public Sub ReleaseLicense()
        Try
            Obj_RMSDKCore = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch
        End Try
        LMHandle = 0

    End Sub
    ''' <summary>
    ''' Feature is ignored; the result is a single double-quote character.
    ''' </summary>
    Public Function GetS(ByVal Feature As String) As String
        Dim Temp As String

        Temp = Chr(34)
        GetS = Temp
    End Function

    ''' <summary>
    ''' CreateDirectory does nothing when the folder exists, and the old log is deleted so
    ''' WriteErrorLog appends only this run's entries.
    ''' </summary>
    Private Sub OpenSentinelLMLogFile()
        LocalApplicationDataPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        LocalApplicationDataPath = LocalApplicationDataPath & "\LormeRo"
        My.Computer.FileSystem.CreateDirectory(LocalApplicationDataPath)
        LogFileName = LocalApplicationDataPath & "\ZENLELIX_SentinelLM.log"
        KillFile(LogFileName)


    End Sub

    ''' <summary>
    ''' Writes a header line with date, time, API name, feature, version and Standalone or Network,
    ''' then the indented message. The label is reached after a normal write too, so the file number
    ''' is closed on both paths; an error skips straight to the close.
    ''' </summary>
    Private Sub WriteErrorLog(ByVal message As String, ByVal api As String, ByVal Feature As String, ByVal version As String, ByVal server As String)

        Dim ip_stat As String
        On Error GoTo CantCreateLogFile
        LogFileNumber = FreeFile()
        FileOpen(LogFileNumber, LogFileName, OpenMode.Append)
        If (LCase(server) = VLS_STANDALONE) Then
            ip_stat = "Standalone"
        Else
            ip_stat = "Network"
        End If

        PrintLine(LogFileNumber, Today & " " & TimeOfDay & " " & api & " " & Feature & " " & version & " " & ip_stat)
        PrintLine(LogFileNumber, "      " & message & vbNewLine)
CantCreateLogFile:
        FileClose(LogFileNumber)

    End Sub

    ''' <summary>
    ''' Any exception is ignored, including the one raised when Obj_RMSDKCore is Nothing after
    ''' ReleaseLicense.
    ''' </summary>
    Public Sub Cleanup()
        Try
            Status = Obj_RMSDKCore.VLScleanup()
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Removes only space characters, not tabs, so a b c becomes abc.
    ''' </summary>
    Public Function Squeeze(ByVal s As String) As String

        Dim S1 As String
        Dim I As Integer

        S1 = ""
        For I = 1 To Len(s)
            If Mid(s, I, 1) <> " " Then S1 = S1 & Mid(s, I, 1)
        Next I
        Squeeze = S1

    End Function
    ''' <summary>
    ''' Deletes only when Dir finds a match; any error, such as a file in use, is ignored.
    ''' </summary>
    Public Sub KillFile(ByRef fileName As String)
        Try
            If Dir(fileName) <> "" Then Kill(fileName)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the text into the module field TypeOfLicense. Commuter can only come out on the
    ''' standalone side, and any network licence that is not a trial is called Network.
    ''' </summary>
    Public Sub GetTypeOfLicense()

        With LMLicense
            If .StandaloneLicense Then
                If .TypeOfLicense = TrialLicense Then
                    TypeOfLicense = "Trial Standalone"
                ElseIf .TypeOfLicense = CommuterLicense Then
                    TypeOfLicense = "Commuter"
                Else
                    TypeOfLicense = "Standalone"
                End If
            Else
                If .TypeOfLicense = TrialLicense Then
                    TypeOfLicense = "Trial Network"
                Else
                    TypeOfLicense = "Network"
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' TypeOfLicense here holds one of the Short constants above, not the text kept in the module
    ''' field of the same name.
    ''' </summary>
    Public Structure LMLicenseInfo
        Dim ProgramLevelName As String
        Dim ServerName As String
        Dim NumberDaysLeft As Integer
        Dim StartTime As Integer
        Dim TypeOfLicense As Integer
        Dim ErrorNum As Integer
        Dim LMError As Boolean
        Dim StandaloneLicense As Boolean
        Dim ShowMessage As Boolean
        Dim Locked As Boolean
        Dim locking_crit As Integer
        Dim num_licenses As Integer
        Dim locking_code As String
        Dim Duration As Integer
    End Structure

End Module
