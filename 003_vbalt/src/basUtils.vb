' Provides common routines: reading INI values, opening and querying registry keys through both
' raw Win32 handles and Microsoft.Win32.RegistryKey, reporting and logging errors, starting and
' waiting on processes, checking, reading and creating files and folders, and naming the running
' Windows version. Errors pass from RaiseError and SetErrSource into ErrorMsg. ErrorMsg logs
' through ErrorLog to g_logger when one is set, sets g_IsError, and shows a message box while
' g_error_visible is True. RegOpenKey records each handle it opens in hkeyCache, so
' strGetHKEYString can later name that handle. xReadSetupFileLine reads through ReadIniFile and
' falls back to gstrSetupInfoFile, so that global must hold a path first.
Imports System.Text
Imports Microsoft.Win32


'Common routines
Public Module basUtils

    ''' <summary>
    ''' Receives every ErrorLog message. While it is Nothing, ErrorMsg and ErrorLog skip logging
    ''' entirely, so it must be assigned before any logging is expected.
    ''' </summary>
    Public g_logger As cLogger

    ''' <summary>
    ''' Set to True by every ErrorMsg call and never cleared in this module, so a caller that checks
    ''' it must reset it before the operation it wants to test.
    ''' </summary>
    Public g_IsError As Boolean
    ''' <summary>
    ''' Module name that this module's own error handlers pass to ErrorMsg.
    ''' </summary>
    Private Const mcstrMod As String = "basUtils"

    ''' <summary>
    ''' AddDirSep appends this separator but also accepts gstrSEP_DIRALT as an existing terminator.
    ''' FileExists strips one trailing instance of it.
    ''' </summary>
    Public Const gstrSEP_DIR As String = "\"
    Public Const gstrAT As String = "@"
    Public Const gstrSEP_DRIVE As String = ":"
    Public Const gstrSEP_DIRALT As String = "/"
    Public Const gstrSEP_EXT As String = "."
    Public Const gstrSEP_URLDIR As String = "/"
    Public Const gstrCOLON As String = ":"
    Public Const gstrSwitchPrefix2 As String = "/"
    Public Const gstrCOMMA As String = ","
    Public Const gstrDECIMAL As String = "."
    ''' <summary>
    ''' A single double-quote character; strUnQuoteString strips one pair of it.
    ''' </summary>
    Public Const gstrQUOTE As String = """"
    Public Const gstrASSIGN As String = "="

    Public Const gstrINI_PROTOCOL As String = "Protocol" '
    Public Const gstrDCOM As String = "DCOM" '

    ''' <summary>
    ''' System-menu flags for RemoveMenu in DisableX. MF_BYPOSITION makes the position argument a
    ''' zero-based index rather than a command ID.
    ''' </summary>
    Public Const MF_BYPOSITION As Int32 = &H400
    Public Const MF_DISABLED As Int32 = &H2
    Public Const MF_REMOVE As Int32 = &H1000

    Public Const gintMAX_PATH_LEN As Short = 260
    Public Const NORMAL_PRIORITY_CLASS As Int32 = &H20
    ''' <summary>
    ''' INFINITE (-1, all bits set) makes the Win32 wait functions wait with no time limit.
    ''' SyncShell uses it when Timeout is not positive.
    ''' </summary>
    Public Const INFINITE As Int32 = -1

    ' /*
    '  * Return from WaitForSingleObject and WaitForMultipleObjects.
    '  */
    Public Const STATUS_WAIT_0 As Int32 = &H0
    ''' <summary>
    ''' Works out to 0, the value WaitForSingleObject returns when the object was signaled.
    ''' </summary>
    Public Const WAIT_OBJECT_0 As Int32 = ((STATUS_WAIT_0) + 0)

    ''' <summary>
    ''' Default INI file for xReadSetupFileLine when its sSetupFile argument is empty.
    ''' </summary>
    Public gstrSetupInfoFile As String
    Public gstrSrcPath As String

    ' canned keys
    Public Const HKEY_CLASSES_ROOT As Int32 = &H80000000
    Public Const HKEY_CURRENT_USER As Int32 = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Int32 = &H80000002
    ' HKEY_USERS
    Public Const HKEY_USERS As Int32 = &H80000003

    ''' <summary>
    ''' Win32 registry result codes. RegOpenKey compares against ERROR_SUCCESS, and
    ''' RegQueryStringValue treats any nonzero result as failure.
    ''' </summary>
    Private Const ERROR_SUCCESS As Int16 = 0
    Private Const ERROR_NO_MORE_ITEMS As Int16 = 259

    ''' <summary>
    ''' Registry value types as returned through lpdwType. RegQueryStringValue reads the data only
    ''' when the type is REG_SZ.
    ''' </summary>
    Private Const REG_SZ As Int16 = 1
    Private Const REG_BINARY As Int16 = 3
    Private Const REG_DWORD As Int16 = 4

    ' for use in risization - registry values
    ' http://msdn.microsoft.com/en-us/library/ms724878(VS.85).aspx
    ' for use in windows x64 - registry x32 -> x64
    Private Const READ_CONTROL As Int32 = &H20000
    Private Const KEY_QUERY_VALUE As Int32 = &H1
    Private Const KEY_ENUMERATE_SUB_KEYS As Int32 = &H8
    Private Const KEY_NOTIFY As Int32 = &H10
    Private Const SYNCHRONIZE As Int32 = &H100000

    Private Const STANDARD_RIGHTS_READ As Int32 = &H20000
    ''' <summary>
    ''' Works out to &amp;H20019: &amp;H20000 Or &amp;H1 Or &amp;H8 Or &amp;H10. Masking out
    ''' SYNCHRONIZE (&amp;H100000) changes nothing, because that bit is not set in any of the parts.
    ''' </summary>
    Private Const KEY_READ As Int32 = ((STANDARD_RIGHTS_READ Or KEY_QUERY_VALUE Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY) And (Not SYNCHRONIZE))

    ''' <summary>
    ''' RegOpenKey adds KEY_WOW64_64KEY to its access mask when IsX64 is True, so a 32-bit process
    ''' opens the 64-bit registry view instead of the redirected one. KEY_WOW64_32KEY selects the
    ''' opposite view.
    ''' </summary>
    Private Const KEY_WOW64_64KEY As Int32 = &H100
    Private Const KEY_WOW64_32KEY As Int32 = &H200
    Public IsOS32_64 As Boolean

    ''' <summary>
    ''' One cache entry pairs an open registry handle with the full path text it was opened under,
    ''' such as HKEY_LOCAL_MACHINE\SOFTWARE\X.
    ''' </summary>
    Private Structure HKEY_CACHE
        Dim hKey As Int32
        Dim strHkey As String
    End Structure
    ''' <summary>
    ''' Starts as Nothing. AddHkeyToCache and intGetHKEYIndex rely on UBound raising an error on it
    ''' to detect that the cache is empty.
    ''' </summary>
    Private hkeyCache() As HKEY_CACHE

    ' End registry values
    Private Const KEY_ALL_ACCESS As Int32 = &H3F
    ''' <summary>
    ''' Buffer size in characters for ReadIniFile's GetPrivateProfileString call.
    ''' </summary>
    Public Const gintMAX_SIZE As Short = 255
    Public Const gstrFILE_SETUP As String = "SETUP.LST"

    ''' <summary>
    ''' Section and key names used with ReadIniFile and xReadSetupFileLine.
    ''' </summary>
    Public Const gstrINI_SECTION_GENERAL As String = "General"
    Public Const gstrINI_SECTION_RUNFIRST As String = "RunFirst"
    Public Const gstrINI_SECTION_KRONOSADMIN As String = "KronosAdmin"
    Public Const gstrINI_SECTION_KRONOSXXXX As String = "KronosXXXX"
    Public Const gstrINI_SECTION_RUNLAST As String = "RunLast"

    Public Const gstrINI_REGKEY As String = "RegKey"

    Public Const gstrINI_VERSION As String = "Version"
    Public Const gstrINI_INSTALLPATH As String = "InstallPath"
    Public Const gstrINI_INSTALLTYPE As String = "InstallType" ' SQL or ORA
    Public Const gstrINI_LOGFILE As String = "LogFile"

    Public Const gstrINI_SERVERNAME As String = "ServerName"
    Public Const gstrINI_INSTANCENAME As String = "InstanceName"
    Public Const gstrINI_SQLVERSION As String = "SQLVersion"
    Public Const gstrINI_SQL64 As String = "IsSQL64"
    Public Const gstrINI_PROGVERSION As String = "ProgVersion"
    Public Const gstrINI_DBVERSIONFROM As String = "DBVersionFrom"
    Public Const gstrINI_DBVERSIONTO As String = "DBVersionTo"
    Public Const gstrINI_SCRIPTFILE As String = "ScriptFile"

    Public Const gstrINI_ATTACHDB As String = "AttachDB"
    Public Const gstrINI_RESTOREDB As String = "RestoreDB"
    Public Const gstrINI_BACKUPDB As String = "BackupDB"
    ' support multiple admin install
    Public Const gstrINI_MULTIPLEVERSION As String = "MultipleVersion"
    Public Const gstrINI_DBPRODUCTLEVELTO As String = "DBProductLevelTo"


    Public Const gstrINI_SCRIPTFILE_BETA As String = "ScriptFileBeta"
    ' service pack 
    Public Const gstrINI_SCRIPTFILE_SP As String = "ScriptFileSP"

    ''' <summary>
    ''' The two 32-bit halves of a 64-bit Win32 file time, laid out as WIN32_FIND_DATA expects.
    ''' </summary>
    Private Structure FILETIME
        Dim dwLowDateTime As Int32
        Dim dwHighDateTime As Int32
    End Structure

    ' File attribute constants
    Private Const FILE_ATTRIBUTE_ARCHIVE As Int32 = &H20
    Private Const FILE_ATTRIBUTE_DIRECTORY As Int32 = &H10
    Private Const FILE_ATTRIBUTE_HIDDEN As Int32 = &H2
    Private Const FILE_ATTRIBUTE_READONLY As Int32 = &H1
    Private Const FILE_ATTRIBUTE_SYSTEM As Int32 = &H4

    ''' <summary>
    ''' These are ANSI entry points. A String passed ByVal to a Declare is marshalled as a buffer
    ''' the API can write into, which is how GetComputerNameAPI and GetPrivateProfileString return
    ''' text.
    ''' </summary>
    Public Declare Sub ExitProcess Lib "kernel32" (ByVal uExitCode As Int32)
    Public Declare Function GetComputerNameAPI Lib "kernel32" Alias "GetComputerNameA" (ByVal lpBuffer As String, ByRef nSize As Int32) As Int32
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal lSize As Int32, ByVal lpFilename As String) As Int32


    Private Declare Function GetVersionEx Lib "kernel32" Alias "GetVersionExA" (ByRef lpVersionInformation As OSVERSIONINFO) As Int32
    Private Declare Function WaitForSingleObject Lib "kernel32" (ByVal hProcess As Int32, ByVal dwMilliseconds As Int32) As Int32

    Private Declare Function InputIdle Lib "user32" Alias "WaitForInputIdle" (ByVal hProcess As Int32, ByVal dwMilliseconds As Int32) As Int32

    ''' <summary>
    ''' Pointer arguments are declared as Int32, so passing 0 means null. StartProcess relies on
    ''' this for the application name, the attributes, the environment and the current directory.
    ''' </summary>
    Private Declare Function CreateProcessA Lib "kernel32" (ByVal lpApplicationName As Int32, ByVal lpCommandLine As String, ByVal lpProcessAttributes As Int32, ByVal lpThreadAttributes As Int32, ByVal bInheritHandles As Int32, ByVal dwCreationFlags As Int32, ByVal lpEnvironment As Int32, ByVal lpCurrentDirectory As Int32, ByRef lpStartupInfo As STARTUPINFO, ByRef lpProcessInformation As PROCESS_INFORMATION) As Int32
    Private Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As Int32, ByRef lpExitCode As Int32) As Int32

    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Int32) As Int32

    ''' <summary>
    ''' Creates every missing directory along a path. CreatePath adds the trailing backslash the API
    ''' needs to treat the last component as a directory.
    ''' </summary>
    Private Declare Function MakeSureDirectoryPathExists Lib "IMAGEHLP.DLL" (ByVal DirPath As String) As Int32

    Public Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Int32, ByVal bRevert As Int32) As Int32
    Public Declare Function GetMenuItemCount Lib "user32" (ByVal hMenu As Int32) As Int32
    Public Declare Function RemoveMenu Lib "user32" (ByVal hMenu As Int32, ByVal nPosition As Int32, ByVal wFlags As Int32) As Int32
    Public Declare Function DrawMenuBar Lib "user32" (ByVal hwnd As Int32) As Int32

    ''' <summary>
    ''' Handle-based registry API with Int32 handles. RegOpenKey uses OSRegOpenKeyEx and
    ''' RegQueryStringValue uses OSRegQueryValueEx.
    ''' </summary>
    Public Declare Function OSRegCloseKey Lib "advapi32" Alias "RegCloseKey" (ByVal hKey As Int32) As Int32
    Public Declare Function OSRegCreateKey Lib "advapi32" Alias "RegCreateKeyA" (ByVal hKey As Int32, ByVal lpszSubKey As String, ByRef phkResult As Int32) As Int32
    Public Declare Function OSRegDeleteKey Lib "advapi32" Alias "RegDeleteKeyA" (ByVal hKey As Int32, ByVal lpszSubKey As String) As Int32
    Public Declare Function OSRegEnumKey Lib "advapi32" Alias "RegEnumKeyA" (ByVal hKey As Int32, ByVal iSubKey As Int32, ByVal lpszName As String, ByVal cchName As Int32) As Int32
    Public Declare Function OSRegOpenKey Lib "advapi32" Alias "RegOpenKeyA" (ByVal hKey As Int32, ByVal lpszSubKey As String, ByRef phkResult As Int32) As Int32

    ''' <summary>
    ''' lpbData is a StringBuilder so the API can write into its buffer. RegQueryStringValue first
    ''' passes Nothing here to learn only the type and size.
    ''' </summary>
    Public Declare Function OSRegQueryValueEx Lib "advapi32" Alias "RegQueryValueExA" (ByVal hKey As Int32, ByVal lpszValueName As String, ByVal dwReserved As Int32, ByRef lpdwType As Int32, ByVal lpbData As StringBuilder, ByRef cbData As Int32) As Int32
    Public Declare Function OSRegSetValueEx Lib "advapi32" Alias "RegSetValueExA" (ByVal hKey As Int32, ByVal lpValueName As String, ByVal Reserved As Int32, ByVal dwType As Int32, ByVal lpData As String, ByVal cbData As Int32) As Int32
    Public Declare Function OSRegSetValueNumEx Lib "advapi32" Alias "RegSetValueExA" (ByVal hKey As Int32, ByVal lpValueName As String, ByVal Reserved As Int32, ByVal dwType As Int32, ByRef lpData As StringBuilder, ByVal cbData As Int32) As Int32

    Private Declare Function OSRegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Int32, ByVal lpSubKey As String, ByVal ulOptions As Int32, ByVal samDesired As Int32, ByRef phkResult As Int32) As Int32

    Private Declare Function FindFirstFile Lib "kernel32" Alias "FindFirstFileA" (ByVal lpFilename As String, ByRef lpFindFileData As WIN32_FIND_DATA) As Int32

    Private Declare Function FindClose Lib "kernel32" (ByVal hFindFile As Int32) As Int32

    ''' <summary>
    ''' -1 is the failure result of FindFirstFile.
    ''' </summary>
    Private Const INVALID_HANDLE_VALUE As Short = -1
    Private Const MAX_PATH As Short = 260

    ''' <summary>
    ''' Mirror of the ANSI find-data record. The MarshalAs attributes fix cFileName at 260
    ''' characters and cAlternate at 14, so the layout matches what FindFirstFile fills.
    ''' </summary>
    Private Structure WIN32_FIND_DATA
        Dim dwFileAttributes As Int32
        Dim ftCreationTime As FILETIME
        Dim ftLastAccessTime As FILETIME
        Dim ftLastWriteTime As FILETIME
        Dim nFileSizeHigh As Int32
        Dim nFileSizeLow As Int32
        Dim dwReserved0 As Int32
        Dim dwReserved1 As Int32
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=MAX_PATH)> _
        <VBFixedString(MAX_PATH)> Dim cFileName() As Char
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=14)> _
        <VBFixedString(14)> Dim cAlternate() As Char
    End Structure

    ''' <summary>
    ''' CreateProcessA fills this with the new process and thread handles and IDs. StartProcess
    ''' closes the thread handle and returns the process handle.
    ''' </summary>
    Public Structure PROCESS_INFORMATION
        Dim hProcess As Int32
        Dim hThread As Int32
        Dim dwProcessID As Int32
        Dim dwThreadID As Int32
    End Structure

    ''' <summary>
    ''' Startup record passed to CreateProcessA. cb must hold the structure size; StartProcess sets
    ''' only dwFlags and wShowWindow beyond that.
    ''' </summary>
    Public Structure STARTUPINFO
        Dim cb As Int32
        Dim lpReserved As Int32
        Dim lpDesktop As Int32
        Dim lpTitle As Int32
        Dim dwX As Int32
        Dim dwY As Int32
        Dim dwXSize As Int32
        Dim dwYSize As Int32
        Dim dwXCountChars As Int32
        Dim dwYCountChars As Int32
        Dim dwFillAttribute As Int32
        Dim dwFlags As Int32
        Dim wShowWindow As Int16
        Dim cbReserved2 As Int16
        Dim lpReserved2 As Int32
        Dim hStdInput As Int32
        Dim hStdOutput As Int32
        Dim hStdError As Int32
    End Structure

    ''' <summary>
    ''' Title of the message box shown by ErrorMsg.
    ''' </summary>
    Public msg_box_tittle As Object = "Program"
    Public Function IsOS_Ver32_64() As Boolean
        ' Windows sets PROCESSOR_ARCHITEW6432 only for a 32-bit process running under WOW64, so
        ' the function returns True only when this 32-bit process runs on 64-bit Windows. A 64-bit
        ' process, or any process on 32-bit Windows, gets False.
        Return Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432"))
    End Function
    ''' <summary>
    ''' Returns True with num set when CInt accepts the text, and False with num = 0 otherwise. CInt
    ''' parses decimals and rounds half to even, so "2.5" gives 2 and "3.5" gives 4. Both "abc" and
    ''' the overflowing "3000000000" give False.
    ''' </summary>
    Public Function Try_con_string_int(ByRef num As Int32, ByVal n_str As String) As Boolean
        num = 0
        Try
            num = CInt(n_str)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Same pattern with CDbl, which parses by the current culture's number format. A failed
    ''' conversion leaves num at 0 and returns False.
    ''' </summary>
    Public Function Try_con_string_double(ByRef num As Double, ByVal n_str As String) As Boolean
        num = 0
        Try
            num = CDbl(n_str)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    Private Structure OFSTRUCT
        Dim cBytes As Byte
        Dim fFixedDisk As Byte
        Dim nErrCode As Short
        Dim nReserved1 As Short
        Dim nReserved2 As Short
        Dim szPathName() As String
    End Structure

    ''' <summary>
    ''' ANSI layout: five Int32 fields (20 bytes) plus a 128-character ByValTStr, 148 bytes in all.
    ''' GetOSVersion puts that size into dwOSVersionInfoSize.
    ''' </summary>
    Private Structure OSVERSIONINFO
        Dim dwOSVersionInfoSize As Int32
        Dim dwMajorVersion As Int32
        Dim dwMinorVersion As Int32
        Dim dwBuildNumber As Int32
        Dim dwPlatformId As Int32
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=128)> _
        Dim szCSDVersion As String
    End Structure

    ''' <summary>
    ''' Raises a VB error whose source comes from SetErrSource. ErrNo = 0 keeps the current
    ''' Err.Number, and sAlternateDesc, when given, replaces Err.Description. Called from inside an
    ''' error handler, Err still holds the error being passed up, so its number and text carry over.
    ''' </summary>
    Public Sub RaiseError(ByRef sModule As String, ByRef sFunction As String, Optional ByRef sAlternateDesc As Object = Nothing, Optional ByVal ErrNo As Int32 = 0)
        ' Error message handling

        If ErrNo = 0 Then
            Err.Raise(Err.Number, SetErrSource(sModule, sFunction), IIf(IsNothing(sAlternateDesc), Err.Description, sAlternateDesc))
        Else
            Err.Raise(ErrNo, SetErrSource(sModule, sFunction), IIf(IsNothing(sAlternateDesc), Err.Description, sAlternateDesc))
        End If
    End Sub

    ''' <summary>
    ''' Builds a multi-line report of the number, module, routine, original description and source.
    ''' The report is logged through ErrorLog when g_logger is set, g_IsError is set, and the report
    ''' appears in a critical message box while g_error_visible is True. The function always returns
    ''' Nothing.
    ''' </summary>
    Public Function ErrorMsg(ByVal ErrNum As Int32, ByVal ErrDesc As String, ByVal strFunction As String, ByVal strModule As String, Optional ByVal strSource As String = "") As Object
        Dim strMessage As String
        Dim erSource As String
        ' And binds tighter than Or, so the test reads: Nothing, or (not Nothing and empty).
        ' Either case falls back to the current Err.Source.
        If IsNothing(strSource) Or (Not IsNothing(strSource)) And strSource = "" Then
            erSource = Err.Source
        Else
            erSource = strSource
        End If
        ' The labels are Hungarian. The vbCrLf breaks survive only in the message box, because
        ' ErrorLog turns them into tabs for the log.
        strMessage = "Hiba száma: " & ErrNum & "." & vbCrLf & "Modul neve: " & strModule & vbCrLf & "Eljárás/funkció neve: " & strFunction & vbCrLf & vbCrLf & "Eredeti hibaüzenet: " & ErrDesc & vbCrLf & vbCrLf & erSource
        If Not g_logger Is Nothing Then
            Dim lErrLogType As System.Diagnostics.TraceEventType
            Dim sMessage As String
            ' The logged text puts the bare description first, followed by the full report.
            sMessage = ErrDesc & vbCrLf & strMessage
            lErrLogType = TraceEventType.Error
            ErrorLog(sMessage, lErrLogType)
        End If
        g_IsError = True
        If g_error_visible Then
            MsgBox(strMessage, vbCritical, msg_box_tittle)
        End If
        Return Nothing
    End Function

    Public g_UID As String
    Public g_PW As String
    ''' <summary>
    ''' When False, ErrorMsg still logs and sets g_IsError but shows no message box.
    ''' </summary>
    Public g_error_visible As Boolean = True
    ''' <summary>
    ''' Builds a display line (timestamp, user, tab-indented message) and a separate log line. For
    ''' an Error entry with a negative Err.Number, both get an "Internal" marker and the number is
    ''' rebased. Only the log line reaches g_logger, sent with code 16 and etError whatever
    ''' lErrLogType holds.
    ''' </summary>
    Public Sub ErrorLog(ByRef sMessage As String, ByRef lErrLogType As System.Diagnostics.TraceEventType, Optional ByVal sLoggedUser As String = "")
        Dim iErrNum As Int32
        ' log all error and events
        Dim sDisplayMessage, sEventLogMessage As String
        sDisplayMessage = Now() & Space(5) & "User: " & sLoggedUser & vbCrLf & Chr(9) & sMessage
        sEventLogMessage = sMessage
        If lErrLogType = TraceEventType.Error Then
            iErrNum = Err.Number
            If iErrNum < 0 Then
                sDisplayMessage = sDisplayMessage & vbCrLf & Chr(9) & "Internal"
                ' Subtracts vbObjectError and 512: an Err.Number of vbObjectError + 512 + 5 gives
                ' 5.
                iErrNum = iErrNum - vbObjectError - 512
                sEventLogMessage = sEventLogMessage & vbCrLf & Chr(9) & "Internal"
            End If
        End If
        ' Each vbCrLf becomes a tab, so a multi-line message is logged as one line.
        sEventLogMessage = Replace(sEventLogMessage, vbCrLf, Chr(9))
        If Not g_logger Is Nothing Then
            g_logger.LogIt(16, cLogger.EventTypes.etError, sEventLogMessage)
        End If
    End Sub

    ''' <summary>
    ''' Example result: "MyApp [basUtils]  ReadIniFile [on PC1 Version 1.2.3]" plus a trailing line
    ''' break, with two spaces before the routine name. Each call queries the computer name through
    ''' the API again.
    ''' </summary>
    Public Function SetErrSource(ByRef sModule As String, ByRef sFunction As String) As String

        'Returns an error string:  Source, procedure and program version
        '  Source   [Module]   Routine [on PCName Version X.Y.Z]
        '  ByRef sModule    String containing the module name
        '  sFunction  String containing the routine name

        SetErrSource = Err.Source & " [" & sModule & "] " & " " & sFunction & " [on " & GetComputerName() & " Version " & GetVersionNumber() & "]" & vbCrLf

    End Function
    Public Function GetVersionNumber() As String

        GetVersionNumber = My.Application.Info.Version.Major & "." & _
                           My.Application.Info.Version.Minor & "." & _
                           My.Application.Info.Version.Revision
    End Function

    '--------------------------------------------------------------------------
    ' Returns the name of the computer
    '--------------------------------------------------------------------------
    Public Function GetComputerName() As String

        ' Returns the computer name

        Dim lngResult As Int32, strLength As Int32, strBuffer As String

        ' A 256-space buffer is passed with its length. On success the API writes the name and
        ' sets strLength to the name length without the terminator, so Left cuts exactly the name.
        ' A zero result returns "".
        strBuffer = Space$(256)
        strLength = Len(strBuffer)

        lngResult = GetComputerNameAPI(strBuffer, strLength)
        If lngResult <> 0 Then
            ' Windows95 - lngResult = 0
            ' WindowsNT - lngResult = 1
            GetComputerName = Left$(strBuffer, strLength)
        Else
            GetComputerName = ""
        End If

    End Function

    ''' <summary>
    ''' Cuts at the first vbNullChar: "abc" &amp; vbNullChar &amp; "   " gives "abc". Text without a
    ''' null comes back unchanged.
    ''' </summary>
    Public Function StringFromBuffer(ByRef Buffer As String) As String

        Dim intPos As Int32

        intPos = InStr(Buffer, vbNullChar)
        If intPos > 0 Then
            StringFromBuffer = Left(Buffer, intPos - 1)
        Else
            StringFromBuffer = Buffer
        End If

    End Function

    ''' <summary>
    ''' bRevert = 0 returns the window's own copy of the system menu. The last item (count - 1) is
    ''' removed first, which leaves earlier positions unchanged, so count - 2 still names the item
    ''' that was second from the end. DrawMenuBar then redraws the caption so the change shows at
    ''' once.
    ''' </summary>
    Public Sub DisableX(ByVal frm As Form)
        Dim intSystemMenuHandle As Int32
        Dim intMenuItemCount As Int32

        intSystemMenuHandle = GetSystemMenu(frm.Handle.ToInt32(), 0)
        intMenuItemCount = GetMenuItemCount(intSystemMenuHandle)
        RemoveMenu(intSystemMenuHandle, intMenuItemCount - 1, MF_BYPOSITION + MF_DISABLED)
        RemoveMenu(intSystemMenuHandle, intMenuItemCount - 2, MF_BYPOSITION + MF_REMOVE)
        DrawMenuBar(frm.Handle.ToInt32())


    End Sub
    ''' <summary>
    ''' Starts CommandLine through StartProcess and blocks until it finishes. With WaitForInputIdle,
    ''' the result is that call's return, 0 once the process waits for input. Otherwise dwResult is
    ''' replaced by the exit code, so True means the process exited with code 0. A process still
    ''' running at the timeout reports STILL_ACTIVE (259) and gives False. The handle is closed in
    ''' both paths.
    ''' </summary>
    Public Function SyncShell(ByRef CommandLine As String, Optional ByRef Timeout As Int32 = 0, Optional ByRef WaitForInputIdle As Boolean = False, Optional ByRef Hide As Boolean = False) As Boolean

        Dim hProcess As Int32
        Dim dwResult As Int32
        Dim dwTimeout As Int32

        If Timeout > 0 Then
            dwTimeout = Timeout
        Else
            dwTimeout = INFINITE
        End If

        hProcess = StartProcess(CommandLine, Hide)

        If WaitForInputIdle Then
            dwResult = InputIdle(hProcess, dwTimeout)
        Else
            dwResult = WaitForSingleObject(hProcess, dwTimeout)
            Call GetExitCodeProcess(hProcess, dwResult)
        End If
        Call CloseHandle(hProcess)

        SyncShell = (dwResult = 0)

    End Function

    Public Function StartProcess(ByRef CommandLine As String, Optional ByRef Hide As Boolean = False) As Int32

        Dim uProcessInfo As PROCESS_INFORMATION
        Dim uStartupInfo As STARTUPINFO

        ' Len of the structure supplies the size CreateProcessA expects in cb.
        uStartupInfo.cb = Len(uStartupInfo)
        If Hide Then
            uStartupInfo.dwFlags = 1 ' STARTF_USESHOWWINDOW
            uStartupInfo.wShowWindow = 0 ' SW_HIDE
        End If

        ' lpApplicationName is 0, so the first token of CommandLine names the program and the
        ' normal search rules apply. bInheritHandles is 1. If the call fails, uProcessInfo keeps
        ' zero handles and 0 is returned.
        Call CreateProcessA(0, CommandLine, 0, 0, 1, NORMAL_PRIORITY_CLASS, 0, 0, uStartupInfo, uProcessInfo)
        ' Only the process handle is handed back; the thread handle is not needed.
        Call CloseHandle(uProcessInfo.hThread)

        StartProcess = uProcessInfo.hProcess

    End Function

    ''' <summary>
    ''' The parameter is ByRef, so the caller's variable is also trimmed and extended. "C:\Temp  "
    ''' becomes "C:\Temp\"; "C:\Temp\" and "a/b/" lose only trailing spaces. An empty string becomes
    ''' "\".
    ''' </summary>
    Public Function AddDirSep(ByRef strPathName As String) As String

        'adds a backslash to the end of the input param string if one isn't
        'already there

        strPathName = RTrim(strPathName)

        AddDirSep = strPathName
        If Right(strPathName, Len(gstrSEP_DIRALT)) <> gstrSEP_DIRALT Then
            If Right(strPathName, Len(gstrSEP_DIR)) <> gstrSEP_DIR Then
                strPathName = strPathName & gstrSEP_DIR
                AddDirSep = strPathName
            End If
        End If
    End Function

    ''' <summary>
    ''' Opening for Input raises when the path is missing or cannot be opened, and On Error Resume
    ''' Next turns that into a nonzero Err.Number. Quotes are removed and one trailing backslash
    ''' dropped first, so a quoted "C:\a.txt" is found. FileClose runs even after a failed open; its
    ''' error is swallowed, and Err.Clear leaves no error for the caller.
    ''' </summary>
    Public Function FileExists(ByVal strPathName As String) As Boolean

        'uses the error returned by opening strFile for INPUT in order 
        'to determine whether the file exists

        Dim intFileNum As Short

        On Error Resume Next
        strPathName = strUnQuoteString(strPathName)

        If Right(strPathName, 1) = gstrSEP_DIR Then
            strPathName = Left(strPathName, Len(strPathName) - 1)
        End If

        intFileNum = FreeFile()

        FileOpen(intFileNum, strPathName, OpenMode.Input)
        FileExists = (Err.Number = 0)

        FileClose(intFileNum)
        Err.Clear()

    End Function

    ''' <summary>
    ''' The key looked up is strKey followed by intFileNum, so strKey "File" with intFileNum 3 reads
    ''' key File3 in strSection. An empty value, a missing key or an error gives False, so a loop
    ''' over 1, 2, 3 stops at the first gap.
    ''' </summary>
    Public Function xReadSetupFileLine(ByVal strSection As String, ByVal strKey As String, ByVal intFileNum As Short, ByRef sFileLine As String, Optional ByVal sSetupFile As String = "") As Boolean

        'returns the contents of the next un-ReadSetupFileLined line in the specified 
        'section of a data (not instructions) setup file.  
        ' Return False if there are no more lines in the specified type of file.
        ' These should be returned in order, so File.Line1, File.Line2...
        ' If the is more than one file type in a section, we should find a new 
        ' way of determining which files are already loaded.

        On Error GoTo ErrorHandler
        xReadSetupFileLine = False

        ' An empty sSetupFile falls back to the global gstrSetupInfoFile.
        If sSetupFile = "" Then sSetupFile = gstrSetupInfoFile
        sFileLine = ReadIniFile(sSetupFile, strSection, strKey & intFileNum)
        'if we hit the end of the flist...
        If Len(sFileLine) = 0 Then Exit Function

        xReadSetupFileLine = True
        Exit Function

ErrorHandler:
        ' The error is reported through ErrorMsg, and the function returns its default of False.
        ErrorMsg(Err.Number, Err.Description, "xReadSetupFileLine", mcstrMod)
    End Function

    ''' <summary>
    ''' Errors never reach the caller: the handler returns "" and reports through ErrorMsg, so a
    ''' failed read looks the same as a missing key apart from the report.
    ''' </summary>
    Public Function ReadIniFile(ByVal strIniFile As String, ByVal strSection As String, ByVal strKey As String) As String

        'Returns the passed key (strKey) value within the passed section (strSection) 
        'in the named the Win.ini style file (strIniFile)  

        On Error GoTo ErrorHandler

        Dim strData As String

        'initialize the variables
        strData = ""
        ReadIniFile = ""

        'fixed length string required in API call
        strData = Space$(gintMAX_SIZE)

        ' GetPrivateProfileString returns the number of characters copied. A missing key or an
        ' empty value returns 0, which gives "". Values longer than 254 characters are truncated
        ' to fit the 255-character buffer.
        ' The default is "" rather than vbNullString: Mono's marshaller cannot pass Nothing as the
        ' Declare's in/out string, and both mean an empty default.
        If GetPrivateProfileString(strSection, strKey, "", _
                                   strData, gintMAX_SIZE, strIniFile) Then
            'because the INI functions return fixed length strings, we must
            'cut out the trailing vbNullChar characters
            ReadIniFile = StringFromBuffer(strData)
        Else
            'there were no keys in that section of the ini file
            ReadIniFile = ""  ' This is not nothing 
        End If
        Exit Function

ErrorHandler:
        ReadIniFile = ""  ' This is not nothing 
        ErrorMsg(Err.Number, Err.Description, "ReadIniFile", mcstrMod)
    End Function

    '---------------------------------------------------------------------------
    ' RegEnumKey:     Gets the name of subkey by index
    ' RegOpenKey:     Opens the specified registry key
    ' RegQueryValueEx:    Gets the value associated with a data item
    ' RegSetValueEx:  Sets the value for a registry key
    ' Certian, minor changes were needed in the original code above
    '---------------------------------------------------------------------------
    Public Function RegOpenKey_local_m(ByVal lpszSubKey As String, ByRef phkResult As RegistryKey, Optional ByVal IsX64 As Boolean = False) As Boolean

        ' Opens lpszSubKey under HKLM in the 64-bit or 32-bit registry view chosen by IsX64,
        ' whatever the process bitness, read-only. OpenSubKey returns Nothing for a missing key,
        ' and the function still returns True then, so callers must check phkResult. False comes
        ' only from an exception such as denied access.
        Dim oLMReg As RegistryKey

        Try
            If IsX64 = True Then
                oLMReg = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, RegistryView.Registry64)
                phkResult = oLMReg.OpenSubKey(lpszSubKey)
                Return True
            Else
                oLMReg = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, RegistryView.Registry32)
                phkResult = oLMReg.OpenSubKey(lpszSubKey)
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
        ' For general RegOpenKey.
        ' The function returns True if succeeds; otherwise, False.
    End Function

    ''' <summary>
    ''' Opens a subkey for reading through the Win32 API and caches the new handle with its full
    ''' path. The path is built from the name of the parent hKey, either a predefined root or a
    ''' handle opened earlier here. Example: HKEY_LOCAL_MACHINE with "SOFTWARE\X" is cached as
    ''' "HKEY_LOCAL_MACHINE\SOFTWARE\X".
    ''' </summary>
    Public Function RegOpenKey(ByVal hKey As Int32, ByVal lpszSubKey As String, ByRef phkResult As Int32, Optional ByVal IsX64 As Boolean = False) As Boolean

        Dim retVal As Int32          ' holds API return value
        Dim hKeyString As String  ' hKey string 'HKEY_LOCAL_MACHINE...

        hKeyString = strGetHKEYString(hKey)
        If IsX64 Then
            ' IsX64 adds KEY_WOW64_64KEY, giving an access mask of &H20119.
            retVal = OSRegOpenKeyEx(hKey, lpszSubKey, 0, KEY_READ Or KEY_WOW64_64KEY, phkResult)

        Else

            retVal = OSRegOpenKeyEx(hKey, lpszSubKey, 0, KEY_READ, phkResult)
        End If

        If retVal = ERROR_SUCCESS Then
            RegOpenKey = True
            Call AddHkeyToCache(phkResult, hKeyString & "\" & lpszSubKey)
            Exit Function
        Else
            ' On failure nothing is added to the cache.
            RegOpenKey = False
            Exit Function
        End If

    End Function
    ' Adds the hKey and defining string for use with the registry
    ' value functions such as RegQueryStringValue and RegSetStringValue
    Private Sub AddHkeyToCache(ByVal hKey As Int32, ByVal strHkey As String)
        ' A handle already in the cache has its entry overwritten; otherwise the array grows by
        ' one. On the very first call UBound fails on the Nothing array, and the error path
        ' creates the single slot hkeyCache(0).
        Dim intIndex As Short

        intIndex = intGetHKEYIndex(hKey)
        If intIndex < 0 Then
            On Error Resume Next
            ReDim Preserve hkeyCache(UBound(hkeyCache) + 1)
            If Err.Number Then
                On Error GoTo 0
                ReDim hkeyCache(0)
            End If
            On Error GoTo 0
            ' The new entry is the last slot, whether the array was just created or extended.
            intIndex = UBound(hkeyCache)
        End If

        hkeyCache(intIndex).hKey = hKey
        hkeyCache(intIndex).strHkey = strHkey

    End Sub
    ' Retrieve a hKey's index to the hKeyCache array
    Private Function intGetHKEYIndex(ByVal hKey As Int32) As Short
        ' Linear search by handle value. -1 means the handle is not cached, including when the
        ' cache was never created and UBound raises.
        Dim intIndex As Short
        Dim intI As Short

        On Error Resume Next
        intIndex = UBound(hkeyCache)
        If Err.Number Then
            intGetHKEYIndex = -1
            Exit Function
        End If
        On Error GoTo 0

        For intI = 0 To intIndex
            If hkeyCache(intI).hKey = hKey Then
                intGetHKEYIndex = intI
                Exit Function
            End If
        Next intI

        intGetHKEYIndex = -1
    End Function
    ' Get the value of the passed registry entry.  This code can
    ' be extended to support additional data types.
    Public Function RegQueryStringValue_m(ByVal hKey As RegistryKey, ByVal strValueName As String, ByRef strData As String) As Boolean

        ' Any value type is turned into text with ToString, so a DWORD of 5 gives "5". A missing
        ' value makes GetValue return Nothing and ToString raise, as does a Nothing hKey; both
        ' return False with strData left "".
        strData = ""
        Try
            strData = hKey.GetValue(strValueName).ToString()
        Catch ex As Exception
            Return False
        End Try
        Return True

    End Function
    ''' <summary>
    ''' Works on a raw handle such as one from RegOpenKey. Returns True only for a REG_SZ value read
    ''' without error; any other type gives False. lpcbData is a byte count that includes the
    ''' terminating null, and it sets the StringBuilder capacity for the second read.
    ''' </summary>
    Public Function RegQueryStringValue(ByVal hKey As Int32, ByVal strValueName As String, ByRef strData As String) As Boolean
        Dim lpcbData As Int32            ' returned data length
        Dim lpdwType As Int32            ' returned data type
        Dim retVal As Int32              ' holds API return value
        Dim strBuffer As StringBuilder   ' buffer to retrieve data
        Dim strBuff2 As StringBuilder    ' for string data value retrieval

        strBuffer = New StringBuilder()
        strBuff2 = New StringBuilder()
        ' The first call, with no buffer, reads the value's type and data length. Only a REG_SZ
        ' value is read a second time into strBuff2, sized to that length. Any nonzero API result
        ' leaves the function with its default of False.
        retVal = OSRegQueryValueEx(hKey, strValueName, 0, lpdwType, Nothing, lpcbData)

        If retVal Then Exit Function
        If lpdwType = REG_SZ Then
            ' string data was present
            strBuff2 = New StringBuilder(lpcbData)
            retVal = OSRegQueryValueEx(hKey, strValueName, 0, 0, strBuff2, lpcbData)
            If retVal Then Exit Function

            RegQueryStringValue = True
            strData = strBuff2.ToString()
            Exit Function
        End If
        strBuffer.Clear()
        strBuff2.Clear()
        RegQueryStringValue = False

    End Function
    ' Return a string that is used to define a hKey's value.
    ' NOTE:  If the hkey is not defined and/or was not opened
    ' using 'RegOpenKey', the value "" is returned.
    Private Function strGetHKEYString(ByVal hKey As Int32) As String
        ' Predefined roots are checked before the cache. A non-root handle gets the text
        ' RegOpenKey recorded for it, and a handle never seen gets "".
        Dim strResult As String
        Dim shtIndex As Short

        strResult = strGetPredefinedHKEYString(hKey)
        If Len(strResult) Then
            strGetHKEYString = strResult
            Exit Function
        End If

        shtIndex = intGetHKEYIndex(hKey)
        If shtIndex >= 0 Then
            strGetHKEYString = hkeyCache(shtIndex).strHkey
            Exit Function
        End If
        strGetHKEYString = ""
    End Function
    ' Return a string that is used to define a predefined
    ' hKey's value.  (i.e. HKEY_CLASSES_ROOT)
    Private Function strGetPredefinedHKEYString(ByVal hKey As Int32) As String
        ' Maps the four predefined root constants to their names. Any other value gives "", which
        ' sends strGetHKEYString on to the cache.
        Dim strTemp As String

        strTemp = ""
        Select Case hKey
            Case HKEY_CLASSES_ROOT
                strTemp = "HKEY_CLASSES_ROOT"
            Case HKEY_CURRENT_USER
                strTemp = "HKEY_CURRENT_USER"
            Case HKEY_LOCAL_MACHINE
                strTemp = "HKEY_LOCAL_MACHINE"
            Case HKEY_USERS
                strTemp = "HKEY_USERS"
            Case Else
                strTemp = ""
        End Select
        strGetPredefinedHKEYString = strTemp
    End Function
    ''' <summary>
    ''' Trims, then removes one pair of quotes only when the text both starts and ends with one. A
    ''' quoted C:\My Dir with outer spaces gives C:\My Dir, while text with only an opening quote is
    ''' just trimmed. The result comes back as an Object holding a String.
    ''' </summary>
    Public Function strUnQuoteString(ByVal strQuotedString As String) As Object
        '  strUnQuoteString - Removes quotes, if any, around a string

        strQuotedString = Trim(strQuotedString)
        If Mid(strQuotedString, 1, 1) = gstrQUOTE Then
            If Right(strQuotedString, 1) = gstrQUOTE Then
                strQuotedString = Mid(strQuotedString, 2, Len(strQuotedString) - 2)
            End If
        End If

        Return (strQuotedString)

    End Function
    Public Function IsWindowsNT() As Boolean
        ' Tests bit 2 of the PlatformID number. Win32NT (2) gives True, Win32S (0) and
        ' Win32Windows (1) give False, and WinCE (3) also has the bit set.
        IsWindowsNT = (((GetWinPlatform() And 2)) <> 0)
    End Function
    Public Function GetWinPlatform() As Int32
        ' Returns the PlatformID enum as its number: 0 Win32S, 1 Win32Windows, 2 Win32NT, 3 WinCE,
        ' 4 Unix.
        Return System.Environment.OSVersion.Platform
    End Function
    ''' <summary>
    ''' Same classification idea as GetOSVersion, but read from Environment.OSVersion and with its
    ''' own labels. For NT, the major version minus 3 picks the branch: 5.1 gives n = 2, minor 1,
    ''' "WinXP"; 6.1 gives "Windows 7 \ Server 2008"; major 10 gives n = 7 and "Windows 7/Server
    ''' 2012 R2 or higher". Combinations not listed, such as 5.3 or a Unix platform, return "".
    ''' </summary>
    Public Function GetOSVersion_m() As String
        Dim strVersion As String
        strVersion = ""
        Dim pf, m, n, b As Int32
        pf = Environment.OSVersion.Platform
        Select Case pf
            Case PlatformID.Win32S ' Win 3.1
                strVersion = "Win 3.1"
            Case PlatformID.Win32Windows ' Win98/ME/95
                m = Environment.OSVersion.Version.Minor
                ' Exit Select stops at the first matching minor version. If none matches,
                ' "Unknown" is kept.
                If m = 0 Then strVersion = "Win95" : Exit Select
                If m = 10 Then strVersion = "Win98" : Exit Select
                If m = 90 Then strVersion = "WinME" : Exit Select
                strVersion = "Unknown"
            Case PlatformID.Win32NT ' XP/2000/7_xp86/server2008 ...
                n = Environment.OSVersion.Version.Major - 3
                Select Case n
                    Case 0
                        strVersion = "NT 3.51"
                    Case 1
                        strVersion = "NT 4.0"
                    Case 2
                        m = Environment.OSVersion.Version.Minor
                        Select Case m
                            Case 0
                                strVersion = "Win2000"
                            Case 1
                                strVersion = "WinXP"
                            Case 2
                                strVersion = "Win2003"

                        End Select
                    Case 3
                        m = Environment.OSVersion.Version.Minor
                        Select Case m
                            Case 0
                                strVersion = "Vista/Win2008Server"
                            Case 1
                                strVersion = "Windows 7 \ Server 2008"
                            Case 2
                                strVersion = "Windows 8 \ Server 2011/2012"
                            Case Else
                                strVersion = "Windows 8 \ Server or higher"
                        End Select
                    Case Else 'if n>3
                        strVersion = "Windows 7/Server 2012 R2 or higher"
                End Select
            Case PlatformID.WinCE 'CE
                strVersion = "Win CE"
        End Select
        Return strVersion

    End Function
    '---------------------------------------------------------------------------
    ' GetOSVersion:   Returns the Operating System version
    '---------------------------------------------------------------------------
    Public Function GetOSVersion() As String
        ' Asks the Win32 GetVersionEx directly, starting from "Unknown", with szCSDVersion
        ' pre-filled to its 128 characters. Examples: major 6 with minor 2 falls into Case 3, Case
        ' Else, giving "Windows 7/Server 2008 R2 or higher"; major 10 gives "Unknown Win32NT"; NT
        ' 5 with minor 3 stays "Unknown".
        Dim strVersion As String
        Dim OSInfo As OSVERSIONINFO

        ' "Unknown" will be returned for all unhandled OS versions
        strVersion = "Unknown"
        OSInfo.dwOSVersionInfoSize = 148
        OSInfo.szCSDVersion = Space$(128)

        Call GetVersionEx(OSInfo)
        Select Case OSInfo.dwPlatformId
            Case 0 ' Win32s
                strVersion = "Win 3.1"
            Case 1 ' Win32 Windows
                Select Case OSInfo.dwMinorVersion
                    Case 0
                        strVersion = "Win95"
                    Case 10
                        strVersion = "Win98"
                    Case 90
                        strVersion = "WinME"
                    Case Else
                        strVersion = "Unknown Win32"
                End Select
            Case 2 ' Win32 NT
                Select Case OSInfo.dwMajorVersion - 3
                    Case 0
                        strVersion = "NT 3.51"
                    Case 1
                        strVersion = "NT 4.0"
                    Case 2
                        Select Case OSInfo.dwMinorVersion
                            Case 0
                                strVersion = "Win2000"
                            Case 1
                                strVersion = "WinXP"
                            Case 2
                                strVersion = "Win2003"
                        End Select
                    Case 3
                        Select Case OSInfo.dwMinorVersion
                            Case 0
                                strVersion = "Windows Vista/Server 2008"
                            Case Else
                                '   Windows 7/server 2008 R2 (6 1 mn)
                                '   Windows 8/8.1/server 2012 R2 or higher (6 2, 3, mn)
                                strVersion = "Windows 7/Server 2008 R2 or higher"
                        End Select
                    Case Else
                        strVersion = "Unknown Win32NT"
                End Select
            Case 3 ' Windows CE
                strVersion = "Win CE"
            Case 4 ' Unix
                strVersion = "Unix"
        End Select

        GetOSVersion = strVersion

    End Function

    ''' <summary>
    ''' True when CreatePath, and so MakeSureDirectoryPathExists, reports success. Every missing
    ''' parent folder is created along the way.
    ''' </summary>
    Public Function MakeFolder(ByVal pathToCreate As String) As Boolean
        Dim newPath As String
        newPath = pathToCreate
        If CreatePath(newPath) Then
            MakeFolder = True
        Else
            MakeFolder = False
        End If
    End Function
    Private Function CreatePath(ByRef NewPath As Object) As Boolean

        ' MakeSureDirectoryPathExists treats text after the last backslash as a file name, so a
        ' backslash is appended when missing: "C:\a\b" becomes "C:\a\b\", and b is created too.
        If MakeSureDirectoryPathExists(NewPath & IIf(Right(NewPath, 1) = "\", "", "\")) Then
            CreatePath = True
        Else
            CreatePath = False
        End If

    End Function
    'Returns the contents of the requested file
    Public Function FileRead(ByVal FileName As String) As String

        ' Reads the whole file in binary mode into a string buffer and returns it. A file that
        ' FileExists rejects returns Nothing rather than "". Errors inside are swallowed by On
        ' Error Resume Next.
        On Error Resume Next

        If FileExists(FileName) Then


            If Not (InStr(FileAttributes(FileName), "D")) Then

                Dim FileNum As Int32

                FileNum = FreeFile()

                FileOpen(FileNum, FileName, OpenMode.Binary)

                ' The buffer length decides how much FileGet reads, so it is sized to the file
                ' length first.
                FileRead = Space(FileLen(FileName))

                FileGet(FileNum, FileRead)


                FileClose(FileNum)
            End If

        End If

    End Function


    'Returns the attributes of a given file
    Public Function FileAttributes(ByVal FileName As String) As String
        ' Returns one letter per set attribute bit, in the fixed order D, A, S, H, R. Example:
        ' &H21 (archive and read-only) gives "AR". A path that FileExists rejects returns ""
        ' without calling GetFileAttributes.
        Dim Attributes As Int32

        On Error Resume Next

        FileAttributes = ""


        If FileExists(FileName) = False Then
            Exit Function
        End If

        Attributes = GetFileAttributes(FileName)

        'Check for common attributes
        If (Attributes And FILE_ATTRIBUTE_DIRECTORY) Then FileAttributes = FileAttributes & "D"
        If (Attributes And FILE_ATTRIBUTE_ARCHIVE) Then FileAttributes = FileAttributes & "A"
        If (Attributes And FILE_ATTRIBUTE_SYSTEM) Then FileAttributes = FileAttributes & "S"
        If (Attributes And FILE_ATTRIBUTE_HIDDEN) Then FileAttributes = FileAttributes & "H"
        If (Attributes And FILE_ATTRIBUTE_READONLY) Then FileAttributes = FileAttributes & "R"

    End Function
    ' --------------------------------------------------------------------------
    '测试文件操作对话框 tester
    Public g_ShowForm As Boolean
    ' --------------------------------------------------------------------------
    Private Declare Function GetFileAttributes Lib "kernel32" Alias "GetFileAttributesA" (ByVal lpFilename As String) As Int32
    ''' <summary>
    ''' Blocks the calling thread for dwMilliseconds. On a UI thread, the form does not repaint
    ''' meanwhile.
    ''' </summary>
    Public Declare Sub Sleep Lib "kernel32.dll" (ByVal dwMilliseconds As Int32)

    'Enum for use with FilePart() to specify which part of the file
    'should be returned.
    Public Enum FilePartTypes
        ''' <summary>
        ''' The members take the values 0 to 3 in declaration order.
        ''' </summary>
        FileExtOnly
        FileNameOnly
        FileNameAndExt
        FilePathOnly
    End Enum
End Module
