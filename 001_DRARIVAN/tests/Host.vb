Imports System.Reflection
Imports DRARIVAN.EstadosClases

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds the control as the host example does and plays the user's mouse, keys and menu on it.
''' </summary>
Friend Module Host

    Friend Const Sample As String =
        "<CYCLE name=""ALTAS"" id=""7"" translatedname=""Altas"" application=""app"" state=""EST_2""><STATES>" &
        "<STATE name=""EST_1"" order=""1"" inicial=""1"" x=""100"" y=""100"" translatedname=""Borrador"" tooltip=""t1"" color=""FF0000""/>" &
        "<STATE name=""EST_2"" order=""2"" inicial=""0"" x=""400"" y=""100"" translatedname=""Revisión"" color=""00FF00""/>" &
        "<STATE name=""EST_3"" order=""3"" inicial=""0"" x=""250"" y=""300"" translatedname=""Publicado""/></STATES><TRANSITIONS>" &
        "<TRANSITION source=""EST_1"" destination=""EST_2"" name=""TRANS_1"" translatedname=""Enviar"" autoexec=""cuandolleve"" autoexec_p1=""2"" autoexec_p2=""d"">" &
        "<TEXECUTED on=""2026-01-02 10:30"" by=""ana""/></TRANSITION>" &
        "<TRANSITION source=""EST_2"" destination=""EST_3"" name=""TRANS_2"" translatedname=""Aprobar""/></TRANSITIONS></CYCLE>"

    ''' <summary>
    ''' A cycle of states EST_1.. named "Estado n", from their initial flags ("1,0") and their
    ''' transitions ("1>2,2>1").
    ''' </summary>
    Friend Function CycleXml(ByVal initial As String, ByVal transitions As String) As String
        Dim xml As New Text.StringBuilder("<CYCLE name=""C"" id=""1"" translatedname=""C"" application="""" state=""""><STATES>")
        Dim flags = initial.Split(","c)
        For i = 1 To flags.Length
            xml.AppendFormat("<STATE name=""EST_{0}"" translatedname=""Estado {0}"" inicial=""{1}""/>", i, flags(i - 1))
        Next
        xml.Append("</STATES><TRANSITIONS>")
        For Each t In transitions.Split(","c)
            Dim ends = t.Split(">"c)
            xml.AppendFormat("<TRANSITION source=""EST_{0}"" destination=""EST_{1}"" name=""T{0}_{1}"" translatedname=""T""/>", ends(0), ends(1))
        Next
        Return xml.Append("</TRANSITIONS></CYCLE>").ToString()
    End Function

    Friend Function NewEstados(Optional ByVal culture As String = "es-ES", Optional ByVal xml As String = Sample) As Estados
        Dim form As New Form With {.ClientSize = New Size(800, 420)}
        Dim estados As New Estados With {.Dock = DockStyle.Fill}
        form.Controls.Add(estados)
        estados.Initialize(culture)
        estados.AllowEdit = True
        If xml <> "" Then estados.RestoreFromXML(xml)
        Return estados
    End Function

    Friend Function Ciclo(ByVal estados As Estados) As cCiclo
        Return GetType(Estados).GetField("_miCiclo", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(estados)
    End Function

    Friend Function State(ByVal estados As Estados, ByVal id As String) As cEstado
        Return Ciclo(estados).Estados(id)
    End Function

    Friend Function Transition(ByVal estados As Estados, ByVal id As String) As cTransicion
        Return Ciclo(estados).Transiciones(id)
    End Function

    Friend Function Names(ByVal estados As Estados) As String
        Return String.Join(",", From s As cEstado In Ciclo(estados).Estados Select s.Text)
    End Function

    Friend Function Place(ByVal s As cEstado) As PointF
        Return New PointF(s.X, s.Y)
    End Function

    Friend Sub Raise(ByVal target As Object, ByVal method As String, ByVal args As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, {args})
    End Sub

    Friend Sub Mouse(ByVal estados As Estados, ByVal method As String, ByVal x As Single, ByVal y As Single, Optional ByVal button As MouseButtons = MouseButtons.Left)
        Raise(estados, method, New MouseEventArgs(button, 1, CInt(x), CInt(y), 0))
    End Sub

    ''' <summary>Right-clicks at the point and returns the names of the menu items offered.</summary>
    Friend Function RightClick(ByVal estados As Estados, ByVal x As Single, ByVal y As Single) As String
        Mouse(estados, "OnMouseDown", x, y, MouseButtons.Right)
        Dim opening As New ComponentModel.CancelEventArgs()
        Raise(estados.BOTONDERECHO, "OnOpening", opening)
        If opening.Cancel Then Return ""
        Dim offered As New List(Of String)
        For Each item As ToolStripItem In estados.BOTONDERECHO.Items
            If item.Available Then offered.Add(item.Name)
        Next
        Return String.Join(",", offered)
    End Function

    Friend Sub Type(ByVal estados As Estados, ByVal text As String, ByVal key As Keys)
        estados.TXT.Text = text
        Raise(estados.TXT, "OnKeyDown", New KeyEventArgs(key))
    End Sub

    ''' <summary>Records the name of every event the control raises to its host.</summary>
    Friend Function Events(ByVal estados As Estados) As List(Of String)
        Dim raised As New List(Of String)
        AddHandler estados.NuevoEstado, Sub() raised.Add("NuevoEstado")
        AddHandler estados.EliminaEstado, Sub() raised.Add("EliminaEstado")
        AddHandler estados.RenombraEstado, Sub() raised.Add("RenombraEstado")
        AddHandler estados.NuevaTransicion, Sub() raised.Add("NuevaTransicion")
        AddHandler estados.EliminaTransicion, Sub() raised.Add("EliminaTransicion")
        AddHandler estados.RenombraTransicion, Sub() raised.Add("RenombraTransicion")
        AddHandler estados.Reposicionar, Sub() raised.Add("Reposicionar")
        AddHandler estados.MoverPosicionEstado, Sub() raised.Add("MoverPosicionEstado")
        AddHandler estados.ReordenarEstados, Sub() raised.Add("ReordenarEstados")
        Return raised
    End Function

End Module

''' <summary>
''' Answers every modal box or dialog shown while it lives, by default closing it, and keeps their
''' captions, so that a refusal or a dialog can be seen without a user.
''' </summary>
Friend Class Boxes
    Implements IDisposable
    Friend ReadOnly Captions As New List(Of String)
    Private ReadOnly _answer As Action(Of Form)
    Private WithEvents _timer As New Timer With {.Interval = 100, .Enabled = True}

    Friend Sub New(Optional ByVal answer As Action(Of Form) = Nothing)
        _answer = If(answer, Sub(form) form.Close())
    End Sub

    ''' <summary>Types the path as the file name of a file dialog and saves.</summary>
    Friend Shared Function SaveAs(ByVal path As String) As Action(Of Form)
        Return Sub(form)
                   For Each c As Control In form.Controls
                       If TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown Then c.Text = path
                   Next
                   For Each c As Control In form.Controls
                       If TypeOf c Is Button AndAlso c.Text = "Save" Then CType(c, Button).PerformClick()
                   Next
               End Sub
    End Function

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
        For Each form As Form In Application.OpenForms
            If form.Modal Then
                Captions.Add(form.Text)
                _answer(form)
                Exit For
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class
