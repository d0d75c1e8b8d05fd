' Stand-in for ComponentOne's C1FlexGrid (C1.Win.C1FlexGrid), which can't be had here: only the
' members that the project calls, written from its callers. The grid keeps its cells in memory,
' lays rows out at a fixed height under one fixed header row and does not scroll or paint cells.
Namespace C1.Win.C1FlexGrid

    ''' <summary>A control that a grid cell hosts as its editor.</summary>
    Public Interface IC1EmbeddedEditor
        Function C1EditorFormat(ByVal value As Object, ByVal mask As String) As String
        Function C1EditorGetStyle() As System.Drawing.Design.UITypeEditorEditStyle
        Function C1EditorGetValue() As Object
        Sub C1EditorInitialize(ByVal value As Object, ByVal editorAttributes As System.Collections.IDictionary)
        Function C1EditorKeyDownFinishEdit(ByVal e As KeyEventArgs) As Boolean
        Sub C1EditorUpdateBounds(ByVal rc As Rectangle)
        Function C1EditorValueIsValid() As Boolean
    End Interface

    Public Enum SelectionModeEnum
        [Default]
        Cell
        CellRange
        Row
        RowRange
        ListBox
    End Enum

    ''' <summary>The grid control.</summary>
    Public Class C1FlexGrid
        Inherits Control

        Friend Const AltoFila As Integer = 20
        Private ReadOnly Celdas As New Dictionary(Of Point, Object)

        Public Sub New()
            Rows = New System.Collections.ObjectModel.Collection(Of Row)
            Cols = New ColumnCollection(Me)
        End Sub

        Public ReadOnly Property Rows As System.Collections.ObjectModel.Collection(Of Row)
        Public ReadOnly Property Cols As ColumnCollection
        Public Property Row As Integer = -1
        Public Property Col As Integer = -1
        Public Property AllowEditing As Boolean = True
        Public Property ExtendLastCol As Boolean
        Public Property SelectionMode As SelectionModeEnum
        ''' <summary>The control editing the current cell, Nothing when no cell is being edited.</summary>
        Public Property Editor As Control

        Default Public Property Item(ByVal Fila As Integer, ByVal Columna As Integer) As Object
            Get
                Dim Valor As Object = Nothing
                ' Any cell that was never set reads as Nothing, and this stub accepts any row and
                ' column, where the real grid throws for an index outside its rows and columns.
                Celdas.TryGetValue(New Point(Columna, Fila), Valor)
                Return Valor
            End Get
            Set(ByVal value As Object)
                Celdas(New Point(Columna, Fila)) = value
            End Set
        End Property

        Public Function GetDataDisplay(ByVal Fila As Integer, ByVal Columna As Integer) As String
            ' Only joins the raw value into a string; the real GetDataDisplay applies the column's
            ' Format and data map first.
            Return String.Concat(Item(Fila, Columna))
        End Function

        ''' <summary>The current cell.</summary>
        Public ReadOnly Property Selection As CellRange
            Get
                ' Always a single cell here, where the real Selection spans the whole range the
                ' user has selected.
                Return New CellRange(Row, Col, Row, Col)
            End Get
        End Property

        Public Function IsCellSelected(ByVal Fila As Integer, ByVal Columna As Integer) As Boolean
            If SelectionMode = SelectionModeEnum.ListBox Then Return Rows(Fila).Selected
            Return Fila = Row AndAlso Columna = Col
        End Function

        ''' <summary>The area below the header row, where the data rows show.</summary>
        Public ReadOnly Property ScrollableRectangle As Rectangle
            Get
                Return Rectangle.FromLTRB(0, AltoFila, ClientSize.Width, ClientSize.Height)
            End Get
        End Property

        Public ReadOnly Property TopRow As Integer
            Get
                ' Fixed at row 1 here because nothing scrolls, so BottomRow only counts the rows
                ' that fit the height; the real TopRow and BottomRow follow the scroll position.
                Return Math.Min(1, Rows.Count - 1)
            End Get
        End Property

        Public ReadOnly Property BottomRow As Integer
            Get
                Return Math.Min(Rows.Count - 1, TopRow + Math.Max(0, ScrollableRectangle.Height \ AltoFila - 1))
            End Get
        End Property

        Public ReadOnly Property LeftCol As Integer
            Get
                ' Fixed at column 0 here, where the real LeftCol follows the horizontal scroll
                ' position.
                Return Math.Min(0, Cols.Count - 1)
            End Get
        End Property

        Public Function GetCellRect(ByVal Fila As Integer, ByVal Columna As Integer) As Rectangle
            Dim Arriba As Integer = 0
            For F As Integer = 0 To Fila - 1
                If Rows(F).Visible Then Arriba += AltoFila
            Next
            Return New Rectangle(Cols(Columna).Left, Arriba, Cols(Columna).WidthDisplay, AltoFila)
        End Function
    End Class

    ''' <summary>A block of cells from (r1, c1) to (r2, c2).</summary>
    Public Structure CellRange
        Public r1, c1, r2, c2 As Integer

        Public Sub New(ByVal Fila1 As Integer, ByVal Columna1 As Integer, ByVal Fila2 As Integer, ByVal Columna2 As Integer)
            r1 = Fila1 : c1 = Columna1 : r2 = Fila2 : c2 = Columna2
        End Sub

        Public ReadOnly Property LeftCol As Integer
            Get
                Return Math.Min(c1, c2)
            End Get
        End Property

        Public ReadOnly Property RightCol As Integer
            Get
                Return Math.Max(c1, c2)
            End Get
        End Property

        Public Function ContainsRow(ByVal Fila As Integer) As Boolean
            Return Fila >= Math.Min(r1, r2) AndAlso Fila <= Math.Max(r1, r2)
        End Function
    End Structure

    Public Class Row
        Public Property Visible As Boolean = True
        Public Property Selected As Boolean

        Public ReadOnly Property IsVisible As Boolean
            Get
                Return Visible
            End Get
        End Property
    End Class

    Public Class Column
        Public Property Grid As C1FlexGrid
        Public Property Visible As Boolean = True
        Public Property Width As Integer = 100
        Public Property UserData As Object

        Public ReadOnly Property Index As Integer
            Get
                Return Grid.Cols.IndexOf(Me)
            End Get
        End Property

        Public ReadOnly Property IsVisible As Boolean
            Get
                Return Visible
            End Get
        End Property

        ''' <summary>The width shown: 0 for a hidden column.</summary>
        Public ReadOnly Property WidthDisplay As Integer
            Get
                Return If(Visible, Width, 0)
            End Get
        End Property

        ''' <summary>Where the column starts: the widths shown of the columns before it.</summary>
        Public ReadOnly Property Left As Integer
            Get
                Dim Izquierda As Integer = 0
                For C As Integer = 0 To Index - 1
                    Izquierda += Grid.Cols(C).WidthDisplay
                Next
                Return Izquierda
            End Get
        End Property
    End Class

    ''' <summary>The grid's columns; a column added here belongs to the grid.</summary>
    Public Class ColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of Column)

        Private ReadOnly Rejilla As C1FlexGrid

        Friend Sub New(ByVal Grid As C1FlexGrid)
            Rejilla = Grid
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Column)
            item.Grid = Rejilla
            MyBase.InsertItem(index, item)
        End Sub
    End Class

End Namespace
