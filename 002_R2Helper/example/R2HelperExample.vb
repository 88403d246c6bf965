''' <summary>
''' Opens a file in an editor program and brings the editor back on Enter:
''' R2HelperExample file editor [arguments]. The arguments default to the quoted file.
''' </summary>
Module R2HelperExample

    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: R2HelperExample file editor [arguments]")
            Return 2
        End If
        Try
            Using editing As New R2Helper.GenericProcess(args(0), args(1), If(args.Length > 2, args(2), """" & args(0) & """"), "", False)
                Console.WriteLine("Editor: " & editing.Editor.FriendlyName & " (" & editing.Editor.CompanyName & ")")
                Dim cancel As Boolean
                editing.Start(cancel)
                If cancel Then
                    Console.Error.WriteLine("Cancelled: the editor or the file is missing.")
                    Return 1
                End If
                Console.WriteLine("Press Enter to bring the editor back.")
                Console.ReadLine()
                editing.Activate()
            End Using
        Catch ex As Exception
            ' Without a known editor, a missing editor has no version information to be named by.
            Console.Error.WriteLine("Cancelled: " & ex.Message)
            Return 1
        End Try
        Return 0
    End Function

End Module
