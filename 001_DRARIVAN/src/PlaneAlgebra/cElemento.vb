' Models drawable plane figures (circles, arcs and points) that share naming, hit-testing and
' styling through the abstract cElemento and draw onto the Graphics held by their cPlano. Each
' element gets a default name from a per-class shared counter during base construction, and
' subclasses then override some default styles. A circle keeps its position in an inner cPunto and
' re-measures its label on the plane's Graphics whenever X or Y is set, so the plane's Tapiz must
' be assigned before any circle or arc is constructed. Arcs are circles plus start and sweep
' angles in degrees. cCirculo.ArcoA computes an arc linking a circle to another circle or to a
' point, and cArco.Conectar2Circulos writes that result into an existing arc.
Imports System.Drawing

Namespace PlaneAlgebra
    ''' <summary>
    ''' Abstract base for plane figures: holds the owning plane, the name and text label, the
    ''' hit-test tolerance and three parallel style sets (normal, Alterno, Seleccionado) with their
    ''' flags. The type tests below compare the exact runtime type.
    ''' </summary>
    Friend MustInherit Class cElemento
        Friend Nombre As String
        Friend Text As String
        ''' <summary>
        ''' Tolerance in pixels used by the point and arc hit tests (default 10); the circle hit
        ''' test does not read it.
        ''' </summary>
        Friend DistanciaDeSeleccion As Single
        Friend DibujarNombre As Boolean
        Friend Alterno As Boolean
        Friend Seleccionado As Boolean

        Friend ColorRelleno As Color
        Friend GrosorContorno As Integer
        Friend GrosorContornoAlterno As Integer
        Friend GrosorContornoSeleccionado As Integer
        Friend ColorContorno As Color
        Friend ColorContornoAlterno As Color
        Friend ColorContornoSeleccionado As Color
        Friend ColorTexto As Color
        Friend ColorTextoAlterno As Color
        Friend ColorTextoSeleccionado As Color
        Friend Font As String
        Friend FontAlterno As String
        Friend FontSeleccionado As String
        Friend FontSize As Integer
        Friend FontSizeAlterno As Integer
        Friend FontSizeSeleccionado As Integer
        Friend FontStyle As Drawing.FontStyle
        Friend FontStyleAlterno As Drawing.FontStyle
        Friend FontStyleSeleccionado As Drawing.FontStyle


        ''' <summary>
        ''' Plane whose Tapiz every Dibujar and text-measuring call uses; set once in the
        ''' constructor.
        ''' </summary>
        Protected m_MiPlano As cPlano
        ''' <summary>
        ''' Set once a name has been assigned, so repeated AutoNombrar calls return the same name
        ''' instead of consuming another counter number.
        ''' </summary>
        Protected m_autonombrado As Boolean

        ''' <summary>
        ''' Overrides assign Nombre from a shared per-class counter when not yet named and return
        ''' it; called from the base constructor.
        ''' </summary>
        Friend MustOverride Function AutoNombrar() As String
        Friend MustOverride Sub Dibujar()
        ''' <summary>
        ''' Reference position: the centre for circles and arcs, the coordinates for points.
        ''' </summary>
        Friend MustOverride Property X() As Single
        Friend MustOverride Property Y() As Single

        ''' <summary>
        ''' Hit test in plane coordinates; each subclass decides what counts as a hit.
        ''' </summary>
        Friend MustOverride Function EsPuntoInterior(ByVal x As Integer, ByVal y As Integer) As Boolean

        ''' <summary>
        ''' AutoNombrar runs here before the subclass constructor body and its field initializers,
        ''' so overrides may only rely on shared counters and m_autonombrado. Default styles are
        ''' assigned after naming, and subclasses change some of them after MyBase.New returns.
        ''' </summary>
        Friend Sub New(ByVal plano As cPlano, Optional ByVal autonombrar As Boolean = True)
            m_MiPlano = plano
            ' Cleared first so the override's guard lets it assign a name.
            m_autonombrado = False

            If autonombrar = True Then
                Me.AutoNombrar()
                m_autonombrado = True
            End If

            Me.ColorRelleno = Color.LightYellow
            Me.GrosorContorno = 1
            Me.GrosorContornoAlterno = 2
            Me.GrosorContornoSeleccionado = 2
            Me.ColorContorno = Color.Black
            Me.ColorContornoAlterno = Color.DarkRed
            Me.ColorContornoSeleccionado = Color.Black
            Me.ColorTexto = Color.Black
            Me.ColorTextoAlterno = Color.DarkRed
            Me.ColorTextoSeleccionado = Color.Black
            Me.DistanciaDeSeleccion = 10
            Me.Font = "Tahoma"
            Me.FontAlterno = "Tahoma"
            Me.FontSeleccionado = "Tahoma"
            Me.FontSize = 8
            Me.FontSizeAlterno = 8
            Me.FontSizeSeleccionado = 8
            Me.FontStyle = Drawing.FontStyle.Regular
            Me.FontStyleAlterno = Drawing.FontStyle.Bold
            Me.FontStyleSeleccionado = Drawing.FontStyle.Bold
            Me.DibujarNombre = True
            Me.Alterno = False
            Me.Seleccionado = False
        End Sub

        Friend ReadOnly Property MiPlano() As cPlano
            Get
                Return m_MiPlano
            End Get
        End Property

        ''' <summary>
        ''' Text takes precedence when not empty; VB string equality treats Nothing as an empty
        ''' string, so an unset Text also falls back to Nombre.
        ''' </summary>
        Friend ReadOnly Property NameOrText() As String
            Get
                If Me.Text = "" Then
                    Return Nombre
                Else
                    Return Text
                End If
            End Get
        End Property

        ''' <summary>
        ''' Exact type comparison: a cArco, although derived from cCirculo, returns False here, and
        ''' AsCirculo throws for it.
        ''' </summary>
        Friend Function IsCirculo() As Boolean
            Return Me.GetType Is GetType(cCirculo)
        End Function

        ''' <summary>
        ''' Downcast guarded by the matching Is check; any other type, subclasses included, gets an
        ''' ArgumentException.
        ''' </summary>
        Friend Function AsCirculo() As cCirculo
            If Me.IsCirculo Then
                Return DirectCast(Me, cCirculo)
            Else
                Throw New System.ArgumentException("cElemento.Se solicitó un elemento como círculo que no es un círculo")
            End If
        End Function

        Friend Function IsArco() As Boolean
            Return Me.GetType Is GetType(cArco)
        End Function

        Friend Function AsArco() As cArco
            If Me.IsArco Then
                Return DirectCast(Me, cArco)
            Else
                Throw New System.ArgumentException("cElemento.Se solicitó un elemento como arco que no es un arco")
            End If
        End Function

        Friend Function IsPunto() As Boolean
            Return Me.GetType Is GetType(cPunto)
        End Function

        Friend Function AsPunto() As cPunto
            If Me.IsPunto Then
                Return DirectCast(Me, cPunto)
            Else
                Throw New System.ArgumentException("cElemento.Se solicitó un elemento como punto que no es un punto")
            End If
        End Function

        Friend Function IsVector() As Boolean
            Return Me.GetType Is GetType(cVector)
        End Function

        Friend Function AsVector() As cVector
            If Me.IsVector Then
                Return DirectCast(Me, cVector)
            Else
                Throw New System.ArgumentException("cElemento.Se solicitó un elemento como vector que no es un vector")
            End If
        End Function

        Friend Function IsPoligono() As Boolean
            Return Me.GetType Is GetType(cPoligono)
        End Function

        Friend Function AsPoligono() As cPoligono
            If Me.IsPoligono Then
                Return DirectCast(Me, cPoligono)
            Else
                Throw New System.ArgumentException("cElemento.Se solicitó un elemento como polígono que no es un polígono")
            End If
        End Function

    End Class

    ''' <summary>
    ''' Circle defined by a centre point and a radius, with a cached label rectangle centred on the
    ''' centre.
    ''' </summary>
    Friend Class cCirculo : Inherits cElemento

        ''' <summary>
        ''' Layout box for the label; recomputed by UpdateRectanguloCirculo on every move and before
        ''' drawing, and by UpdateRectanguloArco in arcs.
        ''' </summary>
        Friend rectangulo As RectangleF = New RectangleF
        ''' <summary>
        ''' Label wrap width, kept equal to the diameter by the radio setter (70 for the default
        ''' radius 35).
        ''' </summary>
        Friend anchotexto As Single

        ''' <summary>
        ''' Writing coordinates through this field or through Centro moves the circle without
        ''' refreshing rectangulo; Dibujar recomputes it anyway.
        ''' </summary>
        Friend m_centro As cPunto
        Private m_radio As Single
        ''' <summary>
        ''' Shared across all circles in the process, so names keep increasing across planes.
        ''' </summary>
        Private Shared ultimocirculo As Integer

        ''' <summary>
        ''' Passes autonombrar False for the centre so it takes no point number. Setting X and Y
        ''' measures text on MiPlano.Tapiz, which must therefore already be assigned.
        ''' </summary>
        Friend Sub New(ByVal plano As cPlano, Optional ByVal autonombrar As Boolean = True)
            MyBase.New(plano, autonombrar)
            Me.m_centro = New cPunto(Me.MiPlano, False, 100, 100)
            ' Radius is set before X and Y so the measurement they trigger already uses the
            ' 70-pixel wrap width.
            Me.radio = 35
            Me.anchotexto = 2 * Me.radio
            Me.X = 100
            Me.Y = 100

            Me.ColorContorno = Color.Black
        End Sub

        ''' <summary>
        ''' Measures the label wrapped at anchotexto minus 4 and centres the box on the centre,
        ''' shifted 2 pixels right. Example: centre (100,100) and a measured size of 40 by 14 give X
        ''' = 100 - 20 + 2 = 82 and Y = 93.
        ''' </summary>
        Private Sub UpdateRectanguloCirculo()
            Dim fuente As New Drawing.Font(Me.Font, Me.FontSize, Me.FontStyle)
            Dim formato As New Drawing.StringFormat()
            Dim tamanio As New SizeF

            formato.Alignment = StringAlignment.Center
            tamanio = Me.MiPlano.Tapiz.MeasureString(Me.NameOrText, fuente, CInt(anchotexto - 4), formato)

            rectangulo.X = Me.X - tamanio.Width / 2 + 2
            rectangulo.Y = Me.Y - tamanio.Height / 2
            rectangulo.Width = tamanio.Width
            rectangulo.Height = tamanio.Height

            fuente.Dispose()
            formato.Dispose()
        End Sub

        Friend Overrides Property X() As Single
            Get
                Return m_centro.X
            End Get
            Set(ByVal value As Single)
                ' Each coordinate change re-measures the label, so it needs a live Tapiz.
                m_centro.X = value
                UpdateRectanguloCirculo()
            End Set
        End Property

        Friend Overrides Property Y() As Single
            Get
                Return m_centro.Y
            End Get
            Set(ByVal value As Single)
                m_centro.Y = value
                UpdateRectanguloCirculo()
            End Set
        End Property

        ''' <summary>
        ''' Renames the shared centre point on every read and returns that same instance, not a
        ''' copy.
        ''' </summary>
        Friend ReadOnly Property Centro() As cPunto
            Get
                m_centro.Nombre = "Centro " & Me.Nombre
                Return m_centro
            End Get
        End Property

        Friend Property radio() As Single
            Get
                Return m_radio
            End Get
            Set(ByVal value As Single)
                ' Only anchotexto follows the radius here; rectangulo is refreshed on the next
                ' move or draw.
                m_radio = value
                Me.anchotexto = 2 * Me.radio
            End Set
        End Property

        ''' <summary>
        ''' &amp; binds looser than +, so ultimocirculo + 1 is added before concatenation: the first
        ''' circle becomes C1 and the counter becomes 1.
        ''' </summary>
        Friend Overrides Function AutoNombrar() As String
            If Not Me.m_autonombrado Then
                Me.Nombre = "C" & cCirculo.ultimocirculo + 1
                cCirculo.ultimocirculo += 1
                Me.m_autonombrado = True
            End If
            Return Me.Nombre
        End Function

        ''' <summary>
        ''' Fills, then outlines so the outline sits over the fill, then draws the label last; the
        ''' rectangle is recomputed first because text, font or size may have changed since the last
        ''' move.
        ''' </summary>
        Friend Overrides Sub Dibujar()
            Dim lapiz1 As New Pen(Me.ColorContorno, Me.GrosorContorno)
            Dim pincel1 As New SolidBrush(Me.ColorRelleno)
            Dim pincel2 As New SolidBrush(Me.ColorTexto)
            Dim fuente As New Drawing.Font(Me.Font, Me.FontSize, Me.FontStyle)
            Dim formato As New Drawing.StringFormat()

            ' Bounding square of side 2·radio: centre (100,100) with radius 35 gives (65,65) and
            ' 70 by 70.
            Me.MiPlano.Tapiz.FillEllipse(pincel1, Me.X - Me.radio, Me.Y - Me.radio, 2 * Me.radio, 2 * Me.radio)
            Me.MiPlano.Tapiz.DrawEllipse(lapiz1, Me.X - Me.radio, Me.Y - Me.radio, 2 * Me.radio, 2 * Me.radio)
            If Me.DibujarNombre = True Then
                formato.Alignment = StringAlignment.Center
                UpdateRectanguloCirculo()
                Me.MiPlano.Tapiz.DrawString(Me.NameOrText, fuente, pincel2, Me.rectangulo, formato)
            End If
            lapiz1.Dispose()
            pincel1.Dispose()
            pincel2.Dispose()
            fuente.Dispose()
            formato.Dispose()
        End Sub

        ''' <summary>
        ''' Strict inequality, so points exactly on the outline do not count, and no selection
        ''' tolerance is added.
        ''' </summary>
        Friend Overrides Function EsPuntoInterior(ByVal x As Integer, ByVal y As Integer) As Boolean
            Return (Math.Sqrt((x - Me.X) ^ 2 + (y - Me.Y) ^ 2) < Me.radio)
        End Function

        ''' <summary>
        ''' Gap between the two outlines: centres 100 apart with radii 35 each give 30; the value is
        ''' negative when the circles overlap.
        ''' </summary>
        Friend Function DistanciaA(ByVal target As cCirculo) As Single
            Return CSng(Math.Sqrt((target.X - Me.X) ^ 2 + (target.Y - Me.Y) ^ 2) - Me.radio - target.radio)
        End Function

        ''' <summary>
        ''' Distance from the outline, negative for points inside.
        ''' </summary>
        Friend Function DistanciaA(ByVal x As Single, ByVal y As Single) As Single
            Return CSng(Math.Sqrt((x - Me.X) ^ 2 + (y - Me.Y) ^ 2) - Me.radio)
        End Function

        ' Para dibujar el ciruclo al momento de creación y así ver cómo queda el arco
        Friend Sub DibujarArco(angulostart As Single, angulotrazo As Single)
            ' Uses a fixed black default-width pen, ignoring the element's styles, and changes no
            ' state.
            Dim lapiz1 As New Pen(Color.Black)
            Me.MiPlano.Tapiz.DrawArc(lapiz1, Me.X - Me.radio, Me.Y - Me.radio, _
                    2 * Me.radio, 2 * Me.radio, angulostart, angulotrazo)
            lapiz1.Dispose()
        End Sub

        ''' <summary>
        ''' Two candidate circles pass through this centre O and the destination centre D. Each has
        ''' its centre at the segment midpoint moved half the segment length perpendicular to it, on
        ''' either side, so each sees O and D 90 degrees apart. Both ends are trimmed by this
        ''' circle's radius (circuloDestino.radio is not read) so the arc runs between the outlines.
        ''' The candidate is picked by relative position or by clockwise, and is copied into UsaEste
        ''' when one is given.
        ''' </summary>
        Friend Function ArcoA(ByVal circuloDestino As cCirculo, Optional ByVal inteligente As Boolean = True, _
                              Optional ByVal clockwise As Boolean = True, Optional ByRef UsaEste As cArco = Nothing) As cArco

            Dim OX, OY, DX, DY As Single ' origin y destination
            Dim accoord, acangle, mitad, cicleradio As Single
            Dim Zarco1 As cArco = New cArco(Me.MiPlano, False)
            Dim Zarco2 As cArco = New cArco(Me.MiPlano, False)
            Dim ZARCO As cArco

            'Obtenemos los cinco datos con los que definimos el arco
            OX = Me.X
            OY = Me.Y
            DX = circuloDestino.X
            DY = circuloDestino.Y

            'Define el radio y los dos círculos para los posibles arcos
            cicleradio = CSng(Math.Sqrt((DX - OX) ^ 2 + (DY - OY) ^ 2) / 2)

            '1. Clockwise
            Zarco1.X = OX + (DX - OX) / 2 + (OY - DY) / 2
            ' Together with Zarco1.X above, the centre is the midpoint plus half of O→D rotated 90
            ' degrees. Example: O (0,0) and D (100,0) give (50,50) and radius 50·√2 ≈ 70.71, which
            ' is the distance to both O and D.
            Zarco1.Y = OY + (DY - OY) / 2 + (DX - OX) / 2
            Zarco1.radio = CSng(cicleradio * Math.Sqrt(2))

            '2. Anticlockwise
            Zarco2.X = OX + (DX - OX) / 2 + (DY - OY) / 2
            ' Mirror centre on the other side of the segment: (50,-50) in the same example.
            Zarco2.Y = OY + (DY - OY) / 2 + (OX - DX) / 2
            Zarco2.radio = CSng(cicleradio * Math.Sqrt(2))

            ' Direction from O to Zarco1's centre; adding 180 degrees later gives the angle of O
            ' as seen from that centre, 225 in the example.
            accoord = CSng(Math.Atan2(Zarco1.Y - OY, Zarco1.X - OX))
            ' Central angle of a chord of length radio on the arc circle, i.e. how far along the
            ' arc O's outline lies. Math.Asin returns NaN when radio exceeds twice the arc radius.
            ' Example: radio 35 and arc radius 70.71 give about 28.66 degrees.
            mitad = CSng(2 * Math.Asin(Me.radio / (2 * Zarco1.radio)))
            ' 90 degrees minus a trim at each end: 90 - 2·28.66 ≈ 32.68 in the example.
            acangle = CSng(Math.PI / 2 - 2 * mitad)
            accoord = accoord + mitad
            ' GDI+ angles are degrees measured clockwise from the x axis. Start = 225 + 28.66 ≈
            ' 253.66, so the arc ends near 286.34, short of D at 315 by the same trim.
            accoord = CSng(180 + accoord * 180 / Math.PI)
            acangle = CSng(acangle * 180 / Math.PI)
            Zarco1.AnguloStart = accoord
            Zarco1.AnguloTrazo = acangle
            ' Same start turned half a turn for the mirrored circle: 433.66, which the AnguloStart
            ' setter reduces to 73.66, just past D at 45 as seen from Zarco2's centre.
            Zarco2.AnguloStart = accoord + 180
            Zarco2.AnguloTrazo = acangle

            Zarco1.Nombre = "Clockwise"
            Zarco2.Nombre = "Anticlockwise"
            Zarco1.DibujarNombre = False
            Zarco2.DibujarNombre = False

            ' In both candidates the arrowhead ends up nearest D: Zarco1 draws it at its end
            ' point, Zarco2 at its start point.
            Zarco1.DibujarFlechaClockWise = True
            Zarco1.DibujarFlechaAntiClockWise = False
            Zarco2.DibujarFlechaAntiClockWise = True
            Zarco2.DibujarFlechaClockWise = False

            ' determinar que arco se escoge
            If inteligente = True Then
                ' Unless the origin lies more than 25 pixels above the destination (smaller Y), a
                ' left-to-right link takes Zarco1 and a right-to-left one takes Zarco2; the choice
                ' flips when the origin is clearly higher. Example: O (0,0) and D (100,0) pick
                ' Zarco1, whose centre lies below the segment, so the drawn part lies above it in
                ' y-down coordinates.
                If Me.Y >= circuloDestino.Y - 25 Then
                    If Me.X < circuloDestino.X Then
                        ZARCO = Zarco1
                    Else
                        ZARCO = Zarco2
                    End If
                Else
                    If Me.X < circuloDestino.X Then
                        ZARCO = Zarco2
                    Else
                        ZARCO = Zarco1
                    End If
                End If
            Else
                ' Without inteligente, clockwise picks the candidate directly.
                If clockwise = True Then
                    ZARCO = Zarco1
                Else
                    ZARCO = Zarco2
                End If
            End If
            ' Only geometry and arrow flags are copied, so UsaEste keeps its name, label and
            ' styles. Without UsaEste the caller gets a temporary arc named Clockwise or
            ' Anticlockwise with its label hidden.
            If UsaEste IsNot Nothing Then
                UsaEste.X = ZARCO.X
                UsaEste.Y = ZARCO.Y
                UsaEste.AnguloStart = ZARCO.AnguloStart
                UsaEste.AnguloTrazo = ZARCO.AnguloTrazo
                UsaEste.radio = ZARCO.radio
                UsaEste.DibujarFlechaAntiClockWise = ZARCO.DibujarFlechaAntiClockWise
                UsaEste.DibujarFlechaClockWise = ZARCO.DibujarFlechaClockWise
                Return UsaEste
            Else
                Return ZARCO
            End If

        End Function
        ''' <summary>
        ''' Same construction towards a point. Since a point has no radius, only the origin end is
        ''' trimmed, so the arc reaches the point itself.
        ''' </summary>
        Friend Function ArcoA(ByVal puntoDestino As cPunto, Optional ByVal inteligente As Boolean = True, _
                    Optional ByVal clockwise As Boolean = True, Optional ByRef UsaEste As cArco = Nothing) As cArco

            Dim OX, OY, DX, DY As Single ' origin y destination
            Dim accoord, acangle, mitad, cicleradio As Single
            Dim Zarco1 As cArco = New cArco(Me.MiPlano, False)
            Dim Zarco2 As cArco = New cArco(Me.MiPlano, False)
            Dim ZARCO As cArco

            'Obtenemos los cinco datos con los que definimos el arco
            OX = Me.X
            OY = Me.Y
            DX = puntoDestino.X
            DY = puntoDestino.Y

            ' From here on any exception, including one raised while a setter re-measures text,
            ' jumps to ErrorCalculo and the method returns Nothing.
            On Error GoTo ErrorCalculo
            'Define el radio y los dos círculos para los posibles arcos
            cicleradio = CSng(Math.Sqrt((DX - OX) ^ 2 + (DY - OY) ^ 2) / 2)

            '1. Clockwise
            Zarco1.X = OX + (DX - OX) / 2 + (OY - DY) / 2
            Zarco1.Y = OY + (DY - OY) / 2 + (DX - OX) / 2
            Zarco1.radio = CSng(cicleradio * Math.Sqrt(2))

            '2. Anticlockwise
            Zarco2.X = OX + (DX - OX) / 2 + (DY - OY) / 2
            Zarco2.Y = OY + (DY - OY) / 2 + (OX - DX) / 2
            Zarco2.radio = CSng(cicleradio * Math.Sqrt(2))

            accoord = CSng(Math.Atan2(Zarco1.Y - OY, Zarco1.X - OX))
            mitad = CSng(2 * Math.Asin(Me.radio / (2 * Zarco1.radio)))
            ' Only one trim: 90 - 28.66 ≈ 61.34 in the earlier example, so Zarco1 runs from 253.66
            ' to D at 315.
            acangle = CSng(Math.PI / 2 - mitad)
            accoord = accoord + mitad
            accoord = CSng(180 + accoord * 180 / Math.PI)
            acangle = CSng(acangle * 180 / Math.PI)
            ' Converted to degrees for the start offset of Zarco2 below.
            mitad = CSng(mitad * 180 / Math.PI)
            Zarco1.AnguloStart = accoord
            Zarco1.AnguloTrazo = acangle
            ' Shifting back by the trim makes Zarco2 start exactly at D: 433.66 - 28.66 = 405,
            ' stored as 45, and it ends at 106.34, short of O at 135.
            Zarco2.AnguloStart = accoord + 180 - mitad
            Zarco2.AnguloTrazo = acangle

            Zarco1.Nombre = "Clockwise"
            Zarco2.Nombre = "Anticlockwise"
            Zarco1.DibujarNombre = False
            Zarco2.DibujarNombre = False

            Zarco1.DibujarFlechaClockWise = True
            Zarco1.DibujarFlechaAntiClockWise = False
            Zarco2.DibujarFlechaAntiClockWise = True
            Zarco2.DibujarFlechaClockWise = False

            ' determinar que arco se escoge
            If inteligente = True Then
                If Me.Y >= puntoDestino.Y - 25 Then
                    If Me.X < puntoDestino.X Then
                        ZARCO = Zarco1
                    Else
                        ZARCO = Zarco2
                    End If
                Else
                    If Me.X < puntoDestino.X Then
                        ZARCO = Zarco2
                    Else
                        ZARCO = Zarco1
                    End If
                End If
            Else
                If clockwise = True Then
                    ZARCO = Zarco1
                Else
                    ZARCO = Zarco2
                End If
            End If
            If UsaEste IsNot Nothing Then
                UsaEste.X = ZARCO.X
                UsaEste.Y = ZARCO.Y
                UsaEste.AnguloStart = ZARCO.AnguloStart
                UsaEste.AnguloTrazo = ZARCO.AnguloTrazo
                UsaEste.radio = ZARCO.radio
                UsaEste.DibujarFlechaAntiClockWise = ZARCO.DibujarFlechaAntiClockWise
                UsaEste.DibujarFlechaClockWise = ZARCO.DibujarFlechaClockWise
                Return UsaEste
            Else
                Return ZARCO
            End If
' Reached only through the error handler, since both branches above return.
ErrorCalculo:
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' Arc of a circle: inherits centre, radius and label rectangle, adding start and sweep angles
    ''' in degrees as GDI+ DrawArc takes them, optional arrowheads and an inner or outer label.
    ''' </summary>
    Friend Class cArco : Inherits cCirculo

        Friend DibujarFlechaClockWise As Boolean
        Friend DibujarFlechaAntiClockWise As Boolean
        Friend DibujarNombreInterno As Boolean

        ''' <summary>
        ''' Defaults span 200 to 340 degrees.
        ''' </summary>
        Private m_AnguloStart As Single = 200
        Private m_AnguloTrazo As Single = 140


        ''' <summary>
        ''' Cached points reused by the properties below; each read overwrites their coordinates and
        ''' name, so a held reference changes on the next read.
        ''' </summary>
        Private m_PuntoInicial As cPunto
        Private m_PuntoFinal As cPunto
        Private m_PuntoMedioCuerda As cPunto
        Private m_PuntoMedioTangente As cPunto
        Private Shared ultimoarco As Integer

        ''' <summary>
        ''' The circle constructor has already set radius 35 and centre (100,100). Here the four
        ''' helper points are created unnamed and the colours turn blue. ColorRelleno is used for
        ''' the arrowheads, not to fill the arc.
        ''' </summary>
        Friend Sub New(ByVal plano As cPlano, Optional ByVal autonombrar As Boolean = True)
            MyBase.New(plano, autonombrar)
            Me.m_PuntoFinal = New cPunto(Me.MiPlano, False, 100, 100)
            Me.m_PuntoInicial = New cPunto(Me.MiPlano, False, 100, 100)
            Me.m_PuntoMedioCuerda = New cPunto(Me.MiPlano, False, 100, 100)
            Me.m_PuntoMedioTangente = New cPunto(Me.MiPlano, False, 100, 100)

            Me.DibujarFlechaClockWise = False
            Me.DibujarFlechaAntiClockWise = False
            Me.DibujarNombreInterno = True

            Me.ColorRelleno = Color.Blue
            Me.ColorContorno = Color.Blue
        End Sub

        ''' <summary>
        ''' Reshapes this arc in place through ArcoA with Me as UsaEste, keeping its name and
        ''' styles; neither circle is changed.
        ''' </summary>
        Friend Sub Conectar2Circulos(ByRef circuloOrigen As cCirculo, ByRef circuloDestino As cCirculo, Optional ByVal inteligente As Boolean = True, Optional ByVal clockwise As Boolean = True)
            circuloOrigen.ArcoA(circuloDestino, inteligente, clockwise, Me)
        End Sub

        ''' <summary>
        ''' Hits only near the drawn stroke: the polar angle of the point seen from the centre must
        ''' fall in the swept range, and its distance must lie in the band radio ±
        ''' DistanciaDeSeleccion.
        ''' </summary>
        Friend Overrides Function EsPuntoInterior(ByVal x As Integer, ByVal y As Integer) As Boolean
            Dim vtemp As New cVector(Me.MiPlano, False)
            Dim angulo As Single
            Dim pertenece As Boolean = False
            Dim tienemodulo As Boolean = False

            vtemp.X = Me.X
            vtemp.Y = Me.Y
            vtemp.Extremo.X = x
            vtemp.Extremo.Y = y
            angulo = vtemp.AnguloPolar

            ' A sweep crossing 360 splits the range: start 300 with sweep 100 accepts angles from
            ' 300 to 360 and from 0 to 40.
            If Me.AnguloStart + Me.AnguloTrazo > 360 Then
                pertenece = ((angulo >= Me.AnguloStart And angulo <= 360) Or _
                             (angulo >= 0 And angulo <= (Me.AnguloStart + Me.AnguloTrazo) Mod 360))
            Else
                pertenece = (angulo >= Me.AnguloStart And angulo <= (Me.AnguloStart + Me.AnguloTrazo))
            End If
            ' Strict band: radius 35 with tolerance 10 accepts distances strictly between 25 and
            ' 45.
            tienemodulo = (vtemp.Modulo > Me.radio - Me.DistanciaDeSeleccion And _
                            vtemp.Modulo < Me.radio + Me.DistanciaDeSeleccion)
            Return (pertenece And tienemodulo)
        End Function


        ''' <summary>
        ''' Values above 360 wrap (433.66 becomes 73.66), but negatives clamp to 0, so -30 becomes
        ''' 0, not 330.
        ''' </summary>
        Friend Property AnguloStart() As Single
            Get
                Return m_AnguloStart
            End Get
            Set(ByVal value As Single)
                If value > 360 Then
                    m_AnguloStart = value Mod 360
                Else
                    If value < 0 Then
                        m_AnguloStart = 0
                    Else
                        m_AnguloStart = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Clamped to 0..360, so a sweep never exceeds a full turn.
        ''' </summary>
        Friend Property AnguloTrazo() As Single
            Get
                Return m_AnguloTrazo
            End Get
            Set(ByVal value As Single)
                If value > 360 Then
                    m_AnguloTrazo = 360
                Else
                    If value < 0 Then
                        m_AnguloTrazo = 0
                    Else
                        m_AnguloTrazo = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Separate counter from circles: arcs are named Arc1, Arc2 and so on, and do not advance
        ''' the circle counter.
        ''' </summary>
        Friend Overrides Function AutoNombrar() As String
            If Not Me.m_autonombrado Then
                Me.Nombre = "Arc" & cArco.ultimoarco + 1
                cArco.ultimoarco += 1
                Me.m_autonombrado = True
            End If
            Return Me.Nombre
        End Function

        ''' <summary>
        ''' Draws only the stroke, with no fill. Literal backslash-n pairs in the label become line
        ''' breaks, since VB string literals have no escapes. The label is placed by
        ''' UpdateRectanguloArco rather than by the circle layout.
        ''' </summary>
        Friend Overrides Sub Dibujar()
            Dim lapiz1 As Drawing.Pen = New Pen(Me.ColorContorno, Me.GrosorContorno)
            Dim fuente As New Drawing.Font(Me.Font, Me.FontSize, Me.FontStyle)
            Dim pincel2 As SolidBrush = New SolidBrush(Me.ColorTexto)
            Dim formato As Drawing.StringFormat = New StringFormat

            Me.MiPlano.Tapiz.DrawArc(lapiz1, Me.X - Me.radio, Me.Y - Me.radio, _
                    2 * Me.radio, 2 * Me.radio, Me.m_AnguloStart, Me.m_AnguloTrazo)
            If Me.DibujarNombre = True Then
                Dim texto As String = NameOrText.Replace("\n", vbNewLine)
                formato.Alignment = StringAlignment.Center
                UpdateRectanguloArco()
                Me.MiPlano.Tapiz.DrawString(texto, fuente, pincel2, Me.rectangulo, formato)
            End If
            ' Both flags may be set, giving a head at each end.
            If Me.DibujarFlechaClockWise = True Then Me.DibujarPunta(True)
            If Me.DibujarFlechaAntiClockWise = True Then Me.DibujarPunta(False)
            lapiz1.Dispose()
            fuente.Dispose()
            pincel2.Dispose()
            formato.Dispose()
        End Sub

        ''' <summary>
        ''' Draws an arrowhead at PuntoFinal for clockwise, at PuntoInicial otherwise. A vector from
        ''' the centre to that end point gives the radial direction. Its length is set to largo, its
        ''' origin moved onto the end point and its polar angle turned 90 degrees (+90 for the end,
        ''' -90 for the start). cVector.Deslizar by -largo and cVector.DibujarPunta then draw the
        ''' head.
        ''' </summary>
        Friend Sub DibujarPunta(Optional ByVal clockwise As Boolean = True, _
                                    Optional ByVal largo As Single = 10, Optional ByVal ancho As Single = 6)
            Dim lavector As cVector = New cVector(Me.MiPlano, False)
            Dim puntoextremo As cPunto
            lavector.ColorRelleno = Me.ColorRelleno
            lavector.ColorContorno = Me.ColorContorno
            If clockwise = False Then
                puntoextremo = Me.PuntoInicial
            Else
                puntoextremo = Me.PuntoFinal
            End If
            lavector.X = Me.X
            lavector.Y = Me.Y
            lavector.Extremo.X = puntoextremo.X
            lavector.Extremo.Y = puntoextremo.Y


            lavector.Modulo = largo
            lavector.X = puntoextremo.X
            lavector.Y = puntoextremo.Y
            If clockwise = False Then
                lavector.AnguloPolar = lavector.AnguloPolar - 90
            Else
                lavector.AnguloPolar = lavector.AnguloPolar + 90
            End If
            lavector.Deslizar(CInt(-largo))
            lavector.DibujarPunta(largo, ancho, True)
        End Sub

        ''' <summary>
        ''' Draws the whole circle through cCirculo.Dibujar, filled with this arc's ColorRelleno and
        ''' labelled with the circle layout, which also overwrites rectangulo.
        ''' </summary>
        Friend Sub DibujarCirculo()
            MyBase.Dibujar()
        End Sub

        ''' <summary>
        ''' Computed on each read from centre, radius and AnguloStart. Example: centre (100,100),
        ''' radius 35 and start 200 give about (67.11, 88.03).
        ''' </summary>
        Friend ReadOnly Property PuntoInicial() As cPunto
            Get
                m_PuntoInicial.X = CSng(Me.X + Me.radio * Math.Cos(Me.AnguloStart * Math.PI / 180))
                m_PuntoInicial.Y = CSng(Me.Y + Me.radio * Math.Sin(Me.AnguloStart * Math.PI / 180))
                m_PuntoInicial.Nombre = "Ini " & Me.Nombre
                Return m_PuntoInicial
            End Get
        End Property

        ''' <summary>
        ''' Uses start plus sweep: 340 in the default case gives about (132.89, 88.03).
        ''' </summary>
        Friend ReadOnly Property PuntoFinal() As cPunto
            Get
                m_PuntoFinal.X = CSng(Me.X + Me.radio * Math.Cos((Me.AnguloStart + Me.AnguloTrazo) * Math.PI / 180))
                m_PuntoFinal.Y = CSng(Me.Y + Me.radio * Math.Sin((Me.AnguloStart + Me.AnguloTrazo) * Math.PI / 180))
                m_PuntoFinal.Nombre = "Fin " & Me.Nombre
                Return m_PuntoFinal
            End Get
        End Property

        ''' <summary>
        ''' Midpoint of the chord: (100, 88.03) in the default case; each read recomputes both
        ''' endpoints.
        ''' </summary>
        Friend ReadOnly Property PuntoMedioCuerda() As cPunto
            Get
                m_PuntoMedioCuerda.X = (Me.PuntoInicial.X + Me.PuntoFinal.X) / 2
                m_PuntoMedioCuerda.Y = (Me.PuntoInicial.Y + Me.PuntoFinal.Y) / 2
                m_PuntoMedioCuerda.Nombre = "Med " & Me.Nombre
                Return m_PuntoMedioCuerda
            End Get
        End Property

        ''' <summary>
        ''' Point on the arc at its middle angle. A vector from the centre to PuntoInicial has
        ''' length radio; its polar angle is then set to AnguloStart + AnguloTrazo/2 and its end
        ''' point copied.
        ''' </summary>
        Friend ReadOnly Property PuntoMedioTangente() As cPunto
            Get
                Dim vtemp As New cVector(Me.MiPlano, False)
                vtemp.X = Me.Centro.X
                vtemp.Y = Me.Centro.Y
                vtemp.Extremo.X = Me.PuntoInicial.X
                vtemp.Extremo.Y = Me.PuntoInicial.Y
                vtemp.AnguloPolar = Me.AnguloStart + Me.AnguloTrazo / 2

                m_PuntoMedioTangente.X = vtemp.Extremo.X
                m_PuntoMedioTangente.Y = vtemp.Extremo.Y
                m_PuntoMedioTangente.Nombre = "Tan " & Me.Nombre
                Return m_PuntoMedioTangente
            End Get
        End Property

        ''' <summary>
        ''' Straight distance between the endpoints, about 65.78 in the default case.
        ''' </summary>
        Friend ReadOnly Property Cuerda() As Single
            Get
                Return CSng(Math.Sqrt((Me.PuntoFinal.X - Me.PuntoInicial.X) ^ 2 + (Me.PuntoFinal.Y - Me.PuntoInicial.Y) ^ 2))
            End Get
        End Property

        ''' <summary>
        ''' Places the label on the radial line through PuntoMedioTangente: inside the arc when
        ''' DibujarNombreInterno is set, outside otherwise. It is pushed far enough that the box
        ''' clears the arc, by an amount that depends on how the radial line is oriented.
        ''' </summary>
        Friend Sub UpdateRectanguloArco()
            Dim fuente As New Drawing.Font(Me.Font, Me.FontSize, Me.FontStyle)
            Dim formato As New Drawing.StringFormat
            Dim tamanio As New SizeF
            Dim anchotexto As Single
            Dim xtexto, ytexto, radiotexto As Single
            Dim vtemp As cVector
            Dim texto As String = NameOrText.Replace("\n", vbNewLine)

            formato.Alignment = StringAlignment.Center

            ' Wrap width is 75 percent of the horizontal chord extent, at least 80: the default
            ' arc gives 65.78·0.75 ≈ 49.3, raised to 80.
            anchotexto = CSng(Math.Abs(Me.PuntoFinal.X - Me.PuntoInicial.X) * 0.75)
            If anchotexto < 80 Then anchotexto = 80
            tamanio = Me.MiPlano.Tapiz.MeasureString(texto, fuente, CInt(anchotexto), formato)

            vtemp = New cVector(Me.MiPlano, False)
            vtemp.X = Me.Centro.X
            vtemp.Y = Me.Centro.Y
            vtemp.Extremo.X = Me.PuntoMedioTangente.X
            vtemp.Extremo.Y = Me.PuntoMedioTangente.Y
            ' Near-vertical radial line: half the box height clears the arc, plus 11 percent of
            ' the width when inside. Example: a 40 by 14 box inside gives 7 + 4.4 = 11.4.
            If (vtemp.AnguloPolar >= 60 And vtemp.AnguloPolar <= 120) Or _
                (vtemp.AnguloPolar >= 240 And vtemp.AnguloPolar <= 300) Then
                ' el ángulo del vector con el eje está cercano a un ángulo recto con el eje
                radiotexto = tamanio.Height / 2
                If Me.DibujarNombreInterno = True Then radiotexto = CSng(radiotexto + _
                           tamanio.Width * 0.11)
            Else
                ' Near-horizontal lines use half the width, and the diagonal sectors use half the
                ' box diagonal. The sector around 0 uses Or so it covers 330..360 and 0..30.
                If (vtemp.AnguloPolar >= 150 And vtemp.AnguloPolar <= 210) Or _
                    (vtemp.AnguloPolar >= 330 Or vtemp.AnguloPolar <= 30) Then
                    radiotexto = tamanio.Width / 2
                Else
                    radiotexto = CSng(Math.Sqrt(tamanio.Width ^ 2 + tamanio.Height ^ 2) / 2)
                End If
            End If
            ' Shortening pulls the box centre toward the circle centre, and lengthening pushes it
            ' outside the arc.
            If Me.DibujarNombreInterno = True Then
                vtemp.Modulo = vtemp.Modulo - radiotexto
            Else
                vtemp.Modulo = vtemp.Modulo + radiotexto
            End If
            xtexto = vtemp.Extremo.X
            ytexto = vtemp.Extremo.Y

            ' Box centred on the computed point.
            Me.rectangulo.X = CSng(xtexto - tamanio.Width / 2)
            Me.rectangulo.Y = CSng(ytexto - tamanio.Height / 2)
            Me.rectangulo.Width = tamanio.Width
            Me.rectangulo.Height = tamanio.Height
            fuente.Dispose()
            formato.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Point stored as a PointF, drawn as a small dot with its label above and to the left.
    ''' </summary>
    Friend Class cPunto : Inherits cElemento

        ''' <summary>
        ''' Shared across all points; names are p1, p2 and so on.
        ''' </summary>
        Private Shared ultimopunto As Integer

        Private m_PointF As PointF
        Private m_Point As Point

        ''' <summary>
        ''' Helper points built by other elements pass autonombrar False so they take no number;
        ''' coordinates default to (100,100).
        ''' </summary>
        Friend Sub New(ByVal plano As cPlano, Optional ByVal autonombrar As Boolean = True, _
                Optional ByVal coordx As Single = 100, Optional ByVal coordy As Single = 100)
            MyBase.New(plano, autonombrar)
            Me.m_PointF.X = coordx
            Me.m_PointF.Y = coordy
        End Sub

        ''' <summary>
        ''' Hit when strictly within DistanciaDeSeleccion, 10 pixels by default.
        ''' </summary>
        Friend Overrides Function EsPuntoInterior(ByVal x As Integer, ByVal y As Integer) As Boolean
            Return Me.DistanciaA(x, y) < Me.DistanciaDeSeleccion
        End Function

        Friend Function DistanciaA(ByVal x As Single, ByVal y As Single) As Single
            Return CSng(Math.Sqrt((Me.X - x) ^ 2 + (Me.Y - y) ^ 2))
        End Function

        Friend Function DistanciaA(ByVal punto As cPunto) As Single
            Return CSng(Math.Sqrt((Me.X - punto.X) ^ 2 + (Me.Y - punto.Y) ^ 2))
        End Function

        ''' <summary>
        ''' Distance to the circle's outline, negative inside it.
        ''' </summary>
        Friend Function DistanciaA(ByVal circulo As cCirculo) As Single
            Return CSng(Math.Sqrt((Me.X - circulo.X) ^ 2 + (Me.Y - circulo.Y) ^ 2) - circulo.radio)
        End Function

        Friend Overrides Property X() As Single
            Get
                Return Me.m_PointF.X
            End Get
            Set(ByVal value As Single)
                Me.m_PointF.X = value
            End Set
        End Property

        Friend Overrides Property Y() As Single
            Get
                Return Me.m_PointF.Y
            End Get
            Set(ByVal value As Single)
                Me.m_PointF.Y = value
            End Set
        End Property

        Friend Overrides Function AutoNombrar() As String
            If Not Me.m_autonombrado Then
                Me.Nombre = "p" & cPunto.ultimopunto + 1
                cPunto.ultimopunto += 1
                Me.m_autonombrado = True
            End If
            Return Me.Nombre
        End Function

        ''' <summary>
        ''' The dot is a 4 by 4 ellipse filled with ColorContorno. The label box, wrapped at 80, has
        ''' its bottom-right corner on the point: a 30 by 14 label at (100,100) sits at (70,86).
        ''' </summary>
        Friend Overrides Sub Dibujar()
            Dim pincel1 As New SolidBrush(Me.ColorContorno)
            Dim pincel2 As New SolidBrush(Me.ColorTexto)
            Dim fuente As New Drawing.Font(Me.Font, Me.FontSize, Me.FontStyle)
            Dim formato As New Drawing.StringFormat()
            Dim rect As New RectangleF
            Dim tamanio As New SizeF

            Me.MiPlano.Tapiz.FillEllipse(pincel1, Me.X - 2, Me.Y - 2, 4, 4)
            If Me.DibujarNombre = True Then
                formato.Alignment = StringAlignment.Center
                tamanio = Me.MiPlano.Tapiz.MeasureString(Me.NameOrText, fuente, 80, formato)
                rect.X = Me.X - tamanio.Width
                rect.Y = Me.Y - tamanio.Height
                rect.Width = tamanio.Width
                rect.Height = tamanio.Height
                Me.MiPlano.Tapiz.DrawString(Me.NameOrText, fuente, pincel2, rect, formato)
            End If
            pincel1.Dispose()
            pincel2.Dispose()
            fuente.Dispose()
            formato.Dispose()
        End Sub

        ''' <summary>
        ''' PointF is a structure, so callers receive a copy, and changing it does not move the
        ''' point.
        ''' </summary>
        Friend ReadOnly Property PointF() As PointF
            Get
                Return Me.m_PointF
            End Get
        End Property

        ''' <summary>
        ''' CInt rounds to the nearest integer with halves to even: 2.5 gives 2 and 3.5 gives 4.
        ''' </summary>
        Friend ReadOnly Property Point() As Point
            Get
                Dim datopunto As Point
                datopunto.X = CInt(Me.m_PointF.X)
                datopunto.Y = CInt(Me.m_PointF.Y)
                Return datopunto
            End Get
        End Property
    End Class
End Namespace
