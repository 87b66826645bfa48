' basUtils and cLogger; the Windows DLL calls run on the stand-in in stubs/win32.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Microsoft.Win32

''' <summary>
''' Exercises the basUtils helpers and cLogger on logging, errors, the registry, text, files, INI
''' lists, processes and the host machine. Tests that touch the disk work in new folders from
''' TempDir, so runs never see each other's files. Some tests change the globals g_logger,
''' g_error_visible and g_IsError or the Err object, and then reset or clear them, because other
''' tests read the same state. The values expected in This_computer describe a run on a Unix host.
''' </summary>
Public Class UtilsTests
    Private Shared Function TempDir() As String
        ' A GUID in the folder name keeps every call's folder separate.
        Dim d As String = Path.Combine(Path.GetTempPath(), "vbalt-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    <Fact>
    Public Sub ErrorMsg_is_logged_and_flagged_without_a_box()
        Dim log As String = Path.Combine(TempDir(), "err.log")
        g_logger = New cLogger With {.LogFile = log, .Program = "teszt"}
        g_error_visible = False
        g_IsError = False
        Try
            ' With the box off, ErrorMsg returns Nothing. It writes the message, the error number
            ' and the module as tab-separated parts of one ERROR line.
            Assert.Null(ErrorMsg(1234, "Elromlott", "Fuggveny", "Modul", "Forras"))
        Finally
            ' Resetting the logger in Finally keeps later tests from writing into this temporary
            ' log.
            g_logger = Nothing
        End Try
        Assert.True(g_IsError)
        Dim text As String = File.ReadAllText(log)
        Assert.Contains("Elromlott" & vbTab & "Hiba száma: 1234." & vbTab & "Modul neve: Modul", text)
        Assert.Contains(vbTab & "ERROR" & vbTab, text)
    End Sub

    <Fact>
    Public Sub RaiseError_raises_with_the_error_source()
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() RaiseError("Modul", "Fuggveny", "Saját leírás", 5005))
        Assert.Equal("Saját leírás", ex.Message)
        ' The source takes the form "[module]  function [on machine Version a.b.c]", with two
        ' spaces after the bracket.
        Assert.Matches("\[Modul\]  Fuggveny \[on " & Regex.Escape(Environment.MachineName) & " Version \d+\.\d+\.\d+\]", Err.Source)
        Assert.Equal(5005, Err.Number)
        ' Clearing Err keeps this error from showing up in later tests.
        Err.Clear()
    End Sub

    <Fact>
    Public Sub cLogger_starts_the_file_and_appends_lines()
        Dim log As String = Path.Combine(TempDir(), "napló.log")
        ' A day-only date format lets the test predict the time field of each line.
        Dim logger As New cLogger With {.User = "anna", .Program = "prog", .System_Renamed = "gep", .LogFile = log, .DateFormat = "yyyy-MM-dd"}
        logger.Start()
        logger.LogIt(16, cLogger.EventTypes.Warning, "figyelem")
        Dim lines As String() = File.ReadAllLines(log)
        Dim day As String = Now.ToString("yyyy-MM-dd")
        ' Start adds the INFORMATION "Start" line. The level argument 16 does not appear anywhere
        ' in the written line.
        Assert.Equal({day & vbTab & "INFORMATION" & vbTab & "anna" & vbTab & "prog" & vbTab & "gep" & vbTab & "Start",
                      day & vbTab & "WARNING" & vbTab & "anna" & vbTab & "prog" & vbTab & "gep" & vbTab & "figyelem"}, lines)
    End Sub

    <Fact>
    Public Sub Registry_values_are_read_through_both_pairs()
        Const subKey As String = "Software\VbAltTeszt"
        Using k = Registry.LocalMachine.CreateSubKey(subKey)
            k.SetValue("ServerName", "szerver1")
        End Using
        Try
            Dim key As RegistryKey = Nothing
            Dim value As String = Nothing
            Assert.True(RegOpenKey_local_m(subKey, key))
            Assert.True(RegQueryStringValue_m(key, "ServerName", value))
            Assert.Equal("szerver1", value)
            ' A missing value returns False and also resets the ByRef result to an empty string.
            Assert.False(RegQueryStringValue_m(key, "InstanceName", value))
            Assert.Equal("", value)
        Finally
            Registry.LocalMachine.DeleteSubKeyTree(subKey)
        End Try
        ' Windows' own registry (advapi32) is not here: the stand-in finds no key.
        Dim h As Integer
        Assert.False(RegOpenKey(HKEY_LOCAL_MACHINE, subKey, h))
        Assert.False(RegQueryStringValue(h, "ServerName", Nothing))
    End Sub

    <Fact>
    Public Sub Text_and_number_helpers()
        Dim n As Integer = 7
        Assert.True(Try_con_string_int(n, "42"))
        Assert.Equal(42, n)
        ' A failed parse sets the ByRef target to 0 instead of keeping the 42.
        Assert.False(Try_con_string_int(n, "negy"))
        Assert.Equal(0, n)
        Dim d As Double
        ' ToString uses the current culture, so the input has the decimal separator that the
        ' parser expects.
        Assert.True(Try_con_string_double(d, (1.5).ToString()))
        Assert.Equal(1.5, d)
        Assert.False(Try_con_string_double(d, "x"))
        Assert.Equal("C:\a b", strUnQuoteString("  ""C:\a b"" "))
        Assert.Equal("""fel", strUnQuoteString("""fel"))
        ' The text is cut at the first null character.
        Assert.Equal("abc", StringFromBuffer("abc" & vbNullChar & "xx"))
        Dim p As String = "C:\a "
        Assert.Equal("C:\a\", AddDirSep(p))
        Assert.Equal("C:\a\", p)
        Assert.Equal("C:/a/", AddDirSep("C:/a/"))
    End Sub

    <Fact>
    Public Sub Files_and_folders()
        Dim dir As String = TempDir()
        Dim file1 As String = Path.Combine(dir, "adat.txt")
        File.WriteAllText(file1, "első sor")
        Assert.True(FileExists(file1))
        ' A path wrapped in quotes is still found.
        Assert.True(FileExists("""" & file1 & """"))
        Assert.False(FileExists(Path.Combine(dir, "nincs.txt")))
        ' The length equals the file's byte count. That is 9 for "első sor", because ő takes two
        ' bytes in UTF-8 and the text has 8 characters.
        Assert.Equal(New IO.FileInfo(file1).Length, FileRead(file1).Length)
        Assert.Null(FileRead(Path.Combine(dir, "nincs.txt")))
        Assert.Equal("A", basUtils.FileAttributes(file1))
        IO.File.SetAttributes(file1, IO.FileAttributes.ReadOnly)
        ' Making the file read-only adds "R" after the "A" of a new file. A missing file gives an
        ' empty string.
        Assert.Equal("AR", basUtils.FileAttributes(file1))
        Assert.Equal("", basUtils.FileAttributes(Path.Combine(dir, "nincs.txt")))
        Dim nested As String = Path.Combine(dir, "x", "y", "z")
        Assert.True(MakeFolder(nested))
        Assert.True(Directory.Exists(nested))
    End Sub

    <Fact>
    Public Sub INI_files_are_read_by_section_and_key()
        Dim ini As String = Path.Combine(TempDir(), "SETUP.LST")
        File.WriteAllText(ini, "[General]" & vbCrLf & "Version = 2.1" & vbCrLf & "[Files]" & vbCrLf & "File1=""a.dll""" & vbCrLf & "File2=b.dll" & vbCrLf)
        ' Section and key names match whatever their case, and the spaces around "=" are trimmed.
        Assert.Equal("2.1", ReadIniFile(ini, "general", "VERSION"))
        Assert.Equal("", ReadIniFile(ini, "General", "Nincs"))
        Dim line As String = ""
        ' The key is the prefix followed by the number, so 1 reads File1 without its quotes. A
        ' number with no entry returns False.
        Assert.True(xReadSetupFileLine("Files", "File", 1, line, ini))
        Assert.Equal("a.dll", line)
        Assert.True(xReadSetupFileLine("Files", "File", 2, line, ini))
        Assert.Equal("b.dll", line)
        Assert.False(xReadSetupFileLine("Files", "File", 3, line, ini))
    End Sub

    <Fact>
    Public Sub Programs_run_and_give_their_exit_code()
        Assert.True(SyncShell("exit 0"))
        Assert.False(SyncShell("exit 3"))
        ' A 200 ms limit on a five-second command counts as failure, just like a nonzero exit
        ' code.
        Assert.False(SyncShell("sleep 5", 200))
        Dim marker As String = Path.Combine(TempDir(), "fut.txt")
        ' StartProcess returns a positive handle without waiting. The loop below therefore polls
        ' for the marker for up to 50 × 100 ms = 5 s.
        Dim h As Integer = StartProcess("echo kesz > " & marker)
        Assert.True(h > 0)
        Assert.True(SyncShell("sleep 0.2", 0, True))
        For i As Integer = 1 To 50
            If File.Exists(marker) AndAlso File.ReadAllText(marker).Trim() = "kesz" Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("kesz", File.ReadAllText(marker).Trim())
    End Sub

    <Fact>
    Public Sub This_computer()
        Assert.Equal(Environment.MachineName, GetComputerName())
        Assert.Equal("Unix", GetOSVersion())
        Assert.Equal("", GetOSVersion_m())
        Assert.Equal(CInt(PlatformID.Unix), GetWinPlatform())
        Assert.False(IsWindowsNT())
        Assert.False(IsOS_Ver32_64())
    End Sub

    <Fact>
    Public Sub DisableX_removes_close_and_its_separator()
        Using f As New Form
            Dim hMenu As Integer = GetSystemMenu(f.Handle.ToInt32(), 0)
            Dim before As Integer = GetMenuItemCount(hMenu)
            DisableX(f)
            ' Two items are removed, so the system menu shrinks by exactly two.
            Assert.Equal(before - 2, GetMenuItemCount(GetSystemMenu(f.Handle.ToInt32(), 0)))
        End Using
    End Sub
End Class
