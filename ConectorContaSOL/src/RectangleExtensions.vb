Imports System.Runtime.CompilerServices

Public Module RectangleExtensions
    <Extension>
    Public Function EnRectangulo(ByVal Rectangulo As Rectangle, Posicion As Point) As Boolean
        'Dice si la posición está dentro del rectángulo
        Dim ForzaX, ForzaY As Integer
        ' A rectangle with zero width or height is a line. It gets a 3-pixel margin so it can
        ' still be hit. Only one axis is widened: width is checked first.
        If Rectangulo.Size.Width = 0 Then
            ForzaX = 3
        ElseIf Rectangulo.Size.Height = 0 Then
            ForzaY = 3
        End If

        ' Edges count as inside. A point at X + Width is still in the rectangle.
        If Posicion.X >= Rectangulo.Location.X - ForzaX And Posicion.X <= Rectangulo.Location.X + Rectangulo.Size.Width + ForzaX And
            Posicion.Y >= Rectangulo.Location.Y - ForzaY And Posicion.Y <= Rectangulo.Location.Y + Rectangulo.Size.Height + ForzaY Then
            Return True
        Else
            Return False
        End If
    End Function
    <Extension>
    Public Function EnRectangulo(ByVal Rectangulo As Rectangle, Rec As Rectangle, Optional Completamente As Boolean = False) As Boolean
        'Si Completamente está activado, dice si un rectángulo está completamente dentro de otro 
        'si no está activado devuelve cierto si solo parte del rectángulo está dentro del otro
        If Completamente Then
            'Completamente. Todas las esquinas tiene que estar dentro
            If EnRectangulo(Rectangulo, New Point(Rec.X, Rec.Y)) AndAlso
                EnRectangulo(Rectangulo, New Point(Rec.X, Rec.Y + Rec.Height)) AndAlso
                EnRectangulo(Rectangulo, New Point(Rec.X + Rec.Width, Rec.Y)) AndAlso
                EnRectangulo(Rectangulo, New Point(Rec.X + Rec.Width, Rec.Y + Rec.Height)) Then
                Return True
            End If

            Return False
        Else
            'Alguna esquina dentro, o los rectángulos se solapan.
            If EnRectangulo(Rectangulo, New Point(Rec.X, Rec.Y)) Then Return True
            If EnRectangulo(Rectangulo, New Point(Rec.X, Rec.Y + Rec.Height)) Then Return True
            If EnRectangulo(Rectangulo, New Point(Rec.X + Rec.Width, Rec.Y)) Then Return True
            If EnRectangulo(Rectangulo, New Point(Rec.X + Rec.Width, Rec.Y + Rec.Height)) Then Return True

            If Rec.X <= Rectangulo.X + Rectangulo.Width AndAlso Rectangulo.X <= Rec.X + Rec.Width AndAlso
                Rec.Y <= Rectangulo.Y + Rectangulo.Height AndAlso Rectangulo.Y <= Rec.Y + Rec.Height Then
                Return True
            End If

            Return False
        End If
    End Function
End Module
