''' <summary>
''' Dialog that edits three automation settings of one state transition: how the date is obtained,
''' when the transition advances by itself, and which publishing action follows. The caller must set
''' transition and datefields before showing the form. Load turns the string codes stored on
''' transition into radio buttons and combo selections, and OK_Button_Click writes the controls back
''' as the same codes, so both methods must keep the same mapping between codes and item indexes.
''' Cancel closes without touching transition. The CheckedChanged handlers bold the chosen option
''' and enable only its inputs, and ClearAll resets those inputs before Load picks the active
''' option.
''' </summary>
Friend Class TransitionAutoexec
  ''' <summary>
  ''' Resource lookups for this dialog; its Culture is set in the constructor before any text is
  ''' read, so every GetString call returns text in the requested language.
  ''' </summary>
  Private _localization As Localization = New Localization("TransitionAutoexec")
  ''' <summary>
  ''' Object edited in place: Load reads its PreguntarFecha, AutoExecType, AutoExecParam1/2 and
  ''' AutoPublicar, and only the OK handler writes them back.
  ''' </summary>
  Friend transition As EstadosClases.cTransicion
  ''' <summary>
  ''' Available date fields: the Key is what gets stored in AutoExecParam2 for the "alllegar" mode,
  ''' and the Value is the text shown in CMB_FieldName.
  ''' </summary>
  Friend datefields As Dictionary(Of String, String)
  Sub New(ByVal culture As String)

    ' Llamada necesaria para el diseñador.
    InitializeComponent()

    ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    _localization.Culture = culture
    ' These assignments overwrite existing combo items by index rather than adding them, so the
    ' designer must already provide at least 4, 8 and 33 items in CMB_TipoPeriodo, CMB_DiaSemana
    ' and CMB_AlLlegar; assigning past the end throws.
    Me.Text = _localization.GetString("IDS_CAPTION")
    Me.GroupBox3.Text = _localization.GetString("IDS_FECHA")
    Me.RAD_UsarFechaActual.Text = _localization.GetString("IDS_FECHA_ACTUAL")
    Me.RAD_PreguntarFecha.Text = _localization.GetString("IDS_FECHA_PREGUNTAR")
    Me.CHK_Proponer.Text = _localization.GetString("IDS_FECHA_PROPONER")
    Me.GroupBox1.Text = _localization.GetString("IDS_AVANCE")
    Me.RAD_NoAvanzar.Text = _localization.GetString("IDS_AVANCE_NO")
    Me.RAD_CuandoLleve.Text = _localization.GetString("IDS_AVANCE_ENESTADO")
    Me.LBL_enelestadoorigen.Text = _localization.GetString("IDS_AVANCE_ENESTADO_PIE")
    Me.RAD_ElSiguiente.Text = _localization.GetString("IDS_AVANCE_DIAMES")
    Me.LBL_delmes.Text = _localization.GetString("IDS_AVANCE_DIAMES_PIE")
    Me.RAD_AlLlegar.Text = _localization.GetString("IDS_AVANCE_CAMPO")
    Me.LBL_lafechaindicada.Text = _localization.GetString("IDS_AVANCE_CAMPO_PIE")
    ' The order of these four entries is the order that OK maps to the codes h, d, s, m and that
    ' Load maps back, so reordering here breaks stored transitions.
    Me.CMB_TipoPeriodo.Items(0) = _localization.GetString("IDS_HORAS")
    Me.CMB_TipoPeriodo.Items(1) = _localization.GetString("IDS_DIAS")
    Me.CMB_TipoPeriodo.Items(2) = _localization.GetString("IDS_SEMANAS")
    Me.CMB_TipoPeriodo.Items(3) = _localization.GetString("IDS_MESES")
    ' Indexes 0 to 6 run Monday to Sunday and map to the codes l, m, x, j, v, s, d; index 7 is the
    ' day-of-month option, stored as "n". These codes only share letters with the period codes by
    ' chance, because they go into different parameters.
    Me.CMB_DiaSemana.Items(0) = _localization.GetString("IDS_LUNES")
    Me.CMB_DiaSemana.Items(1) = _localization.GetString("IDS_MARTES")
    Me.CMB_DiaSemana.Items(2) = _localization.GetString("IDS_MIERCOLES")
    Me.CMB_DiaSemana.Items(3) = _localization.GetString("IDS_JUEVES")
    Me.CMB_DiaSemana.Items(4) = _localization.GetString("IDS_VIERNES")
    Me.CMB_DiaSemana.Items(5) = _localization.GetString("IDS_SABADO")
    Me.CMB_DiaSemana.Items(6) = _localization.GetString("IDS_DOMINGO")
    Me.CMB_DiaSemana.Items(7) = _localization.GetString("IDS_DIA")
    ' Index 0 means on the date itself, 1 to 16 are days before (1 to 10, then 15, 30, 60, 90,
    ' 180, 365), and 17 to 32 the same counts after. OK stores the index, not the day count, so
    ' this table is the only place that gives an index its meaning.
    Me.CMB_AlLlegar.Items(0) = _localization.GetString("IDS_ALLLEGAR")
    Me.CMB_AlLlegar.Items(1) = _localization.GetString("IDS_1DIAANTES")
    ' The second argument is formatted into the resource text, giving labels such as the one for 2
    ' days before.
    Me.CMB_AlLlegar.Items(2) = _localization.GetString("IDS_NDIASANTES", 2)
    Me.CMB_AlLlegar.Items(3) = _localization.GetString("IDS_NDIASANTES", 3)
    Me.CMB_AlLlegar.Items(4) = _localization.GetString("IDS_NDIASANTES", 4)
    Me.CMB_AlLlegar.Items(5) = _localization.GetString("IDS_NDIASANTES", 5)
    Me.CMB_AlLlegar.Items(6) = _localization.GetString("IDS_NDIASANTES", 6)
    Me.CMB_AlLlegar.Items(7) = _localization.GetString("IDS_NDIASANTES", 7)
    Me.CMB_AlLlegar.Items(8) = _localization.GetString("IDS_NDIASANTES", 8)
    Me.CMB_AlLlegar.Items(9) = _localization.GetString("IDS_NDIASANTES", 9)
    Me.CMB_AlLlegar.Items(10) = _localization.GetString("IDS_NDIASANTES", 10)
    Me.CMB_AlLlegar.Items(11) = _localization.GetString("IDS_NDIASANTES", 15)
    Me.CMB_AlLlegar.Items(12) = _localization.GetString("IDS_NDIASANTES", 30)
    Me.CMB_AlLlegar.Items(13) = _localization.GetString("IDS_NDIASANTES", 60)
    Me.CMB_AlLlegar.Items(14) = _localization.GetString("IDS_NDIASANTES", 90)
    Me.CMB_AlLlegar.Items(15) = _localization.GetString("IDS_NDIASANTES", 180)
    Me.CMB_AlLlegar.Items(16) = _localization.GetString("IDS_NDIASANTES", 365)
    Me.CMB_AlLlegar.Items(17) = _localization.GetString("IDS_1DIADESPUES")
    Me.CMB_AlLlegar.Items(18) = _localization.GetString("IDS_NDIASDESPUES", 2)
    Me.CMB_AlLlegar.Items(19) = _localization.GetString("IDS_NDIASDESPUES", 3)
    Me.CMB_AlLlegar.Items(20) = _localization.GetString("IDS_NDIASDESPUES", 4)
    Me.CMB_AlLlegar.Items(21) = _localization.GetString("IDS_NDIASDESPUES", 5)
    Me.CMB_AlLlegar.Items(22) = _localization.GetString("IDS_NDIASDESPUES", 6)
    Me.CMB_AlLlegar.Items(23) = _localization.GetString("IDS_NDIASDESPUES", 7)
    Me.CMB_AlLlegar.Items(24) = _localization.GetString("IDS_NDIASDESPUES", 8)
    Me.CMB_AlLlegar.Items(25) = _localization.GetString("IDS_NDIASDESPUES", 9)
    Me.CMB_AlLlegar.Items(26) = _localization.GetString("IDS_NDIASDESPUES", 10)
    Me.CMB_AlLlegar.Items(27) = _localization.GetString("IDS_NDIASDESPUES", 15)
    Me.CMB_AlLlegar.Items(28) = _localization.GetString("IDS_NDIASDESPUES", 30)
    Me.CMB_AlLlegar.Items(29) = _localization.GetString("IDS_NDIASDESPUES", 60)
    Me.CMB_AlLlegar.Items(30) = _localization.GetString("IDS_NDIASDESPUES", 90)
    Me.CMB_AlLlegar.Items(31) = _localization.GetString("IDS_NDIASDESPUES", 180)
    Me.CMB_AlLlegar.Items(32) = _localization.GetString("IDS_NDIASDESPUES", 365)
    Me.GroupBox2.Text = _localization.GetString("IDS_AUTOPUBLISH")
    Me.RAD_NoPublicar.Text = _localization.GetString("IDS_AUTOPUBLISH_NO")
    Me.RAD_Publicar.Text = _localization.GetString("IDS_AUTOPUBLISH_PUBLISH")
    Me.RAD_Obsoleto.Text = _localization.GetString("IDS_AUTOPUBLISH_OBSOLETE")
    Me.RAD_Versionar.Text = _localization.GetString("IDS_AUTOPUBLISH_VERSION")
    Me.OK_Button.Text = _localization.GetString("IDS_OK")
    Me.Cancel_Button.Text = _localization.GetString("IDS_CANCEL")

    End Sub

  Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
    ' DialogResult is set first so the caller sees OK; the transition fields below are then
    ' overwritten from the current controls.
    Me.DialogResult = Windows.Forms.DialogResult.OK

    ' PREGUNTAR FECHA 
    If Me.RAD_UsarFechaActual.Checked Then
      ' Both this branch and the final Else store "none", so a form where neither date radio is
      ' checked reads back as using the current date.
      transition.PreguntarFecha = "none"
    ElseIf Me.RAD_PreguntarFecha.Checked And Me.CHK_Proponer.Checked = False Then
      transition.PreguntarFecha = "preguntar"
    ElseIf Me.RAD_PreguntarFecha.Checked And Me.CHK_Proponer.Checked Then
      transition.PreguntarFecha = "proponer"
    Else
      transition.PreguntarFecha = "none"
    End If

    ' AVANCE AUTOMATICO
    If RAD_CuandoLleve.Checked = True Then
      transition.AutoExecType = "cuandolleve"
      ' The period count is stored exactly as typed, and Load writes it back unchanged into the
      ' text box.
      transition.AutoExecParam1 = TXT_NumPeriodos.Text
      ' y el tipo de periodo
      Select Case CMB_TipoPeriodo.SelectedIndex
        Case 0
          transition.AutoExecParam2 = "h"
        Case 1
          transition.AutoExecParam2 = "d"
        Case 2
          transition.AutoExecParam2 = "s"
        Case 3
          transition.AutoExecParam2 = "m"
        ' No selected period type gives an empty code, which Load turns back into no selection.
        Case Else
          transition.AutoExecParam2 = ""
      End Select
    ElseIf RAD_ElSiguiente.Checked = True Then
      transition.AutoExecType = "elsiguiente"
      ' El día de la semana
      Select Case CMB_DiaSemana.SelectedIndex
        Case 0
          transition.AutoExecParam1 = "l"
          transition.AutoExecParam2 = ""
        Case 1
          transition.AutoExecParam1 = "m"
          transition.AutoExecParam2 = ""
        Case 2
          transition.AutoExecParam1 = "x"
          transition.AutoExecParam2 = ""
        Case 3
          transition.AutoExecParam1 = "j"
          transition.AutoExecParam2 = ""
        Case 4
          transition.AutoExecParam1 = "v"
          transition.AutoExecParam2 = ""
        Case 5
          transition.AutoExecParam1 = "s"
          transition.AutoExecParam2 = ""
        Case 6
          transition.AutoExecParam1 = "d"
          transition.AutoExecParam2 = ""
        Case 7
          transition.AutoExecParam1 = "n"
          ' The day-of-month combo is zero-based, so adding 1 gives the day number: index 14 is
          ' stored as 15, and Load subtracts 1 to reselect index 14.
          transition.AutoExecParam2 = CMB_DiaDelMes.SelectedIndex + 1
        Case Else
          transition.AutoExecParam1 = ""
          transition.AutoExecParam2 = ""
      End Select
    ElseIf RAD_AlLlegar.Checked = True Then
      transition.AutoExecType = "alllegar"
      ' y el t'ermino vinculante
      transition.AutoExecParam1 = CMB_AlLlegar.SelectedIndex.ToString
      ' Because ValueMember is "Key", SelectedValue is the datefields key of the chosen field, not
      ' its display text.
      transition.AutoExecParam2 = CMB_FieldName.SelectedValue
    Else
      ' Turning off automatic advance also blanks both parameters so no stale values remain.
      transition.AutoExecType = "none"
      transition.AutoExecParam1 = ""
      transition.AutoExecParam2 = ""
    End If

    ' AUTOPUBLICACION
    If RAD_Publicar.Checked = True Then
      transition.AutoPublicar = "publicar"
    ElseIf RAD_Obsoleto.Checked = True Then
      transition.AutoPublicar = "obsoleto"
    ElseIf RAD_Versionar.Checked = True Then
      transition.AutoPublicar = "versionar"
    Else
      transition.AutoPublicar = "none"
    End If

    ' Close ends the modal dialog; the caller then reads the updated transition.
    Me.Close()

  End Sub

  Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
    ' The transition is only written in the OK handler, so cancelling leaves all its settings as
    ' they were.
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

  Private Sub TransitionAutoexec_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    If transition Is Nothing Then MsgBox(_localization.GetString("IDS_ERR_NO_TRANSITION"))
    ' The caption is built from the transition's base text and the texts of its origin and
    ' destination, which must both be set.
    Me.Text = _localization.GetString("IDS_CONFIGURE", transition.TextoBase, transition.Origen.Text, transition.Destino.Text)
    ' Items are cleared before binding; with no date fields the combo stays empty, which ClearAll
    ' checks for.
    Me.CMB_FieldName.Items.Clear()
    If datefields.Count > 0 Then
      Me.CMB_FieldName.DisplayMember = "Value"
      Me.CMB_FieldName.ValueMember = "Key"
      ' A BindingSource over the dictionary lists its KeyValuePair entries, and
      ' DisplayMember/ValueMember pick the Value to show and the Key to return.
      Me.CMB_FieldName.DataSource = New BindingSource(datefields, Nothing)
    Else
      ' Without date fields the "when the date arrives" mode cannot be chosen, so OK can never
      ' store "alllegar" with an empty field list.
      Me.RAD_AlLlegar.Enabled = False 'si no hay campos de fecha dispoibles, ni me molesto ;expondo la opción
    End If

    ' FECHA PREGUNTAR
    Select Case transition.PreguntarFecha
      Case "preguntar"
        RAD_PreguntarFecha.Checked = True
        CHK_Proponer.Checked = False
      Case "proponer"
        RAD_PreguntarFecha.Checked = True
        CHK_Proponer.Checked = True
      Case Else
        RAD_UsarFechaActual.Checked = True
        CHK_Proponer.Checked = False
    End Select

    ' AVANCE
    ClearAll()
    Select Case transition.AutoExecType
      Case "cuandolleve"
        RAD_CuandoLleve.Checked = True
        TXT_NumPeriodos.Text = transition.AutoExecParam1
        Select Case transition.AutoExecParam2
          Case "h"
            Me.CMB_TipoPeriodo.SelectedItem = CMB_TipoPeriodo.Items(0)
          Case "d"
            Me.CMB_TipoPeriodo.SelectedItem = CMB_TipoPeriodo.Items(1)
          Case "s"
            Me.CMB_TipoPeriodo.SelectedItem = CMB_TipoPeriodo.Items(2)
          Case "m"
            Me.CMB_TipoPeriodo.SelectedItem = CMB_TipoPeriodo.Items(3)
          Case Else
            ' An unknown period code leaves no type selected, which OK saves back as an empty
            ' code.
            CMB_TipoPeriodo.SelectedItem = Nothing
        End Select
      Case "elsiguiente"
        RAD_ElSiguiente.Checked = True
        Select Case transition.AutoExecParam1
          Case "l"
            CMB_DiaSemana.SelectedItem = CMB_DiaSemana.Items(0)
          Case "m"
            CMB_DiaSemana.SelectedItem = CMB_DiaSemana.Items(1)
          Case "x"
            CMB_DiaSemana.SelectedItem = CMB_DiaSemana.Items(2)
          Case "j"
            CMB_DiaSemana.SelectedItem = CMB_DiaSemana.Items(3)
          Case "v"
            CMB_DiaSemana.SelectedItem = CMB_DiaSemana.Items(4)
          Case "s"
            CMB_DiaSemana.SelectedItem = CMB_DiaSemana.Items(5)
          Case "d"
            CMB_DiaSemana.SelectedItem = CMB_DiaSemana.Items(6)
          Case "n"
            CMB_DiaSemana.SelectedItem = CMB_DiaSemana.Items(7)
            ' The day combo and its label are shown here as well, matching what
            ' CMB_DiaSemana_SelectedIndexChanged does for index 7.
            CMB_DiaDelMes.Visible = True
            ' Val reads the stored day number, so "15" selects index 14; the value must lie
            ' between 1 and the number of days in the combo.
            CMB_DiaDelMes.SelectedItem = CMB_DiaDelMes.Items(CInt(Val(transition.AutoExecParam2) - 1))
            LBL_delmes.Visible = True
          Case Else
            CMB_DiaSemana.SelectedItem = Nothing
        End Select
      Case "alllegar"
        ' The days-offset combo and the field are selected before the radio is checked, and the
        ' radio's handler then only enables them.
        Me.CMB_AlLlegar.SelectedItem = Me.CMB_AlLlegar.Items(CInt(transition.AutoExecParam1))
        ' A field is reselected only when its key still exists in datefields; otherwise the first
        ' field chosen by ClearAll stays selected.
        If transition.AutoExecParam2 <> "" And datefields.ContainsKey(transition.AutoExecParam2) Then
          Me.CMB_FieldName.SelectedValue = transition.AutoExecParam2
        End If
        RAD_AlLlegar.Checked = True
      Case Else
        ' Any unknown or "none" advance type falls back to no automatic advance.
        RAD_NoAvanzar.Checked = True
    End Select

    ' PUBLICACION
    Select Case transition.AutoPublicar
      Case "publicar"
        RAD_Publicar.Checked = True
      Case "obsoleto"
        RAD_Obsoleto.Checked = True
      Case "versionar"
        RAD_Versionar.Checked = True
      Case Else
        ' Codes other than the three known ones are shown as no publishing, and OK then saves them
        ' as "none".
        RAD_NoPublicar.Checked = True
    End Select
  End Sub

  ''' <summary>
  ''' Puts every advance input on its first entry and disables it, so only the inputs of the mode
  ''' that gets checked afterwards are active.
  ''' </summary>
  Private Sub ClearAll()
    TXT_NumPeriodos.Text = "1"
    TXT_NumPeriodos.Enabled = False
    Me.CMB_TipoPeriodo.SelectedItem = CMB_TipoPeriodo.Items(0)
    CMB_TipoPeriodo.Enabled = False
    Me.CMB_DiaSemana.SelectedItem = CMB_DiaSemana.Items(0)
    CMB_DiaSemana.Enabled = False
    Me.CMB_DiaDelMes.SelectedItem = CMB_DiaDelMes.Items(0)
    CMB_DiaDelMes.Enabled = False
    LBL_delmes.Visible = False
    CMB_DiaDelMes.Visible = False
    Me.CMB_AlLlegar.SelectedItem = CMB_AlLlegar.Items(0)
    CMB_AlLlegar.Enabled = False
    ' CMB_FieldName has no items when datefields is empty, so selecting item 0 is skipped in that
    ' case.
    If CMB_FieldName.Items.Count > 0 Then Me.CMB_FieldName.SelectedItem = CMB_FieldName.Items(0)
    CMB_FieldName.Enabled = False
  End Sub

  Private Sub CMB_DiaSemana_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMB_DiaSemana.SelectedIndexChanged
    ' Index 7 is the day-of-month option, the only one that needs the extra day combo and its
    ' trailing label.
    If CMB_DiaSemana.SelectedIndex = 7 Then
      CMB_DiaDelMes.Visible = True
      LBL_delmes.Visible = True
    Else
      CMB_DiaDelMes.Visible = False
      LBL_delmes.Visible = False
    End If
  End Sub

  ''' <summary>
  ''' Checking one radio of a group unchecks the other, so both handlers run and exactly one option
  ''' in the group ends up bold.
  ''' </summary>
  Private Sub RAD_NoAvanzar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RAD_NoAvanzar.CheckedChanged
    If RAD_NoAvanzar.Checked Then
      RAD_NoAvanzar.Font = New System.Drawing.Font(RAD_NoAvanzar.Font, FontStyle.Bold)
    Else
      RAD_NoAvanzar.Font = New System.Drawing.Font(RAD_NoAvanzar.Font, FontStyle.Regular)
    End If
  End Sub

  Private Sub RAD_CuandoLleve_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RAD_CuandoLleve.CheckedChanged
    If RAD_CuandoLleve.Checked Then
      Me.RAD_CuandoLleve.Font = New System.Drawing.Font(RAD_CuandoLleve.Font, FontStyle.Bold)
      ' The trailing label is bolded with the radio because together they read as one option.
      Me.LBL_enelestadoorigen.Font = New System.Drawing.Font(LBL_enelestadoorigen.Font, FontStyle.Bold)
      TXT_NumPeriodos.Enabled = True
      CMB_TipoPeriodo.Enabled = True
    Else
      Me.RAD_CuandoLleve.Font = New System.Drawing.Font(RAD_CuandoLleve.Font, FontStyle.Regular)
      Me.LBL_enelestadoorigen.Font = New System.Drawing.Font(LBL_enelestadoorigen.Font, FontStyle.Regular)
      TXT_NumPeriodos.Enabled = False
      CMB_TipoPeriodo.Enabled = False
    End If
  End Sub

  Private Sub RAD_ElSiguiente_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RAD_ElSiguiente.CheckedChanged
    If RAD_ElSiguiente.Checked Then
      Me.RAD_ElSiguiente.Font = New System.Drawing.Font(RAD_ElSiguiente.Font, FontStyle.Bold)
      CMB_DiaSemana.Enabled = True
      ' The day-of-month combo is enabled with the weekday combo even while hidden, so it is ready
      ' when index 7 is picked.
      CMB_DiaDelMes.Enabled = True
    Else
      Me.RAD_ElSiguiente.Font = New System.Drawing.Font(RAD_ElSiguiente.Font, FontStyle.Regular)
      CMB_DiaSemana.Enabled = False
      CMB_DiaDelMes.Enabled = False
    End If
  End Sub

  Private Sub RAD_AlLlegar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RAD_AlLlegar.CheckedChanged
    If RAD_AlLlegar.Checked Then
      Me.RAD_AlLlegar.Font = New System.Drawing.Font(RAD_AlLlegar.Font, FontStyle.Bold)
      Me.LBL_lafechaindicada.Font = New System.Drawing.Font(LBL_lafechaindicada.Font, FontStyle.Bold)
      CMB_AlLlegar.Enabled = True
      ' The offset and the field are enabled together because OK reads both for this mode.
      CMB_FieldName.Enabled = True
    Else
      Me.RAD_AlLlegar.Font = New System.Drawing.Font(RAD_AlLlegar.Font, FontStyle.Regular)
      Me.LBL_lafechaindicada.Font = New System.Drawing.Font(LBL_lafechaindicada.Font, FontStyle.Regular)
      CMB_AlLlegar.Enabled = False
      CMB_FieldName.Enabled = False
    End If
  End Sub

  Private Sub RAD_UsarFechaActual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RAD_UsarFechaActual.CheckedChanged
      If RAD_UsarFechaActual.Checked Then
        Me.RAD_UsarFechaActual.Font = New System.Drawing.Font(RAD_UsarFechaActual.Font, FontStyle.Bold)
      Else
        Me.RAD_UsarFechaActual.Font = New System.Drawing.Font(RAD_UsarFechaActual.Font, FontStyle.Regular)
      End If
  End Sub

  Private Sub RAD_PreguntarFecha_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RAD_PreguntarFecha.CheckedChanged
      If RAD_PreguntarFecha.Checked Then
        Me.RAD_PreguntarFecha.Font = New System.Drawing.Font(RAD_PreguntarFecha.Font, FontStyle.Bold)
        CHK_Proponer.Enabled = True
      Else
        Me.RAD_PreguntarFecha.Font = New System.Drawing.Font(RAD_PreguntarFecha.Font, FontStyle.Regular)
        ' Unchecking the proposal box when asking is turned off keeps the two date controls
        ' consistent with what OK can store.
        CHK_Proponer.Checked = False
        CHK_Proponer.Enabled = False
      End If
  End Sub

  Private Sub RAD_NoPublicar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RAD_NoPublicar.CheckedChanged
      If RAD_NoPublicar.Checked Then
        Me.RAD_NoPublicar.Font = New System.Drawing.Font(RAD_NoPublicar.Font, FontStyle.Bold)
      Else
        Me.RAD_NoPublicar.Font = New System.Drawing.Font(RAD_NoPublicar.Font, FontStyle.Regular)
      End If
  End Sub

  Private Sub RAD_Publicar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RAD_Publicar.CheckedChanged
      If RAD_Publicar.Checked Then
        Me.RAD_Publicar.Font = New System.Drawing.Font(RAD_Publicar.Font, FontStyle.Bold)
      Else
        Me.RAD_Publicar.Font = New System.Drawing.Font(RAD_Publicar.Font, FontStyle.Regular)
      End If
  End Sub

  Private Sub RAD_Obsoleto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RAD_Obsoleto.CheckedChanged
      If RAD_Obsoleto.Checked Then
        Me.RAD_Obsoleto.Font = New System.Drawing.Font(RAD_Obsoleto.Font, FontStyle.Bold)
      Else
        Me.RAD_Obsoleto.Font = New System.Drawing.Font(RAD_Obsoleto.Font, FontStyle.Regular)
      End If
  End Sub

  Private Sub RAD_Versionar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RAD_Versionar.CheckedChanged
      If RAD_Versionar.Checked Then
        Me.RAD_Versionar.Font = New System.Drawing.Font(RAD_Versionar.Font, FontStyle.Bold)
      Else
        Me.RAD_Versionar.Font = New System.Drawing.Font(RAD_Versionar.Font, FontStyle.Regular)
      End If
  End Sub

End Class
