' Represents a directed transition between two states of a cycle, drawn as an arc on the cycle's
' plane. The constructor registers the transition in the origin's TransOut and the destination's
' TransIn under its id. The Origen and Destino setters move that registration when an end changes.
' Both the constructor and Dibujar pass a different ArcoA flag when a transition runs the opposite
' way between the same states. The automation properties reduce free text to a fixed set of
' lowercase keywords, with "none" for anything else.
Imports System.Drawing
Imports DRARIVAN.PlaneAlgebra
Namespace EstadosClases
    Friend Class cTransicion
        Friend Ejecutada As Boolean 'Se ha lanzado
        ''' <summary>
        ''' Parameters for the auto-execution mode; every assignment to AutoExecType clears both of
        ''' them.
        ''' </summary>
        Friend AutoExecParam1 As String
        Friend AutoExecParam2 As String
        ''' <summary>
        ''' Raised by TextoBase and Tooltip on a real change; the automation setters and the Origen
        ''' and Destino setters leave it alone.
        ''' </summary>
        Friend Modificada As Boolean
        Friend Nueva As Boolean
        Friend Eliminada As Boolean

        Private m_MiCiclo As cCiclo 'El ciclo donde se crea
        Private m_Id As String
        Private m_TextoExecuted As String
        Private m_Origen As cEstado
        Private m_Destino As cEstado
        Private m_Arco As cArco
        Private m_textobase As String
        Private m_tooltip As String
        Private m_autoexectype As String
        Private m_preguntarfecha As String
        Private m_autopublicar As String

        Friend Sub New(ByVal ciclo As cCiclo, ByVal Origen As cEstado, ByVal Destino As cEstado, ByVal id As String, ByVal texto As String, Optional ByVal textoexecuted As String = "")
            m_MiCiclo = ciclo
            m_Id = id
            TextoBase = texto
            m_TextoExecuted = textoexecuted
            m_Origen = Origen
            ' Collection.Add throws if the state already holds a transition with this key, so ids
            ' must be unique within each state's TransIn and TransOut.
            Origen.TransOut.Add(Me, id)
            m_Destino = Destino
            Destino.TransIn.Add(Me, id)
            m_Arco = New cArco(ciclo.Plano, False)
            m_Arco.Nombre = "Arc" & id
            ' Assigned through the properties so the stored values take their normalised form;
            ' this also clears both auto-execution parameters.
            AutoExecType = "none"
            AutoPublicar = "none"
            PreguntarFecha = "none"
            Ejecutada = False
            'Vemos si existen las dos flechas, codo con codo
            Dim transicionprevia As cTransicion
            Dim doblarrecta As Boolean = False
            Dim t As cTransicion = Nothing
            ' Looks for a transition in the opposite direction between the same two states; if one
            ' exists, ArcoA gets False instead of True as its second argument.
            For Each t In MiCiclo.Transiciones
                If t.Origen Is Me.Destino And t.Destino Is Me.Origen And Not t Is Me Then
                    doblarrecta = True
                    transicionprevia = t
                End If
            Next
            If doblarrecta Then
                Me.Origen.Circulo.ArcoA(Me.Destino.Circulo, False, True, m_Arco)
                ' Of two opposite arcs, this one keeps its label inside unless the other ends
                ' further right. With the other's end X at 300 and this one's at 280,
                ' DibujarNombreInterno becomes False.
                If transicionprevia.Arco.PuntoFinal.X > Arco.PuntoFinal.X Then
                    Arco.DibujarNombreInterno = False
                Else
                    Arco.DibujarNombreInterno = True
                End If
            Else
                Me.Origen.Circulo.ArcoA(Me.Destino.Circulo, True, True, m_Arco)
                Arco.DibujarNombreInterno = True
            End If
        End Sub

        Friend ReadOnly Property MiCiclo() As cCiclo
            Get
                Return m_MiCiclo
            End Get
        End Property

        Friend ReadOnly Property id() As String
            Get
                Return m_Id
            End Get
        End Property

        Friend Property TextoBase() As String
            Get
                Return m_textobase
            End Get
            Set(ByVal value As String)
                If value <> m_textobase Then
                    Modificada = True
                End If
                m_textobase = value
            End Set
        End Property

        ''' <summary>
        ''' The base label followed by the executed suffix; "Aprobar" and " (hecho)" give "Aprobar
        ''' (hecho)". The suffix is set only by the constructor.
        ''' </summary>
        Friend ReadOnly Property Text() As String
            Get
                Return TextoBase & m_TextoExecuted
            End Get
        End Property

        Friend Property Origen() As cEstado
            Get
                Return m_Origen
            End Get
            Set(ByVal value As cEstado)
                ' Removes itself from the old origin's TransOut by id before joining the new one,
                ' so both collections stay in step; no redraw or Modificada here.
                m_Origen.TransOut.Remove(m_Id)
                m_Origen = value
                m_Origen.TransOut.Add(Me, m_Id)
            End Set
        End Property

        Friend Property Destino() As cEstado
            Get
                Return m_Destino
            End Get
            Set(ByVal value As cEstado)
                ' The same move on the destination side, through TransIn.
                m_Destino.TransIn.Remove(m_Id)
                m_Destino = value
                m_Destino.TransIn.Add(Me, m_Id)
            End Set
        End Property

        Friend ReadOnly Property Arco() As cArco
            Get
                m_Arco.Text = Text
                Return m_Arco
            End Get
        End Property

        Friend Sub Dibujar()
            ' Self-loops, detected by equal state ids, are not drawn.
            If Not Origen.Id = Destino.Id Then
                'Vemos si existen las dos flechas, codo con codo
                Dim doblarrecta As Boolean = False
                Dim t As cTransicion = Nothing
                Dim transicionprevia As cTransicion
                ' Geometry is recomputed on every draw, using the same reverse-pair rule as the
                ' constructor, so the arc follows states moved by SetPos.
                For Each t In MiCiclo.Transiciones
                    If t.Origen Is Destino And t.Destino Is Origen And Not t Is Me Then
                        doblarrecta = True
                        transicionprevia = t
                    End If
                Next
                If doblarrecta Then
                    Origen.Circulo.ArcoA(Destino.Circulo, False, True, m_Arco)
                    If transicionprevia.Arco.PuntoFinal.X > Arco.PuntoFinal.X Then
                        Arco.DibujarNombreInterno = False
                    Else
                        Arco.DibujarNombreInterno = True
                    End If
                Else
                    Origen.Circulo.ArcoA(Destino.Circulo, True, True, m_Arco)
                    Arco.DibujarNombreInterno = True
                End If

                'Restablecemos colores
                Arco.Font = "Tahoma"
                Arco.FontSize = 8
                Arco.FontStyle = FontStyle.Regular
                Arco.ColorTexto = Color.Black
                Arco.ColorContorno = Color.Black
                Arco.ColorRelleno = Color.Black
                Arco.GrosorContorno = 1
                'Aplicamos formatos provisionales
                If Ejecutada Then
                    Arco.GrosorContorno = 3
                End If
                If (MiCiclo.TransicionEnTracking Is Me) And MiCiclo.BotonDerecho Then
                    Arco.ColorContorno = Color.Red
                    Arco.ColorRelleno = Color.Red
                    If Arco.GrosorContorno = 1 Then
                        Arco.GrosorContorno = 2
                    End If
                End If
                Arco.Dibujar()
                t = Nothing
            End If
        End Sub

        Friend Property AutoExecType() As String
            Get
                Return m_autoexectype
            End Get
            Set(ByVal value As String)
                ' Case and surrounding spaces are ignored, so " ElSiguiente " stores "elsiguiente"
                ' and any unknown value stores "none". Both parameters are cleared even when the
                ' mode stays the same.
                Select Case UCase(Trim(value))
                    Case "CUANDOLLEVE"
                        m_autoexectype = "cuandolleve"
                    Case "ELSIGUIENTE"
                        m_autoexectype = "elsiguiente"
                    Case "ALLLEGAR"
                        m_autoexectype = "alllegar"
                    Case Else
                        m_autoexectype = "none"
                End Select
                AutoExecParam1 = ""
                AutoExecParam2 = ""
            End Set
        End Property

        Friend Property AutoPublicar() As String
            Get
                Return m_autopublicar
            End Get
            Set(ByVal value As String)
                ' Same normalisation as AutoExecType, but the parameters are left untouched.
                Select Case UCase(Trim(value))
                    Case "PUBLICAR"
                        m_autopublicar = "publicar"
                    Case "OBSOLETO"
                        m_autopublicar = "obsoleto"
                    Case "VERSIONAR"
                        m_autopublicar = "versionar"
                    Case Else
                        m_autopublicar = "none"
                End Select
            End Set
        End Property

        Friend Property PreguntarFecha() As String
            Get
                Return m_preguntarfecha
            End Get
            Set(ByVal value As String)
                ' Accepts "preguntar" or "proponer" in any case; anything else, including an empty
                ' string, becomes "none".
                Select Case UCase(Trim(value))
                    Case "PREGUNTAR"
                        m_preguntarfecha = "preguntar"
                    Case "PROPONER"
                        m_preguntarfecha = "proponer"
                    Case Else
                        m_preguntarfecha = "none"
                End Select
            End Set
        End Property

        Friend Property Tooltip() As String
            Get
                Return m_tooltip
            End Get
            Set(ByVal value As String)
                If value <> m_tooltip Then
                    m_tooltip = value
                    Modificada = True
                End If
            End Set
        End Property


    End Class
End Namespace
