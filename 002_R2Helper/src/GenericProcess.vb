' Represents an external editor for one edited file, either by adopting a process that is already
' running or by launching the editor executable with arguments. The launch constructor picks the
' editor entry that matches the file and executable, and fills in its name and company from
' version info when that entry has no name. Start launches the editor with shell execute and event
' raising enabled. Once that process exits, or when a running process was adopted, Start calls
' Activate to bring a window forward instead. The wrapped process is disposed along with this
' object.
Imports System.IO
Friend Class GenericProcess : Inherits Process
    Private _execPath As String
    Private _arguments As String
    Private _dllInfo As String
    Private _isExplorer As Boolean = False
    Private _editing As Boolean

    ''' <summary>
    ''' Declared WithEvents so _winProc_Exited can handle Exited, which fires only because Start
    ''' sets EnableRaisingEvents.
    ''' </summary>
    Private WithEvents _winProc As System.Diagnostics.Process = Nothing
    Private _hasFinished As Boolean = False
    Private _hasEditorsAlreadyOpen As Boolean = False

    Public Sub New(ByVal editingFile As String, ByVal winProc As System.Diagnostics.Process)
        MyBase.New(editingFile)

        _winProc = winProc
        _execPath = winProc.MainModule.FileName
        _arguments = editingFile
        ' Marking the adopted process as finished makes Start call Activate instead of launching
        ' another instance.
        _hasFinished = True
        _hasEditorsAlreadyOpen = True
    End Sub

    Public Sub New(ByVal editingFile As String, ByVal execPath As String, ByVal arguments As String, ByVal dllInfo As String, ByVal windowsExplorer As Boolean)
        MyBase.New(editingFile)

        _execPath = execPath
        _arguments = arguments
        _dllInfo = dllInfo
        _isExplorer = windowsExplorer

        _hasEditorsAlreadyOpen = HasEditorAlreadyOpen()

        Dim matchingEditors As List(Of EditorApp) = Nothing
        If IsEditing(matchingEditors) Then
            ' When several editors match, the first one in the list is used.
            Editor = matchingEditors(0)
        End If

        If Editor.FriendlyName = "" Then
            ' Version info comes from the DLL when one is given, otherwise from the executable
            ' itself.
            Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(If(_dllInfo = "", _execPath, _dllInfo))
            Editor.Exec = _execPath
            Editor.FriendlyName = fvi.FileDescription
            Editor.CompanyName = fvi.CompanyName
            Editor.AppLock = False
        End If
    End Sub

    Public Function IsWindowsExplorer() As Boolean
        Return _isExplorer
    End Function

    Public Overrides Function IsEditing(ByRef possibleEditors As List(Of EditorApp)) As Boolean
        Return IsEditing(EditingFile, _execPath, _dllInfo, possibleEditors)
    End Function

    Public Overrides Sub Start(ByRef cancel As Boolean)
        Try
            If Not _hasFinished Then
                ' A missing path or arguments, or a missing executable or edited file, sets the
                ' ByRef cancel flag and returns without throwing.
                If String.IsNullOrEmpty(_execPath) OrElse String.IsNullOrEmpty(_arguments) OrElse
                   Not File.Exists(_execPath) OrElse Not File.Exists(EditingFile) Then
                    cancel = True
                    Return
                End If

                _winProc = New System.Diagnostics.Process()
                _winProc.StartInfo.FileName = _execPath
                _winProc.StartInfo.Arguments = _arguments
                _winProc.StartInfo.UseShellExecute = True
                _winProc.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                _winProc.EnableRaisingEvents = True
                Service.WriteToFile("Start -> " & _execPath & " " & _arguments, "", Service.DebugLogLevel.Simple)
                _winProc.Start()
            Else
                Service.WriteToFile("Activate -> " & _execPath & " " & _arguments, "", Service.DebugLogLevel.Simple)
                Activate()
            End If
        Catch ex As Exception
            Service.WriteToFile("ERROR: " & _execPath & " " & _arguments, ex.ToString(), Service.DebugLogLevel.Simple)
            ' The failure is logged and then rethrown, so the caller still sees it.
            Throw
        End Try
    End Sub

    Public Overrides Sub Activate()
        Try
            ' Tries a same-named process holding the file first, then the process started here,
            ' and finally reopens the file in its editor.
            Dim p = FindEditingProcess()
            If p IsNot Nothing Then
                RestoreWindow(p.MainWindowHandle)
                p.Dispose()
            ElseIf ExistsPID(_winProc.Id) Then
                RestoreWindow(_winProc.MainWindowHandle)
            Else
                System.Diagnostics.Process.Start(_execPath, _arguments)
            End If
        Catch ex As Exception
            ' Unlike Start, Activate only logs failures and does not rethrow them.
            Service.WriteToFile("ERROR: " & _execPath & " " & _arguments, ex.ToString(), Service.DebugLogLevel.Simple)
        End Try
    End Sub

    Private Sub _winProc_Exited(ByVal sender As Object, ByVal e As EventArgs) Handles _winProc.Exited
        Try
            _hasFinished = True
        Catch ex As Exception
        End Try
    End Sub

    Private Function FindEditingProcess() As System.Diagnostics.Process
        Try
            ' The process name is the executable's file name without its extension, so
            ' C:\Apps\editor.exe gives "editor".
            Dim processName = Path.GetFileNameWithoutExtension(_execPath)
            Dim shortName = GetShortName(EditingFile).ToLower()
            For Each p As System.Diagnostics.Process In System.Diagnostics.Process.GetProcessesByName(processName)
                If IsFileOpen(p.Id, shortName) Then
                    ' The matching process is returned undisposed, and Activate disposes it after
                    ' restoring its window; non-matching processes are disposed in the loop.
                    Return p
                End If
                p.Dispose()
            Next
        Catch ex As Exception
        End Try

        ' Any failure during the search also ends here, so Activate falls back to the process
        ' started by Start.
        Return Nothing
    End Function

    Private Function HasEditorAlreadyOpen() As Boolean
        Try
            Dim processes = System.Diagnostics.Process.GetProcessesByName(Path.GetFileNameWithoutExtension(_execPath))
            For Each p In processes
                p.Dispose()
            Next
            ' Only the array length is read after the processes are disposed, so disposing first
            ' does not affect the count.
            Return processes.Count() > 0
        Catch ex As Exception
        End Try
        Return False
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _winProc IsNot Nothing Then
            _winProc.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
