Namespace PlaneAlgebra
    Friend Class cConjuntoElementos
        Inherits CollectionBase

        'para setear propiedades hay que hacerlo con el cast de cada objeto en particular
        'desde una rutina cualquiera (que es como debe de ser)
        Friend Default ReadOnly Property Item(ByVal index As Integer) As cElemento
            Get
                Return Me.List.Item(index)
            End Get
        End Property
        Friend Default ReadOnly Property Item(ByVal name As String) As cElemento
            'esta funcion busca el elemento al que corresponde el nombre
            'esta funcion obliga a que el nombre sea absolutanete unico (eso nos facilita
            'la vida en la busqueda y evitamos herencias de llamadas de objetos)
            Get

                Dim found As Boolean = False
                Dim counter As Integer = 0

                ' Linear search that stops at the first matching name. An unknown name throws
                ' ArgumentException instead of returning Nothing.
                While Not found And counter < Me.Count
                    If Me.Item(counter).Nombre = name Then
                        found = True
                    Else
                        counter += 1
                    End If
                End While

                If found Then
                    Return Me.Item(counter)
                Else
                    Throw New ArgumentException("cConjuntoElementos.No hay nigun elemento con ese nombre en la colección")
                End If

            End Get
        End Property
        Friend Function Add(ByVal value As cElemento) As Integer
            ' Names are checked only when an element enters. That uniqueness lets Item(name)
            ' return the first match. Nothing fails earlier, at value.Nombre.
            If Me.ExisteNombre(value.Nombre) Then
                Throw New ArgumentException("cConjuntoElementos.Ya hay un elemento con ese nombre en la colección")
            Else
                Return Me.List.Add(value)
            End If

        End Function
        Friend Function IndexOf(ByVal value As cElemento) As Integer
            Return Me.List.IndexOf(value)
        End Function
        Friend Sub Insert(ByVal index As Integer, ByVal value As cElemento)
            If Me.ExisteNombre(value.Nombre) Then
                Throw New ArgumentException("cConjuntoElementos.Ya hay un elemento con ese nombre en la colección")
            End If

            Me.List.Insert(index, value)
        End Sub
        Friend Sub Remove(ByVal value As cElemento)
            Me.List.Remove(value)
        End Sub
        Friend Sub Remove(ByVal name As String)
            ' Goes through Item(name), so an unknown name throws ArgumentException.
            Me.List.Remove(Me.Item(name))
        End Sub
        Friend Sub Remove(ByVal index As Integer)
            ' Looks the element up and removes it by value. An out-of-range index throws from the
            ' list indexer.
            Me.List.Remove(Me.Item(index))
        End Sub
        Friend Function Contains(ByVal value As cElemento) As Boolean
            Return Me.List.Contains(value)
        End Function
        Friend Function Contains(ByVal name As String) As Boolean
            Return ExisteNombre(name)
        End Function
        Private Function ExisteNombre(ByVal nombre As String) As Boolean

            Dim counter As Integer = 0
            Dim existeelemento As Boolean = False

            While Not existeelemento And counter < Me.Count
                If Me.Item(counter).Nombre = nombre Then existeelemento = True
                counter += 1
            End While
            Return existeelemento

        End Function
        ''' <summary>
        ''' The type must match exactly, so subclasses of these five types and any other cElemento
        ''' descendant are rejected.
        ''' </summary>
        Private Function EsElemento(ByVal value As cElemento) As Boolean
            Dim valido As Boolean = False
            'retornara true si su tipo exacto esta
            'en la lista de miembros de la clase base
            If value.GetType Is GetType(cCirculo) Then valido = True
            If value.GetType Is GetType(cArco) Then valido = True
            If value.GetType Is GetType(cPunto) Then valido = True
            If value.GetType Is GetType(cVector) Then valido = True
            If value.GetType Is GetType(cPoligono) Then valido = True
            Return valido
        End Function
        Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
            'Si el tipo de este objeto no corresponde a un descendiente
            'directo de la clase base cElemento, capture la operacion y
            'levante una excepcion.
            If Not EsElemento(value) Then Throw New ArgumentException("cConjuntoElementos.Solo pueden agregarse elementos geométricos a esta colección")
        End Sub
        ''' <summary>
        ''' Removal is checked too, so a non-element is rejected before it reaches the list.
        ''' </summary>
        Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
            'Si el tipo de este objeto no corresponde a un descendiente
            'directo de la clase base cElemento, capture la operacion y
            'levante una excepcion.
            If Not EsElemento(value) Then Throw New ArgumentException("cConjuntoElementos.Solo pueden agregarse elementos geométricos a esta colección")
        End Sub
        Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
            'Si el tipo de este objeto no corresponde a un descendiente
            'directo de la clase base cElemento, capture la operacion y
            'levante una excepcion.
            If Not EsElemento(newValue) Then Throw New ArgumentException("cConjuntoElementos.Solo pueden agregarse elementos geométricos a esta colección")
        End Sub
        ''' <summary>
        ''' CollectionBase calls OnValidate before add, insert, remove and set, so the list holds
        ''' only the five listed types. Nothing fails at GetType with a NullReferenceException.
        ''' </summary>
        Protected Overrides Sub OnValidate(ByVal value As Object)
            'Si el tipo de este objetono corresponde a un descendiente
            'directo de la clase base cElemento, capture la operacion y
            'levante una excepcion.
            If Not EsElemento(value) Then Throw New ArgumentException("cConjuntoElementos.Solo pueden agregarse elementos geométricos a esta colección")
        End Sub
        Friend Sub New()
        End Sub

    End Class
End Namespace
