' Models a vector on the plane as two cPunto objects, an application point and an end point, with
' everything else derived from them. ComponenteX/ComponenteY are the end minus the application
' point, and Modulo and AnguloPolar are computed from those components. Setting X/Y moves the
' whole vector, while setting the components moves only the end. Drawing builds short-lived helper
' vectors (unit, normal, midpoint) to place the label, arrowhead and base bar. Hit testing
' combines the distance to the supporting line with distances to both end points.
Namespace PlaneAlgebra
    Friend Class cVector
        Inherits cElemento
        ''' <summary>
        ''' Both points start at (100,100), so the components are (0,0) until the constructor sets
        ''' them.
        ''' </summary>
        Private m_PuntoAplicacion As New cPunto(MiPlano, False, 100, 100)
        Private m_Extremo As New cPunto(MiPlano, False, 100, 100)

        ''' <summary>
        ''' Because the X/Y setters keep the current components, setting X=100, Y=100 first and then
        ''' the components (20,-20) puts the end at (120,80). That gives a length of about 28.28 and
        ''' an angle of 315.
        ''' </summary>
        Friend Sub New(ByVal plano As cPlano, Optional ByVal autonombrar As Boolean = True)
            MyBase.New(plano, autonombrar)

            'IMPORTANTE. AQUI SE INICIALIZAN LAS PROPIEDADES QUE NO SE HAN 
            'HEREDADO DESDE EL PLANO

            Me.X = 100
            Me.Y = 100
            Me.ComponenteX = 20 'esto determina el punto extremo
            Me.ComponenteY = -20
            Me.ColorRelleno = Color.Black

        End Sub
        ''' <summary>
        ''' Distance from the point to the infinite line through the vector, using the implicit form
        ''' a·x+b·y+c. A zero-length vector makes the denominator 0, and the result is then 0.
        ''' </summary>
        Friend Function DistanciaA(ByVal punto As cPunto) As Single
            Dim numerador As Single
            Dim denominador As Single
            Dim distancia As Single

            numerador = Math.Abs(Recta_a * punto.X + Recta_b * punto.Y + Recta_c)
            denominador = Math.Sqrt(Math.Pow(Recta_a, 2) + Math.Pow(Recta_b, 2))

            If denominador = 0 Then
                distancia = 0
            Else
                distancia = numerador / denominador
            End If

            Return distancia
        End Function
        ''' <summary>
        ''' Same computation as the cPunto overload. For the default vector at (100,100) with
        ''' components (20,-20), the point (100,80) gives |−2000−1600+4000|/28.28 ≈ 14.14.
        ''' </summary>
        Friend Function DistanciaA(ByVal x As Single, ByVal y As Single) As Single
            Dim numerador As Single
            Dim denominador As Single
            Dim distancia As Single


            numerador = Math.Abs(Recta_a * x + Recta_b * y + Recta_c)
            denominador = Math.Sqrt(Math.Pow(Recta_a, 2) + Math.Pow(Recta_b, 2))

            If denominador = 0 Then
                distancia = 0
            Else
                distancia = numerador / denominador
            End If

            Return distancia
        End Function
        ''' <summary>
        ''' The coefficients describe the line through the application point with direction
        ''' (ComponenteX, ComponenteY). Substituting X,Y into a·x+b·y+c gives Cy·X − Cx·Y − X·Cy +
        ''' Y·Cx = 0.
        ''' </summary>
        Friend ReadOnly Property Recta_a() As Single
            Get
                Return Me.ComponenteY
            End Get
        End Property
        Friend ReadOnly Property Recta_b() As Single
            Get
                Return -Me.ComponenteX
            End Get
        End Property
        Friend ReadOnly Property Recta_c() As Single
            Get
                Return -((Me.X * Me.ComponenteY) - (Me.Y * Me.ComponenteX))
            End Get
        End Property
        ''' <summary>
        ''' Near the line alone would accept points far beyond either end. The two end-point
        ''' distance bounds limit a hit to a band around the segment. And (not AndAlso) evaluates
        ''' all three distances.
        ''' </summary>
        Friend Overrides Function EsPuntoInterior(ByVal x As Integer, ByVal y As Integer) As Boolean
            Return Me.DistanciaA(x, y) < Me.DistanciaDeSeleccion _
                    And Me.PuntoAplicacion.DistanciaA(x, y) < Me.Modulo + Me.DistanciaDeSeleccion _
                    And Me.Extremo.DistanciaA(x, y) < Me.Modulo + Me.DistanciaDeSeleccion
        End Function

        ''' <summary>
        ''' Counter shared by every cVector, so names run V1, V2, … across all instances.
        ''' m_autonombrado stops one instance from taking two numbers.
        ''' </summary>
        Private Shared ultimovector As Integer
        Friend Overrides Function AutoNombrar() As String
            If Not Me.m_autonombrado Then
                Me.Nombre = "V" & ultimovector + 1
                ultimovector += 1
                Me.m_autonombrado = True
            End If
            Return Me.Nombre
        End Function
        Friend Overrides Sub Dibujar()
            Dim p As New Pen(Me.ColorContorno, Me.GrosorContorno)
            Dim sb As New SolidBrush(Me.ColorTexto)
            Dim f As New Font(Me.Font, Me.FontSize, Me.FontStyle) 'el estilo por defecto es afectado por el contexto
            Dim sf As New StringFormat
            Dim r As New RectangleF
            Dim s As New SizeF
            '
            'Dibujamos el vector y su punta, que a su vez se compone de los dos vectores
            'que parten del origen del vector hasta cada uno de los puntos de la base
            '
            Me.MiPlano.Tapiz.DrawLine(p, Me.PuntoAplicacion.X, Me.PuntoAplicacion.Y, Me.Extremo.X, Me.Extremo.Y)
            '
            'Preparamos los calculos para centrar el texto encima del vector
            '
            If Me.DibujarNombre Then
                sf.Alignment = StringAlignment.Center
                s = Me.MiPlano.Tapiz.MeasureString(Me.NameOrText, f, 80, sf)
                Dim r1 As Single
                ' The helper starts at the midpoint, and its end is then moved directly onto this
                ' vector's end. Rotating it by −90 degrees makes it perpendicular to the shaft at
                ' the midpoint.
                Dim normal As New cVector(Me.MiPlano, False)
                normal.X = Me.PuntoMedio.X
                normal.Y = Me.PuntoMedio.Y
                normal.Extremo.X = Me.Extremo.X
                normal.Extremo.Y = Me.Extremo.Y
                normal.AnguloPolar = normal.AnguloPolar - 90
                ' The offset depends on the normal's angle. Near-vertical normals use half the
                ' text height, near-horizontal ones use half the width, and diagonals use half the
                ' diagonal. This keeps the label box beside the line rather than over it.
                If (normal.AnguloPolar >= 60 And normal.AnguloPolar <= 120) _
                    Or (normal.AnguloPolar >= 240 And normal.AnguloPolar <= 300) Then
                    r1 = s.Height / 2
                ElseIf (normal.AnguloPolar >= 150 And normal.AnguloPolar <= 210) _
                    Or (normal.AnguloPolar >= 330 Or normal.AnguloPolar <= 30) Then
                    r1 = s.Width / 2
                Else
                    r1 = Math.Sqrt(Math.Pow(s.Width, 2) + Math.Pow(s.Height, 2)) / 2
                End If
                ' The label rectangle is centred on the normal's end, r1 away from the midpoint.
                normal.Modulo = r1
                r.X = normal.Extremo.X - s.Width / 2
                r.Y = normal.Extremo.Y - s.Height / 2
                r.Width = s.Width
                r.Height = s.Height
                Me.MiPlano.Tapiz.DrawString(Me.NameOrText, f, sb, r, sf)
            End If
            Me.DibujarPunta()
            Me.DibujarBase()
            p.Dispose()
            sb.Dispose()
            f.Dispose()
            sf.Dispose()
        End Sub
        ''' <summary>
        ''' Builds the arrowhead from a unit vector reversed to point from the tip back along the
        ''' shaft. The two side points lie ancho/2 either side of the shaft, largo back from the
        ''' tip. Each VectorNormal call creates a fresh vector.
        ''' </summary>
        Friend Sub DibujarPunta(Optional ByVal largo As Single = 15, Optional ByVal ancho As Single = 10, Optional ByVal rellena As Boolean = False)
            Dim p As New Pen(Me.ColorContorno)
            Dim sb As New SolidBrush(Me.ColorRelleno)
            Dim v As cVector
            Dim punto(2) As PointF
            punto(0) = New PointF(Me.Extremo.X, Me.Extremo.Y)
            v = Me.VectorUnitario()
            v.MultiplicarPorEscalar(-1)
            v.X = Me.Extremo.X
            v.Y = Me.Extremo.Y
            ' Deslizar takes an Integer ByRef, so largo is converted to a whole number. The
            ' default 15 moves the reversed unit vector's start 15 units back from the tip.
            v.Deslizar(largo)
            v.Modulo = ancho / 2
            punto(1).X = v.VectorNormal(True).Extremo.X
            punto(1).Y = v.VectorNormal(True).Extremo.Y
            punto(2).X = v.VectorNormal(False).Extremo.X
            punto(2).Y = v.VectorNormal(False).Extremo.Y
            If rellena Then
                Me.MiPlano.Tapiz.FillPolygon(sb, punto)
                Me.MiPlano.Tapiz.DrawPolygon(p, punto)
            Else
                Me.MiPlano.Tapiz.DrawLine(p, punto(0), punto(1))
                Me.MiPlano.Tapiz.DrawLine(p, punto(0), punto(2))
            End If
            p.Dispose()
            sb.Dispose()
        End Sub
        ''' <summary>
        ''' Draws a cross bar of total width ancho, perpendicular to the vector at its application
        ''' point. The bar is made from the two opposite normals of a unit vector of length ancho/2.
        ''' </summary>
        Friend Sub DibujarBase(Optional ByVal ancho As Single = 20)
            Dim p As New Pen(Me.ColorContorno)
            Dim v As cVector
            Dim punto(1) As PointF
            punto(0) = New PointF(Me.Extremo.X, Me.Extremo.Y)
            v = Me.VectorUnitario()
            v.Modulo = ancho / 2
            punto(0).X = v.VectorNormal(True).Extremo.X
            punto(0).Y = v.VectorNormal(True).Extremo.Y
            punto(1).X = v.VectorNormal(False).Extremo.X
            punto(1).Y = v.VectorNormal(False).Extremo.Y
            '
            Me.MiPlano.Tapiz.DrawLine(p, punto(0), punto(1))
            '
            p.Dispose()
        End Sub
        Friend Overrides Property X() As Single
            Get
                Return m_PuntoAplicacion.X
            End Get
            Set(ByVal value As Single)
                ' The components are read before the application point moves. The end is then
                ' placed at the new position plus those same components, so the vector is
                ' translated rather than rotated or stretched.
                Dim distcomponentex As Single = Me.ComponenteX
                Dim distcomponentey As Single = Me.ComponenteY

                m_PuntoAplicacion.X = value

                '

                m_Extremo.X = Me.X + distcomponentex 'IMPORTATE. Si no se conservan sus coordenadas 
                m_Extremo.Y = Me.Y + distcomponentey 'relativas, el vector rota a 45 desde la app
            End Set
        End Property
        Friend Overrides Property Y() As Single
            Get
                Return m_PuntoAplicacion.Y
            End Get
            Set(ByVal value As Single)
                Dim distcomponentex As Single = Me.ComponenteX
                Dim distcomponentey As Single = Me.ComponenteY

                m_PuntoAplicacion.Y = value

                '

                m_Extremo.X = Me.X + distcomponentex
                m_Extremo.Y = Me.Y + distcomponentey
            End Set
        End Property
        ''' <summary>
        ''' Returns the live internal point, so changing its coordinates changes this vector
        ''' directly; Dibujar uses that on normal.Extremo. Each read also renames the point after
        ''' the vector.
        ''' </summary>
        Friend ReadOnly Property PuntoAplicacion() As cPunto
            Get
                m_PuntoAplicacion.Nombre = Me.Nombre & " App"
                Return m_PuntoAplicacion
            End Get
        End Property
        Friend ReadOnly Property Extremo() As cPunto
            Get
                m_Extremo.Nombre = Me.Nombre & " Extr"
                Return m_Extremo
            End Get
        End Property
        ''' <summary>
        ''' Setting a component moves only the end point, so the application point stays fixed.
        ''' </summary>
        Friend Property ComponenteX() As Single
            Get
                Return Me.Extremo.X - Me.m_PuntoAplicacion.X
            End Get
            Set(ByVal value As Single)
                Me.Extremo.X = Me.PuntoAplicacion.X + value

            End Set

        End Property
        Friend Property ComponenteY() As Single
            Get
                Return Me.Extremo.Y - Me.m_PuntoAplicacion.Y
            End Get
            Set(ByVal value As Single)
                Me.Extremo.Y = Me.PuntoAplicacion.Y + value

            End Set

        End Property
        Friend Property Modulo() As Single
            Get
                Return Math.Sqrt(Math.Pow(Me.ComponenteX, 2) + Math.Pow(Me.ComponenteY, 2))
            End Get
            Set(ByVal value As Single)
                ' Both new components are computed before either is assigned, because assigning
                ' ComponenteX first would change Modulo for the second line. Scaling by
                ' value/Modulo keeps the direction; for (20,−20) and value 1 the result is about
                ' (0.707, −0.707).
                Dim componentex As Single = Me.ComponenteX / Me.Modulo * value
                Dim componentey As Single = Me.ComponenteY / Me.Modulo * value

                Me.ComponenteX = componentex
                Me.ComponenteY = componentey

            End Set
        End Property
        Friend Property AnguloPolar() As Single
            Get
                Dim angulo As Single = Math.Atan2(Me.ComponenteY, Me.ComponenteX)
                ' Atan2 gives −180..180 degrees. Adding 360 and taking Mod 360 maps this to
                ' 0..360, so (20,−20) gives −45 and then 315.
                Return (360 + (angulo * 180 / Math.PI)) Mod 360
            End Get
            Set(ByVal value As Single)
                'los angulos en .net son medidos en radianes
                Dim componentex As Single = Me.Modulo * Math.Cos((value * Math.PI) / 180)
                Dim componentey As Single = Me.Modulo * Math.Sin((value * Math.PI) / 180)

                Me.ComponenteX = componentex
                Me.ComponenteY = componentey

            End Set
        End Property
        ''' <summary>
        ''' A new point on every read, at the average of both ends and named "Mid"; changing it does
        ''' not affect the vector.
        ''' </summary>
        Friend ReadOnly Property PuntoMedio() As cPunto
            Get
                Dim mypunto As New cPunto(Me.MiPlano, False, 100, 100)
                mypunto.X = (Me.PuntoAplicacion.X + Me.Extremo.X) / 2
                mypunto.Y = (Me.PuntoAplicacion.Y + Me.Extremo.Y) / 2
                mypunto.Nombre = "Mid"
                Return mypunto
            End Get
        End Property
        ''' <summary>
        ''' Returns a perpendicular of equal length, anchored at this vector's start or end.
        ''' Clockwise gives (−Cy, Cx) and otherwise (Cy, −Cx), so (20,−20) becomes (20,20) or
        ''' (−20,−20). When UsaEste is passed, that vector is reused and its name is left unchanged.
        ''' </summary>
        Friend Function VectorNormal(Optional ByVal Clockwise As Boolean = True _
                                    , Optional ByVal PuntoAplicacionEnBase As Boolean = True _
                                    , Optional ByRef UsaEste As cVector = Nothing _
                                    ) As cVector
            Dim mivector As cVector

            If UsaEste Is Nothing Then
                mivector = New cVector(Me.MiPlano, False)
                mivector.Nombre = Me.Nombre & " normal"
            Else
                mivector = UsaEste
            End If

            If PuntoAplicacionEnBase Then
                mivector.X = Me.X
                mivector.Y = Me.Y
            Else
                mivector.X = Me.Extremo.X
                mivector.Y = Me.Extremo.Y
            End If

            If Clockwise Then
                mivector.ComponenteX = -Me.ComponenteY
                mivector.ComponenteY = Me.ComponenteX

                If UsaEste Is Nothing Then
                    mivector.Nombre = mivector.Nombre & " CWs"
                End If
            Else
                mivector.ComponenteX = Me.ComponenteY
                mivector.ComponenteY = -Me.ComponenteX

                If UsaEste Is Nothing Then
                    mivector.Nombre = mivector.Nombre & " ACWs"
                End If
            End If
            Return mivector
        End Function
        ''' <summary>
        ''' Copy with the same application point and direction, rescaled to length 1 through the
        ''' Modulo setter.
        ''' </summary>
        Friend Function VectorUnitario(Optional ByRef UsaEste As cVector = Nothing) As cVector
            Dim mivector As cVector

            If UsaEste Is Nothing Then
                mivector = New cVector(Me.MiPlano, False)
                mivector.Nombre = Me.Nombre & " unitario"
            Else
                mivector = UsaEste
            End If
            mivector.X = Me.X
            mivector.Y = Me.Y
            mivector.ComponenteX = Me.ComponenteX
            mivector.ComponenteY = Me.ComponenteY
            mivector.Modulo = 1

            Return mivector
        End Function
        ''' <summary>
        ''' Scales about the application point; −1 reverses the direction while the start stays in
        ''' place.
        ''' </summary>
        Friend Sub MultiplicarPorEscalar(ByRef escalar As Integer)
            Me.ComponenteX *= escalar
            Me.ComponenteY *= escalar
        End Sub
        ''' <summary>
        ''' Moves the whole vector distancia units along its own direction, keeping its components.
        ''' For example, a unit vector at (100,100) pointing (0.707,−0.707) moved 15 units starts at
        ''' about (110.6, 89.4). Negative values move it backwards.
        ''' </summary>
        Friend Sub Deslizar(ByRef distancia As Integer)
            Dim v As cVector

            v = Me.VectorUnitario
            v.MultiplicarPorEscalar(distancia)
            Me.X = v.Extremo.X
            Me.Y = v.Extremo.Y
        End Sub

    End Class
End Namespace
