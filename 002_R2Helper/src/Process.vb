Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

''' <summary>
''' A file opened in an editor program: which known editor that is, and how to start the editor and
''' bring it back. The known editors are the subkeys of HKCU SOFTWARE\IXDENOR\Process\Editors, each
''' with the values Exec, FriendlyName, CompanyName and AppLock (1 or 0).
''' </summary>
Friend MustInherit Class Process
    Implements IDisposable

    Private ReadOnly _editingFile As String
    Private _editor As New EditorApp

    <DllImport("user32.dll")>
    Private Shared Function IsIconic(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Private Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    End Function

    <DllImport("user32.dll")>
    Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    Protected Sub New(ByVal editingFile As String)
        _editingFile = editingFile
    End Sub

    Public ReadOnly Property EditingFile() As String
        Get
            Return _editingFile
        End Get
    End Property

    Public Property Editor() As EditorApp
        Get
            Return _editor
        End Get
        Set(ByVal value As EditorApp)
            _editor = value
        End Set
    End Property

    Public MustOverride Function IsEditing(ByRef possibleEditors As List(Of EditorApp)) As Boolean
    Public MustOverride Sub Start(ByRef cancel As Boolean)
    Public MustOverride Sub Activate()

    ''' <summary>
    ''' Fills possibleEditors with the known editors whose executable has the file name of execPath,
    ''' or of dllInfo when it is given, and tells whether there is any.
    ''' </summary>
    Public Function IsEditing(ByVal editingFile As String, ByVal execPath As String, ByVal dllInfo As String, ByRef possibleEditors As List(Of EditorApp)) As Boolean
        Dim exec = Path.GetFileName(If(String.IsNullOrEmpty(dllInfo), execPath, dllInfo))
        possibleEditors = New List(Of EditorApp)
        Using editors = Registry.CurrentUser.OpenSubKey("SOFTWARE\IXDENOR\Process\Editors")
            If editors IsNot Nothing Then
                For Each name In editors.GetSubKeyNames()
                    Using editor = editors.OpenSubKey(name)
                        Dim editorExec = CStr(editor.GetValue("Exec", ""))
                        If String.Equals(Path.GetFileName(editorExec), exec, StringComparison.OrdinalIgnoreCase) Then
                            possibleEditors.Add(New EditorApp With {.Exec = editorExec,
                                                                    .FriendlyName = CStr(editor.GetValue("FriendlyName", "")),
                                                                    .CompanyName = CStr(editor.GetValue("CompanyName", "")),
                                                                    .AppLock = CInt(Val(editor.GetValue("AppLock", 0))) = 1})
                        End If
                    End Using
                Next
            End If
        End Using
        Return possibleEditors.Count > 0
    End Function

    ''' <summary>
    ''' Restores the window if it is minimised and brings it to the front. It needs Windows' user32.
    ''' </summary>
    Protected Sub RestoreWindow(ByVal hWnd As IntPtr)
        Const SW_RESTORE As Integer = 9
        If IsIconic(hWnd) Then ShowWindow(hWnd, SW_RESTORE)
        SetForegroundWindow(hWnd)
    End Sub

    Protected Function ExistsPID(ByVal pid As Integer) As Boolean
        Try
            Using p = System.Diagnostics.Process.GetProcessById(pid)
                Return Not p.HasExited
            End Using
        Catch ex As ArgumentException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The file's name without its folder, as an editor shows it in its window title.
    ''' </summary>
    Protected Function GetShortName(ByVal filePath As String) As String
        Return Path.GetFileName(filePath)
    End Function

    ''' <summary>
    ''' Whether the process holds the file: its main window title names it.
    ''' </summary>
    Protected Function IsFileOpen(ByVal pid As Integer, ByVal shortName As String) As Boolean
        Using p = System.Diagnostics.Process.GetProcessById(pid)
            Return p.MainWindowTitle.ToLower().Contains(shortName)
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    End Sub

End Class
