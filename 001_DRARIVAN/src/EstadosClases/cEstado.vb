' Models one state of a cycle diagram as a pair of concentric circles on the cycle's plane.
' Transitions attach to it through TransIn and TransOut. The constructor places each new state in
' a snake-like grid based on how many states the cycle already has, and SetPos refuses positions
' that overlap another state unless forced. Setters raise Modificado only on a real change.
' Dibujar rebuilds the inner circle from the outer one, then styles and paints both according to
' the cycle's current state and tracking state.
Imports System.Drawing
Imports DRARIVAN.PlaneAlgebra

Namespace EstadosClases
    Friend Class cEstado
        ''' <summary>
        ''' Transitions ending and starting here, keyed by transition id; cTransicion adds and
        ''' removes itself, and Final and Aislado are derived from the two counts.
        ''' </summary>
        Friend TransIn As Collection
        Friend TransOut As Collection
        Friend Modificado As Boolean
        Friend Utilizado As Boolean
        Friend Nuevo As Boolean
        Friend Eliminado As Boolean
        Friend Color As System.Drawing.Color 'color dentro del ciclo

        Private m_Miciclo As cCiclo 'El ciclo donde se crea
        Private m_Id As String 'Clave que lo identifica dentro del ciclo
        Private m_Circulo As cCirculo
        Private m_Text As String
        Private m_Order As Byte
        Private m_inicial As Boolean
        ''' <summary>
        ''' Inner ring drawn inside the outer circle for initial and final states; Dibujar
        ''' recomputes its size and position from the outer circle each time.
        ''' </summary>
        Private m_interior As cCirculo
        Private m_tooltip As String

        Friend Sub New(ByVal ciclo As cCiclo, ByVal id As String, ByVal texto As String)
            m_Miciclo = ciclo
            m_Id = id
            Text = texto
            m_Circulo = New cCirculo(ciclo.Plano, False)
            m_interior = New cCirculo(MiCiclo.Plano, False)
            m_Circulo.Nombre = "C" & id
            m_inicial = False
            TransIn = New Collection
            TransOut = New Collection
            Utilizado = False
            Color = Color.White
            'Tres parámetros:
            'Ancho pantalal
            'Altura pantalla
            'Estados por fila
            'Calculamos su posición                          
            Dim AnchoPantalla As Long = MiCiclo.Plano.Tapiz.VisibleClipBounds.Width
            Dim AlturaPantalla As Long = MiCiclo.Plano.Tapiz.VisibleClipBounds.Height
            ' Columns sit 260 units apart starting at x 50, so a width of 880 gives
            ' (880-100)\260+1 = 4 states per row.
            Dim EstadosPorFila As Long = (AnchoPantalla - 100) \ 260 + 1
            Dim n As Long = MiCiclo.Estados.Count
            ' Rows run as a snake: odd rows fill left to right, even rows right to left. With 4
            ' per row and n=5, the row is 2 and the slot is 5 Mod 4 = 1, reversed to 4-1-1 = 2.
            ' That gives Px 570 and Py 15+2*150 = 315. Rows count from 1, so the first row sits at
            ' y 165.
            Dim FilaEscalonada As Long = n \ EstadosPorFila + 1
            Dim PosicionFila As Long = n Mod EstadosPorFila
            If FilaEscalonada Mod 2 = 0 Then
                PosicionFila = EstadosPorFila - PosicionFila - 1
            End If
            Dim Px As Single = 50 + 260 * PosicionFila
            Dim Py As Single = 15 + (FilaEscalonada) * 150
            ' Not forced: if the computed slot overlaps another state, the circle stays where
            ' cCirculo placed it.
            SetPos(Px, Py)

        End Sub

        Friend Property Inicial() As Boolean
            Get
                Return m_inicial
            End Get
            Set(ByVal Value As Boolean)
                m_inicial = Value
            End Set
        End Property

        Friend Sub LevantaInicial()
            m_inicial = True
        End Sub

        ''' <summary>
        ''' Final means there is at least one incoming transition and no outgoing one. Dibujar tests
        ''' Final before Inicial, so a state that is both is drawn as final.
        ''' </summary>
        Friend ReadOnly Property Final() As Boolean
            Get
                If TransOut.Count = 0 And TransIn.Count > 0 Then
                    Final = True
                Else
                    Final = False
                End If
            End Get
        End Property

        Friend ReadOnly Property Aislado() As Boolean
            Get
                'Huerfano si no tiene transiciones
                If TransIn.Count = 0 And TransOut.Count = 0 Then
                    Aislado = True
                Else
                    Aislado = False
                End If
            End Get
        End Property

        Friend ReadOnly Property MiCiclo() As cCiclo
            Get
                Return m_Miciclo
            End Get
        End Property

        Friend ReadOnly Property Id() As String
            Get
                Return m_Id
            End Get
        End Property

        ''' <summary>
        ''' VB compares Nothing as an empty string, so the constructor's first assignment flags the
        ''' state only for non-empty text.
        ''' </summary>
        Friend Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                If value <> m_Text Then
                    Modificado = True
                End If
                m_Text = value
            End Set
        End Property

        Friend Property Order() As Byte
            Get
                Return m_Order
            End Get
            Set(ByVal value As Byte)
                If value <> m_Order Then
                    m_Order = value
                    Modificado = True
                End If
            End Set
        End Property

        Friend ReadOnly Property X() As Single
            Get
                Return m_Circulo.X
            End Get
        End Property

        Friend ReadOnly Property Y() As Single
            Get
                Return m_Circulo.Y
            End Get
        End Property

        ''' <summary>
        ''' Returns True after moving, or False without moving when the new centre would overlap
        ''' another state and forzar is False. Only an actual change of X or Y raises Modificado.
        ''' </summary>
        Friend Function SetPos(ByVal x As Single, ByVal y As Single, Optional ByRef forzar As Boolean = False) As Boolean
            Dim ok As Boolean
            If forzar Or Not IntersectaríaConCentro(x, y) Then
                If Not m_Circulo.X = x Or Not Circulo.Y = y Then
                    Modificado = True
                End If
                m_Circulo.X = x
                m_Circulo.Y = y
                ' While the cycle is building a new transition from this state, the pending arc
                ' follows it to a point 100 units above the centre.
                If MiCiclo.NuevaTransicionEstadoOrigen Is Me Then
                    Circulo.ArcoA(New cPunto(MiCiclo.Plano, False, Circulo.Centro.X + 1, Circulo.Centro.Y - 100), True, True, MiCiclo.NuevaTransicionArco)
                End If
                ok = True
            Else
                ok = False
            End If
            Return ok
        End Function


        ''' <summary>
        ''' Circles overlap when the centre distance is below the sum of the radii; radii 40 and 40
        ''' with centres 70 apart intersect, because 70 &lt; 80. The state itself is skipped.
        ''' </summary>
        Private Function IntersectaríaConCentro(ByVal x As Integer, ByVal y As Integer) As Boolean
            Dim intersecta As Boolean = False
            Dim c As cEstado
            For Each c In MiCiclo.Estados
                If c.Circulo.Centro.DistanciaA(x, y) < c.Circulo.radio + Circulo.radio And Not c Is Me Then
                    intersecta = True
                End If
            Next
            Return intersecta
        End Function

        Friend ReadOnly Property Circulo() As cCirculo
            Get
                m_Circulo.Text = Text
                Return m_Circulo
            End Get
        End Property

        Friend ReadOnly Property Interior() As cCirculo
            Get
                Return m_interior
            End Get

        End Property

        Friend Property Tooltip() As String
            Get
                Return m_tooltip
            End Get
            Set(ByVal value As String)
                If value <> m_tooltip Then
                    m_tooltip = value
                    Modificado = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the bounds of whichever circle carries the name after the last Dibujar: the
        ''' outer one for isolated and ordinary states, the inner one otherwise.
        ''' </summary>
        Friend ReadOnly Property Rectangulo() As System.Drawing.RectangleF
            Get
                If Circulo.DibujarNombre Then
                    Rectangulo = Circulo.rectangulo
                Else
                    Rectangulo = Interior.rectangulo
                End If
            End Get
        End Property

        Friend Sub Dibujar()
            Circulo.Text = Text
            Interior.Text = Text
            ' The inner ring is 5 units smaller, shares the centre and gets the outer diameter as
            ' text width.
            Interior.radio = Circulo.radio - 5
            Interior.anchotexto = Circulo.radio * 2
            Interior.X = Circulo.X
            Interior.Y = Circulo.Y
            'Restablecemos colores
            Circulo.ColorRelleno = Color
            Interior.ColorRelleno = Color
            Circulo.ColorContorno = Color.Black
            Interior.ColorContorno = Color.Black
            Circulo.FontStyle = FontStyle.Regular
            Interior.FontStyle = FontStyle.Regular
            Circulo.GrosorContorno = 1
            Interior.GrosorContorno = 1
            'Aplicamos formatos provisionales
            If MiCiclo.EstadoActual Is Me Then
                Circulo.FontStyle = FontStyle.Bold
                Interior.FontStyle = FontStyle.Bold
                Circulo.GrosorContorno = 4
            ElseIf Utilizado Then
                Circulo.GrosorContorno = 3
            End If
            If (MiCiclo.EstadoEnTracking Is Me) And MiCiclo.BotonDerecho Then
                If Circulo.GrosorContorno = 1 Then
                    Circulo.GrosorContorno = 2
                End If
                Circulo.ColorContorno = Color.Red
            End If
            'Empezamos a dibujar
            If Final Then
                Circulo.DibujarNombre = False
                Interior.DibujarNombre = True
                Interior.ColorContorno = Circulo.ColorContorno
                Circulo.ColorRelleno = Color.DarkGray
                Circulo.Dibujar()
                Interior.Dibujar()
            ElseIf Inicial Then
                Circulo.DibujarNombre = False
                Interior.DibujarNombre = True
                Interior.ColorContorno = Circulo.ColorContorno
                Circulo.ColorRelleno = Color.White
                Circulo.Dibujar()
                Interior.Dibujar()
            ElseIf Aislado Then
                Circulo.DibujarNombre = True
                Interior.DibujarNombre = False
                Circulo.ColorRelleno = Color.LightGray
                Circulo.Dibujar()
            Else
                Circulo.DibujarNombre = True
                Interior.DibujarNombre = False
                Circulo.Dibujar()
            End If
        End Sub

        Friend ReadOnly Property HexColor() As String
            Get
                ' Two uppercase hex digits per channel: R 255, G 128, B 0 gives "FF8000".
                HexColor = Color.R.ToString("X2") & Color.G.ToString("X2") & Color.B.ToString("X2")
            End Get
        End Property

    End Class
End Namespace
