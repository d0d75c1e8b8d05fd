Imports System.Runtime.CompilerServices
Imports alnoMex
Imports C1.Win.C1FlexGrid

Public Module ControlsExtensions
    <Extension()>
    Public Sub EditText(grdAUX As C1FlexGrid, Texto As String)
        'Introduce el texto pasado en el control de edición de la grid o en su posición si no está editando
        If grdAUX.Row > 0 And grdAUX.Col >= 0 Then
            If Not grdAUX.Editor Is Nothing Then
                grdAUX.Editor.Text = Texto
            Else
                grdAUX.Item(grdAUX.Row, grdAUX.Col) = Texto
            End If
        End If
    End Sub
    <Extension()>
    Public Function EditText(grdAUX As C1FlexGrid) As String
        'Devuelve el texto del control de edición de la grid o el valor de la posición en la que está
        If grdAUX.Row > 0 And grdAUX.Col >= 0 Then
            If Not grdAUX.Editor Is Nothing Then
                Return grdAUX.Editor.Text
            Else
                Return CStr(grdAUX.Item(grdAUX.Row, grdAUX.Col))
            End If
        Else
            Return ""
        End If
    End Function
    <Extension()>
    Public Sub EditSelStart(grdAUX As C1FlexGrid, SelectionStart As Integer)
        'Permite establecer el punto de inicio del texto seleccionado en el control de edición de la grid sin tener que indicarlo explícitamente
        'C1FlexGrid1.EditSelStart(SelectionStart)
        If Not grdAUX.Editor Is Nothing Then
            ' Each known editor type is cast on its own. Any other editor type, such as a combo,
            ' is left unchanged.
            If TypeOf grdAUX.Editor Is txtTEX Then
                CType(grdAUX.Editor, txtTEX).SelectionStart = SelectionStart
            ElseIf TypeOf grdAUX.Editor Is txtNUM Then
                CType(grdAUX.Editor, txtNUM).SelectionStart = SelectionStart
            ElseIf TypeOf grdAUX.Editor Is txtFEC Then
                CType(grdAUX.Editor, txtFEC).SelectionStart = SelectionStart
            ElseIf TypeOf grdAUX.Editor Is txtHOR Then
                CType(grdAUX.Editor, txtHOR).SelectionStart = SelectionStart
            ElseIf TypeOf grdAUX.Editor Is txtCUE Then
                CType(grdAUX.Editor, txtCUE).SelectionStart = SelectionStart
            ElseIf TypeOf grdAUX.Editor Is txtMON Then
                CType(grdAUX.Editor, txtMON).SelectionStart = SelectionStart
            ElseIf TypeOf grdAUX.Editor Is TextBox Then
                CType(grdAUX.Editor, TextBox).SelectionStart = SelectionStart
            End If
        End If
    End Sub
    <Extension()>
    Public Function EditSelStart(grdAUX As C1FlexGrid) As Integer
        'Permite leer el punto de inicio del texto seleccionado en el control de edición de la grid sin tener que indicarlo explícitamente
        'res = C1FlexGrid1.EditSelStart()
        If Not grdAUX.Editor Is Nothing Then
            If TypeOf grdAUX.Editor Is txtTEX Then Return CType(grdAUX.Editor, txtTEX).SelectionStart
            If TypeOf grdAUX.Editor Is txtNUM Then Return CType(grdAUX.Editor, txtNUM).SelectionStart
            If TypeOf grdAUX.Editor Is txtFEC Then Return CType(grdAUX.Editor, txtFEC).SelectionStart
            If TypeOf grdAUX.Editor Is txtHOR Then Return CType(grdAUX.Editor, txtHOR).SelectionStart
            If TypeOf grdAUX.Editor Is txtCUE Then Return CType(grdAUX.Editor, txtCUE).SelectionStart
            If TypeOf grdAUX.Editor Is txtMON Then Return CType(grdAUX.Editor, txtMON).SelectionStart
            If TypeOf grdAUX.Editor Is TextBox Then Return CType(grdAUX.Editor, TextBox).SelectionStart
            ' An editor of any other type reads as 0, the same as when no editor is open.
            Return 0
        Else
            Return 0
        End If
    End Function
    <Extension()> _
    Public Sub EditSelLength(grdAUX As C1FlexGrid, SelectionLength As Integer)
        'Establece la longitud del texto seleccionado en el control de edición de la grid (en el caso de que el control no se encuentre en modo edición no surte ningún efecto)
        'C1FlexGrid1.EditSelLength(SelectionLength)
        If Not grdAUX.Editor Is Nothing Then
            ' Checks the same editor types as EditSelStart. With no editor open, nothing happens.
            If TypeOf grdAUX.Editor Is txtTEX Then
                CType(grdAUX.Editor, txtTEX).SelectionLength = SelectionLength
            ElseIf TypeOf grdAUX.Editor Is txtNUM Then
                CType(grdAUX.Editor, txtNUM).SelectionLength = SelectionLength
            ElseIf TypeOf grdAUX.Editor Is txtFEC Then
                CType(grdAUX.Editor, txtFEC).SelectionLength = SelectionLength
            ElseIf TypeOf grdAUX.Editor Is txtHOR Then
                CType(grdAUX.Editor, txtHOR).SelectionLength = SelectionLength
            ElseIf TypeOf grdAUX.Editor Is txtCUE Then
                CType(grdAUX.Editor, txtCUE).SelectionLength = SelectionLength
            ElseIf TypeOf grdAUX.Editor Is txtMON Then
                CType(grdAUX.Editor, txtMON).SelectionLength = SelectionLength
            ElseIf TypeOf grdAUX.Editor Is TextBox Then
                CType(grdAUX.Editor, TextBox).SelectionLength = SelectionLength
            End If
        End If
    End Sub
    <Extension()>
    Public Function EditSelLength(grdAUX As C1FlexGrid) As Integer
        'Devuelve la longitud del texto seleccionado en el control de edición de la grid (en el caso de que el control no se encuentre en
        'modo de edición devuelve 0)
        'Res = C1FlexGrid1.EditSelLength()
        If Not grdAUX.Editor Is Nothing Then
            If TypeOf grdAUX.Editor Is txtTEX Then Return CType(grdAUX.Editor, txtTEX).SelectionLength
            If TypeOf grdAUX.Editor Is txtNUM Then Return CType(grdAUX.Editor, txtNUM).SelectionLength
            If TypeOf grdAUX.Editor Is txtFEC Then Return CType(grdAUX.Editor, txtFEC).SelectionLength
            If TypeOf grdAUX.Editor Is txtHOR Then Return CType(grdAUX.Editor, txtHOR).SelectionLength
            If TypeOf grdAUX.Editor Is txtCUE Then Return CType(grdAUX.Editor, txtCUE).SelectionLength
            If TypeOf grdAUX.Editor Is txtMON Then Return CType(grdAUX.Editor, txtMON).SelectionLength
            If TypeOf grdAUX.Editor Is TextBox Then Return CType(grdAUX.Editor, TextBox).SelectionLength
            ' An editor of any other type reads as 0.
            Return 0
        Else
            Return 0
        End If
    End Function
    <Extension()>
    Public Function EsFilaVisible(grdAUX As C1FlexGrid, Row As Integer) As Boolean
        'dice si la fila pasada está totalmente visible
        If Row < grdAUX.TopRow OrElse Row > grdAUX.BottomRow Then
            'no está entre las filas visibles
            Return False
        ElseIf Not grdAUX.GetCellRect(Row, grdAUX.LeftCol).Top >= grdAUX.ScrollableRectangle.Top Then
            'el inicio de la línea no está visible
            Return False
        ElseIf Not grdAUX.GetCellRect(Row, grdAUX.LeftCol).Bottom < grdAUX.ScrollableRectangle.Bottom Then
            'el final de la línea no está visible
            Return False
        Else
            Return True
        End If
    End Function
    <Extension()>
    Public Function EsFilaVisible(grdAUX As C1FlexGrid) As Boolean
        'dice si la fila actual está totalmente visible
        Return EsFilaVisible(grdAUX, grdAUX.Row)
    End Function
    ''' <summary>
    ''' Called with no value, this only reads. Passing a value stores it and returns it.
    ''' </summary>
    <Extension()>
    Public Function s_MostrarEnConsultaInicio(ByVal grdCOL As C1.Win.C1FlexGrid.Column, Optional ByVal NuevoValor? As Boolean = Nothing) As Boolean
        'Establece o recupera el valor de la propiedad definido por el usuario "MostrarEnConsultaInicio" de la columna
        'la propiedad se alamacena dentro de una collection que se guarda en la propiedad UserData de la columna
        Return fnc_ExtensionGRID(grdCOL, "MostrarEnConsultaInicio", NuevoValor)
    End Function
    <Extension()>
    Public Function s_EsObligatorio(ByVal grdCOL As C1.Win.C1FlexGrid.Column, Optional ByVal NuevoValor? As Boolean = Nothing) As Boolean
        'Establece o recupera el valor de la propiedad definido por el usuario "EsObligatorio" de la columna
        'la propiedad se alamacena dentro de una collection que se guarda en la propiedad UserData de la columna
        Return fnc_ExtensionGRID(grdCOL, "EsObligatorio", NuevoValor)
    End Function
    <Extension()>
    Public Function s_TabStop(ByVal grdCOL As C1.Win.C1FlexGrid.Column, Optional ByVal NuevoValor? As Boolean = Nothing) As Boolean
        'Establece o recupera el valor de la propiedad definido por el usuario "TabStop" de la columna
        'la propiedad se alamacena dentro de una collection que se guarda en la propiedad UserData de la columna
        Return fnc_ExtensionGRID(grdCOL, "TabStop", NuevoValor)
    End Function
    ''' <summary>
    ''' An eTiposDatos value goes through the Integer overload of fnc_ExtensionGRID, so an unset
    ''' type reads as eTiposDatos.Cadena.
    ''' </summary>
    <Extension()>
    Public Function s_TipoDato(ByVal grdCOL As C1.Win.C1FlexGrid.Column, Optional ByVal Tipo? As eTiposDatos = Nothing) As eTiposDatos
        'Establece o recupera el valor de la propiedad definido por el usuario "TipoDato" de la columna
        'la propiedad se alamacena dentro de una collection que se guarda en la propiedad UserData de la columna
        Return fnc_ExtensionGRID(grdCOL, "TipoDato", Tipo)
    End Function

    ''' <summary>
    ''' All the column settings share one Collection in UserData, keyed by property name. UserData
    ''' holding any other object throws rather than being overwritten.
    ''' </summary>
    Private Function fnc_ExtensionGRID(ByVal grdCOL As C1.Win.C1FlexGrid.Column, ByVal NombrePropiedad As String, ByVal NuevoValor? As Boolean) As Boolean
        'DEVUELVE O ESTABLECE EL VALOR DE UNA PROPIEDAD DE LA COLUMNA. 
        'el valor de esta propiedad se compone de una collection que se guarda en la Propiedad UserData de la columna

        'Obtiene el objeto que guarda las propiedades
        Dim Reg As Collection

        If grdCOL.UserData Is Nothing Then
            'crea una instancia de collection
            grdCOL.UserData = New Collection
            ' Only the property asked for first is seeded. The others are added when they are
            ' first set.
            grdCOL.UserData.add(False, NombrePropiedad)
        ElseIf Not TypeOf grdCOL.UserData Is Collection Then
            Throw New Exception("UserData de la columna " & grdCOL.Index & " de la grid tiene un valor diferente a una collection")
        End If

        'Tranforma el tipo en el objeto que tendrá los datos
        Reg = grdCOL.UserData

        'Establece o devuelve el valor
        If NuevoValor IsNot Nothing Then
            ' A Collection key cannot be overwritten, and Add with an existing key throws, so the
            ' old entry is removed first.
            If Reg.Contains(NombrePropiedad) Then Reg.Remove(NombrePropiedad)
            Call Reg.Add(NuevoValor, NombrePropiedad)
        End If

        If Reg.Contains(NombrePropiedad) Then
            Return grdCOL.UserData(NombrePropiedad)
        Else
            ' A Boolean function converts Nothing to False, so an unset setting reads as False.
            Return Nothing
        End If
    End Function
    Private Function fnc_ExtensionGRID(ByVal grdCOL As C1.Win.C1FlexGrid.Column, ByVal NombrePropiedad As String, ByVal NuevoValor? As Integer) As eTiposDatos
        'DEVUELVE O ESTABLECE EL VALOR DE UNA PROPIEDAD DE LA COLUMNA. 
        'el valor de esta propiedad se compone de una collection que se guarda en la Propiedad UserData de la columna

        'Obtiene el objeto que guarda las propiedades
        Dim Reg As Collection

        If grdCOL.UserData Is Nothing Then
            'crea una instancia de collection
            grdCOL.UserData = New Collection
            ' A fresh column reads as Cadena.
            grdCOL.UserData.add(eTiposDatos.Cadena, NombrePropiedad)
        ElseIf Not TypeOf grdCOL.UserData Is Collection Then
            Throw New Exception("UserData de la columna " & grdCOL.Index & " de la grid tiene un valor diferente a una collection")
        End If

        'Tranforma el tipo en el objeto que tendrá los datos
        Reg = grdCOL.UserData

        'Establece o devuelve el valor
        If NuevoValor IsNot Nothing Then
            If Reg.Contains(NombrePropiedad) Then Reg.Remove(NombrePropiedad)
            Call Reg.Add(NuevoValor, NombrePropiedad)
        End If

        If Reg.Contains(NombrePropiedad) Then
            Return grdCOL.UserData(NombrePropiedad)
        Else
            ' Covers a Collection that was created by the Boolean overload and has no TipoDato
            ' key.
            Return eTiposDatos.Cadena
        End If
    End Function


    <Extension()>
    Public Function WidthDisplayReal(grdCOL As Column) As Integer
        'Devuelve el ancho visible real de la columna.
        ' La siguente a la última columna puede tener el valor de WidthDisplay a cero. En el caso de que sea así
        ' se debe aumentar el WidthDisplay hasta el final de la grid.
        If grdCOL Is Nothing Then Return 0
        ' With ExtendLastCol the last visible column is stretched to the grid's edge, while its
        ' WidthDisplay may be 0.
        If Not grdCOL.Grid.ExtendLastCol Then
            Return grdCOL.WidthDisplay
        Else
            Dim WidthDisplay As Integer = grdCOL.WidthDisplay
            Dim Ultima As Boolean = True
            ' Any visible column with width to the right means this column is not the stretched
            ' one.
            For GC As Integer = grdCOL.Index + 1 To grdCOL.Grid.Cols.Count - 1
                If grdCOL.Grid.Cols(GC).Visible AndAlso grdCOL.Grid.Cols(GC).WidthDisplay > 0 Then
                    Ultima = False
                    Exit For
                End If
            Next
            ' For example, a scrollable width of 500 and Left at 380 give 120.
            If Ultima Then WidthDisplay = grdCOL.Grid.ScrollableRectangle.Width - grdCOL.Left
            Return WidthDisplay
        End If
    End Function
    <Extension()>
    Public Function s_RowsInvisibles(grdAUX As C1FlexGrid, Optional ByRef PrimeraVisible As Integer = -1, Optional ByRef UltimaVisible As Integer = -1) As Integer
        'Da el número de filas invisibles, indica además cual es la primera visible y la ultima visible
        Dim Invisibles As Integer = 0
        'Fila
        If grdAUX.Rows.Count > 1 Then
            Dim Prim As Boolean = True
            ' Starts at 1, so row 0 is neither counted nor reported.
            For Li As Integer = 1 To grdAUX.Rows.Count - 1
                If Not grdAUX.Rows(Li).IsVisible Then
                    Invisibles += 1
                Else
                    If Prim Then
                        'Primera visible
                        PrimeraVisible = Li
                        Prim = False
                    End If
                    ' The outputs are written only when some row is visible. Otherwise they keep
                    ' the caller's values, -1 by default. With rows 1 to 5 and rows 2 and 5
                    ' hidden, this returns 2 with first 1 and last 4.
                    If Li > UltimaVisible Then UltimaVisible = Li
                End If
            Next
        End If
        Return Invisibles
    End Function
    <Extension()>
    Public Function s_ColsVisibles(grdAUX As C1FlexGrid) As Integer
        'Da el número de columnas visibles 
        Dim Visibles As Integer = 0
        'Columna
        If grdAUX.Cols.Count > 1 Then
            ' Unlike rows, column 0 is counted. A grid with a single column returns 0.
            For Co As Integer = 0 To grdAUX.Cols.Count - 1
                If grdAUX.Cols(Co).IsVisible Then Visibles += 1
            Next
        End If
        Return Visibles
    End Function
End Module
