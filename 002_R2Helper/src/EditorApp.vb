''' <summary>
''' An editor program: its executable, the names it is shown by, and whether it locks the files it
''' opens.
''' </summary>
Friend Class EditorApp
    Public Exec As String = ""
    Public FriendlyName As String = ""
    Public CompanyName As String = ""
    Public AppLock As Boolean
End Class
