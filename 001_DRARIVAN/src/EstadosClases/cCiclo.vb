' Holds an editable state-transition diagram as two keyed collections, one of states and one of
' transitions, plus the states and transitions deleted since the last load, and draws it on a
' Graphics surface held by a cPlano. RestoreFromXML fills the collections from a CYCLE document
' and remembers that text, so DiscardChanges can reload it, while PersistToXML writes the live and
' deleted items back out with new, modified and deleted flags. Mouse handling calls TryToSelect,
' which sets the tracking fields, and every change is expected to be followed by Dibujar, which
' repaints the whole surface. The create methods pick the first unused generated id and label
' across both live and deleted lists, and the delete methods move items into the deleted lists
' rather than dropping them.
Option Strict Off
Option Explicit On
Imports DRARIVAN.PlaneAlgebra
Imports System.Drawing
Imports System.Xml
Imports microsoft.VisualBasic.Strings
Namespace EstadosClases
	Friend Class cCiclo
        Private _localization As New Localization("cCiclo")
        ''' <summary>
        ''' Both live collections are keyed by Id (transitions by id), so lookups by name in
        ''' RestoreFromXML and removals by key in the delete methods depend on ids being unique;
        ''' adding a second item with an existing key raises an error.
        ''' </summary>
        Friend Estados As Collection
        ''' <summary>
        ''' Deleted items are kept here so PersistToXML can report them under DELETEDSTATES and
        ''' DELETEDTRANSITIONS, and so the generated-name searches never reuse one of their ids or
        ''' labels.
        ''' </summary>
        Friend EstadosBorrados As Collection

        Friend Transiciones As Collection
        Friend TransicionesBorradas As Collection

        Friend EstadoActual As cEstado

        ''' <summary>
        ''' While SetingOrder is on, Dibujar writes each state's Order beside it, red for orders up
        ''' to SetingOrderNum and blue above it, and shows the ordering caption.
        ''' </summary>
        Friend SetingOrder As Boolean
        Friend SetingOrderNum As Byte

        ''' <summary>
        ''' Set by TryToSelect to at most one of the two, with a state taking precedence over a
        ''' transition; both are cleared on every press and on every load.
        ''' </summary>
        Friend EstadoEnTracking As cEstado
        Friend TransicionEnTracking As cTransicion

        ''' <summary>
        ''' The arc is created once in the constructor and reshaped whenever
        ''' NuevaTransicionEstadoOrigen is set; it is drawn only while NuevaTransicion is True.
        ''' </summary>
        Friend NuevaTransicionArco As cArco
        Friend NuevaTransicion As Boolean
        Friend NuevaTransicionEnTracking As Boolean

        Friend BotonDerecho As Boolean

        Private m_Plano As cPlano
        Private m_textoPie As String
        Private m_strName As String
        Private m_lId As String
        Private m_strTranslatedName As String
        Private m_strAppName As String

        ''' <summary>
        ''' Last document passed to RestoreFromXML, kept verbatim so DiscardChanges can rebuild the
        ''' diagram from it; it stays empty until the first load.
        ''' </summary>
        Private m_lastxml As String

        Private m_nuevatransicionestadoorigen As cEstado

        ''' <summary>
        ''' Optional upper and lower background bitmaps. Each SetBackGround method disposes both
        ''' before replacing them, and Dibujar skips whichever is Nothing.
        ''' </summary>
        Dim Imagenfondosup As Image
        Dim Imagenfondoinf As Image

        Friend WriteOnly Property Culture()
            Set(ByVal Value)
            End Set
        End Property

		''' <summary>
		''' The Graphics passed in is kept in the plane and later disposed by SetTapiz when it is
		''' replaced. Anti-aliased text and shapes are switched on only here, for this first
		''' surface.
		''' </summary>
		Friend Sub New(ByVal tapiz As System.Drawing.Graphics, ByVal culture As String)
            _localization.Culture = culture

            m_Plano = New cPlano
            m_Plano.Tapiz = tapiz

            Estados = New Collection
            Transiciones = New Collection
            EstadosBorrados = New Collection
            TransicionesBorradas = New Collection

            ' The preview arc is built on the new plane before any state exists; it gets a real
            ' shape only when an origin state is assigned.
            NuevaTransicionArco = New cArco(Plano, True)

            SetingOrder = False
            NuevaTransicion = False
            NuevaTransicionEnTracking = False

            BotonDerecho = False

            m_lastxml = ""

            NuevaTransicionArco.Nombre = "NewTransition"

            NuevaTransicionArco.Text = _localization.GetString("IDS_NUEVA_TRANSICION") '"Nueva transición"

            EstadoEnTracking = Nothing
            TransicionEnTracking = Nothing

            tapiz.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
            tapiz.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

            ' The diagram starts with no background, so the first Dibujar only clears to white.
            SetBackGroundNone()
		End Sub

		Friend ReadOnly Property Plano() As cPlano
			Get
				Plano = m_Plano
			End Get
        End Property

        ''' <summary>
        ''' The old images are disposed before the new ones are loaded, so a resource that cannot be
        ''' read leaves the field pointing at a disposed image until the next SetBackGround call.
        ''' </summary>
        Friend Sub SetBackGroundAPYME()
            Dim IdAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim IdStream As System.IO.Stream

            IdStream = IdAssembly.GetManifestResourceStream("DRARIVAN.fondoprocesosup.png")
            If Not Imagenfondoinf Is Nothing Then
                Imagenfondoinf.Dispose()
            End If
            If Not Imagenfondosup Is Nothing Then
                Imagenfondosup.Dispose()
            End If
            ' Both embedded images are present in this mode, so Dibujar anchors the lower one to
            ' the bottom-right corner.
            Imagenfondosup = New Bitmap(IdStream)

            IdStream = IdAssembly.GetManifestResourceStream("DRARIVAN.fondoprocesoinf.png")
            Imagenfondoinf = New Bitmap(IdStream)
        End Sub


        ''' <summary>
        ''' Releases both bitmaps and clears the fields, so Dibujar draws nothing but the white
        ''' background and the diagram.
        ''' </summary>
        Friend Sub SetBackGroundNone()
            If Not Imagenfondoinf Is Nothing Then
                Imagenfondoinf.Dispose()
            End If
            If Not Imagenfondosup Is Nothing Then
                Imagenfondosup.Dispose()
            End If
            Imagenfondosup = Nothing
            Imagenfondoinf = Nothing
        End Sub

        Friend Sub SetBackGroundXMLP()
            Dim IdAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim IdStream As System.IO.Stream

            IdStream = IdAssembly.GetManifestResourceStream("DRARIVAN.fondoprocesosupprocess.png")
            If Not Imagenfondoinf Is Nothing Then
                Imagenfondoinf.Dispose()
            End If
            If Not Imagenfondosup Is Nothing Then
                Imagenfondosup.Dispose()
            End If
            Imagenfondosup = New Bitmap(IdStream)

            IdStream = IdAssembly.GetManifestResourceStream("DRARIVAN.fondoprocesoinfprocess.png")
            Imagenfondoinf = New Bitmap(IdStream)
        End Sub
        ''' <summary>
        ''' Only a lower image is loaded and the upper one is cleared, which makes Dibujar draw the
        ''' lower image at the top-left corner instead of anchoring it bottom-right.
        ''' </summary>
        Friend Sub SetBackgroundAsistenteDocuo()
            Dim IdAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim IdStream As System.IO.Stream

            If Not Imagenfondoinf Is Nothing Then
                Imagenfondoinf.Dispose()
            End If
            If Not Imagenfondosup Is Nothing Then
                Imagenfondosup.Dispose()
            End If
            Imagenfondosup = Nothing

            IdStream = IdAssembly.GetManifestResourceStream("DRARIVAN.fondoasistente.png")
            Imagenfondoinf = New Bitmap(IdStream)
        End Sub

        ''' <summary>
        ''' The state whose circle holds the point, or Nothing.
        ''' </summary>
        Friend Function StateAtPoint(ByVal x As Single, ByVal y As Single) As cEstado
            ' States are tested in collection order, so where circles overlap the first one added
            ' (or first after ReordenarEstados) wins.
            For Each estado As cEstado In Estados
                If estado.Circulo.EsPuntoInterior(x, y) Then
                    Return estado
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Puts the state under the point, else the transition whose arc holds it, in tracking and
        ''' tells whether one was found. A press on the origin of a pending new transition starts its
        ''' drag instead and leaves no state in tracking, so MouseMove draws the preview.
        ''' </summary>
        Friend Function TryToSelect(ByVal x As Single, ByVal y As Single, ByVal botonDerecho As Boolean) As Boolean
            ' Tracking is cleared before the search, so a press on empty space leaves nothing
            ' selected and returns False.
            EstadoEnTracking = Nothing
            TransicionEnTracking = Nothing
            Me.BotonDerecho = botonDerecho
            Dim estado As cEstado = StateAtPoint(x, y)
            ' This branch only applies while a new transition is pending and its drag has not yet
            ' started; a second press on the origin falls through and selects the state normally.
            If NuevaTransicion AndAlso Not NuevaTransicionEnTracking AndAlso estado IsNot Nothing AndAlso estado Is NuevaTransicionEstadoOrigen Then
                NuevaTransicionEnTracking = True
                Return True
            End If
            If estado IsNot Nothing Then
                EstadoEnTracking = estado
                Return True
            End If
            ' Transitions are hit-tested only when no state circle holds the point, so a state
            ' drawn over an arc always wins the press.
            For Each trans As cTransicion In Transiciones
                If trans.Arco.EsPuntoInterior(x, y) Then
                    TransicionEnTracking = trans
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Sorts the states by Order and renumbers them 1 to n, keeping their keys. For example,
        ''' orders 3, 7 and 5 on states A, B and C come out as A=1, C=2, B=3; with equal orders the
        ''' state earlier in the collection comes first, because the comparison is strictly
        ''' less-than.
        ''' </summary>
        Friend Sub ReordenarEstados()
            Dim i As Integer
            Dim estadosordenados As New Collection
            Dim estado As cEstado = Nothing
            Dim min As Byte

            ' Each pass removes the state with the lowest Order from Estados into the temporary
            ' collection, so Estados is empty when this loop ends.
            Do While Estados.Count > 0
                min = Byte.MaxValue
                For Each estadoaordenar As cEstado In Estados
                    If estadoaordenar.Order < min Then
                        estado = estadoaordenar
                        min = estadoaordenar.Order
                    End If
                Next
                estadosordenados.Add(estado, estado.Id)
                Estados.Remove(estado.Id)
            Loop

            ' Refills Estados from the sorted collection in order, assigning consecutive orders
            ' from 1, so gaps and duplicates in the old numbering disappear.
            i = 1
            Do While estadosordenados.Count > 0
                estado = estadosordenados.Item(1)
                estado.Order = i
                i = i + 1
                Estados.Add(estado, estado.Id)
                estadosordenados.Remove(estado.Id)
            Loop

        End Sub

        ''' <summary>
        ''' Builds a reachability matrix from the direct transitions, closes it transitively, and
        ''' returns a localized message naming the first state that cannot be reached from an
        ''' initial state, or an empty string if every state is reachable or no state is initial.
        ''' </summary>
        Friend Function ComprobarAccesibilidad() As String
            Dim i As Byte = 0
            Dim j As Byte = 0
            Dim k As Byte = 0
            Dim NumEstados As Byte = Estados.Count
            ' Counts and indices are Byte, so the method works on at most 255 states; the array
            ' has one spare row and column because VB array bounds are inclusive.
            Dim Accesible(NumEstados, NumEstados) As Boolean
            Dim est1 As cEstado
            Dim est2 As cEstado
            Dim Accesibilidad As Boolean = False
            Dim noaccesibles As String = ""

            ' Row i is the source and column j the target: Accesible(i, j) is True only when some
            ' transition in est1.TransOut leads directly to est2.
            For i = 0 To NumEstados - 1
                est1 = Estados.Item(i + 1)
                For j = 0 To NumEstados - 1
                    est2 = Estados.Item(j + 1)
                    Accesibilidad = False
                    For Each trans As cTransicion In est1.TransOut
                        If trans.Destino Is est2 Then
                            Accesibilidad = True
                        End If
                    Next
                    If Accesibilidad Then
                        Accesible(i, j) = True
                    Else
                        Accesible(i, j) = False
                    End If
                Next
            Next

            ' Warshall's closure, with the intermediate state n in the outer loop: if k reaches n
            ' and n reaches i, then k reaches i. For example, with A to B and B to C, the pass for
            ' n = B sets A to C.
            For n As Integer = 0 To NumEstados
                For i = 0 To NumEstados - 1
                    For k = 0 To NumEstados - 1
                        If Accesible(n, i) And Accesible(k, n) Then
                            Accesible(k, i) = True
                        End If
                    Next
                Next
            Next

            noaccesibles = ""
            ' Only rows of initial states are checked. The noaccesibles = "" test keeps the first
            ' unreachable state found and ignores the rest, so at most one message is returned.
            For k = 0 To NumEstados - 1
                est1 = Estados.Item(k + 1)
                If est1.Inicial Then
                    For i = 0 To NumEstados - 1
                        est2 = Estados.Item(i + 1)
                        If k <> i And Not Accesible(k, i) And noaccesibles = "" Then
                            noaccesibles = _localization.GetString("IDS_NO_ACCESIBLE", est2.Text, est1.Text) & vbNewLine
                        End If
                    Next
                End If
            Next
            Return noaccesibles
        End Function

		''' <summary>
		''' Repaints the whole surface in layers: white background, background images, states,
		''' transitions over the states, then the pending-transition preview and the order numbers
		''' on top. The font and brush are created and disposed on each call.
		''' </summary>
		Friend Sub Dibujar()
            Dim txttmp As String
            Dim txtanchura As Long
            Dim fnt As Font
            Dim brocha As SolidBrush


            brocha = New SolidBrush(Color.Black)
            fnt = New Font("Tahoma", 8, FontStyle.Regular)

            Call Me.Plano.Tapiz.Clear(Color.White)
            If Not Imagenfondosup Is Nothing Then
                Plano.Tapiz.DrawImage(Imagenfondosup, 1, 1)
            End If
            If Not Imagenfondoinf Is Nothing Then
                If Imagenfondosup Is Nothing Then
                    Plano.Tapiz.DrawImage(Imagenfondoinf, 0, 0)
                Else
                    ' The offsets are subtracted from the visible width and height, so the lower
                    ' image sits a fixed distance from the bottom-right corner whatever the
                    ' surface size.
                    Plano.Tapiz.DrawImage(Imagenfondoinf, Plano.Tapiz.VisibleClipBounds.Width - 420, Plano.Tapiz.VisibleClipBounds.Height - 166)
                End If
            End If
            For Each estado As cEstado In Estados
                estado.Dibujar()
            Next
            For Each trans As cTransicion In Transiciones
                trans.Dibujar()
            Next
            ' The caption is right-aligned by measuring its width, so it ends 30 pixels from the
            ' right edge.
            If NuevaTransicion Then
                NuevaTransicionArco.Dibujar()
                txttmp = _localization.GetString("IDS_NEW_TRANS") '"Nueva transición"
                txtanchura = Me.Plano.Tapiz.MeasureString(txttmp, fnt).Width
                brocha.Color = Color.Red
                Me.Plano.Tapiz.DrawString(txttmp, fnt, brocha, Me.Plano.Tapiz.VisibleClipBounds.Width - 30 - txtanchura, 10)
            End If
            If SetingOrder Then
                Dim fntbig As Font
                Dim txtnumero As String
                fntbig = New Font("Arial", 25, FontStyle.Bold)
                Dim estado As cEstado
                For Each estado In Estados
                    txtnumero = estado.Order
                    ' States whose order is at or below SetingOrderNum are shown in red. For
                    ' example, with SetingOrderNum = 2, orders 1 and 2 are red and 3 onwards are
                    ' blue.
                    If estado.Order <= SetingOrderNum Then
                        brocha.Color = Color.Red
                    Else
                        brocha.Color = Color.Blue
                    End If
                    Me.Plano.Tapiz.DrawString(txtnumero, fntbig, brocha, estado.X + 25, estado.Y + 25)
                Next
                fntbig.Dispose()
                txttmp = _localization.GetString("IDS_NEW_ORDER") '"Establecer orden"
                txtanchura = Me.Plano.Tapiz.MeasureString(txttmp, fnt).Width
                brocha.Color = Color.Red
                Me.Plano.Tapiz.DrawString(txttmp, fnt, brocha, Me.Plano.Tapiz.VisibleClipBounds.Width - 30 - txtanchura, 10)

            End If
            brocha.Dispose()
            fnt.Dispose()

        End Sub

        Friend Sub RestoreFromXML(ByVal xml As String)
            Dim dom As New XmlDocument
            Dim estadosxml As XmlNodeList
            Dim estadoxml As XmlNode
            Dim transxml As XmlNodeList
            Dim textos_ejecucion As XmlNodeList
            Dim textoejecucion As XmlNode
            Dim transicionxml As XmlNode
            Dim estado As cEstado
            Dim trans As cTransicion
            Dim textoejecuciones As String
            Dim i, j As Integer
            Dim fecha As Date
            Dim textoFecha As String

            Dim textotransicion As String

            Dim x As Integer
            Dim y As Integer

            ' Any error jumps to the cleanup label, which passes it on to the caller. A document
            ' that fails part way leaves the cycle partly loaded and not redrawn.
            On Error GoTo Finalizar

            ' The document is remembered before it is parsed, so DiscardChanges reloads this same
            ' text even if parsing then fails.
            m_lastxml = xml

            ' With no resolver, LoadXml does not fetch external DTDs or entities referenced by the
            ' document.
            dom.XmlResolver = Nothing
            dom.LoadXml(xml)

            ' The live and deleted lists are emptied, so the deleted sections that PersistToXML
            ' writes are never read back here; a reload always starts with no deletions.
            Estados.Clear()
            EstadosBorrados.Clear()
            Transiciones.Clear()
            TransicionesBorradas.Clear()

            EstadoActual = Nothing
            EstadoEnTracking = Nothing
            TransicionEnTracking = Nothing

            NuevaTransicion = False
            NuevaTransicionEstadoOrigen = Nothing

            Dim cycle As XmlNode = dom.SelectSingleNode("//CYCLE")

            m_strName = cycle.Attributes("name").Value
            ' Val reads the leading number of the attribute and the result is stored as text, so
            ' "12abc" becomes "12" and a non-numeric id becomes "0".
            m_lId = Val(cycle.Attributes("id").Value)
            m_strTranslatedName = cycle.Attributes("translatedname").Value
            m_strAppName = cycle.Attributes("application").Value
            estadosxml = cycle.SelectSingleNode("//STATES").SelectNodes("./STATE")
            Dim orden As Byte = 0

            For i = 0 To estadosxml.Count - 1
                estadoxml = estadosxml.Item(i)
                estado = New cEstado(Me, estadoxml.Attributes("name").Value, estadoxml.Attributes("translatedname").Value)
                ' When either coordinate is missing, SetPos is not called and the state keeps the
                ' position cEstado gives it.
                If (estadoxml.Attributes("x") Is Nothing) Or (estadoxml.Attributes("y") Is Nothing) Then
                    estadoxml.Attributes.Append(dom.CreateAttribute("x"))
                    estadoxml.Attributes("x").Value = x + i * y
                Else
                    estado.SetPos(CLng(estadoxml.Attributes("x").Value), CLng(estadoxml.Attributes("y").Value))
                End If
                ' The fallback counter advances only for states without an order attribute, so
                ' three such states get 1, 2 and 3 even if others carry explicit orders;
                ' ReordenarEstados later renumbers everything.
                If estadoxml.Attributes("order") Is Nothing Then
                    orden = orden + 1
                    estado.Order = orden
                Else
                    estado.Order = estadoxml.Attributes("order").Value
                End If
                ' Without the attribute, the state whose raw order is 1 becomes initial. With the
                ' attribute, only "1" calls LevantaInicial; any other value leaves Inicial as the
                ' constructor set it.
                If estadoxml.Attributes("inicial") Is Nothing Then
                    If estado.Order = 1 Then
                        estado.Inicial = True
                    Else
                        estado.Inicial = False
                    End If
                ElseIf estadoxml.Attributes("inicial").Value = "1" Then
                    estado.LevantaInicial()
                End If
                If estadoxml.Attributes("tooltip") Is Nothing Then
                    estado.Tooltip = ""
                Else
                    estado.Tooltip = estadoxml.Attributes("tooltip").Value
                End If
                If Not estadoxml.Attributes("color") Is Nothing Then
                    ' The stored colour is hex without a leading hash, so "FF0000" becomes
                    ' "#FF0000" before parsing.
                    estado.Color = ColorTranslator.FromHtml("#" & estadoxml.Attributes("color").Value.ToString)
                End If
                ' States are keyed by their name attribute, which is what the source, destination
                ' and state attributes refer to later; a duplicate name raises an error and aborts
                ' the load.
                Estados.Add(estado, estadoxml.Attributes("name").Value)
                estado.Nuevo = False
                estado.Modificado = False
                estado.Eliminado = False
            Next
            ' Runs before the transitions are built, so the states are already in final order and
            ' numbered 1 to n.
            Call ReordenarEstados()
            transxml = cycle.SelectSingleNode("//TRANSITIONS").SelectNodes("./TRANSITION")
            For i = 0 To transxml.Count - 1
                transicionxml = transxml.Item(i)
                textotransicion = transicionxml.Attributes("translatedname").Value
                textos_ejecucion = transicionxml.SelectNodes("./TEXECUTED")
                textoejecuciones = ""
                For j = 0 To textos_ejecucion.Count - 1
                    textoejecucion = textos_ejecucion.Item(j)
                    ' CDate parses the timestamp with the current culture. en-US gets the short
                    ' date, any other culture the long date, each followed by the localized "at"
                    ' word and the short time.
                    fecha = CDate(textoejecucion.Attributes("on").Value)
                    If System.Threading.Thread.CurrentThread.CurrentCulture.Name = "en-US" Then
                        textoFecha = fecha.ToShortDateString & " " & _localization.GetString("IDS_AT") & " " & fecha.ToShortTimeString
                    Else
                        textoFecha = fecha.ToLongDateString & " " & _localization.GetString("IDS_AT") & " " & fecha.ToShortTimeString
                    End If

                    ' VB strings have no escape sequences, so each "\n" here is the two characters
                    ' backslash and n, not a line break. Each execution appends its date and then
                    ' its author, both preceded by that marker.
                    textoejecuciones = textoejecuciones & "\n" & textoFecha & "\n" & textoejecucion.Attributes("by").Value
                Next
                ' The source and destination are looked up by key in Estados, so a transition
                ' naming an unknown state raises an error and the load stops there.
                trans = New cTransicion(Me, Estados.Item(transicionxml.Attributes("source").Value), Estados.Item(transicionxml.Attributes("destination").Value), transicionxml.Attributes("name").Value, textotransicion, textoejecuciones)
                ' Any recorded execution marks the transition as executed and both of its end
                ' states as used.
                If textos_ejecucion.Count > 0 Then
                    trans.Ejecutada = True
                    trans.Origen.Utilizado = True
                    trans.Destino.Utilizado = True
                End If
                ' Missing optional attributes get fixed defaults: the tooltip and both autoexec
                ' parameters become empty, while autoexec, preguntarfecha and autopublicar become
                ' "none". PersistToXML writes all of them back, so a round trip makes the defaults
                ' explicit.
                If transicionxml.Attributes("tooltip") Is Nothing Then
                    trans.Tooltip = ""
                Else
                    trans.Tooltip = transicionxml.Attributes("tooltip").Value
                End If
                If transicionxml.Attributes("autoexec") Is Nothing Then
                    trans.AutoExecType = "none"
                Else
                    trans.AutoExecType = transicionxml.Attributes("autoexec").Value
                End If

                If transicionxml.Attributes("autoexec_p1") Is Nothing Then
                    trans.AutoExecParam1 = ""
                Else
                    trans.AutoExecParam1 = transicionxml.Attributes("autoexec_p1").Value
                End If

                If transicionxml.Attributes("autoexec_p2") Is Nothing Then
                    trans.AutoExecParam2 = ""
                Else
                    trans.AutoExecParam2 = transicionxml.Attributes("autoexec_p2").Value
                End If
                If transicionxml.Attributes("preguntarfecha") Is Nothing Then
                    trans.PreguntarFecha = "none"
                Else
                    trans.PreguntarFecha = transicionxml.Attributes("preguntarfecha").Value
                End If
                If transicionxml.Attributes("autopublicar") Is Nothing Then
                    trans.AutoPublicar = "none"
                Else
                    trans.AutoPublicar = transicionxml.Attributes("autopublicar").Value
                End If
                ' Flags are reset after insertion so a freshly loaded transition counts as neither
                ' new, modified nor deleted.
                Transiciones.Add(trans, transicionxml.Attributes("name").Value)
                trans.Nueva = False
                trans.Modificada = False
                trans.Eliminada = False
                textos_ejecucion = Nothing
                textoejecucion = Nothing
            Next

            ' Looked up last, after all states exist; a new cycle has none. Dibujar runs only if
            ' the whole load got this far.
            If cycle.Attributes("state").Value <> "" Then EstadoActual = Estados.Item(cycle.Attributes("state").Value)
            Dibujar()

Finalizar:

            trans = Nothing
            estado = Nothing
            estadosxml = Nothing
            estadoxml = Nothing
            transxml = Nothing
            transicionxml = Nothing
            cycle = Nothing
            If Err.Number <> 0 Then Throw Err.GetException()
        End Sub


        Friend Function PersistToXML() As String
            ' Any error jumps to Finalizar, which still returns dom.OuterXml, so a failure yields
            ' the XML built up to that point instead of raising.
            On Error GoTo Finalizar
            Dim dom As New XmlDocument

            Dim xndCurrent As XmlNode
            Dim root As XmlNode
            Dim statesroot As XmlNode
            Dim transitionsroot As XmlNode

            Dim estado As cEstado
            Dim trans As cTransicion

            ' The CYCLE element carries the same name, id, translatedname, application and state
            ' attributes that RestoreFromXML reads, so the output can be loaded again.
            xndCurrent = dom.CreateNode(Xml.XmlNodeType.Element, "CYCLE", "")
            xndCurrent.Attributes.Append(dom.CreateAttribute("name"))
            xndCurrent.Attributes("name").Value = m_strName

            xndCurrent.Attributes.Append(dom.CreateAttribute("id"))
            xndCurrent.Attributes("id").Value = m_lId

            xndCurrent.Attributes.Append(dom.CreateAttribute("translatedname"))
            xndCurrent.Attributes("translatedname").Value = m_strTranslatedName

            xndCurrent.Attributes.Append(dom.CreateAttribute("application"))
            xndCurrent.Attributes("application").Value = m_strAppName

            xndCurrent.Attributes.Append(dom.CreateAttribute("state"))
            ' An empty state attribute stands for no current state; RestoreFromXML skips the
            ' lookup in that case.
            If EstadoActual Is Nothing Then
                xndCurrent.Attributes("state").Value = ""
            Else
                xndCurrent.Attributes("state").Value = EstadoActual.Id
            End If

            root = xndCurrent
            dom.AppendChild(xndCurrent)

            xndCurrent = dom.CreateNode(Xml.XmlNodeType.Element, "STATES", "")
            root.AppendChild(xndCurrent)
            statesroot = xndCurrent

            ' Live states are written in collection order, which after ReordenarEstados is order 1
            ' to n.
            For Each estado In Estados
                xndCurrent = dom.CreateNode(Xml.XmlNodeType.Element, "STATE", "")

                xndCurrent.Attributes.Append(dom.CreateAttribute("name"))
                xndCurrent.Attributes("name").Value = estado.Id

                xndCurrent.Attributes.Append(dom.CreateAttribute("order"))
                xndCurrent.Attributes("order").Value = estado.Order

                xndCurrent.Attributes.Append(dom.CreateAttribute("inicial"))
                If estado.Inicial Then
                    xndCurrent.Attributes("inicial").Value = "1"
                Else
                    xndCurrent.Attributes("inicial").Value = "0"
                End If

                xndCurrent.Attributes.Append(dom.CreateAttribute("new"))
                If estado.Nuevo Then
                    xndCurrent.Attributes("new").Value = "1"
                Else
                    xndCurrent.Attributes("new").Value = "0"
                End If

                xndCurrent.Attributes.Append(dom.CreateAttribute("modified"))
                If estado.Modificado Then
                    xndCurrent.Attributes("modified").Value = "1"
                Else
                    xndCurrent.Attributes("modified").Value = "0"
                End If

                xndCurrent.Attributes.Append(dom.CreateAttribute("deleted"))
                ' Items in the live lists are always written with deleted="0"; only the deleted
                ' sections below use "1".
                xndCurrent.Attributes("deleted").Value = "0"

                xndCurrent.Attributes.Append(dom.CreateAttribute("x"))
                ' CInt rounds the Single coordinates to whole pixels, with .5 going to the nearest
                ' even number.
                xndCurrent.Attributes("x").Value = CInt(estado.X)

                xndCurrent.Attributes.Append(dom.CreateAttribute("y"))
                xndCurrent.Attributes("y").Value = CInt(estado.Y)

                xndCurrent.Attributes.Append(dom.CreateAttribute("translatedname"))
                xndCurrent.Attributes("translatedname").Value = estado.Text

                xndCurrent.Attributes.Append(dom.CreateAttribute("tooltip"))
                xndCurrent.Attributes("tooltip").Value = estado.Tooltip

                xndCurrent.Attributes.Append(dom.CreateAttribute("color"))
                xndCurrent.Attributes("color").Value = estado.HexColor

                statesroot.AppendChild(xndCurrent)
            Next
            xndCurrent = dom.CreateNode(Xml.XmlNodeType.Element, "TRANSITIONS", "")
            root.AppendChild(xndCurrent)
            transitionsroot = xndCurrent
            ' The transitions section carries the autoexec, preguntarfecha and autopublicar
            ' settings along with the flags, so nothing RestoreFromXML reads is lost.
            For Each trans In Transiciones
                xndCurrent = dom.CreateNode(Xml.XmlNodeType.Element, "TRANSITION", "")
                xndCurrent.Attributes.Append(dom.CreateAttribute("source"))
                xndCurrent.Attributes("source").Value = trans.Origen.Id

                xndCurrent.Attributes.Append(dom.CreateAttribute("destination"))
                xndCurrent.Attributes("destination").Value = trans.Destino.Id

                xndCurrent.Attributes.Append(dom.CreateAttribute("name"))
                xndCurrent.Attributes("name").Value = trans.id

                xndCurrent.Attributes.Append(dom.CreateAttribute("new"))
                If trans.Nueva Then
                    xndCurrent.Attributes("new").Value = "1"
                Else
                    xndCurrent.Attributes("new").Value = "0"
                End If

                xndCurrent.Attributes.Append(dom.CreateAttribute("modified"))
                If trans.Modificada Then
                    xndCurrent.Attributes("modified").Value = "1"
                Else
                    xndCurrent.Attributes("modified").Value = "0"
                End If

                xndCurrent.Attributes.Append(dom.CreateAttribute("deleted"))
                xndCurrent.Attributes("deleted").Value = "0"

                xndCurrent.Attributes.Append(dom.CreateAttribute("translatedname"))
                ' The base text is written, not the displayed text, so the execution history is
                ' not saved into the name.
                xndCurrent.Attributes("translatedname").Value = trans.TextoBase

                xndCurrent.Attributes.Append(dom.CreateAttribute("tooltip"))
                xndCurrent.Attributes("tooltip").Value = trans.Tooltip

                xndCurrent.Attributes.Append(dom.CreateAttribute("autoexec"))
                xndCurrent.Attributes("autoexec").Value = trans.AutoExecType

                xndCurrent.Attributes.Append(dom.CreateAttribute("autoexec_p1"))
                xndCurrent.Attributes("autoexec_p1").Value = trans.AutoExecParam1

                xndCurrent.Attributes.Append(dom.CreateAttribute("autoexec_p2"))
                xndCurrent.Attributes("autoexec_p2").Value = trans.AutoExecParam2

                xndCurrent.Attributes.Append(dom.CreateAttribute("preguntarfecha"))
                xndCurrent.Attributes("preguntarfecha").Value = trans.PreguntarFecha

                xndCurrent.Attributes.Append(dom.CreateAttribute("autopublicar"))
                xndCurrent.Attributes("autopublicar").Value = trans.AutoPublicar
                transitionsroot.AppendChild(xndCurrent)
            Next
            ' Deleted states keep only identity, flags, position and label, and have no order,
            ' colour or tooltip, since they are reported but never restored.
            xndCurrent = dom.CreateNode(Xml.XmlNodeType.Element, "DELETEDSTATES", "")
            root.AppendChild(xndCurrent)
            statesroot = xndCurrent

            For Each estado In EstadosBorrados
                xndCurrent = dom.CreateNode(Xml.XmlNodeType.Element, "STATE", "")

                xndCurrent.Attributes.Append(dom.CreateAttribute("name"))
                xndCurrent.Attributes("name").Value = estado.Id

                xndCurrent.Attributes.Append(dom.CreateAttribute("new"))
                If estado.Nuevo Then
                    xndCurrent.Attributes("new").Value = "1"
                Else
                    xndCurrent.Attributes("new").Value = "0"
                End If

                xndCurrent.Attributes.Append(dom.CreateAttribute("modified"))
                If estado.Modificado Then
                    xndCurrent.Attributes("modified").Value = "1"
                Else
                    xndCurrent.Attributes("modified").Value = "0"
                End If

                xndCurrent.Attributes.Append(dom.CreateAttribute("deleted"))
                xndCurrent.Attributes("deleted").Value = "1"

                xndCurrent.Attributes.Append(dom.CreateAttribute("x"))
                xndCurrent.Attributes("x").Value = CInt(estado.X)

                xndCurrent.Attributes.Append(dom.CreateAttribute("y"))
                xndCurrent.Attributes("y").Value = CInt(estado.Y)

                xndCurrent.Attributes.Append(dom.CreateAttribute("translatedname"))
                xndCurrent.Attributes("translatedname").Value = estado.Text

                statesroot.AppendChild(xndCurrent)
            Next
            xndCurrent = dom.CreateNode(Xml.XmlNodeType.Element, "DELETEDTRANSITIONS", "")
            root.AppendChild(xndCurrent)
            transitionsroot = xndCurrent

            ' Deleted transitions carry their endpoints, name, flags and label, but none of the
            ' autoexec or prompt settings.
            For Each trans In TransicionesBorradas
                xndCurrent = dom.CreateNode(Xml.XmlNodeType.Element, "TRANSITION", "")

                xndCurrent.Attributes.Append(dom.CreateAttribute("source"))
                xndCurrent.Attributes("source").Value = trans.Origen.Id

                xndCurrent.Attributes.Append(dom.CreateAttribute("destination"))
                xndCurrent.Attributes("destination").Value = trans.Destino.Id

                xndCurrent.Attributes.Append(dom.CreateAttribute("name"))
                xndCurrent.Attributes("name").Value = trans.id

                xndCurrent.Attributes.Append(dom.CreateAttribute("new"))
                If trans.Nueva Then
                    xndCurrent.Attributes("new").Value = "1"
                Else
                    xndCurrent.Attributes("new").Value = "0"
                End If

                xndCurrent.Attributes.Append(dom.CreateAttribute("modified"))
                If trans.Modificada Then
                    xndCurrent.Attributes("modified").Value = "1"
                Else
                    xndCurrent.Attributes("modified").Value = "0"
                End If

                xndCurrent.Attributes.Append(dom.CreateAttribute("deleted"))
                xndCurrent.Attributes("deleted").Value = "1"

                xndCurrent.Attributes.Append(dom.CreateAttribute("translatedname"))
                xndCurrent.Attributes("translatedname").Value = trans.TextoBase

                transitionsroot.AppendChild(xndCurrent)
            Next
Finalizar:
            xndCurrent = Nothing
            root = Nothing
            statesroot = Nothing
            transitionsroot = Nothing

            estado = Nothing
            trans = Nothing

            ' Reached both after a normal finish and after an error, so the function always
            ' returns a string.
            PersistToXML = dom.OuterXml
        End Function

        ''' <summary>
        ''' Produces a STATES document with only name, x and y for each live state, in the layout
        ''' that RestoreStatesLocationFromXML reads.
        ''' </summary>
        Friend Function PersistStatesLocationToXML() As String
            Dim dom As XmlDocument
            Dim xndCurrent As XmlNode
            Dim root As XmlNode
            Dim estado As cEstado
            Try
                dom = New XmlDocument()
                xndCurrent = dom.CreateNode(Xml.XmlNodeType.Element, "STATES", "")
                dom.AppendChild(xndCurrent)
                root = xndCurrent

                For Each estado In Estados
                    xndCurrent = dom.CreateNode(Xml.XmlNodeType.Element, "STATE", "")


                    xndCurrent.Attributes.Append(dom.CreateAttribute("name"))
                    xndCurrent.Attributes("name").Value = estado.Id

                    xndCurrent.Attributes.Append(dom.CreateAttribute("x"))
                    ' Coordinates go through CLng here, which rounds in the same way as the CInt
                    ' used by PersistToXML.
                    xndCurrent.Attributes("x").Value = CLng(estado.X)

                    xndCurrent.Attributes.Append(dom.CreateAttribute("y"))
                    xndCurrent.Attributes("y").Value = CLng(estado.Y)

                    root.AppendChild(xndCurrent)
                Next
                PersistStatesLocationToXML = dom.OuterXml

            Catch ex As Exception
                Throw
            Finally
                xndCurrent = Nothing
                root = Nothing
                estado = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Moves the named states to the stored coordinates. Any error while loading the document
        ''' is raised again, but the Finally block still renumbers the states.
        ''' </summary>
        Friend Sub RestoreStatesLocationFromXML(ByVal xml As String)
            Dim dom As New XmlDocument
            Dim estadosxml As XmlNodeList
            Dim estadoxml As XmlNode
            Dim estado As cEstado


            Try

                dom = New XmlDocument
                dom.XmlResolver = Nothing
                dom.LoadXml(xml)

                estadosxml = dom.SelectNodes("//STATES/STATE")

                For i As Integer = 0 To estadosxml.Count - 1
                    estadoxml = estadosxml.Item(i)
                    Try
                        ' An unknown name, a missing attribute or a non-numeric coordinate is
                        ' swallowed for that one state, which keeps its position while the others
                        ' are still moved.
                        estado = Estados.Item(estadoxml.Attributes("name").Value)
                        estado.SetPos(CLng(estadoxml.Attributes("x").Value), CLng(estadoxml.Attributes("y").Value), True)
                    Catch
                    End Try
                Next
            Catch ex As Exception
                Throw
            Finally
                ' Runs on success and on failure alike, so state orders are always 1 to n when the
                ' method exits.
                Call Me.ReordenarEstados()
                estadosxml = Nothing
                estadoxml = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds everything from the last loaded document, which drops every unsaved change
        ''' including the deleted lists; it does nothing if nothing was ever loaded.
        ''' </summary>
        Friend Sub DiscardChanges()
            If Not m_lastxml = "" Then
                RestoreFromXML(m_lastxml)
            End If
        End Sub

        ''' <summary>
        ''' Returns the id text that RestoreFromXML produced through Val, for example "0" when the
        ''' source attribute was not numeric.
        ''' </summary>
        Friend ReadOnly Property Id() As String
            Get
                Id = m_lId
            End Get
        End Property

        Friend ReadOnly Property Name() As String
            Get
                Name = m_strName
            End Get
        End Property

        Friend ReadOnly Property TranslatedName() As String
            Get
                TranslatedName = m_strTranslatedName
            End Get
        End Property

		''' <summary>
		''' The old Graphics is disposed first, so the caller must not use it afterwards. Unlike the
		''' constructor, this does not set the text rendering or smoothing modes on the new surface.
		''' </summary>
		Friend Sub SetTapiz(ByVal tapiz As Graphics)
            m_Plano.Tapiz.Dispose()
            m_Plano.Tapiz = tapiz
        End Sub

		''' <summary>
		''' Lays the states out in a zigzag grid: rows of maxcol cells 260 pixels wide and 150
		''' pixels tall, with every even row running right to left so consecutive states stay next
		''' to each other across row breaks. Then it repaints.
		''' </summary>
		Friend Sub ReposicionarEstados()
            Dim maxcol As Long

            Dim numeroestados As Long
            Dim numerolinea As Long
            Dim numerocolumna As Long

            ' With a visible width of 900, (900 - 100) \ 260 + 1 gives 4 columns; any width below
            ' 360 still allows at least one column.
            maxcol = CLng(Me.Plano.Tapiz.VisibleClipBounds.Width - 100) \ 260 + 1 'Anchura de cada estado + Anchura de cada flecha

            numeroestados = 0

            For Each estado As cEstado In Estados
                ' Rows count from 1. With maxcol = 4, the sixth state (index 5) falls in row 2,
                ' column 1.
                numerolinea = numeroestados \ maxcol + 1
                numerocolumna = numeroestados Mod maxcol
                ' Row 2 is reversed, so column 1 becomes 4 - 1 - 1 = 2, and the sixth state lands
                ' at x = 50 + 520 = 570, y = 15 + 300 = 315.
                If numerolinea Mod 2 = 0 Then
                    numerocolumna = maxcol - numerocolumna - 1
                End If
                estado.SetPos(50 + 260 * numerocolumna, 15 + numerolinea * 150, True)
                numeroestados = numeroestados + 1
            Next
            Call Dibujar()
        End Sub

        Friend Property NuevaTransicionEstadoOrigen() As cEstado
            Get
                Return m_nuevatransicionestadoorigen
            End Get
            Set(ByVal value As cEstado)
                ' Setting Nothing only clears the origin, so the preview arc keeps its last shape
                ' until the next origin is assigned.
                m_nuevatransicionestadoorigen = value
                If Not value Is Nothing Then
                    ' Shapes the preview arc from the origin circle toward a point 100 pixels
                    ' above its centre, then colours it red so it stands out from the real
                    ' transitions.
                    m_nuevatransicionestadoorigen.Circulo.ArcoA(New cPunto(Me.Plano, False, m_nuevatransicionestadoorigen.Circulo.Centro.X + 1, m_nuevatransicionestadoorigen.Circulo.Centro.Y - 100), True, True, NuevaTransicionArco)
                    NuevaTransicionArco.ColorContorno = Color.Red
                    NuevaTransicionArco.ColorRelleno = Color.Red
                    NuevaTransicionArco.ColorTexto = Color.Black
                    NuevaTransicionArco.GrosorContorno = 1
                End If
            End Set
        End Property


        ''' <summary>
        ''' The origin and destination are passed ByRef but never reassigned. The new transition is
        ''' added to Transiciones, flagged as new, and returned.
        ''' </summary>
        Friend Function CrearNuevaTransicion(ByRef origen As cEstado, ByRef destino As cEstado) As cTransicion
            Dim strNombreTmp As String
            Dim strTextoTmp As String
            Dim lNombreRenombre As Long
            Dim lTextorenombre As Long
            Dim ok As Boolean

            lNombreRenombre = 0
            ' Finds the lowest free TRANS_n id across live and deleted transitions. For example,
            ' with TRANS_1 and TRANS_3 taken, the result is TRANS_2.
            Do
                lNombreRenombre = lNombreRenombre + 1
                strNombreTmp = "TRANS_" & lNombreRenombre
                ok = True
                For Each trans As cTransicion In Transiciones
                    If trans.id = strNombreTmp Then
                        ok = False
                    End If
                Next
                For Each trans As cTransicion In TransicionesBorradas
                    If trans.id = strNombreTmp Then
                        ok = False
                    End If
                Next
            Loop While ok = False

            lTextorenombre = 0
            ' The label search works the same way on TextoBase, using the localized "new
            ' transition" text followed by a number, so ids and labels are numbered independently.
            Do
                lTextorenombre = lTextorenombre + 1
                strTextoTmp = _localization.GetString("IDS_NUEVA_TRANSICION") & " " & lTextorenombre
                ok = True
                For Each trans As cTransicion In Transiciones
                    If trans.TextoBase = strTextoTmp Then
                        ok = False
                    End If
                Next
                For Each trans As cTransicion In TransicionesBorradas
                    If trans.TextoBase = strTextoTmp Then
                        ok = False
                    End If
                Next
            Loop While ok = False
            CrearNuevaTransicion = New cTransicion(Me, origen, destino, strNombreTmp, strTextoTmp, "")
            CrearNuevaTransicion.Nueva = True
            CrearNuevaTransicion.Modificada = False
            CrearNuevaTransicion.Eliminada = False
            ' The arc rectangle is refreshed only after insertion, and the function then returns
            ' the instance stored under the new id.
            Transiciones.Add(CrearNuevaTransicion, CrearNuevaTransicion.id)
            CrearNuevaTransicion.Arco.UpdateRectanguloArco()
            CrearNuevaTransicion = Transiciones.Item(CrearNuevaTransicion.id)
        End Function

		''' <summary>
		''' Moves the transition to the deleted list and removes it from its end states' TransOut
		''' and TransIn by id, so those collections must be keyed by transition id. Deleting the
		''' same transition twice raises an error, because its key is already in
		''' TransicionesBorradas.
		''' </summary>
		Friend Sub EliminarTransicion(ByRef trans As cTransicion)
            trans.Eliminada = True
            TransicionesBorradas.Add(trans, trans.id)
            Transiciones.Remove(trans.id)
            trans.Origen.TransOut.Remove(trans.id)
            trans.Destino.TransIn.Remove(trans.id)
        End Sub


		''' <summary>
		''' The default position is (100, 100). The new state gets an EST_n id and a numbered label,
		''' both unused across live and deleted states, and an order one above the current maximum.
		''' </summary>
		Friend Function CrearNuevoEstado(Optional ByVal x As Integer = 100, Optional ByVal y As Integer = 100) As cEstado
            Dim strNombreTmp As String
            Dim strTextoTmp As String
            Dim lNombreRenombre As Long
            Dim lTextorenombre As Long
            Dim ok As Boolean

            lNombreRenombre = 0
            Do
                lNombreRenombre = lNombreRenombre + 1
                strNombreTmp = "EST_" & lNombreRenombre
                ok = True
                For Each estado As cEstado In Estados
                    If estado.Id = strNombreTmp Then
                        ok = False
                    End If
                Next
                For Each estado As cEstado In EstadosBorrados
                    If estado.Id = strNombreTmp Then
                        ok = False
                    End If
                Next
            Loop While ok = False

            lTextorenombre = 0
            Do
                lTextorenombre = lTextorenombre + 1
                strTextoTmp = _localization.GetString("IDS_NUEVO_ESTADO") & " " & lTextorenombre
                ok = True
                For Each estado As cEstado In Estados
                    If estado.Text = strTextoTmp Then
                        ok = False
                    End If
                Next
                For Each estado As cEstado In EstadosBorrados
                    If estado.Text = strTextoTmp Then
                        ok = False
                    End If
                Next
            Loop While ok = False

            ' With no states the maximum stays 0, so the first state gets order 1. Orders are
            ' Byte, so they cannot go past 255.
            Dim maxorden As Byte = 0
            For Each estado As cEstado In Estados
                If estado.Order > maxorden Then
                    maxorden = estado.Order
                End If
            Next
            maxorden = maxorden + 1

            CrearNuevoEstado = New cEstado(Me, strNombreTmp, strTextoTmp)
            CrearNuevoEstado.Order = maxorden
            Estados.Add(CrearNuevoEstado, CrearNuevoEstado.Id)

            ' The state is already in Estados when SetPos is tried. Each refusal moves the point
            ' one pixel down and to the right, so a rejected (100, 100) is tried next at (101,
            ' 101), until a position is accepted.
            Do While Not CrearNuevoEstado.SetPos(x, y)
                x = x + 1
                y = y + 1
            Loop

            ' The flags are set after positioning, so the moves made while placing the state do
            ' not leave it marked as modified.
            CrearNuevoEstado.Nuevo = True
            CrearNuevoEstado.Modificado = False
            CrearNuevoEstado.Eliminado = False
        End Function

        ''' <summary>
        ''' Moves the state to the deleted list and then deletes every incoming and outgoing
        ''' transition through EliminarTransicion, so they are reported as deleted too and no live
        ''' transition is left pointing at a removed state.
        ''' </summary>
        Friend Sub EliminarEstado(ByRef state As cEstado)
            state.Eliminado = True
            EstadosBorrados.Add(state, state.Id)
            Estados.Remove(state.Id)
            For Each trans As cTransicion In state.TransIn
                EliminarTransicion(trans)
            Next
            For Each trans As cTransicion In state.TransOut
                EliminarTransicion(trans)
            Next
        End Sub

    End Class

End Namespace
