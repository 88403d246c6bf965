' Appends timestamped trace lines to a per-day text file under the local application data folder,
' filtered by a verbosity level read from a current-user registry value. WriteToFile reads that
' level once through GetStringValue, caches it in shared fields, and swallows every error so
' callers never see an exception.
Imports Microsoft.Win32

Friend Class Service
    Enum DebugLogLevel
        None = 0
        Simple = 1
        Detailed = 2
    End Enum

    Private Shared _debugLog As Integer = 0
    ''' <summary>
    ''' Set on the first call, so later registry changes take effect only after a restart.
    ''' </summary>
    Private Shared _debugLogReaded As Boolean = False
    Public Shared Sub WriteToFile(text As String, Optional details As String = "", Optional debugLogDetail As DebugLogLevel = DebugLogLevel.Simple)
        Try
            If Not _debugLogReaded Then
                _debugLogReaded = True
                ' Val parses the leading number, and text that is not numeric gives 0, which turns
                ' logging off.
                _debugLog = CInt(Val(GetStringValue("Debug Log", "0")))
            End If
            ' With a level of 1 only Simple messages are written, and with 2 Detailed messages are
            ' written too.
            If _debugLog > DebugLogLevel.None AndAlso debugLogDetail <= _debugLog Then
                Dim path = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
                path += "\R2Metro\log\"
                Dim filePath As String = path & "trace-" & Date.Now.ToString("yyyy-MM-dd") & ".txt"
                ' The first write of a new day deletes the whole log folder, so only today's file
                ' is kept.
                If Not IO.File.Exists(filePath) Then
                    If IO.Directory.Exists(path) Then IO.Directory.Delete(path, True)
                End If

                IO.Directory.CreateDirectory(path)
                Using w As IO.StreamWriter = New IO.StreamWriter(filePath, True)
                    If details <> "" Then
                        w.WriteLine(Date.Now.ToString("[dd/MM/yyyy HH:mm:ss.fff]") & " " & text & vbCrLf & details)
                    Else
                        w.WriteLine(Date.Now.ToString("[dd/MM/yyyy HH:mm:ss.fff]") & " " & text)
                    End If
                End Using
            End If
        Catch
        End Try
    End Sub

    Private Shared Function GetStringValue(name As String, Optional defaultValue As String = Nothing) As String
        Try
            Using regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\IXDENOR\Process\")
                ' A missing subkey leaves regKey Nothing, and the resulting exception returns
                ' defaultValue.
                Return CStr(regKey.GetValue(name, defaultValue))
            End Using
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function
End Class
