''' <summary>
''' A host of the Estados control: EstadosHost [cycle.xml] [culture]. It shows the cycle of the
''' file, or a new one, lets the user edit it, and writes it back to the file on closing.
''' </summary>
Module EstadosHost

    Sub Main(ByVal args As String())
        Dim file As String = If(args.Length > 0, args(0), "")
        Dim culture As String = If(args.Length > 1, args(1), "es-ES")
        Dim form As New Form With {.Text = "Estados", .ClientSize = New Size(800, 420)}
        Dim estados As New DRARIVAN.Estados With {.Dock = DockStyle.Fill}
        form.Controls.Add(estados)

        estados.Initialize(culture)
        estados.AllowEdit = True
        If file <> "" AndAlso IO.File.Exists(file) Then
            estados.RestoreFromXML(IO.File.ReadAllText(file))
        Else
            estados.NewProcess()
        End If

        AddHandler form.FormClosing,
            Sub()
                If file = "" Then Return
                Dim xml As String = estados.PersistToXML()
                If xml <> "" Then IO.File.WriteAllText(file, xml)
            End Sub
        Application.Run(form)
    End Sub

End Module
