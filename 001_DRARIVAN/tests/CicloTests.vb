Imports DRARIVAN.EstadosClases

''' <summary>
''' The rules of the cycle that the mouse, the menu and PersistToXML rest on.
''' </summary>
Public Class CicloTests

    <Fact>
    Public Sub StateAtPointTakesOnlyPointsInsideTheCircle()
        Dim c = Ciclo(NewEstados())
        Assert.Same(c.Estados("EST_1"), c.StateAtPoint(134, 100))
        Assert.Null(c.StateAtPoint(136, 100))
    End Sub

    <Fact>
    Public Sub PoligonoEsPuntoInteriorClosesTheLastEdge()
        Dim triangle As New PlaneAlgebra.cPoligono(New PlaneAlgebra.cPlano)
        triangle.Add(100, 0)
        triangle.Add(0, 50)
        triangle.Add(100, 100)
        Assert.True(triangle.EsPuntoInterior(80, 50))
        Assert.False(triangle.EsPuntoInterior(10, 10))
    End Sub

    <Fact>
    Public Sub TryToSelectTakesTheStateElseTheTransitionAndKeepsTheButton()
        Dim c = Ciclo(NewEstados())
        Assert.True(c.TryToSelect(400, 100, True))
        Assert.Same(c.Estados("EST_2"), c.EstadoEnTracking)
        Assert.True(c.BotonDerecho)
        Dim arc = CType(c.Transiciones("TRANS_2"), cTransicion).Arco.PuntoMedioTangente
        Assert.True(c.TryToSelect(arc.X, arc.Y, False))
        Assert.Null(c.EstadoEnTracking)
        Assert.Same(c.Transiciones("TRANS_2"), c.TransicionEnTracking)
        Assert.False(c.BotonDerecho)
        Assert.False(c.TryToSelect(700, 380, False))
        Assert.Null(c.TransicionEnTracking)
    End Sub

    <Fact>
    Public Sub TryToSelectStartsAPendingTransitionOnlyFromItsOrigin()
        Dim c = Ciclo(NewEstados())
        c.NuevaTransicion = True
        c.NuevaTransicionEstadoOrigen = c.Estados("EST_3")
        Assert.True(c.TryToSelect(100, 100, False))
        Assert.False(c.NuevaTransicionEnTracking)
        Assert.True(c.TryToSelect(250, 300, False))
        Assert.True(c.NuevaTransicionEnTracking)
        Assert.Null(c.EstadoEnTracking)
        ' At the release the origin itself is selected, so that it can be refused as the target.
        Assert.True(c.TryToSelect(250, 300, False))
        Assert.Same(c.Estados("EST_3"), c.EstadoEnTracking)
    End Sub

    <Fact>
    Public Sub ReordenarEstadosSortsByOrderKeepingTiesAndRenumbers()
        Dim est = NewEstados()
        Dim c = Ciclo(est)
        State(est, "EST_1").Order = 7
        State(est, "EST_2").Order = 3
        State(est, "EST_3").Order = 7
        c.ReordenarEstados()
        Assert.Equal("Revisión,Borrador,Publicado", Names(est))
        Assert.Equal({1, 2, 3}, From s As cEstado In c.Estados Select CInt(s.Order))
    End Sub

    <Fact>
    Public Sub ComprobarAccesibilidadFollowsPathsThroughLaterStates()
        Dim c = Ciclo(NewEstados("es-ES", CycleXml("1,0,0,0", "1>4,4>3,3>2")))
        Assert.Equal("", c.ComprobarAccesibilidad())
    End Sub

    <Fact>
    Public Sub NewStatesAndTransitionsTakeTheFirstNameThatNoLiveOrDeletedOneHas()
        Dim c = Ciclo(NewEstados())
        c.EliminarEstado(c.Estados("EST_3"))
        Dim added = c.CrearNuevoEstado(600, 330)
        Assert.Equal("EST_4", added.Id)
        Assert.Equal("Nuevo estado 1", added.Text)
        Assert.Equal(3, added.Order)
        Dim made = c.CrearNuevaTransicion(added, c.Estados("EST_1"))
        Assert.Equal("TRANS_3", made.id)
        Assert.Equal("Nueva transición 1", made.TextoBase)
        Assert.Same(made, added.TransOut("TRANS_3"))
    End Sub

End Class
