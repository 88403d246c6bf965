<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TransitionAutoexec
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TransitionAutoexec))
      Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
      Me.OK_Button = New System.Windows.Forms.Button()
      Me.Cancel_Button = New System.Windows.Forms.Button()
      Me.RAD_NoAvanzar = New System.Windows.Forms.RadioButton()
      Me.RAD_CuandoLleve = New System.Windows.Forms.RadioButton()
      Me.RAD_AlLlegar = New System.Windows.Forms.RadioButton()
      Me.RAD_ElSiguiente = New System.Windows.Forms.RadioButton()
      Me.TXT_NumPeriodos = New System.Windows.Forms.TextBox()
      Me.CMB_TipoPeriodo = New System.Windows.Forms.ComboBox()
      Me.LBL_enelestadoorigen = New System.Windows.Forms.Label()
      Me.CMB_DiaSemana = New System.Windows.Forms.ComboBox()
      Me.LBL_delmes = New System.Windows.Forms.Label()
      Me.CMB_FieldName = New System.Windows.Forms.ComboBox()
      Me.GroupBox1 = New System.Windows.Forms.GroupBox()
      Me.CMB_AlLlegar = New System.Windows.Forms.ComboBox()
      Me.LBL_lafechaindicada = New System.Windows.Forms.Label()
      Me.CMB_DiaDelMes = New System.Windows.Forms.ComboBox()
      Me.GroupBox2 = New System.Windows.Forms.GroupBox()
      Me.RAD_Versionar = New System.Windows.Forms.RadioButton()
      Me.RAD_Obsoleto = New System.Windows.Forms.RadioButton()
      Me.RAD_Publicar = New System.Windows.Forms.RadioButton()
      Me.RAD_NoPublicar = New System.Windows.Forms.RadioButton()
      Me.GroupBox3 = New System.Windows.Forms.GroupBox()
      Me.CHK_Proponer = New System.Windows.Forms.CheckBox()
      Me.RAD_PreguntarFecha = New System.Windows.Forms.RadioButton()
      Me.RAD_UsarFechaActual = New System.Windows.Forms.RadioButton()
      Me.TableLayoutPanel1.SuspendLayout()
      Me.GroupBox1.SuspendLayout()
      Me.GroupBox2.SuspendLayout()
      Me.GroupBox3.SuspendLayout()
      Me.SuspendLayout()
      '
      'TableLayoutPanel1
      '
      Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.TableLayoutPanel1.ColumnCount = 2
      Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
      Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
      Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
      Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
      Me.TableLayoutPanel1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.TableLayoutPanel1.Location = New System.Drawing.Point(498, 375)
      Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
      Me.TableLayoutPanel1.RowCount = 1
      Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
      Me.TableLayoutPanel1.Size = New System.Drawing.Size(200, 35)
      Me.TableLayoutPanel1.TabIndex = 0
      '
      'OK_Button
      '
      Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
      Me.OK_Button.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.OK_Button.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.OK_Button.Location = New System.Drawing.Point(7, 3)
      Me.OK_Button.Name = "OK_Button"
      Me.OK_Button.Size = New System.Drawing.Size(86, 29)
      Me.OK_Button.TabIndex = 0
      Me.OK_Button.Text = "Aceptar"
      Me.OK_Button.UseCompatibleTextRendering = True
      '
      'Cancel_Button
      '
      Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
      Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.Cancel_Button.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.Cancel_Button.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Cancel_Button.Location = New System.Drawing.Point(107, 3)
      Me.Cancel_Button.Name = "Cancel_Button"
      Me.Cancel_Button.Size = New System.Drawing.Size(86, 29)
      Me.Cancel_Button.TabIndex = 1
      Me.Cancel_Button.Text = "Cancelar"
      Me.Cancel_Button.UseCompatibleTextRendering = True
      '
      'RAD_NoAvanzar
      '
      Me.RAD_NoAvanzar.AutoSize = True
      Me.RAD_NoAvanzar.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.RAD_NoAvanzar.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.RAD_NoAvanzar.Location = New System.Drawing.Point(13, 23)
      Me.RAD_NoAvanzar.Name = "RAD_NoAvanzar"
      Me.RAD_NoAvanzar.Size = New System.Drawing.Size(180, 18)
      Me.RAD_NoAvanzar.TabIndex = 1
      Me.RAD_NoAvanzar.TabStop = True
      Me.RAD_NoAvanzar.Text = "No avanzar automáticamente"
      Me.RAD_NoAvanzar.UseCompatibleTextRendering = True
      Me.RAD_NoAvanzar.UseVisualStyleBackColor = True
      '
      'RAD_CuandoLleve
      '
      Me.RAD_CuandoLleve.AutoSize = True
      Me.RAD_CuandoLleve.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.RAD_CuandoLleve.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.RAD_CuandoLleve.Location = New System.Drawing.Point(13, 48)
      Me.RAD_CuandoLleve.Name = "RAD_CuandoLleve"
      Me.RAD_CuandoLleve.Size = New System.Drawing.Size(234, 18)
      Me.RAD_CuandoLleve.TabIndex = 2
      Me.RAD_CuandoLleve.TabStop = True
      Me.RAD_CuandoLleve.Text = "Avanzar automáticamente cuando lleve "
      Me.RAD_CuandoLleve.UseCompatibleTextRendering = True
      Me.RAD_CuandoLleve.UseVisualStyleBackColor = True
      '
      'RAD_AlLlegar
      '
      Me.RAD_AlLlegar.AutoSize = True
      Me.RAD_AlLlegar.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.RAD_AlLlegar.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.RAD_AlLlegar.Location = New System.Drawing.Point(13, 100)
      Me.RAD_AlLlegar.Name = "RAD_AlLlegar"
      Me.RAD_AlLlegar.Size = New System.Drawing.Size(163, 18)
      Me.RAD_AlLlegar.TabIndex = 3
      Me.RAD_AlLlegar.TabStop = True
      Me.RAD_AlLlegar.Text = "Avanzar automáticamente"
      Me.RAD_AlLlegar.UseCompatibleTextRendering = True
      Me.RAD_AlLlegar.UseVisualStyleBackColor = True
      '
      'RAD_ElSiguiente
      '
      Me.RAD_ElSiguiente.AutoSize = True
      Me.RAD_ElSiguiente.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.RAD_ElSiguiente.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.RAD_ElSiguiente.Location = New System.Drawing.Point(13, 74)
      Me.RAD_ElSiguiente.Name = "RAD_ElSiguiente"
      Me.RAD_ElSiguiente.Size = New System.Drawing.Size(226, 18)
      Me.RAD_ElSiguiente.TabIndex = 4
      Me.RAD_ElSiguiente.TabStop = True
      Me.RAD_ElSiguiente.Text = "Avanzar automáticamente el siguiente"
      Me.RAD_ElSiguiente.UseCompatibleTextRendering = True
      Me.RAD_ElSiguiente.UseVisualStyleBackColor = True
      '
      'TXT_NumPeriodos
      '
      Me.TXT_NumPeriodos.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.TXT_NumPeriodos.Location = New System.Drawing.Point(240, 47)
      Me.TXT_NumPeriodos.Name = "TXT_NumPeriodos"
      Me.TXT_NumPeriodos.Size = New System.Drawing.Size(45, 22)
      Me.TXT_NumPeriodos.TabIndex = 5
      Me.TXT_NumPeriodos.Text = "1"
      Me.TXT_NumPeriodos.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'CMB_TipoPeriodo
      '
      Me.CMB_TipoPeriodo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.CMB_TipoPeriodo.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.CMB_TipoPeriodo.FormattingEnabled = True
      Me.CMB_TipoPeriodo.Items.AddRange(New Object() {"Horas", "Días", "Semanas", "Meses"})
      Me.CMB_TipoPeriodo.Location = New System.Drawing.Point(292, 47)
      Me.CMB_TipoPeriodo.Name = "CMB_TipoPeriodo"
      Me.CMB_TipoPeriodo.Size = New System.Drawing.Size(121, 21)
      Me.CMB_TipoPeriodo.TabIndex = 6
      '
      'LBL_enelestadoorigen
      '
      Me.LBL_enelestadoorigen.AutoSize = True
      Me.LBL_enelestadoorigen.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.LBL_enelestadoorigen.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.LBL_enelestadoorigen.Location = New System.Drawing.Point(419, 50)
      Me.LBL_enelestadoorigen.Name = "LBL_enelestadoorigen"
      Me.LBL_enelestadoorigen.Size = New System.Drawing.Size(110, 16)
      Me.LBL_enelestadoorigen.TabIndex = 7
      Me.LBL_enelestadoorigen.Text = "en el estado origen."
      Me.LBL_enelestadoorigen.UseCompatibleTextRendering = True
      '
      'CMB_DiaSemana
      '
      Me.CMB_DiaSemana.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.CMB_DiaSemana.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.CMB_DiaSemana.FormattingEnabled = True
      Me.CMB_DiaSemana.Items.AddRange(New Object() {"Lunes", "Martes", "Miércoles", "Jueves", "Viernes", "Sábado", "Domingo", "día..."})
      Me.CMB_DiaSemana.Location = New System.Drawing.Point(240, 73)
      Me.CMB_DiaSemana.Name = "CMB_DiaSemana"
      Me.CMB_DiaSemana.Size = New System.Drawing.Size(121, 21)
      Me.CMB_DiaSemana.TabIndex = 8
      '
      'LBL_delmes
      '
      Me.LBL_delmes.AutoSize = True
      Me.LBL_delmes.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.LBL_delmes.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.LBL_delmes.Location = New System.Drawing.Point(419, 76)
      Me.LBL_delmes.Name = "LBL_delmes"
      Me.LBL_delmes.Size = New System.Drawing.Size(49, 16)
      Me.LBL_delmes.TabIndex = 10
      Me.LBL_delmes.Text = "del mes."
      Me.LBL_delmes.UseCompatibleTextRendering = True
      '
      'CMB_FieldName
      '
      Me.CMB_FieldName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.CMB_FieldName.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.CMB_FieldName.FormattingEnabled = True
      Me.CMB_FieldName.Items.AddRange(New Object() {"Valido hasta (datos documento)", "Enviar el (datos documento)", "Fecha (Propiedades)"})
      Me.CMB_FieldName.Location = New System.Drawing.Point(470, 99)
      Me.CMB_FieldName.Name = "CMB_FieldName"
      Me.CMB_FieldName.Size = New System.Drawing.Size(193, 21)
      Me.CMB_FieldName.TabIndex = 11
      '
      'GroupBox1
      '
      Me.GroupBox1.Controls.Add(Me.CMB_AlLlegar)
      Me.GroupBox1.Controls.Add(Me.LBL_lafechaindicada)
      Me.GroupBox1.Controls.Add(Me.CMB_DiaDelMes)
      Me.GroupBox1.Controls.Add(Me.CMB_FieldName)
      Me.GroupBox1.Controls.Add(Me.LBL_delmes)
      Me.GroupBox1.Controls.Add(Me.CMB_DiaSemana)
      Me.GroupBox1.Controls.Add(Me.LBL_enelestadoorigen)
      Me.GroupBox1.Controls.Add(Me.CMB_TipoPeriodo)
      Me.GroupBox1.Controls.Add(Me.TXT_NumPeriodos)
      Me.GroupBox1.Controls.Add(Me.RAD_ElSiguiente)
      Me.GroupBox1.Controls.Add(Me.RAD_AlLlegar)
      Me.GroupBox1.Controls.Add(Me.RAD_CuandoLleve)
      Me.GroupBox1.Controls.Add(Me.RAD_NoAvanzar)
      Me.GroupBox1.Font = New System.Drawing.Font("Segoe UI", 8.0!)
      Me.GroupBox1.Location = New System.Drawing.Point(11, 112)
      Me.GroupBox1.Name = "GroupBox1"
      Me.GroupBox1.Size = New System.Drawing.Size(679, 129)
      Me.GroupBox1.TabIndex = 12
      Me.GroupBox1.TabStop = False
      Me.GroupBox1.Text = "Avance automático"
      Me.GroupBox1.UseCompatibleTextRendering = True
      '
      'CMB_AlLlegar
      '
      Me.CMB_AlLlegar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.CMB_AlLlegar.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.CMB_AlLlegar.FormattingEnabled = True
      Me.CMB_AlLlegar.Items.AddRange(New Object() {"al llegar", "1 día antes de", "2 días antes de", "3 días antes de", "4 días antes de", "5 días antes de", "6 días antes de", "7 días antes de", "8 días antes de", "9 días antes de", "10 días antes de", "15 días antes de", "30 días antes de", "60 días antes de", "90 días antes de", "180 días antes de", "365 días antes de", "1 día después de", "2 días después de", "3 días después de", "4 días después de", "5 días después de", "6 días después de", "7 días después de", "8 días después de", "9 días después de", "10 días después de", "15 días después de", "30 días después de", "60 días después de", "90 días después de", "180 días después de", "365 días después de"})
      Me.CMB_AlLlegar.Location = New System.Drawing.Point(173, 99)
      Me.CMB_AlLlegar.Name = "CMB_AlLlegar"
      Me.CMB_AlLlegar.Size = New System.Drawing.Size(128, 21)
      Me.CMB_AlLlegar.TabIndex = 14
      '
      'LBL_lafechaindicada
      '
      Me.LBL_lafechaindicada.AutoSize = True
      Me.LBL_lafechaindicada.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.LBL_lafechaindicada.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.LBL_lafechaindicada.Location = New System.Drawing.Point(308, 102)
      Me.LBL_lafechaindicada.Name = "LBL_lafechaindicada"
      Me.LBL_lafechaindicada.Size = New System.Drawing.Size(159, 16)
      Me.LBL_lafechaindicada.TabIndex = 13
      Me.LBL_lafechaindicada.Text = "la fecha indicada en el campo"
      Me.LBL_lafechaindicada.UseCompatibleTextRendering = True
      '
      'CMB_DiaDelMes
      '
      Me.CMB_DiaDelMes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.CMB_DiaDelMes.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.CMB_DiaDelMes.FormattingEnabled = True
      Me.CMB_DiaDelMes.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31"})
      Me.CMB_DiaDelMes.Location = New System.Drawing.Point(367, 73)
      Me.CMB_DiaDelMes.Name = "CMB_DiaDelMes"
      Me.CMB_DiaDelMes.Size = New System.Drawing.Size(45, 21)
      Me.CMB_DiaDelMes.TabIndex = 12
      '
      'GroupBox2
      '
      Me.GroupBox2.Controls.Add(Me.RAD_Versionar)
      Me.GroupBox2.Controls.Add(Me.RAD_Obsoleto)
      Me.GroupBox2.Controls.Add(Me.RAD_Publicar)
      Me.GroupBox2.Controls.Add(Me.RAD_NoPublicar)
      Me.GroupBox2.Font = New System.Drawing.Font("Segoe UI", 8.0!)
      Me.GroupBox2.Location = New System.Drawing.Point(11, 247)
      Me.GroupBox2.Name = "GroupBox2"
      Me.GroupBox2.Size = New System.Drawing.Size(679, 120)
      Me.GroupBox2.TabIndex = 19
      Me.GroupBox2.TabStop = False
      Me.GroupBox2.Text = "Publicación automática"
      Me.GroupBox2.UseCompatibleTextRendering = True
      '
      'RAD_Versionar
      '
      Me.RAD_Versionar.AutoSize = True
      Me.RAD_Versionar.Location = New System.Drawing.Point(13, 90)
      Me.RAD_Versionar.Name = "RAD_Versionar"
      Me.RAD_Versionar.Size = New System.Drawing.Size(471, 17)
      Me.RAD_Versionar.TabIndex = 3
      Me.RAD_Versionar.TabStop = True
      Me.RAD_Versionar.Text = "Crear una nueva versión del documento principal cuando se avance por esta transici" & _
    "ón"
      Me.RAD_Versionar.UseVisualStyleBackColor = True
      '
      'RAD_Obsoleto
      '
      Me.RAD_Obsoleto.AutoSize = True
      Me.RAD_Obsoleto.Location = New System.Drawing.Point(13, 67)
      Me.RAD_Obsoleto.Name = "RAD_Obsoleto"
      Me.RAD_Obsoleto.Size = New System.Drawing.Size(425, 17)
      Me.RAD_Obsoleto.TabIndex = 2
      Me.RAD_Obsoleto.TabStop = True
      Me.RAD_Obsoleto.Text = "Pasar a obsoleto el documento principal cuando se avance por esta transición"
      Me.RAD_Obsoleto.UseVisualStyleBackColor = True
      '
      'RAD_Publicar
      '
      Me.RAD_Publicar.AutoSize = True
      Me.RAD_Publicar.Location = New System.Drawing.Point(13, 44)
      Me.RAD_Publicar.Name = "RAD_Publicar"
      Me.RAD_Publicar.Size = New System.Drawing.Size(381, 17)
      Me.RAD_Publicar.TabIndex = 1
      Me.RAD_Publicar.TabStop = True
      Me.RAD_Publicar.Text = "Publicar el documento principal cuando se avance por esta transición"
      Me.RAD_Publicar.UseVisualStyleBackColor = True
      '
      'RAD_NoPublicar
      '
      Me.RAD_NoPublicar.AutoSize = True
      Me.RAD_NoPublicar.Location = New System.Drawing.Point(13, 21)
      Me.RAD_NoPublicar.Name = "RAD_NoPublicar"
      Me.RAD_NoPublicar.Size = New System.Drawing.Size(177, 17)
      Me.RAD_NoPublicar.TabIndex = 0
      Me.RAD_NoPublicar.TabStop = True
      Me.RAD_NoPublicar.Text = "No publicar automáticamente"
      Me.RAD_NoPublicar.UseVisualStyleBackColor = True
      '
      'GroupBox3
      '
      Me.GroupBox3.Controls.Add(Me.CHK_Proponer)
      Me.GroupBox3.Controls.Add(Me.RAD_PreguntarFecha)
      Me.GroupBox3.Controls.Add(Me.RAD_UsarFechaActual)
      Me.GroupBox3.Font = New System.Drawing.Font("Segoe UI", 8.0!)
      Me.GroupBox3.Location = New System.Drawing.Point(11, 12)
      Me.GroupBox3.Name = "GroupBox3"
      Me.GroupBox3.Size = New System.Drawing.Size(679, 94)
      Me.GroupBox3.TabIndex = 20
      Me.GroupBox3.TabStop = False
      Me.GroupBox3.Text = "Fecha y hora de la transición"
      Me.GroupBox3.UseCompatibleTextRendering = True
      '
      'CHK_Proponer
      '
      Me.CHK_Proponer.AutoSize = True
      Me.CHK_Proponer.Enabled = False
      Me.CHK_Proponer.Location = New System.Drawing.Point(45, 68)
      Me.CHK_Proponer.Name = "CHK_Proponer"
      Me.CHK_Proponer.Size = New System.Drawing.Size(240, 17)
      Me.CHK_Proponer.TabIndex = 4
      Me.CHK_Proponer.Text = "Proponer la fecha y hora de ese momento"
      Me.CHK_Proponer.UseVisualStyleBackColor = True
      '
      'RAD_PreguntarFecha
      '
      Me.RAD_PreguntarFecha.AutoSize = True
      Me.RAD_PreguntarFecha.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.RAD_PreguntarFecha.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.RAD_PreguntarFecha.Location = New System.Drawing.Point(13, 45)
      Me.RAD_PreguntarFecha.Name = "RAD_PreguntarFecha"
      Me.RAD_PreguntarFecha.Size = New System.Drawing.Size(227, 18)
      Me.RAD_PreguntarFecha.TabIndex = 3
      Me.RAD_PreguntarFecha.TabStop = True
      Me.RAD_PreguntarFecha.Text = "Preguntar al pulsar el botón ""Avanzar"""
      Me.RAD_PreguntarFecha.UseCompatibleTextRendering = True
      Me.RAD_PreguntarFecha.UseVisualStyleBackColor = True
      '
      'RAD_UsarFechaActual
      '
      Me.RAD_UsarFechaActual.AutoSize = True
      Me.RAD_UsarFechaActual.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.RAD_UsarFechaActual.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.RAD_UsarFechaActual.Location = New System.Drawing.Point(13, 21)
      Me.RAD_UsarFechaActual.Name = "RAD_UsarFechaActual"
      Me.RAD_UsarFechaActual.Size = New System.Drawing.Size(379, 18)
      Me.RAD_UsarFechaActual.TabIndex = 2
      Me.RAD_UsarFechaActual.TabStop = True
      Me.RAD_UsarFechaActual.Text = "Utilizar la fecha y hora en la que el usuario pulsa el botón ""Avanzar"""
      Me.RAD_UsarFechaActual.UseCompatibleTextRendering = True
      Me.RAD_UsarFechaActual.UseVisualStyleBackColor = True
      '
      'TransitionAutoexec
      '
      Me.AcceptButton = Me.OK_Button
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.CancelButton = Me.Cancel_Button
      Me.ClientSize = New System.Drawing.Size(702, 418)
      Me.Controls.Add(Me.GroupBox3)
      Me.Controls.Add(Me.GroupBox2)
      Me.Controls.Add(Me.GroupBox1)
      Me.Controls.Add(Me.TableLayoutPanel1)
      Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.MaximizeBox = False
      Me.MinimizeBox = False
      Me.Name = "TransitionAutoexec"
      Me.ShowInTaskbar = False
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
      Me.Text = "Configurar transición"
      Me.TableLayoutPanel1.ResumeLayout(False)
      Me.GroupBox1.ResumeLayout(False)
      Me.GroupBox1.PerformLayout()
      Me.GroupBox2.ResumeLayout(False)
      Me.GroupBox2.PerformLayout()
      Me.GroupBox3.ResumeLayout(False)
      Me.GroupBox3.PerformLayout()
      Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents RAD_NoAvanzar As System.Windows.Forms.RadioButton
    Friend WithEvents RAD_CuandoLleve As System.Windows.Forms.RadioButton
    Friend WithEvents RAD_AlLlegar As System.Windows.Forms.RadioButton
    Friend WithEvents RAD_ElSiguiente As System.Windows.Forms.RadioButton
    Friend WithEvents TXT_NumPeriodos As System.Windows.Forms.TextBox
    Friend WithEvents CMB_TipoPeriodo As System.Windows.Forms.ComboBox
    Friend WithEvents LBL_enelestadoorigen As System.Windows.Forms.Label
    Friend WithEvents CMB_DiaSemana As System.Windows.Forms.ComboBox
    Friend WithEvents LBL_delmes As System.Windows.Forms.Label
    Friend WithEvents CMB_FieldName As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CMB_DiaDelMes As System.Windows.Forms.ComboBox
    Friend WithEvents CMB_AlLlegar As System.Windows.Forms.ComboBox
    Friend WithEvents LBL_lafechaindicada As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents RAD_UsarFechaActual As System.Windows.Forms.RadioButton
    Friend WithEvents RAD_PreguntarFecha As System.Windows.Forms.RadioButton
    Friend WithEvents RAD_Versionar As System.Windows.Forms.RadioButton
    Friend WithEvents RAD_Obsoleto As System.Windows.Forms.RadioButton
    Friend WithEvents RAD_Publicar As System.Windows.Forms.RadioButton
    Friend WithEvents RAD_NoPublicar As System.Windows.Forms.RadioButton
    Friend WithEvents CHK_Proponer As System.Windows.Forms.CheckBox

End Class
