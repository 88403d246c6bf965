<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Estados
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Estados))
        Me.BOTONDERECHO = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MENU_NEWSTATE = New System.Windows.Forms.ToolStripMenuItem()
        Me.MENU_NEWTRANSITION = New System.Windows.Forms.ToolStripMenuItem()
        Me.MENU_DELETESTATE = New System.Windows.Forms.ToolStripMenuItem()
        Me.MENU_DELETETRANSITION = New System.Windows.Forms.ToolStripMenuItem()
        Me.MENU_REORDER = New System.Windows.Forms.ToolStripMenuItem()
        Me.MENU_STATECHANGENAME = New System.Windows.Forms.ToolStripMenuItem()
        Me.MENU_TRANSITIONCHANGENAME = New System.Windows.Forms.ToolStripMenuItem()
        Me.MENU_MARCARCOMOINICIAL = New System.Windows.Forms.ToolStripMenuItem()
        Me.MENU_EXPORTAR = New System.Windows.Forms.ToolStripMenuItem()
        Me.MENU_COLOR = New System.Windows.Forms.ToolStripMenuItem()
        Me.MENU_CONFIGURETRANS = New System.Windows.Forms.ToolStripMenuItem()
        Me.TXT = New System.Windows.Forms.TextBox()
        Me.BOTONDERECHO.SuspendLayout()
        Me.SuspendLayout()
        '
        'BOTONDERECHO
        '
        Me.BOTONDERECHO.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MENU_NEWSTATE, Me.MENU_NEWTRANSITION, Me.MENU_DELETESTATE, Me.MENU_DELETETRANSITION, Me.MENU_REORDER, Me.MENU_STATECHANGENAME, Me.MENU_TRANSITIONCHANGENAME, Me.MENU_MARCARCOMOINICIAL, Me.MENU_EXPORTAR, Me.MENU_COLOR, Me.MENU_CONFIGURETRANS})
        Me.BOTONDERECHO.Name = "BOTONDERECHO"
        Me.BOTONDERECHO.ShowCheckMargin = True
        Me.BOTONDERECHO.ShowImageMargin = False
        Me.BOTONDERECHO.Size = New System.Drawing.Size(260, 268)
        '
        'MENU_NEWSTATE
        '
        Me.MENU_NEWSTATE.Name = "MENU_NEWSTATE"
        Me.MENU_NEWSTATE.Size = New System.Drawing.Size(259, 22)
        Me.MENU_NEWSTATE.Text = "Nuevo estado"
        '
        'MENU_NEWTRANSITION
        '
        Me.MENU_NEWTRANSITION.Name = "MENU_NEWTRANSITION"
        Me.MENU_NEWTRANSITION.Size = New System.Drawing.Size(259, 22)
        Me.MENU_NEWTRANSITION.Text = "Nueva transición desde este estado"
        '
        'MENU_DELETESTATE
        '
        Me.MENU_DELETESTATE.Name = "MENU_DELETESTATE"
        Me.MENU_DELETESTATE.Size = New System.Drawing.Size(259, 22)
        Me.MENU_DELETESTATE.Text = "Eliminar estado"
        '
        'MENU_DELETETRANSITION
        '
        Me.MENU_DELETETRANSITION.Name = "MENU_DELETETRANSITION"
        Me.MENU_DELETETRANSITION.Size = New System.Drawing.Size(259, 22)
        Me.MENU_DELETETRANSITION.Text = "Eliminar transición"
        '
        'MENU_REORDER
        '
        Me.MENU_REORDER.Name = "MENU_REORDER"
        Me.MENU_REORDER.Size = New System.Drawing.Size(259, 22)
        Me.MENU_REORDER.Text = "Reordenar estados"
        '
        'MENU_STATECHANGENAME
        '
        Me.MENU_STATECHANGENAME.Name = "MENU_STATECHANGENAME"
        Me.MENU_STATECHANGENAME.Size = New System.Drawing.Size(259, 22)
        Me.MENU_STATECHANGENAME.Text = "Cambiar nombre del estado"
        '
        'MENU_TRANSITIONCHANGENAME
        '
        Me.MENU_TRANSITIONCHANGENAME.Name = "MENU_TRANSITIONCHANGENAME"
        Me.MENU_TRANSITIONCHANGENAME.Size = New System.Drawing.Size(259, 22)
        Me.MENU_TRANSITIONCHANGENAME.Text = "Cambiar nombre de la transición"
        '
        'MENU_MARCARCOMOINICIAL
        '
        Me.MENU_MARCARCOMOINICIAL.Checked = True
        Me.MENU_MARCARCOMOINICIAL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MENU_MARCARCOMOINICIAL.Name = "MENU_MARCARCOMOINICIAL"
        Me.MENU_MARCARCOMOINICIAL.Size = New System.Drawing.Size(259, 22)
        Me.MENU_MARCARCOMOINICIAL.Text = "Marcar como estado inicial"
        '
        'MENU_EXPORTAR
        '
        Me.MENU_EXPORTAR.Name = "MENU_EXPORTAR"
        Me.MENU_EXPORTAR.Size = New System.Drawing.Size(259, 22)
        Me.MENU_EXPORTAR.Text = "Guardar imagen del proceso..."
        '
        'MENU_COLOR
        '
        Me.MENU_COLOR.Name = "MENU_COLOR"
        Me.MENU_COLOR.Size = New System.Drawing.Size(259, 22)
        Me.MENU_COLOR.Text = "Color..."
        '
        'MENU_CONFIGURETRANS
        '
        Me.MENU_CONFIGURETRANS.Image = CType(resources.GetObject("MENU_CONFIGURETRANS.Image"), System.Drawing.Image)
        Me.MENU_CONFIGURETRANS.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.MENU_CONFIGURETRANS.Name = "MENU_CONFIGURETRANS"
        Me.MENU_CONFIGURETRANS.Size = New System.Drawing.Size(259, 22)
        Me.MENU_CONFIGURETRANS.Text = "Configurar..."
        '
        'TXT
        '
        Me.TXT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT.Location = New System.Drawing.Point(3, 3)
        Me.TXT.MaxLength = 128
        Me.TXT.Multiline = True
        Me.TXT.Name = "TXT"
        Me.TXT.Size = New System.Drawing.Size(90, 50)
        Me.TXT.TabIndex = 2
        Me.TXT.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TXT.Visible = False
        '
        'Estados
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ContextMenuStrip = Me.BOTONDERECHO
        Me.Controls.Add(Me.TXT)
        Me.DoubleBuffered = True
        Me.MinimumSize = New System.Drawing.Size(630, 310)
        Me.Name = "Estados"
        Me.Size = New System.Drawing.Size(626, 308)
        Me.BOTONDERECHO.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BOTONDERECHO As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MENU_NEWSTATE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MENU_NEWTRANSITION As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MENU_DELETESTATE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MENU_DELETETRANSITION As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MENU_REORDER As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MENU_STATECHANGENAME As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MENU_TRANSITIONCHANGENAME As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MENU_MARCARCOMOINICIAL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TXT As System.Windows.Forms.TextBox
    Friend WithEvents MENU_EXPORTAR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MENU_COLOR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MENU_CONFIGURETRANS As System.Windows.Forms.ToolStripMenuItem

End Class
