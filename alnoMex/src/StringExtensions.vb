Option Strict On
Option Explicit On

Module StringExtensions

    ''' <summary>
    ''' Obtiene los caracteres de la derecha del texto indicado
    ''' </summary>
    ''' <param name="Texto">Texto original</param>
    ''' <param name="NumeroCaracteres">Número de caracteres que quieres obtener</param>
    ''' <returns>Devuelve los caracteres indicados por la derecha de la cadena indicada</returns>
    Friend Function Right(ByVal Texto As String, ByVal NumeroCaracteres As Integer) As String

        ' Texto must not be Nothing. A negative count passes this check and makes Substring throw,
        ' while a count of zero returns an empty string.
        If Texto.Length < NumeroCaracteres Then Return Texto
        Return Texto.Substring(Texto.Length - NumeroCaracteres, NumeroCaracteres)

    End Function

    ''' <summary>
    ''' Obtiene los caracteres de la izquierda del texto indicado
    ''' </summary>
    ''' <param name="Texto">Texto original</param>
    ''' <param name="NumeroCaracteres">Número de caracteres que quieres obtener</param>
    ''' <returns>Devuelve los caracteres indicados por la izquierda de la cadena indicada</returns>
    Friend Function Left(ByVal Texto As String, ByVal NumeroCaracteres As Integer) As String

        ' A count equal to the length falls through and returns the whole text, as a longer count
        ' does here.
        If Texto.Length < NumeroCaracteres Then Return Texto
        Return Texto.Substring(0, NumeroCaracteres)

    End Function

    ''' <summary>
    ''' Obtiene el texto indicado en mayúsculas pero sin tildes
    ''' </summary>
    ''' <param name="Texto">Cadena original</param>
    ''' <remarks>No solo sustituye las tildes sino que las sustituye por la letra sin acento en MAYÚSCULA</remarks>
    <System.Runtime.CompilerServices.Extension>
    Friend Function ToUpperSinTilde(ByVal Texto As String) As String

        ' Upper-casing first lets the five replacements below also cover lower-case accented
        ' vowels. ToUpper follows the current culture. Only acute-accented vowels are replaced, so
        ' Ü and Ñ stay as they are.
        Dim TextoMayusculas As String = Texto.ToUpper
        TextoMayusculas = TextoMayusculas.Replace("Á", "A")
        TextoMayusculas = TextoMayusculas.Replace("É", "E")
        TextoMayusculas = TextoMayusculas.Replace("Í", "I")
        TextoMayusculas = TextoMayusculas.Replace("Ó", "O")
        TextoMayusculas = TextoMayusculas.Replace("Ú", "U")
        Return TextoMayusculas

    End Function

End Module
