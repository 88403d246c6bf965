Namespace PlaneAlgebra

    Friend Class cPoligono
        Inherits cElemento


        ''' <summary>
        ''' Shared counter, so names run pol1, pol2 and so on and the counter only grows.
        ''' </summary>
        Private Shared ultimopoligono As Integer
        Private m_Puntos() As System.Drawing.Point
        Private m_items As Integer
        Private YTop As Integer
        Private XLeft As Integer
        Private YBottom As Integer
        Private XRight As Integer
        'para poder añadir elementos al array según se necesiten
        'y no tener que declarar su tamaño, lo redeclaramos
        'y usamos la palabra reservada preserve, así, no perderemos
        'los valores anteriores. Necesita para ello la variable así no
        'tendremos que contabilizar el número de elementos añadidos
        'para aplicar el índice soperior enddimensión

        Friend Sub New(ByVal plano As cPlano, Optional ByVal autonombrar As Boolean = True)
            MyBase.New(plano, autonombrar)

            'IMPORTANTE
            'AQUI INICIALIZO TODO AQUELLO QUE NO SE HERADA DEL PLANO
            Call Me.Clear()

        End Sub
        ''' <summary>
        ''' For an empty polygon Puntos(0) is the (0,0) slot and the loop from 1 to 0 never runs,
        ''' so the result is False. Edges join consecutive stored vertices from Puntos(0) to
        ''' Puntos(m_items), and the last one closes back to Puntos(0).
        ''' </summary>
        Friend Overrides Function EsPuntoInterior(ByVal x As Integer, ByVal y As Integer) As Boolean
            Dim numeroperfil, p1x, p1y, p2x, p2y As Integer
            Dim vertice As Integer

            numeroperfil = 0
            p1x = Me.Puntos(0).X - x
            p1y = Me.Puntos(0).Y - y

            ' An edge counts only when it goes from y <= 0 to y > 0 or back. This half-open rule
            ' keeps a vertex lying on the ray from being counted by both edges that meet there.
            For vertice = 1 To Me.m_items + 1

                'las coordenadas relativas a (X,Y) del vertice actual son (p2x,p2y)
                p2x = Me.Puntos(vertice Mod (Me.m_items + 1)).X - x
                p2y = Me.Puntos(vertice Mod (Me.m_items + 1)).Y - y
                'La arista actual va desde el punto anterior p1x,p1y al actual p2x,p2y

                'Comprobamos si la recta HORIZONTAL que pasa por X,Y interseca
                'con la arista actual. El razonamiento es el siguiente:
                '-la recta puede interceptar a la arista en sus dos extremos

                '-decimos que primero se intercepta con la primera coordenada
                '(p1x,p1y) y luego con el segundo (p2x,p2y)
                '-la recta se intercepta solo por la DERECHA, es decir, (x,y) esta a la 
                'IZQUIERDA de la arista actual
                '-el primer extremo debe estar por debajo y el segundo por encima o viceversa.



                If (p2y > 0 And p1y <= 0) Then

                    'hemos considerado p1y mejor que 0.
                    'restar p2x a p1x equivale a quitarle el punto (x,y) al origen
                    'Si la intersección es negativa, x,y esta a la derecha de la arista
                    'Si la intersección es positiva, x,y esta a la izquiera de la arista
                    'Si la intersección es cero, los cuatro puntos son colineales
                    If (p1x * p2y - p1y * p2x) >= 0 Then numeroperfil = numeroperfil + 1


                ElseIf (p1y > 0 And p2y <= 0) Then

                    'analogo al primer caso
                    If (p1x * p2y - p1y * p2x) <= 0 Then numeroperfil = numeroperfil + 1

                End If

                'Asignamos p2 al punto p1 y repetimos el proceso
                p1x = p2x
                p1y = p2y

            Next


            'Si encontramos un número impar de perfiles, el punto
            'queda envuelto; si es par, el punto no es interior.

            If ((numeroperfil Mod 2) = 1) Then
                Return True
            Else
                Return False
            End If

        End Function
        Friend Overrides Property X() As Single
            Get
                ' This is the centre of the bounding box, not of the area. / divides in floating
                ' point, so Left 10 with Width 5 gives 12.5.
                Return Me.Left + (Me.Width / 2)
            End Get
            Set(ByVal value As Single)
                'no puede definirse
            End Set
        End Property
        Friend Overrides Property Y() As Single
            Get
                Return Me.Top + (Me.Height / 2)
            End Get
            Set(ByVal value As Single)
                'no puede definirse
            End Set
        End Property
        Friend Overrides Function AutoNombrar() As String
            If Not Me.m_autonombrado Then
                Me.Nombre = "pol" & ultimopoligono + 1
                ultimopoligono += 1
                Me.m_autonombrado = True
            End If
            Return Me.Nombre
        End Function
        Friend Overrides Sub Dibujar()

            Dim sb As New SolidBrush(Me.ColorTexto)
            Dim p As New Pen(Me.ColorContorno, Me.GrosorContorno)
            Dim sbr As New SolidBrush(Me.ColorRelleno)
            Dim f As Font
            Dim sf As New StringFormat
            Dim r As New RectangleF
            Dim s As New SizeF
            ' Seleccionado takes priority over Alterno, and each style replaces colour, width and
            ' font together.
            If Me.Seleccionado Then
                sb.Color = Me.ColorTextoSeleccionado
                p.Width = Me.GrosorContornoSeleccionado
                p.Color = Me.ColorContornoSeleccionado
                f = New Font(Me.FontSeleccionado, Me.FontSizeSeleccionado, Me.FontStyleSeleccionado)
            ElseIf Me.Alterno Then
                sb.Color = Me.ColorTextoAlterno
                p.Width = Me.GrosorContornoAlterno
                p.Color = Me.ColorContornoAlterno
                f = New Font(Me.FontAlterno, Me.FontSizeAlterno, Me.FontStyleAlterno)
            Else
                sb.Color = Me.ColorTexto
                p.Width = Me.GrosorContorno
                p.Color = Me.ColorContorno
                f = New Font(Me.Font, Me.FontSize, Me.FontStyle)

            End If

            ' Filling first lets the outline be drawn on top and stay visible.
            Me.MiPlano.Tapiz.FillPolygon(sbr, Me.m_Puntos)
            Me.MiPlano.Tapiz.DrawPolygon(p, Me.m_Puntos)

            If Me.DibujarNombre Then
                sf.Alignment = StringAlignment.Center
                s = Me.MiPlano.Tapiz.MeasureString(Me.NameOrText, f, 100, sf)
                ' The label is centred on the bounding-box centre and wraps at 100 units wide.
                r.X = Me.X - (s.Width / 2)
                r.Y = Me.Y - (s.Height / 2)
                r.Width = s.Width
                r.Height = s.Height
                Me.MiPlano.Tapiz.DrawString(Me.NameOrText, f, sb, r, sf)
            End If

            sb.Dispose()
            p.Dispose()
            sbr.Dispose()
            f.Dispose()
            sf.Dispose()
        End Sub

        Friend ReadOnly Property Puntos() As System.Drawing.Point()
            Get
                Return Me.m_Puntos
            End Get
        End Property
        ''' <summary>
        ''' Returns a new point copied from the stored coordinates and named like "pol1-p0", so
        ''' editing it does not change the polygon. An out-of-range index gives Nothing.
        ''' </summary>
        Friend Function cPuntos(ByVal index As Integer) As cPunto
            If index > Me.m_items Or index < 0 Then
                Return Nothing
            Else
                Dim punto As New cPunto(Me.MiPlano, False, Me.m_Puntos(index).X, Me.m_Puntos(index).Y)
                punto.Nombre = Me.Nombre & "-p" & index.ToString
                Return punto
            End If
        End Function
        Friend ReadOnly Property PuntosUBound() As Integer
            Get
                Return Me.m_items

            End Get

        End Property
        ''' <summary>
        ''' Returns 0 when empty, while PuntosUBound returns -1.
        ''' </summary>
        Friend ReadOnly Property PuntosCount() As Integer
            Get
                Return Me.m_items + 1
            End Get
        End Property
        ''' <summary>
        ''' m_items holds the upper index, so -1 means empty. The array still keeps one (0,0) slot,
        ''' so Puntos never returns an empty array.
        ''' </summary>
        Friend Sub Clear()
            ReDim Me.m_Puntos(0)
            Me.m_items = -1
        End Sub
        Friend Sub Add(ByVal x As Integer, ByVal y As Integer)

            Me.m_items += 1

            ' Preserve keeps the earlier points, and the array is copied on every Add.
            ReDim Preserve Me.m_Puntos(Me.m_items)

            Me.m_Puntos(Me.m_items).X = x
            Me.m_Puntos(Me.m_items).Y = y

            ' The first point after Clear resets the bounding box, and later points only widen it.
            ' Before any Add all four bounds are 0.
            If m_items = 0 Then
                XRight = x
                XLeft = x
                YTop = y
                YBottom = y
            Else
                If x > XRight Then XRight = x
                If x < XLeft Then XLeft = x
                If y < YTop Then YTop = y
                If y > YBottom Then YBottom = y
            End If

        End Sub
        Friend ReadOnly Property Top() As Integer
            Get
                Return Me.YTop
            End Get
        End Property
        Friend ReadOnly Property Left() As Integer
            Get
                Return Me.XLeft
            End Get
        End Property
        Friend ReadOnly Property Bottom() As Integer
            Get
                Return Me.YBottom
            End Get
        End Property
        Friend ReadOnly Property Right() As Integer
            Get
                Return Me.XRight
            End Get
        End Property
        Friend ReadOnly Property Width() As Integer
            Get
                Return Me.XRight - Me.XLeft
            End Get
        End Property
        Friend ReadOnly Property Height() As Integer
            Get
                Return Me.YBottom - Me.YTop
            End Get
        End Property
        Friend ReadOnly Property Centro() As System.Drawing.Point
            Get
                ' Point takes Integers, so halves round to even. The 12.5 above becomes 12 here.
                Return New System.Drawing.Point(Me.Left + (Me.Width / 2), Me.Top + (Me.Height / 2))
            End Get
        End Property
    End Class

End Namespace
