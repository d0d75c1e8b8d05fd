' Shared colours, brushes and pens for drawing borders, hover borders, white fills and text, kept
' as single instances that every caller uses instead of creating its own.
Option Explicit On

Imports System.Drawing.SystemColors

Friend Class Modulo_GDI
    Friend Shared ColorBorde As Color = Color.FromArgb(212, 212, 212), ColorBordeHover As Color = Color.FromArgb(170, 170, 170)
    Friend Shared BrochaBorde As New SolidBrush(ColorBorde), BrochaBordeHover As New SolidBrush(ColorBordeHover)
    Friend Shared m_PenBorde As New Pen(BrochaBorde, 1), m_PenBordeHover As New Pen(BrochaBordeHover, 1)
    Friend Shared BrochaBlanca As New SolidBrush(Color.White)
    Friend Shared BrochaForeColor As New SolidBrush(Color.Black), BrochaGrayText As New SolidBrush(GrayText)

End Class
