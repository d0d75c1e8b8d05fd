' Stand-in for the Access engine behind System.Data.OleDb (see OleDbConnection.vb): a command's
' parameters, bound by position as Access binds them.
Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Holds a parameter's settings. OleDbCommand binds only each Value, in list order, and the
    ''' collection keeps parameters in a plain list.
    ''' </summary>
    Public NotInheritable Class OleDbParameter
        Inherits Common.DbParameter

        Public Sub New()
        End Sub

        Public Sub New(ByVal Nombre As String, ByVal Valor As Object)
            ParameterName = Nombre
            Value = Valor
        End Sub

        ''' <summary>Kept for the caller; SQLite stores the value by its own type.</summary>
        Public Property OleDbType As OleDbType = OleDbType.VarWChar
        ''' <summary>
        ''' DbType and OleDbType are separate here, whereas in System.Data setting one changes the
        ''' other.
        ''' </summary>
        Public Overrides Property DbType As DbType = DbType.String
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        Public Overrides Sub ResetDbType()
            DbType = DbType.String
        End Sub

    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits Common.DbParameterCollection

        Private ReadOnly Lista As New List(Of OleDbParameter)
        Private ReadOnly Bloqueo As New Object

        Public Overloads Function Add(ByVal Parametro As OleDbParameter) As OleDbParameter
            Lista.Add(Parametro)
            Return Parametro
        End Function

        Public Overloads Function Add(ByVal Nombre As String, ByVal Tipo As OleDbType, ByVal Tamaño As Integer, ByVal ColumnaOrigen As String) As OleDbParameter
            Return Add(New OleDbParameter With {.ParameterName = Nombre, .OleDbType = Tipo, .Size = Tamaño, .SourceColumn = ColumnaOrigen})
        End Function

        Public Function AddWithValue(ByVal Nombre As String, ByVal Valor As Object) As OleDbParameter
            Return Add(New OleDbParameter(Nombre, Valor))
        End Function

        Default Public Shadows Property Item(ByVal Indice As Integer) As OleDbParameter
            Get
                Return Lista(Indice)
            End Get
            Set(ByVal value As OleDbParameter)
                Lista(Indice) = value
            End Set
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return Lista.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return Bloqueo
            End Get
        End Property

        Public Overloads Overrides Function Add(ByVal value As Object) As Integer
            Lista.Add(CType(value, OleDbParameter))
            Return Lista.Count - 1
        End Function

        Public Overrides Sub AddRange(ByVal values As Array)
            For Each Valor In values
                Add(Valor)
            Next
        End Sub

        Public Overrides Sub Clear()
            Lista.Clear()
        End Sub

        Public Overrides Function Contains(ByVal value As Object) As Boolean
            Return Lista.Contains(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function Contains(ByVal value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(ByVal array As Array, ByVal index As Integer)
            CType(Lista, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return Lista.GetEnumerator()
        End Function

        Public Overrides Function IndexOf(ByVal value As Object) As Integer
            Return Lista.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(ByVal parameterName As String) As Integer
            Return Lista.FindIndex(Function(P) String.Equals(P.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
            Lista.Insert(index, CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub Remove(ByVal value As Object)
            Lista.Remove(TryCast(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(ByVal index As Integer)
            Lista.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(ByVal parameterName As String)
            ' A name that is not in the list gives an index of -1 and so an
            ' ArgumentOutOfRangeException from the list, where System.Data's collection throws
            ' IndexOutOfRangeException naming the parameter. The name-based GetParameter and
            ' SetParameter below behave the same.
            Lista.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Function GetParameter(ByVal index As Integer) As Common.DbParameter
            Return Lista(index)
        End Function

        Protected Overrides Function GetParameter(ByVal parameterName As String) As Common.DbParameter
            Return Lista(IndexOf(parameterName))
        End Function

        Protected Overrides Sub SetParameter(ByVal index As Integer, ByVal value As Common.DbParameter)
            Lista(index) = CType(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(ByVal parameterName As String, ByVal value As Common.DbParameter)
            Lista(IndexOf(parameterName)) = CType(value, OleDbParameter)
        End Sub

    End Class

End Namespace
