' Holds the Graphics surface that every element draws and measures on, and turns on antialiasing
' for shapes and text whenever a new surface is assigned.
Imports System.Drawing
Imports System.Drawing.Text

Namespace PlaneAlgebra
    Friend Class cPlano
        Friend ColorFondo As Color = Color.White

        Private m_tapiz As Drawing.Graphics
        Friend Property Tapiz() As Drawing.Graphics
            Get
                Return m_tapiz
            End Get
            Set(ByVal tapi As Drawing.Graphics)
                tapi.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                tapi.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
                ' Disposes the previous surface, so callers must not reuse it after reassigning.
                If m_tapiz IsNot Nothing Then m_tapiz.Dispose()
                m_tapiz = tapi
            End Set
        End Property

    End Class
End Namespace
