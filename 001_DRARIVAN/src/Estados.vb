' Hosts a diagram of states and transitions, held by a cCiclo, as a Windows Forms user control
' exposed to COM. It draws the diagram into an offscreen bitmap, and the Paint handler copies that
' bitmap onto the control. Initialize must run before anything else touches the diagram, because
' it creates the cycle, the bitmap, the pointer and the date field dictionary that every other
' member uses. Mouse handlers record the pointer in _puntero, select or drag elements, and build a
' new transition in three steps: a menu item stores the origin, mouse moves draw a preview arc,
' and the button release checks and creates the transition. The tracking fields on the cycle,
' together with _mantenerSeleccion, are the shared state that decides which context-menu items
' appear and whether the overlaid TXT box opens for renaming. Holding Ctrl enters an ordering mode
' in which clicks renumber states, and PersistToXML checks the diagram's rules before serializing
' it.
Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports DRARIVAN.PlaneAlgebra
Imports DRARIVAN.EstadosClases
Imports System.Xml

<ComClass(Estados.ClassId, Estados.InterfaceId, Estados.EventsId)> _
Partial Public Class Estados
    Inherits UserControl

#Region "Registro COM"
    ''' <summary>
    ''' ClassId, InterfaceId and EventsId feed the ComClass attribute, which gives the class, its
    ''' interface and its events interface their COM identity. Changing any of them makes clients
    ''' registered earlier look up an identity that no longer exists.
    ''' </summary>
    Public Const ClassId As String = "3a49ec57-658c-444c-8b2f-d4cb92f5d7ba"
    Public Const InterfaceId As String = "638339e5-1be7-4482-9663-8f128de669bd"
    Public Const EventsId As String = "6d4e3829-875f-4398-b748-2e024297e74a"

    ''' <summary>
    ''' Runs when the assembly is registered for COM, because it carries ComRegisterFunction. It
    ''' hands the control-specific registration work to ComRegistration. Unregister below is its
    ''' counterpart and runs when the assembly is unregistered.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <ComRegisterFunction()> _
    Private Shared Sub Register(ByVal t As Type)
        ComRegistration.RegisterControl(t)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    <ComUnregisterFunction()> _
    Private Shared Sub Unregister(ByVal t As Type)
        ComRegistration.UnregisterControl(t)
    End Sub
#End Region

    Public Shadows Event Click() ' Default Event
    Public Event DblClick() ' Default Event
    ''' <summary>
    ''' These notifications carry no arguments. Each is raised only after the change has been
    ''' applied to _miCiclo, so handlers read the new state back through the public members.
    ''' ReordenarEstados is also raised after a color change, an initial-state toggle and a
    ''' transition configuration, not only after reordering.
    ''' </summary>
    Public Event NuevoEstado()
    Public Event EliminaEstado()
    Public Event RenombraEstado()
    Public Event NuevaTransicion()
    Public Event EliminaTransicion()
    Public Event RenombraTransicion()
    Public Event Reposicionar()
    Public Event MoverPosicionEstado()
    Public Event ReordenarEstados()

#Region "Variables"
    ''' <summary>
    ''' Supplies the localized texts for menus and messages. The constructor creates it before
    ''' InitializeComponent, so that Initialize can later set its Culture and relabel the menu.
    ''' </summary>
    Private _localization As Localization
    'Genera el objeto cCiclo Global, Imagen otra
    Dim _miCiclo As cCiclo
    'Representa la imagen fija a pintar.. 
    Dim _miImagen As Bitmap
    ''' <summary>
    ''' Last pointer position recorded by MouseDown, and by MouseMove while a transition is being
    ''' drawn. The context-menu handlers run after the click has finished, so they select again at
    ''' this stored point instead of reading a live mouse position.
    ''' </summary>
    Dim _puntero As cPunto
    ''' <summary>
    ''' When True, the selection survives MouseUp, and the Paint handler lays TXT over the selected
    ''' transition or state so it can be renamed at once. ValidarTXT and AbandonarTXT reset it to
    ''' False.
    ''' </summary>
    Private _mantenerSeleccion As Boolean
    ''' <summary>
    ''' Maps date field ids to names. Initialize creates it, the transition configuration dialog
    ''' receives it, and PersistDateFieldsToXML and RestoreDateFieldsFromXML write and read it.
    ''' </summary>
    Private _datefields As Dictionary(Of String, String)
#End Region
#Region "Propiedades"

    ''' <summary>
    ''' Gates the context-menu editing items, double-click renaming and Ctrl ordering. Initialize
    ''' sets it to False, so a host that wants editing must set AllowEdit after calling Initialize.
    ''' </summary>
    Private m_AllowEdit As Boolean
    ''' <summary>
    ''' Switches ValidarTXT between writing the text as a name, when False, and as a tooltip, when
    ''' True.
    ''' </summary>
    Private m_EditingTooltip As Boolean
#End Region
#Region "Propiedades de la interface COM"
    ''' <summary>
    ''' Re-raises the base Click as the argument-less event declared above, so COM hosts receive it
    ''' through the events interface.
    ''' </summary>
    Private Sub InteropUserControl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub

    ''' <summary>
    ''' Does the same for double clicks, turning the base DoubleClick into DblClick.
    ''' </summary>
    Private Sub InteropUserControl_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub

    ''' <summary>
    ''' Visible and Enabled are redeclared only to appear on the COM interface. Both pass straight
    ''' through to the base control.
    ''' </summary>
    Public Shadows Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
        End Set
    End Property

    Public Shadows Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' COM hosts exchange colors as OLE color integers, so the getter and setter convert between
    ''' that form and ForeColor through ActiveXControlHelpers. BackgroundColor below does the same
    ''' for BackColor.
    ''' </summary>
    Public Property ForegroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        Set(ByVal Value As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(Value)
        End Set
    End Property

    Public Property BackgroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        Set(ByVal Value As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(Value)
        End Set
    End Property

    ''' <summary>
    ''' The getter always reports Nothing, and the setter always clears the base image. A non-null
    ''' value only adds an informational message box before the clearing.
    ''' </summary>
    Public Overrides Property BackgroundImage() As System.Drawing.Image
        Get
            'Background Image not supported in IUCs
            Return Nothing
        End Get
        Set(ByVal Value As System.Drawing.Image)
            'Background Image not supported in IUCs.
            If (Not (Value Is Nothing)) Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information)
            End If
            MyBase.BackgroundImage = Nothing
        End Set
    End Property
#Region "Edición"
    ''' <summary>
    ''' Permite indicar si se puede modificar el objeto cCiclo global
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AllowEdit() As Boolean
        Get
            Return m_AllowEdit
        End Get
        Set(ByVal Value As Boolean)
            m_AllowEdit = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Only forwards to the base Refresh. The diagram itself is redrawn into the bitmap by the
    ''' Paint handler, which Pinta triggers.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub

    ''' <summary>
    ''' Focus loss is passed to ActiveXControlHelpers.HandleFocus rather than handled here.
    ''' </summary>
    Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub
#End Region
#Region "Construcción"
    ''' <summary>
    ''' _localization is created first so the menu texts can later be localized. InitializeComponent
    ''' then builds the designer items, BOTONDERECHO and TXT. OnCreateControl is called explicitly
    ''' to raise Load. No drawing objects exist after construction; Initialize creates them.
    ''' </summary>
    Public Sub New()

        _localization = New Localization("Estados")
        ' La llamada a InitializeComponent() es necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        ' Provoca el evento Load
        Call OnCreateControl()
    End Sub
    ''' <summary>
    ''' Enter is raised when the control receives focus. It is also raised when a left or right
    ''' button press on a child such as TXT is reported while focus is still outside the control. On
    ''' WM_DESTROY the control disposes itself once, and in every case the base WndProc still
    ''' processes the message afterwards.
    ''' </summary>
    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        'WM_SETFOCUS: se genera el evento Enter
        If m.Msg = 7 Then
            OnEnter(New EventArgs())
        ElseIf m.Msg = &H210 Then
            'WM_PARENTNOTIFY por WM_LBUTTONDOWN o WM_RBUTTONDOWN sobre un control hijo
            If (m.WParam.ToInt32 = 513 OrElse m.WParam.ToInt32 = 516) Then
                If ContainsFocus Then
                    'El foco ya está en el control
                Else
                    OnEnter(New EventArgs())
                End If
            End If
        ElseIf m.Msg = &H2 Then
            'WM_DESTROY antes de llamar a Dispose: se libera el control
            If IsDisposed = False AndAlso Disposing = False Then
                ' The IsDisposed and Disposing checks keep a destroy message that arrives during
                ' or after disposal from starting a second Dispose.
                Dispose()
            End If
        End If

        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Each child added to the control is wired to ValidationHandler. Leaving through a child then
    ''' raises this control's own Leave, Validating and Validated sequence.
    ''' </summary>
    Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs) Handles Me.ControlAdded
        ' Desencadenar el evento Validating/Validated mediante la implementación del evento Leave
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub

    'Common validation code goes here
    Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Acts only when focus has left the whole control. A move between children of the control
        ' raises nothing here.
        If ContainsFocus Then
            ' Saldrá cuando otro control del IUC reciba el foco
        Else
            ' No se enfocará en otro control, en cambio, llama a Validating antes de Validated
            Call OnLeave(e)
            If (CausesValidation) Then
                Dim cancelEventArgs As New CancelEventArgs()
                Call OnValidating(cancelEventArgs)
                ' When a handler cancels validation, focus returns to the active child. When there
                ' is no active child, Validated still runs even though Validating was cancelled.
                If cancelEventArgs.Cancel AndAlso ActiveControl IsNot Nothing Then
                    ActiveControl.Focus()
                Else
                    Call OnValidated(e)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets the culture for the localization and for the current thread, so formatting and parsing
    ''' on this thread follow it. The bitmap takes the control's size at this moment; for example, a
    ''' 600 by 300 control gets a 600 by 300 bitmap, and later size changes are handled by the
    ''' Resize handler.
    ''' </summary>
    Public Sub Initialize(ByVal culture As String)
        _localization.Culture = culture
        System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(culture)

        _miImagen = New Bitmap(Width, Height)
        'Establece el objeto capaz de pintar
        _miCiclo = New cCiclo(Graphics.FromImage(_miImagen), _localization.Culture)
        'Establece el objeto punto para las cordenadas actuales*
        _puntero = New cPunto(_miCiclo.Plano, True, 100, 100)

        'Init Dictionaries
        _datefields = New Dictionary(Of String, String)
        ' With UserPaint and AllPaintingInWmPaint set, the background erase is skipped and the
        ' Paint handler's full-bitmap copy paints everything. Double buffering keeps dragging from
        ' flickering.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        'Propiedades para la edición de el texto de los estados-transiciones
        m_EditingTooltip = False
        _mantenerSeleccion = False
        ' Menu items are looked up by their designer names, so renaming an item in the designer
        ' requires the matching key here and in BOTONDERECHO_Opening.
        BOTONDERECHO.Items("MENU_NEWSTATE").Text = _localization.GetString("IDS_NUEVO_ESTADO")
        BOTONDERECHO.Items("MENU_NEWTRANSITION").Text = _localization.GetString("IDS_NUEVA_TRANSICION")
        BOTONDERECHO.Items("MENU_DELETESTATE").Text = _localization.GetString("IDS_ELIMINAR_ESTADO")
        BOTONDERECHO.Items("MENU_DELETETRANSITION").Text = _localization.GetString("IDS_ELIMINAR_TRANSICION")
        BOTONDERECHO.Items("MENU_REORDER").Text = _localization.GetString("IDS_REORDENAR")
        BOTONDERECHO.Items("MENU_STATECHANGENAME").Text = _localization.GetString("IDS_RENOMBRAR_ESTADO")
        BOTONDERECHO.Items("MENU_TRANSITIONCHANGENAME").Text = _localization.GetString("IDS_RENOMBRAR_TRANSICION")
        BOTONDERECHO.Items("MENU_MARCARCOMOINICIAL").Text = _localization.GetString("IDS_ESTADO_INICIAL")
        BOTONDERECHO.Items("MENU_EXPORTAR").Text = _localization.GetString("IDS_GUARDAR_IMAGEN")
        BOTONDERECHO.Items("MENU_COLOR").Text = _localization.GetString("IDS_COLOR")
        BOTONDERECHO.Items("MENU_CONFIGURETRANS").Text = _localization.GetString("IDS_CONFIGURAR")

        'Establecer propiedades de edicicón
        AllowEdit = False

        'Colocar el foco en el control, para que, si se ha asignado un acceso directo, sea posible trabajar directamente.
        Me.Focus()
    End Sub
    ''' <summary>
    ''' Only invalidates the control. The cycle is drawn into the bitmap in the Paint handler, so
    ''' several Pinta calls in one handler still cost a single repaint.
    ''' </summary>
    Private Sub Pinta()
        Invalidate()
    End Sub
#End Region
#Region "Pintar y redimensionar"
    ''' <summary>
    ''' The cycle is drawn into the bitmap first, and then the bitmap is copied at 0,0. When
    ''' _mantenerSeleccion is set, TXT is placed over the tracked transition if there is one;
    ''' otherwise it is placed over the tracked state, using the same geometry as the rename menu
    ''' handlers.
    ''' </summary>
    Private Sub Estados_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        If _miCiclo IsNot Nothing Then
            'Primero se Dibuja la imagen Nueva

            _miCiclo.Dibujar()
        End If
        If _miImagen IsNot Nothing Then
            e.Graphics.DrawImage(_miImagen, 0, 0)
        End If
        If _mantenerSeleccion Then
            If _miCiclo.TransicionEnTracking IsNot Nothing Then
                ' The transition's label rectangle is widened by 10 on each side and by 2 above
                ' and below. For example, Left 100, Width 50, Top 40 and Height 16 give a box with
                ' Left 90, Width 70, Top 38 and Height 20.
                TXT.Top = CType(_miCiclo.TransicionEnTracking.Arco.rectangulo.Top - 2, Integer)
                TXT.Height = CType(_miCiclo.TransicionEnTracking.Arco.rectangulo.Height + 4, Integer)
                TXT.Left = CType(_miCiclo.TransicionEnTracking.Arco.rectangulo.Left - 10, Integer)
                TXT.Width = CType(_miCiclo.TransicionEnTracking.Arco.rectangulo.Width + 20, Integer)
                TXT.TextAlign = HorizontalAlignment.Center
                TXT.Visible = True
                TXT.Text = _miCiclo.TransicionEnTracking.TextoBase
                TXT.SelectAll()
                TXT.Focus()
            Else
                If _miCiclo.EstadoEnTracking IsNot Nothing Then
                    TXT.Top = CType(_miCiclo.EstadoEnTracking.Rectangulo.Top - 2, Integer)
                    TXT.Height = CType(_miCiclo.EstadoEnTracking.Rectangulo.Height + 4, Integer)
                    ' A state's box spans the circle's diameter. For example, a center X of 200
                    ' and a radius of 30 give Left 170 and Width 60.
                    TXT.Left = CType(_miCiclo.EstadoEnTracking.Circulo.Centro.X - _miCiclo.EstadoEnTracking.Circulo.radio, Integer)
                    TXT.Width = CType(_miCiclo.EstadoEnTracking.Circulo.radio * 2, Integer)
                    TXT.TextAlign = HorizontalAlignment.Center
                    TXT.Visible = True
                    TXT.Text = _miCiclo.EstadoEnTracking.Text
                    TXT.SelectAll()
                    TXT.Focus()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Acts only once Initialize has created the cycle. The old bitmap is disposed, a bitmap
    ''' matching the new size replaces it, and the cycle receives a Graphics on the new bitmap
    ''' through SetTapiz so that later drawing lands on it.
    ''' </summary>
    Private Sub Estados_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        If _miCiclo IsNot Nothing Then
            _miImagen.Dispose() 'Libero el objeto Bitmap anterior
            _miImagen = New Bitmap(Width, Height)
            _miCiclo.SetTapiz(Graphics.FromImage(_miImagen))
            Pinta()
        End If
    End Sub
#End Region
#Region "mouse"
    ''' <summary>
    ''' Only in edit mode, and only when something lies at the double-click point.
    ''' _mantenerSeleccion is set so the box stays open, and then the rename handler for the
    ''' transition or state runs. Those handlers select again at _puntero, which was just set to the
    ''' click point.
    ''' </summary>
    Private Sub Estados_DobleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.DoubleClick
        _puntero.X = e.X
        _puntero.Y = e.Y
        If _miCiclo.TryToSelect(e.X, e.Y, True) Then
            If AllowEdit = True Then
                If _miCiclo.TransicionEnTracking IsNot Nothing Then
                    _mantenerSeleccion = True
                    MENU_TRANSITIONCHANGENAME_Click(sender, e)
                ElseIf _miCiclo.EstadoEnTracking IsNot Nothing Then
                    _mantenerSeleccion = True
                    MENU_STATECHANGENAME_Click(sender, e)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' With the left button held there are two modes. If a state is tracked, it is dragged with its
    ''' circle kept inside the control. If a new transition is pending and tracked, its preview arc
    ''' follows the pointer.
    ''' </summary>
    Private Sub Estados_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseMove
        Dim mX As Long = e.X
        Dim mY As Long = e.Y
        If _miCiclo IsNot Nothing Then
            If _miCiclo.EstadoEnTracking IsNot Nothing And e.Button = Windows.Forms.MouseButtons.Left Then

                'corrijo las coordenadas en el caso de que tenga valores inferiores al diametro del circulo
                If e.X > Width - _miCiclo.EstadoEnTracking.Circulo.radio Then mX = CType(Width - _miCiclo.EstadoEnTracking.Circulo.radio, Long)
                ' Keeps the whole circle visible. For example, with a radius of 25 and a Width of
                ' 400, a pointer X of 390 becomes 375 and an X of 10 becomes 25; the same applies
                ' to Y against Height.
                If e.X < _miCiclo.EstadoEnTracking.Circulo.radio Then mX = CType(_miCiclo.EstadoEnTracking.Circulo.radio, Long)
                If e.Y > Height - _miCiclo.EstadoEnTracking.Circulo.radio Then mY = CType(Height - _miCiclo.EstadoEnTracking.Circulo.radio, Long)
                If e.Y < _miCiclo.EstadoEnTracking.Circulo.radio Then mY = CType(_miCiclo.EstadoEnTracking.Circulo.radio, Long)

                ' Moves the tracked state to the clamped point. MoverPosicionEstado is raised on
                ' every such move, not only when the drag ends.
                _miCiclo.EstadoEnTracking.SetPos(mX, mY, False)

                Pinta()
                RaiseEvent MoverPosicionEstado()
            ElseIf _miCiclo.NuevaTransicion And _miCiclo.NuevaTransicionEnTracking And e.Button = Windows.Forms.MouseButtons.Left Then
                ' While the pointer is within 75 units of the origin state's center, the preview
                ' is left as it was. For example, with the center at 100,100 and the pointer at
                ' 150,140, the distance is about 64, so the handler returns.
                If _miCiclo.NuevaTransicionEstadoOrigen.Circulo.Centro.DistanciaA(e.X, e.Y) < 75 Then Exit Sub
                ' Keeps the preview's end point inside the 1 to Width and 1 to Height range.
                If e.X > Width Then mX = Width
                If e.X < 1 Then mX = 1
                If e.Y > Height Then mY = Height
                If e.Y < 1 Then mY = 1

                _puntero.X = mX
                _puntero.Y = mY
                ' ArcoA updates NuevaTransicionArco from the origin circle toward the pointer. The
                ' arc is drawn red with a thickness of 2 as a preview, and MouseUp sets the
                ' thickness back to 1.
                _miCiclo.NuevaTransicionEstadoOrigen.Circulo.ArcoA(_puntero, True, True, _miCiclo.NuevaTransicionArco)

                _miCiclo.NuevaTransicionArco.ColorContorno = Color.Red
                _miCiclo.NuevaTransicionArco.ColorRelleno = Color.Red
                _miCiclo.NuevaTransicionArco.ColorTexto = Color.Red
                _miCiclo.NuevaTransicionArco.GrosorContorno = 2
                Pinta()
            End If
        End If
    End Sub
    ''' <summary>
    ''' An open TXT is committed first, so clicking elsewhere saves the edit. The click point is
    ''' then stored for the menu handlers, and the click either renumbers a state in ordering mode
    ''' or updates the selection.
    ''' </summary>
    Private Sub Estados_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseDown
        'Se Valida el contenido del TXTboxSiEste está Visible
        If TXT.Visible Then
            ValidarTXT()
        End If
        _puntero.X = e.X
        _puntero.Y = e.Y
        If _miCiclo IsNot Nothing Then
            If _miCiclo.SetingOrder Then
                'En el caso de estar ajustando el orden de los estados intercambio el nuevo elemento 
                'con el elemnto de ese mismo orden.
                Dim miEstado As cEstado
                ' In ordering mode, states are numbered in click order. For example, with A=1, B=2
                ' and C=3, clicking C gives C=1 and moves A to 2 and B to 3. Clicking B next gives
                ' B=2 and moves A to 3, while C stays 1, so the order becomes C, B, A.
                miEstado = _miCiclo.StateAtPoint(e.X, e.Y)
                If miEstado IsNot Nothing Then
                    _miCiclo.SetingOrderNum += 1
                    miEstado.Order = _miCiclo.SetingOrderNum
                    'Reviso el resto de estados si tienen un valor superiororden mayor o igual pongo que sea superior
                    For Each item As cEstado In _miCiclo.Estados
                        If item IsNot miEstado And item.Order >= _miCiclo.SetingOrderNum Then
                            item.Order += CByte(1)
                        End If
                    Next
                    'Reordeno los estados
                    _miCiclo.ReordenarEstados()
                End If
            Else
                ' Outside ordering mode, the click selects whatever lies under it. The last
                ' argument is True only for the right button.
                _miCiclo.TryToSelect(e.X, e.Y, e.Button = Windows.Forms.MouseButtons.Right)
            End If
            Pinta()
        End If
    End Sub
    ''' <summary>
    ''' Only a left-button release finishes a pending transition or ends a drag. A right-button
    ''' release leaves the selection for the context menu.
    ''' </summary>
    Private Sub Estados_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseUp
        'Compruebo si el Siguiente Click CREO  LA CREACION de una nueva transicíon
        If _miCiclo IsNot Nothing Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                'Compruebo los estados de creacion de nuevas transiciones
                If _miCiclo.NuevaTransicionEnTracking = True Then
                    ' Primero compruebo cuál es el nuevo estado final de toda la transición
                    _miCiclo.TryToSelect(_puntero.X, _puntero.Y, e.Button = Windows.Forms.MouseButtons.Right)
                    ' Selection at the release point decides the target. If no state is there, the
                    ' pending transition stays pending, and it is abandoned only through Escape or
                    ' by completing it on a state.
                    If _miCiclo.EstadoEnTracking IsNot Nothing Then

                        'Compruebo si el final es el mismo que el inicial
                        If _miCiclo.EstadoEnTracking Is _miCiclo.NuevaTransicionEstadoOrigen Then
                            'Se cancela la transición y se quita el tracking
                            MsgBox(_localization.GetString("IDS_ERROR_MISMOESTADO"), MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_TRAN"))
                            ' These four resets return the cycle to its idle state. The same block
                            ' repeats in each outcome so that later mouse moves stop drawing the
                            ' preview.
                            _miCiclo.NuevaTransicionEnTracking = False
                            _miCiclo.NuevaTransicionEstadoOrigen = Nothing
                            _miCiclo.NuevaTransicion = False
                            _miCiclo.EstadoEnTracking = Nothing
                        Else
                            'Compruebo si ya hay TRANSICION igual
                            Dim TransicionExistente As Boolean = False
                            ' Checks the target's incoming transitions for one that already comes
                            ' from the same origin. A transition in the opposite direction, from
                            ' target to origin, is not counted, so the reverse transition is
                            ' allowed.
                            For Each trans As cTransicion In _miCiclo.EstadoEnTracking.TransIn
                                If trans.Origen Is _miCiclo.NuevaTransicionEstadoOrigen Then
                                    TransicionExistente = True
                                End If
                            Next
                            If TransicionExistente Then
                                MsgBox(_localization.GetString("IDS_ERROR_TRAN_YAEXISTE"), MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_TRAN"))
                                _miCiclo.NuevaTransicionEnTracking = False
                                _miCiclo.NuevaTransicionEstadoOrigen = Nothing
                                _miCiclo.NuevaTransicion = False
                                _miCiclo.EstadoEnTracking = Nothing
                            Else
                                'Creo la nueva transición entre el estado origen y el estado final
                                _miCiclo.TransicionEnTracking = _miCiclo.CrearNuevaTransicion(_miCiclo.NuevaTransicionEstadoOrigen, _miCiclo.EstadoEnTracking)
                                ' The new transition stays in TransicionEnTracking, and
                                ' _mantenerSeleccion is set, so the next Paint opens TXT over it
                                ' for naming.
                                _miCiclo.NuevaTransicionEnTracking = False
                                _miCiclo.NuevaTransicionEstadoOrigen = Nothing
                                _miCiclo.NuevaTransicion = False
                                _miCiclo.EstadoEnTracking = Nothing
                                _mantenerSeleccion = True
                                RaiseEvent NuevaTransicion()
                                ' DoEvents lets pending messages, including those caused by the
                                ' NuevaTransicion handlers, be processed before the handler
                                ' continues.
                                System.Windows.Forms.Application.DoEvents()
                            End If
                        End If
                    End If
                    ' Restores the normal arc thickness after the thickness of 2 set during the
                    ' preview.
                    _miCiclo.NuevaTransicionArco.GrosorContorno = 1
                End If
                'Limpio todos los estados entran en tracking
                If Not _mantenerSeleccion Then
                    ' Unless a rename box is pending, releasing the button clears every selection,
                    ' and this is where a state drag ends.
                    _miCiclo.TransicionEnTracking = Nothing
                    _miCiclo.EstadoEnTracking = Nothing
                    _miCiclo.NuevaTransicionEnTracking = False
                End If
                Pinta()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks run in this order. The menu is suppressed while a transition is pending or ordering
    ''' is active. In edit mode, the items shown follow the selection: a state, a transition, or
    ''' empty space. In read-only mode, only reorder and export appear, and only over empty space.
    ''' </summary>
    Private Sub BOTONDERECHO_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles BOTONDERECHO.Opening
        If _miCiclo.NuevaTransicion And _miCiclo.NuevaTransicionEnTracking Then
            e.Cancel = True

        ElseIf _miCiclo.NuevaTransicion Then
            e.Cancel = True
        ElseIf _miCiclo.SetingOrder Then
            e.Cancel = True
        ElseIf m_AllowEdit = True Then
            If _miCiclo.EstadoEnTracking IsNot Nothing Then
                BOTONDERECHO.Items("MENU_DELETESTATE").Visible = True
                BOTONDERECHO.Items("MENU_DELETETRANSITION").Visible = False
                BOTONDERECHO.Items("MENU_NEWSTATE").Visible = False
                BOTONDERECHO.Items("MENU_NEWTRANSITION").Visible = True
                BOTONDERECHO.Items("MENU_STATECHANGENAME").Visible = True
                BOTONDERECHO.Items("MENU_TRANSITIONCHANGENAME").Visible = False
                BOTONDERECHO.Items("MENU_REORDER").Visible = False
                'Válidamos si se permite marcar el estado como inicial.
                'Sólo puede haber uno y no puede tener ese check si es final o aislado
                'No puede tener el check si no tiene transiciones
                If Me.NumEstadosIniciales = 0 And _miCiclo.EstadoEnTracking.Aislado = False And _miCiclo.EstadoEnTracking.Final = False And _miCiclo.EstadoEnTracking.TransOut.Count > 0 Then
                    ' The initial-state item appears when no state is initial yet and the selected
                    ' state is neither isolated nor final and has at least one outgoing
                    ' transition. It also appears on the state that is already initial, so that
                    ' state can be unmarked.
                    BOTONDERECHO.Items("MENU_MARCARCOMOINICIAL").Visible = True
                    CType(BOTONDERECHO.Items("MENU_MARCARCOMOINICIAL"), ToolStripMenuItem).Checked = _miCiclo.EstadoEnTracking.Inicial
                ElseIf _miCiclo.EstadoEnTracking.Inicial Then
                    BOTONDERECHO.Items("MENU_MARCARCOMOINICIAL").Visible = True
                    CType(BOTONDERECHO.Items("MENU_MARCARCOMOINICIAL"), ToolStripMenuItem).Checked = _miCiclo.EstadoEnTracking.Inicial
                Else
                    BOTONDERECHO.Items("MENU_MARCARCOMOINICIAL").Visible = False
                End If
                BOTONDERECHO.Items("MENU_EXPORTAR").Visible = False
                BOTONDERECHO.Items("MENU_COLOR").Visible = True
                BOTONDERECHO.Items("MENU_CONFIGURETRANS").Visible = False

            ElseIf _miCiclo.TransicionEnTracking IsNot Nothing Then
                BOTONDERECHO.Items("MENU_DELETESTATE").Visible = False
                BOTONDERECHO.Items("MENU_DELETETRANSITION").Visible = True
                BOTONDERECHO.Items("MENU_NEWSTATE").Visible = False
                BOTONDERECHO.Items("MENU_NEWTRANSITION").Visible = False
                BOTONDERECHO.Items("MENU_STATECHANGENAME").Visible = False
                BOTONDERECHO.Items("MENU_TRANSITIONCHANGENAME").Visible = True
                BOTONDERECHO.Items("MENU_REORDER").Visible = False
                BOTONDERECHO.Items("MENU_MARCARCOMOINICIAL").Visible = False
                BOTONDERECHO.Items("MENU_EXPORTAR").Visible = False
                BOTONDERECHO.Items("MENU_COLOR").Visible = False
                BOTONDERECHO.Items("MENU_CONFIGURETRANS").Visible = True
            Else
                BOTONDERECHO.Items("MENU_DELETESTATE").Visible = False
                BOTONDERECHO.Items("MENU_DELETETRANSITION").Visible = False
                BOTONDERECHO.Items("MENU_NEWSTATE").Visible = True
                BOTONDERECHO.Items("MENU_NEWTRANSITION").Visible = False
                BOTONDERECHO.Items("MENU_STATECHANGENAME").Visible = False
                BOTONDERECHO.Items("MENU_TRANSITIONCHANGENAME").Visible = False
                BOTONDERECHO.Items("MENU_REORDER").Visible = False
                BOTONDERECHO.Items("MENU_MARCARCOMOINICIAL").Visible = False
                BOTONDERECHO.Items("MENU_EXPORTAR").Visible = True
                BOTONDERECHO.Items("MENU_COLOR").Visible = False
                BOTONDERECHO.Items("MENU_CONFIGURETRANS").Visible = False
            End If
        Else
            'Solo se permite recolocar los elementos
            If _miCiclo.TryToSelect(_puntero.X, _puntero.Y, True) And _miCiclo.EstadoEnTracking IsNot Nothing Then
                ' VB's And evaluates both operands, so TryToSelect always runs at _puntero here.
                ' The menu is then cancelled over any state or transition.
                e.Cancel = True
            ElseIf _miCiclo.TransicionEnTracking IsNot Nothing Then
                e.Cancel = True
            Else
                BOTONDERECHO.Items("MENU_DELETESTATE").Visible = False
                BOTONDERECHO.Items("MENU_DELETETRANSITION").Visible = False
                BOTONDERECHO.Items("MENU_NEWSTATE").Visible = False
                BOTONDERECHO.Items("MENU_NEWTRANSITION").Visible = False
                BOTONDERECHO.Items("MENU_STATECHANGENAME").Visible = False
                BOTONDERECHO.Items("MENU_TRANSITIONCHANGENAME").Visible = False
                BOTONDERECHO.Items("MENU_REORDER").Visible = True
                BOTONDERECHO.Items("MENU_MARCARCOMOINICIAL").Visible = False
                BOTONDERECHO.Items("MENU_EXPORTAR").Visible = True
                BOTONDERECHO.Items("MENU_COLOR").Visible = False
                BOTONDERECHO.Items("MENU_CONFIGURETRANS").Visible = False
            End If
        End If
        Pinta()
    End Sub
    ''' <summary>
    ''' Closing the menu clears all tracking. Each menu handler therefore selects again at _puntero
    ''' instead of relying on the selection present when the menu opened.
    ''' </summary>
    Private Sub BOTONDERECHO_Closed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles BOTONDERECHO.Closed
        _miCiclo.TransicionEnTracking = Nothing
        _miCiclo.EstadoEnTracking = Nothing
        _miCiclo.NuevaTransicionEnTracking = False
    End Sub
#End Region
#Region "Menu Principal"
    ''' <summary>
    ''' Only notifies the host through Reposicionar; this handler moves no state itself.
    ''' </summary>
    Private Sub MENU_REORDER_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MENU_REORDER.Click
        RaiseEvent Reposicionar()
        Pinta()
    End Sub
#End Region
#Region "Menu Estado"
    ''' <summary>
    ''' At most 15 states: with 15 present, the request is refused. The new state is created at the
    ''' right-click point, selected, and kept selected, so the next Paint opens TXT to name it.
    ''' </summary>
    Private Sub MENU_NEWSTATE_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MENU_NEWSTATE.Click
        If _miCiclo.Estados.Count >= 15 Then
            MsgBox(_localization.GetString("IDS_ERROR_MAX_ESTADOS"), MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_ESTADO"))
        Else
            _miCiclo.CrearNuevoEstado(CType(_puntero.X, Integer), CType(_puntero.Y, Integer))
            _miCiclo.TryToSelect(_puntero.X, _puntero.Y, True)
            _mantenerSeleccion = True

            RaiseEvent NuevoEstado()
            System.Windows.Forms.Application.DoEvents()
            Pinta()
        End If
    End Sub
    ''' <summary>
    ''' At least two states must remain. With three states a deletion goes ahead and leaves two;
    ''' with two it is refused.
    ''' </summary>
    Private Sub MENU_DELETESTATE_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MENU_DELETESTATE.Click
        _miCiclo.TryToSelect(_puntero.X, _puntero.Y, True)
        If _miCiclo.Estados.Count <= 2 Then
            MsgBox(_localization.GetString("IDS_ERROR_MIN_ESTADOS"), MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_ESTADO_DEL"))
        Else
            'Elimino el estado en tracking
            _miCiclo.EliminarEstado(_miCiclo.EstadoEnTracking)
            _miCiclo.EstadoEnTracking = Nothing
            RaiseEvent EliminaEstado()
            Pinta()
        End If
    End Sub
    ''' <summary>
    ''' Deletes the transition under the stored pointer. The repaint is requested before
    ''' EliminaTransicion is raised.
    ''' </summary>
    Private Sub MENU_DELETETRANSITION_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MENU_DELETETRANSITION.Click
        _miCiclo.TryToSelect(_puntero.X, _puntero.Y, True)
        _miCiclo.EliminarTransicion(_miCiclo.TransicionEnTracking)
        _miCiclo.TransicionEnTracking = Nothing
        Pinta()
        RaiseEvent EliminaTransicion()
    End Sub
    ''' <summary>
    ''' First step of creating a transition: the selected state becomes the origin, and the
    ''' selection is cleared. MouseMove then draws the preview, and MouseUp picks the target.
    ''' </summary>
    Private Sub MENU_NEWTRANSITION_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MENU_NEWTRANSITION.Click
        _miCiclo.TryToSelect(_puntero.X, _puntero.Y, True)
        If _miCiclo.EstadoEnTracking IsNot Nothing Then
            _miCiclo.NuevaTransicion = True
            _miCiclo.NuevaTransicionEstadoOrigen = _miCiclo.EstadoEnTracking
            _miCiclo.EstadoEnTracking = Nothing
            Pinta()
        End If
    End Sub
    '"MENU DEL ESTADO"
#End Region
#Region "Teclas"
    ''' <summary>
    ''' Escape cancels a pending transition. Ctrl starts ordering only in edit mode and only when
    ''' ordering is not already active, so key auto-repeat while Ctrl is held does not reset
    ''' SetingOrderNum to 0.
    ''' </summary>
    Private Sub Estados_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            'Elimino el dibujo de la nueva transicion si se llega a pulsar escape
            If _miCiclo.NuevaTransicion Then
                _miCiclo.NuevaTransicion = False
                _miCiclo.NuevaTransicionEstadoOrigen = Nothing
                _miCiclo.NuevaTransicionEnTracking = False
                Pinta()
                Exit Sub
            End If
        ElseIf e.KeyCode = Keys.ControlKey And Not _miCiclo.SetingOrder And AllowEdit Then
            _miCiclo.SetingOrder = True
            _miCiclo.SetingOrderNum = 0
            Pinta()
        End If
    End Sub
    Private Sub Estados_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyUp
        ' Releasing Ctrl ends ordering. The cycle then rebuilds its state list from the numbers
        ' assigned by the clicks, and ReordenarEstados is raised.
        If e.KeyCode = Keys.ControlKey And _miCiclo.SetingOrder Then
            _miCiclo.SetingOrder = False
            'reconstruyo el array de los estados
            _miCiclo.ReordenarEstados()
            Pinta()
            RaiseEvent ReordenarEstados()
        End If
    End Sub
#End Region
#Region "Para cambia nombre"
    ''' <summary>
    ''' Opens TXT over the state under the stored pointer with the state's current text selected.
    ''' ValidarTXT or AbandonarTXT closes it.
    ''' </summary>
    Private Sub MENU_STATECHANGENAME_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MENU_STATECHANGENAME.Click
        _miCiclo.TryToSelect(_puntero.X, _puntero.Y, True)
        If _miCiclo.EstadoEnTracking IsNot Nothing Then
            TXT.Top = CType(_miCiclo.EstadoEnTracking.Rectangulo.Top - 2, Integer)
            TXT.Height = CType(_miCiclo.EstadoEnTracking.Rectangulo.Height + 4, Integer)

            TXT.Left = CType(_miCiclo.EstadoEnTracking.Circulo.Centro.X - _miCiclo.EstadoEnTracking.Circulo.radio, Integer)
            TXT.Width = CType(_miCiclo.EstadoEnTracking.Circulo.radio * 2, Integer)
            TXT.TextAlign = HorizontalAlignment.Center
            TXT.Visible = True
            TXT.Text = _miCiclo.EstadoEnTracking.Text
            TXT.SelectAll()
            TXT.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Opens TXT over the transition's label with TextoBase selected, using the same widened
    ''' rectangle as the Paint handler.
    ''' </summary>
    Private Sub MENU_TRANSITIONCHANGENAME_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MENU_TRANSITIONCHANGENAME.Click
        _miCiclo.TryToSelect(_puntero.X, _puntero.Y, True)
        If _miCiclo.TransicionEnTracking IsNot Nothing Then
            TXT.Top = CType(_miCiclo.TransicionEnTracking.Arco.rectangulo.Top - 2, Integer)
            TXT.Height = CType(_miCiclo.TransicionEnTracking.Arco.rectangulo.Height + 4, Integer)
            TXT.Left = CType(_miCiclo.TransicionEnTracking.Arco.rectangulo.Left - 10, Integer)
            TXT.Width = CType(_miCiclo.TransicionEnTracking.Arco.rectangulo.Width + 20, Integer)
            TXT.TextAlign = HorizontalAlignment.Center
            TXT.Visible = True
            TXT.Text = _miCiclo.TransicionEnTracking.TextoBase
            TXT.SelectAll()
            TXT.Focus()
        End If
    End Sub
    ''' <summary>
    ''' The state is looked up at the stored pointer; the menu item is offered only while a state is
    ''' selected there. Marking clears Inicial on every state first, so at most one state is initial
    ''' after this.
    ''' </summary>
    Private Sub MENU_MARCARCOMOINICIAL_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MENU_MARCARCOMOINICIAL.Click
        Dim miEstado As cEstado
        miEstado = _miCiclo.StateAtPoint(_puntero.X, _puntero.Y)
        If miEstado.Inicial Then
            miEstado.Inicial = False
            RaiseEvent ReordenarEstados()
        Else
            'Desmarco el resto de estados y marco éste como inicial
            For Each item As cEstado In _miCiclo.Estados
                item.Inicial = False
            Next
            miEstado.Inicial = True
            RaiseEvent ReordenarEstados()
        End If
        Pinta()
    End Sub
    ''' <summary>
    ''' Applies TXT according to what is tracked and whether a name or a tooltip is being edited. A
    ''' state name must be non-empty and must differ from every other state's Text, with the state
    ''' itself excluded by Id. A transition name only has to be non-empty. Tooltips are stored
    ''' without checks.
    ''' </summary>
    Private Sub ValidarTXT()
        Dim miNombre As String
        Try
            ' Surrounding spaces are dropped, so "  Alta  " is stored as "Alta", and a text of
            ' only spaces counts as empty.
            miNombre = TXT.Text.Trim
        Catch
            miNombre = "" 'Sólo pongo esta sentencia para controlar el posible error cuando se encuentra vacio.
        End Try
        If Not _miCiclo.EstadoEnTracking Is Nothing And m_EditingTooltip = False Then
            Dim miExiste As Boolean
            miExiste = False
            For Each item As cEstado In _miCiclo.Estados
                If item.Id <> _miCiclo.EstadoEnTracking.Id Then
                    If item.Text = miNombre Then
                        miExiste = True
                    End If
                End If
            Next
            If miExiste Then
                MsgBox(_localization.GetString("IDS_ERROR_ESTADOS_MISMONOMBRE"), MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_ESTADO_REN"))
            ElseIf miNombre = "" Then
                MsgBox(_localization.GetString("IDS_ERROR_ESTADOS_SINNOMBRE"), MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_ESTADO_REN"))
            Else
                _miCiclo.EstadoEnTracking.Text = miNombre
                RaiseEvent RenombraEstado()
            End If
        ElseIf Not _miCiclo.TransicionEnTracking Is Nothing And m_EditingTooltip = False Then
            'Valido que el texto base de la transición no sea de longitud 0.
            If (TXT.Text.Trim <> "") Then
                _miCiclo.TransicionEnTracking.TextoBase = miNombre
                RaiseEvent RenombraTransicion()
            Else
                MsgBox(_localization.GetString("IDS_ERROR_TRAN_SINNOMBRE"), MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_TRAN_REN"))
            End If
        ElseIf Not _miCiclo.EstadoEnTracking Is Nothing And m_EditingTooltip = True Then
            _miCiclo.EstadoEnTracking.Tooltip = TXT.Text.Trim
        ElseIf Not _miCiclo.TransicionEnTracking Is Nothing And m_EditingTooltip = True Then
            _miCiclo.TransicionEnTracking.Tooltip = TXT.Text.Trim
        End If
        ' The cleanup runs whatever the outcome. A rejected entry is therefore discarded after its
        ' message, and the box has to be reopened to try again.
        _miCiclo.TransicionEnTracking = Nothing
        _miCiclo.EstadoEnTracking = Nothing
        _miCiclo.NuevaTransicionEnTracking = False
        m_EditingTooltip = False
        TXT.Text = ""
        TXT.Visible = False
        Me.Focus()
        Pinta()
        _mantenerSeleccion = False
    End Sub
    ''' <summary>
    ''' Same cleanup as ValidarTXT, but nothing is applied, no event is raised and focus is not
    ''' moved.
    ''' </summary>
    Private Sub AbandonarTXT()
        _miCiclo.TransicionEnTracking = Nothing
        _miCiclo.EstadoEnTracking = Nothing
        _miCiclo.NuevaTransicionEnTracking = False
        m_EditingTooltip = False
        TXT.Text = ""
        TXT.Visible = False
        Pinta()
        _mantenerSeleccion = False
    End Sub
    ''' <summary>
    ''' Enter commits the box through ValidarTXT; Escape discards it through AbandonarTXT.
    ''' </summary>
    Private Sub TXT_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TXT.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ValidarTXT()
            Case Keys.Escape
                AbandonarTXT()
        End Select
    End Sub
#End Region
#Region "Propiedades y métodos de la solución"

    ''' <summary>
    ''' Replaces the whole diagram from the XML passed in and then repaints.
    ''' </summary>
    Public Sub RestoreFromXML(ByVal xml As String)
        _miCiclo.RestoreFromXML(xml)
        Pinta()
    End Sub

    ''' <summary>
    ''' Counts the states marked initial; BOTONDERECHO_Opening uses the count to decide whether the
    ''' initial-state item may appear.
    ''' </summary>
    Public ReadOnly Property NumEstadosIniciales() As Byte
        Get
            Dim res As Byte = 0

            For Each cEst As cEstado In _miCiclo.Estados
                If cEst.Inicial Then res += CByte(1)
            Next
            Return res
        End Get
    End Property

    ''' <summary>
    ''' Checks run in this order, and the first failure wins: exactly one initial state, no isolated
    ''' states, an empty accessibility result, and between 2 and 15 states. On failure, strErrMsg
    ''' receives the message, a message box is shown only if bShowErrMesage is True, and the result
    ''' is an empty string. For example, two initial states plus an isolated one report only the
    ''' several-initial-states error.
    ''' </summary>
    Public Function PersistToXML(Optional ByVal bShowErrMesage As Boolean = True, Optional ByRef strErrMsg As String = "") As String
        Dim numIni As Byte = 0
        Dim numAis As Byte = 0
        For Each cEst As cEstado In _miCiclo.Estados
            If cEst.Inicial Then numIni += CByte(1)
            If cEst.Aislado Then numAis += CByte(1)
        Next

        If numIni < 1 Then
            strErrMsg = _localization.GetString("IDS_ERROR_NOEXISTE_INICIAL")
            If bShowErrMesage Then MsgBox(strErrMsg, MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_PROCESS"))
            Return ""
        ElseIf numIni > 1 Then
            strErrMsg = _localization.GetString("IDS_ERROR_VARIOS_INICIAL")
            If bShowErrMesage Then MsgBox(strErrMsg, MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_PROCESS"))
            Return ""
        ElseIf numAis > 0 Then
            strErrMsg = _localization.GetString("IDS_ERROR_AISLADOS")
            If bShowErrMesage Then MsgBox(strErrMsg, MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_PROCESS"))
            Return ""
        ElseIf _miCiclo.ComprobarAccesibilidad <> "" Then
            ' ComprobarAccesibilidad returns an empty string when every check passes. Any other
            ' value is its message, which is fetched again here to fill strErrMsg.
            strErrMsg = _miCiclo.ComprobarAccesibilidad
            If bShowErrMesage = True Then MsgBox(strErrMsg, MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_PROCESS"))
            Return ""
        ElseIf _miCiclo.Estados.Count < 2 Then
            strErrMsg = _localization.GetString("IDS_ERROR_MIN_ESTADOS")
            If bShowErrMesage Then MsgBox(strErrMsg, MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_PROCESS"))
            Return ""
        ElseIf _miCiclo.Estados.Count > 15 Then
            strErrMsg = _localization.GetString("IDS_ERROR_MAX_ESTADOS")
            If bShowErrMesage Then MsgBox(strErrMsg, MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_PROCESS"))
            Return ""
        Else
            Return _miCiclo.PersistToXML
        End If
    End Function

    ''' <summary>
    ''' Delegates the repositioning of the states to the cycle, then repaints.
    ''' </summary>
    Public Sub ReposicionarEstados()
        _miCiclo.ReposicionarEstados()
        Pinta()
    End Sub

    ''' <summary>
    ''' Delegates to the cycle's DiscardChanges and repaints with whatever that leaves.
    ''' </summary>
    Public Sub DiscardChanges()
        _miCiclo.DiscardChanges()
        Pinta()
    End Sub

    ''' <summary>
    ''' Loads a starter diagram through RestoreFromXML: two states, EST_1 and EST_2, and one
    ''' transition from EST_1 to EST_2. Their display names and tooltips are localized texts with "
    ''' 1" or " 2" appended to the state ones.
    ''' </summary>
    Public Sub NewProcess()
        RestoreFromXML("<CYCLE name=""NUEVO_PROCESO"" id=""-1"" translatedname=""" + _localization.GetString("IDS_NUEVO_PROCESO") + """ application="""" state="""">" _
                       + "<STATES>" _
                       + "<STATE name=""EST_1"" translatedname=""" + _localization.GetString("IDS_ESTADO") + " 1"" tooltip=""" + _localization.GetString("IDS_ESTADO_TOOLTIP") + " 1""></STATE>" _
                       + "<STATE name=""EST_2"" translatedname=""" + _localization.GetString("IDS_ESTADO") + " 2"" tooltip=""" + _localization.GetString("IDS_ESTADO_TOOLTIP") + " 2""></STATE>" _
                       + "</STATES>" _
                       + "<TRANSITIONS>" _
                       + "<TRANSITION source=""EST_1"" destination=""EST_2"" name=""TRANS_1"" translatedname=""" + _localization.GetString("IDS_TRANSICION") + """ tooltip=""" + _localization.GetString("IDS_TRANSICION_TOOLTIP") + """></TRANSITION>" _
                       + "</TRANSITIONS>" _
                       + "</CYCLE>")
    End Sub

    ''' <summary>
    ''' Loads a three-step starter: EST_1, EST_2 and EST_3, each with color FFFFFF, chained by two
    ''' transitions, EST_1 to EST_2 and EST_2 to EST_3. The transition labels carry the number of
    ''' their destination step.
    ''' </summary>
    Public Sub NewDocuoProcess()
        RestoreFromXML("<CYCLE name=""NUEVO_PROCESO"" id=""-1"" translatedname=""Docuo"" application="""" state="""">" _
                       + "<STATES>" _
                       + "<STATE name=""EST_1"" translatedname=""" + _localization.GetString("IDS_PASO") + " 1"" tooltip=""" + _localization.GetString("IDS_PASO") + " 1"" color=""FFFFFF""></STATE>" _
                       + "<STATE name=""EST_2"" translatedname=""" + _localization.GetString("IDS_PASO") + " 2"" tooltip=""" + _localization.GetString("IDS_PASO") + " 2"" color=""FFFFFF""></STATE>" _
                       + "<STATE name=""EST_3"" translatedname=""" + _localization.GetString("IDS_PASO") + " 3"" tooltip=""" + _localization.GetString("IDS_PASO") + " 3"" color=""FFFFFF""></STATE>" _
                       + "</STATES>" _
                       + "<TRANSITIONS>" _
                       + "<TRANSITION source=""EST_1"" destination=""EST_2"" name=""TRANS_1"" translatedname=""" + _localization.GetString("IDS_TRANSICION_DOCUO") + " 2"" tooltip=""" + _localization.GetString("IDS_TRANSICION_TOOLTIP_DOCUO") + " 2""></TRANSITION>" _
                       + "<TRANSITION source=""EST_2"" destination=""EST_3"" name=""TRANS_2"" translatedname=""" + _localization.GetString("IDS_TRANSICION_DOCUO") + " 3"" tooltip=""" + _localization.GetString("IDS_TRANSICION_TOOLTIP_DOCUO") + " 3""></TRANSITION>" _
                       + "</TRANSITIONS>" _
                       + "</CYCLE>")
    End Sub

    ''' <summary>
    ''' Saves the bitmap as last drawn into it; the method chosen fixes the format, whatever the
    ''' file extension.
    ''' </summary>
    Public Sub SaveImageJPG(ByVal strPathFileNameJPG As String)
        _miImagen.Save(strPathFileNameJPG, Imaging.ImageFormat.Jpeg)
    End Sub
    Public Sub SaveImageGIF(ByVal strPathFileNameGIF As String)
        _miImagen.Save(strPathFileNameGIF, Imaging.ImageFormat.Gif)
    End Sub
    Public Sub SaveImagePNG(ByVal strPathFileNamePNG As String)
        _miImagen.Save(strPathFileNamePNG, Imaging.ImageFormat.Png)
    End Sub
    Public Sub SaveImageBMP(ByVal strPathFileNameBMP As String)
        _miImagen.Save(strPathFileNameBMP, Imaging.ImageFormat.Bmp)
    End Sub

    ''' <summary>
    ''' The APYME and XMLP background setters repaint immediately.
    ''' </summary>
    Public Sub SetBackGroundAPYME()
        _miCiclo.SetBackGroundAPYME()
        Pinta()
    End Sub
    Public Sub SetBackGroundXMLP()
        _miCiclo.SetBackGroundXMLP()
        Pinta()
    End Sub
    ''' <summary>
    ''' This setter and SetBackgroundAsistenteDocuo do not call Pinta, so their change shows at the
    ''' next repaint.
    ''' </summary>
    Public Sub SetBackGroundNONE()
        _miCiclo.SetBackGroundNone()
    End Sub

    Public Sub SetBackgroundAsistenteDocuo()
        _miCiclo.SetBackgroundAsistenteDocuo()
    End Sub

    ''' <summary>Persiste a XML los estados de un cCiclo para poder ser cargado con RestoreStatesLocationFromXML
    ''' </summary>
    ''' <remarks></remarks>
    Public Function PersistStatesLocationToXML() As String
        ' Any failure from the cycle is rethrown unchanged to the caller.
        Try
            Return _miCiclo.PersistStatesLocationToXML
        Catch ex As Exception

            Throw
        End Try
    End Function

    ''' <summary>Carga de XML persistido con PersistStatesLocationToXML, carga los estados del objeto cCicle aportado</summary>
    ''' <remarks></remarks>
    Public Sub RestoreStatesLocationFromXML(ByVal xml As String)
        Try
            ' Reads back positions in the format that PersistStatesLocationToXML writes. Failures
            ' reach the caller unchanged, and no repaint follows here.
            _miCiclo.RestoreStatesLocationFromXML(xml)
        Catch ex As Exception

            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Renders a diagram straight to a PNG file. It loads the diagram from xml, applies the state
    ''' positions from strSetting, draws, and saves. strSetting must be well-formed XML, because it
    ''' is parsed before the control is changed, so a malformed value throws first.
    ''' </summary>
    Public Sub RestoreStatesLocationFromXmlWeb(ByVal xml As String, ByVal strSetting As String, ByVal strFile As String)
        Const WIDTH_DEFAULT = 980
        Const HEIGHT_DEFAULT = 400

        Try
            Dim config As New XmlDocument
            ' With no resolver, loading does not fetch external resources referenced by the
            ' document.
            config.XmlResolver = Nothing
            config.LoadXml(strSetting)
            ' Setting the bounds raises Resize, which rebuilds the bitmap at 980 by 400 once the
            ' cycle exists.
            Me.SetBounds(0, 0, WIDTH_DEFAULT, HEIGHT_DEFAULT)
            SetBackGroundNONE()
            RestoreFromXML(xml)
            RestoreStatesLocationFromXML(strSetting)
            ' Draws straight into the bitmap instead of waiting for a Paint, because the file is
            ' saved on the next line.
            _miCiclo.Dibujar()
            SaveImagePNG(strFile)
        Catch ex As System.Exception
            Throw
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Offers a save dialog named after the cycle with a .jpg default. The extension chosen decides
    ''' the format, and any failure is reported in a message box instead of being thrown. The dialog
    ''' is disposed on every path.
    ''' </summary>
    Private Sub MENU_EXPORTAR_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MENU_EXPORTAR.Click
        Dim miDialogo As New SaveFileDialog
        'Guardar Fichero imagenes.

        Try
            miDialogo.Title = _localization.GetString("IDS_GUARDAR_IMAGEN")
            miDialogo.DefaultExt = "jpg"
            miDialogo.FileName = _miCiclo.TranslatedName & ".jpg"
            miDialogo.Filter = _localization.GetString("IDS_GUARDAR_FILTRO")
            miDialogo.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
            miDialogo.OverwritePrompt = True
            If miDialogo.ShowDialog = Windows.Forms.DialogResult.OK Then
                'Tengo que validar cuál es la imagen a grabar...
                Select Case UCase(Path.GetExtension(miDialogo.FileName))
                    Case ".JPG", ".JPEG"
                        SaveImageJPG(miDialogo.FileName)
                    Case ".GIF"
                        SaveImageGIF(miDialogo.FileName)
                    Case ".PNG"
                        SaveImagePNG(miDialogo.FileName)
                    Case ".BMP"
                        SaveImageBMP(miDialogo.FileName)
                    ' An unknown extension is saved as BMP with ".bmp" appended; for example,
                    ' "ciclo.txt" is written as "ciclo.txt.bmp".
                    Case Else
                        SaveImageBMP(miDialogo.FileName & ".bmp")
                End Select
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, _localization.GetString("IDS_ERROR_GUARDANDO_IMAGEN"))
        Finally
            miDialogo.Dispose()
            miDialogo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a fill color for the state under the stored pointer, starting from its
    ''' current color.
    ''' </summary>
    Private Sub MENU_COLOR_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MENU_COLOR.Click
        'Establezco el color de un estado

        _miCiclo.TryToSelect(_puntero.X, _puntero.Y, True)
        If _miCiclo.EstadoEnTracking IsNot Nothing Then
            Dim dlg As New ColorDialog
            ' Sixteen preset colors fill the dialog's custom color slots. CustomColors takes OLE
            ' color integers, so each HTML color is converted through ColorTranslator.
            dlg.CustomColors = New Integer() {ColorTranslator.ToOle(ColorTranslator.FromHtml("#F7977A")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#FFF79A")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#C4DF9B")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#FDC68A")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#7BCDC8")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#6ECFF6")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#EBEBEB")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#DDDDDD")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#C7B299")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#C69C6E")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#F49AC2")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#a8d1e7")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#ddbe6b")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#dcf4b6")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#7491db")), _
                                              ColorTranslator.ToOle(ColorTranslator.FromHtml("#e68e83"))}
            dlg.FullOpen = True
            dlg.Color = _miCiclo.EstadoEnTracking.Color
            If (dlg.ShowDialog() = DialogResult.OK) Then
                _miCiclo.EstadoEnTracking.Color = dlg.Color
            End If
            ' The selection is cleared and ReordenarEstados is raised whether the dialog returned
            ' OK or was cancelled.
            _miCiclo.EstadoEnTracking = Nothing
            Pinta()
            RaiseEvent ReordenarEstados()
        End If


    End Sub

    ''' <summary>
    ''' Opens the modal configuration dialog for the transition under the stored pointer. The dialog
    ''' is given the transition and the date field dictionary and is disposed when it closes.
    ''' </summary>
    Private Sub MENU_CONFIGURETRANS_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MENU_CONFIGURETRANS.Click
        _miCiclo.TryToSelect(_puntero.X, _puntero.Y, True)
        If _miCiclo.TransicionEnTracking IsNot Nothing Then
            Using TA As New TransitionAutoexec(_localization.Culture)
                TA.transition = _miCiclo.TransicionEnTracking
                TA.datefields = _datefields
                TA.ShowDialog()
            End Using
            _miCiclo.TransicionEnTracking = Nothing
            Pinta()
            RaiseEvent ReordenarEstados()
        End If

    End Sub

    ''' <summary>
    ''' Transforma el listado de datefields definidos a XML que permite su persistencia.
    ''' </summary>
    ''' <returns>La cadena de texto en codificación XML con el listado de datefields definidos.</returns>
    ''' <remarks></remarks>
    Public Function PersistDateFieldsToXML() As String
        ' Writes a DATEFIELDS root with one DATEFIELD element per entry, each carrying the key as
        ' id and the value as name. An empty dictionary yields only the root element.
        Dim xmlDoc As XmlDocument
        Dim xndParent As XmlNode = Nothing
        Dim xndCurrent As XmlNode
        Dim datefield As KeyValuePair(Of String, String)
        'Parametros de los DateFields
        Try
            xmlDoc = New XmlDocument
            xndCurrent = xmlDoc.CreateNode(XmlNodeType.Element, "DATEFIELDS", "")
            'se graba el nodo padre DATEFIELDS
            xmlDoc.AppendChild(xndCurrent)
            'Serializa las variables del proceso
            xndParent = xndCurrent
            ' Entries are written in the dictionary's enumeration order.
            For Each datefield In _datefields
                'Serializa las variables
                xndCurrent = xmlDoc.CreateNode(XmlNodeType.Element, "DATEFIELD", "")
                xndCurrent.Attributes.Append(xmlDoc.CreateAttribute("id"))
                xndCurrent.Attributes("id").Value = datefield.Key
                xndCurrent.Attributes.Append(xmlDoc.CreateAttribute("name"))
                xndCurrent.Attributes("name").Value = datefield.Value
                xndParent.AppendChild(xndCurrent)
            Next
            ' OuterXml returns the document without an XML declaration.
            Return xmlDoc.OuterXml
        Catch ex As Exception
            Throw
        Finally
            xndCurrent = Nothing
            xmlDoc = Nothing
            xndParent = Nothing
            datefield = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Restaura el listado de datefields definidos a partir del XML de persistencia.
    ''' </summary>
    ''' <param name="xml">Listado de campos de fecha a restauras en codificación XML.</param>
    ''' <remarks></remarks>
    Public Sub RestoreDateFieldsFromXML(ByVal xml As String)
        ' Rebuilds the dictionary from XML in the form PersistDateFieldsToXML writes. Parse errors
        ' propagate to the caller.
        Dim xmlDoc As New XmlDocument
        Dim datefields As XmlNodeList = Nothing
        Dim xndCurrent As XmlNode = Nothing
        ' The clear happens before parsing, so malformed XML leaves the dictionary empty and then
        ' throws.
        _datefields.Clear()

        Try
            xmlDoc = New XmlDocument
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(xml)
            ' The path matches DATEFIELD elements under a DATEFIELDS element at any depth of the
            ' document.
            datefields = xmlDoc.SelectNodes("//DATEFIELDS/DATEFIELD")
            For i = 0 To datefields.Count - 1
                xndCurrent = datefields(i)
                Try
                    ' Dictionary.Add throws on a repeated id, and a missing attribute also throws.
                    ' Such entries are skipped, so for a duplicated id the first occurrence is
                    ' kept.
                    _datefields.Add(xndCurrent.Attributes("id").Value, xndCurrent.Attributes("name").Value)
                Catch ex As Exception
                    'DO NOTHING
                End Try
            Next
        Catch ex As Exception
            Throw
        Finally
            datefields = Nothing
            xndCurrent = Nothing
            xmlDoc = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' When the window handle is destroyed, the date fields are emptied, and the references to the
    ''' cycle, the bitmap and the pointer are released. Any later call that uses them fails until
    ''' Initialize runs again.
    ''' </summary>
    Private Sub Estados_HandleDestroyed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.HandleDestroyed
        'Destrucción completa del objeto de manera correcta
        If _datefields IsNot Nothing Then
            _datefields.Clear()
            _datefields = Nothing
        End If
        _miCiclo = Nothing
        _miImagen = Nothing
        _puntero = Nothing
    End Sub

#End Region

End Class
