Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test for each job of R2Helper, through GenericProcess, then the rules they rest on. The
''' editor is a script that records the arguments of each start and stays open for a second. What
''' a test writes to the registry or the trace log folder is put back afterwards.
''' </summary>
Public Class GenericProcessTests
    Implements IDisposable

    Private Const ProcessKey As String = "SOFTWARE\IXDENOR\Process"
    ''' <summary>
    ''' Each test instance gets its own random folder under the temp path, holding the editor
    ''' script, the edited file, the record of starts and, while the test runs, the moved-away log
    ''' folder; Dispose deletes it whole.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly _editor As String = Path.Combine(_folder, "editor.sh")
    Private ReadOnly _file As String = Path.Combine(_folder, "nota.txt")
    Private ReadOnly _opened As String = Path.Combine(_folder, "opened.txt")
    Private ReadOnly _logFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "R2Metro", "log")
    ''' <summary>
    ''' The trace path is fixed when the instance is built, from the local date in yyyy-MM-dd form,
    ''' and is the file the trace tests read.
    ''' </summary>
    Private ReadOnly _trace As String = Path.Combine(_logFolder, "trace-" & Date.Now.ToString("yyyy-MM-dd") & ".txt")
    ''' <summary>
    ''' The "Debug Log" value found before the tests, or Nothing when absent; Dispose writes it
    ''' back, and Nothing removes it again.
    ''' </summary>
    Private ReadOnly _debugLog As Object
    Private ReadOnly _logFolderKept As Boolean
    ''' <summary>The outermost of the keys that the tests write which was not there before.</summary>
    Private ReadOnly _createdKey As String = Array.Find({"SOFTWARE\IXDENOR", ProcessKey, ProcessKey & "\Editors", ProcessKey & "\Editors\R2Helper.Tests"},
                                                         Function(key) Registry.CurrentUser.OpenSubKey(key) Is Nothing)

    Public Sub New()
        Directory.CreateDirectory(_folder)
        ' The script appends its arguments as one line to opened.txt and then sleeps a second, so
        ' each start adds one line and the process stays alive long enough for Activate to find
        ' it.
        File.WriteAllText(_editor, "#!/bin/sh" & vbLf & "echo ""$@"" >> """ & _opened & """" & vbLf & "sleep 1" & vbLf)
        ' Waiting for chmod makes the script executable before any test starts it.
        System.Diagnostics.Process.Start("chmod", "+x " & _editor).WaitForExit()
        File.WriteAllText(_file, "hola")
        ' CreateSubKey opens the key, creating it if needed, so the earlier value can be read even
        ' when the key is new.
        Using key = Registry.CurrentUser.CreateSubKey(ProcessKey)
            _debugLog = key.GetValue("Debug Log")
        End Using
        _logFolderKept = Directory.Exists(_logFolder)
        ' An existing log folder is moved into the test folder so the tests start without one;
        ' Dispose moves it back.
        If _logFolderKept Then Directory.Move(_logFolder, _folder & "/log")
        ' Tests start with logging off unless they set a level themselves.
        DebugLog(Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DebugLog(_debugLog)
        ' Deleting only the outermost key the tests created removes everything they added below it
        ' and keeps keys that were there before.
        Registry.CurrentUser.DeleteSubKeyTree(_createdKey, False)
        ' The folder the tests produced goes first, because Directory.Move fails when the target
        ' folder already exists.
        If Directory.Exists(_logFolder) Then Directory.Delete(_logFolder, True)
        If _logFolderKept Then Directory.Move(_folder & "/log", _logFolder)
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>Sets or removes "Debug Log" and has Service read it again.</summary>
    Private Shared Sub DebugLog(ByVal value As Object)
        Using key = Registry.CurrentUser.CreateSubKey(ProcessKey)
            If value Is Nothing Then key.DeleteValue("Debug Log", False) Else key.SetValue("Debug Log", value)
        End Using
        ' Resetting the private static flag by reflection makes Service read the registry value
        ' again on its next write instead of keeping the level it read earlier.
        GetType(Service).GetField("_debugLogReaded", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, False)
    End Sub

    Private Sub KnownEditor(ByVal exec As String)
        Using key = Registry.CurrentUser.CreateSubKey(ProcessKey & "\Editors\R2Helper.Tests")
            key.SetValue("Exec", exec)
            key.SetValue("FriendlyName", "Editor de notas")
            key.SetValue("CompanyName", "Ixdenor")
            key.SetValue("AppLock", 1)
        End Using
    End Sub

    ''' <summary>The starts the editor recorded, once the given number of them is there.</summary>
    Private Function Opened(ByVal starts As Integer) As String
        For i = 1 To 100
            ' Polls every 50 ms up to 100 times, about five seconds, because the script writes
            ' from its own process after Start returns; on timeout it returns whatever is there,
            ' so the assertion shows the shortfall.
            If File.Exists(_opened) AndAlso File.ReadAllLines(_opened).Length >= starts Then Exit For
            Thread.Sleep(50)
        Next
        Return If(File.Exists(_opened), File.ReadAllText(_opened), "")
    End Function

    Private Shared Sub WaitForExit(ByVal editing As GenericProcess)
        ' Polls the private flag the same way, up to about five seconds, and returns even if it is
        ' still false.
        Dim finished = GetType(GenericProcess).GetField("_hasFinished", BindingFlags.NonPublic Or BindingFlags.Instance)
        For i = 1 To 100
            If finished.GetValue(editing) Then Exit For
            Thread.Sleep(50)
        Next
    End Sub

    <Fact>
    Public Sub StartOpensTheFileInTheEditor()
        ' The editor arguments are the file path alone, so the script records that path followed
        ' by a line feed.
        Using editing As New GenericProcess(_file, _editor, _file, "", False)
            Dim cancel As Boolean
            editing.Start(cancel)
            Assert.False(cancel)
            Assert.Equal(_file & vbLf, Opened(1))
        End Using
    End Sub

    <Theory>
    <InlineData("", "nota.txt", "nota.txt")>
    <InlineData("missing.sh", "nota.txt", "nota.txt")>
    <InlineData("editor.sh", "missing.txt", "missing.txt")>
    <InlineData("editor.sh", "nota.txt", "")>
    Public Sub StartCancelsWhenTheEditorOrTheFileIsMissing(ByVal editor As String, ByVal file As String, ByVal arguments As String)
        ' Empty names stay empty, covering no editor and no arguments; others become paths in the
        ' test folder, for example "missing.sh" becomes the folder path plus missing.sh.
        Dim inFolder = Function(name As String) If(name = "", "", Path.Combine(_folder, name))
        ' Without a known editor, the version information of dllInfo lets a missing editor be built.
        Using editing As New GenericProcess(inFolder(file), inFolder(editor), inFolder(arguments), GetType(GenericProcess).Assembly.Location, False)
            Dim cancel As Boolean
            editing.Start(cancel)
            Assert.True(cancel)
            ' The pause gives a wrongly started editor time to write opened.txt before the check.
            Thread.Sleep(300)
            Assert.False(IO.File.Exists(_opened))
        End Using
    End Sub

    <Fact>
    Public Sub ActivateBringsBackTheRunningEditorElseReopensTheFile()
        Using editing As New GenericProcess(_file, _editor, _file, "", False)
            ' Passing the literal False to the ByRef cancel parameter discards its result.
            editing.Start(False)
            Opened(1)
            editing.Activate()
            ' Activate while the script still sleeps must not start it again, so after 300 ms one
            ' start is still recorded.
            Thread.Sleep(300)
            Assert.Equal(_file & vbLf, Opened(1))
            WaitForExit(editing)
            ' Once the editor has finished, Activate starts it again, giving a second line.
            editing.Activate()
            Assert.Equal(_file & vbLf & _file & vbLf, Opened(2))
        End Using
    End Sub

    <Fact>
    Public Sub StartActivatesOnceTheEditorHasExitedOrWasRunning()
        DebugLog(1)
        Using editing As New GenericProcess(_file, _editor, _file, "", False)
            editing.Start(False)
            WaitForExit(editing)
            editing.Start(False)
            Assert.Equal(_file & vbLf & _file & vbLf, Opened(2))
        End Using
        ' A process started outside GenericProcess is wrapped; Start on it must bring it back, not
        ' start it, so the count rises from two to three only through this direct start.
        Dim running = System.Diagnostics.Process.Start(_editor, _file)
        Using editing As New GenericProcess(_file, running)
            editing.Start(False)
            Thread.Sleep(300)
            ' Splitting on line feeds gives one piece more than there are lines, hence the minus
            ' one.
            Assert.Equal(3, Opened(3).Split(vbLf).Length - 1)
        End Using
        ' Two "Activate -> " entries are expected: the second Start after the editor exited and
        ' the Start on the already running editor.
        Assert.Equal(2, File.ReadAllText(_trace).Split({"Activate -> "}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub AKnownEditorNamesTheEditorElseTheVersionInformationDoes()
        ' The known editor's Exec lies in another folder, but only file names are compared, so it
        ' still matches editor.sh.
        KnownEditor("/opt/otro/editor.sh")
        Using editing As New GenericProcess(_file, _editor, _file, "", False)
            Assert.Equal("Editor de notas", editing.Editor.FriendlyName)
            Assert.Equal("Ixdenor", editing.Editor.CompanyName)
            Assert.True(editing.Editor.AppLock)
        End Using
        Dim library = GetType(GenericProcess).Assembly.Location
        ' With no matching known editor and dllInfo given, the names come from that assembly's
        ' version information while Exec stays the script path.
        Using editing As New GenericProcess(_file, _editor, _file, library, False)
            Assert.Equal("R2Helper", editing.Editor.FriendlyName)
            Assert.Equal(_editor, editing.Editor.Exec)
        End Using
        ' dllInfo's file name takes precedence over execPath in IsEditing, so registering
        ' R2Helper.dll makes the known editor match again.
        KnownEditor("R2Helper.dll")
        Using editing As New GenericProcess(_file, _editor, _file, library, False)
            Assert.Equal("Editor de notas", editing.Editor.FriendlyName)
        End Using
    End Sub

    <Fact>
    Public Sub StartIsWrittenToTodaysTrace()
        DebugLog(1)
        Using editing As New GenericProcess(_file, _editor, _file, "", False)
            editing.Start(False)
        End Using
        ' Only the end of the trace line is checked, leaving the bracketed prefix before "] Start
        ' -> " free.
        Assert.EndsWith("] Start -> " & _editor & " " & _file & vbLf, File.ReadAllText(_trace))
    End Sub

    <Theory>
    <InlineData(Nothing, "")>
    <InlineData("0", "")>
    <InlineData("1", "simple")>
    <InlineData("2", "simple,detailed,more")>
    Public Sub TheDebugLogLevelChoosesWhatIsWritten(ByVal level As String, ByVal written As String)
        DebugLog(level)
        Service.WriteToFile("simple", "", Service.DebugLogLevel.Simple)
        Service.WriteToFile("detailed", "more", Service.DebugLogLevel.Detailed)
        Dim lines = If(File.Exists(_trace), File.ReadAllLines(_trace), {})
        ' Level 1 keeps only the Simple write and level 2 adds the Detailed one with its extra
        ' text; absent or 0 writes nothing, so no trace file exists and the list is empty.
        Assert.Equal(written, String.Join(",", From line In lines Select line.Substring(line.IndexOf("]"c) + 1).Trim()))
    End Sub

    <Fact>
    Public Sub TheFirstWriteOfTheDayEmptiesTheLogFolder()
        Directory.CreateDirectory(_logFolder)
        ' An older dated trace file stands for a previous day's log.
        File.WriteAllText(Path.Combine(_logFolder, "trace-2000-01-01.txt"), "old")
        DebugLog(1)
        Service.WriteToFile("one")
        Service.WriteToFile("two")
        ' Only today's trace remains after the first write, and the second write appends instead
        ' of emptying the folder again, giving two lines.
        Assert.Equal({_trace}, Directory.GetFiles(_logFolder))
        Assert.Equal(2, File.ReadAllLines(_trace).Length)
    End Sub

End Class
