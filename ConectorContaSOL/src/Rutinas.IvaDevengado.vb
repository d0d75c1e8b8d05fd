Partial Public Module Rutinas
	''' <summary>
	''' Dado un diario, acumula los datos de las retenciones y/o devengo de preveedores en las variables
	''' que hay que pasar por referencia en función de los porcentajes
	''' </summary>
	''' <param name="Reg">Colección con los datos del diario para un registro</param>
	''' <param name="tabla">Texto que identifica la detencion/devengo que se está comprobando</param>
	''' <param name="i">Contador de las retenciones si se está comprobando retencion o el por cientop de lss ionversyuones si es idedvengo</param>
	''' <param name="V_BasesRE">Array con las bases de las retenciones</param>
	''' <param name="V_TiposRE">Array con los porcentajes de las retenciones</param>
	''' <param name="V_CuotasRE">Array con las cuotas de las retenciones</param>
	''' <param name="MensajeIVA">Sirve para devolver True si tiene IVA con porcentaje superior a 0</param>
	''' <param name="F_ANA">Colección con las facturas de la empresa para que si no aparecen las añada al array oportuno en función de la Bi,CTa,ct,CC de la reteción</param>
	''' <param name="V_BaseREFacRectificativa">Acumulador de las bases de las retenciones para las facturas rectificativas</param>
	''' <param name="V_REFacRectificativa">Acumulador de las cuotas de las retenciones para las facturas rectificativas</param>
	''' <param name="V_AbDedIndependiente">Indica si debemos genear la BICuota</param>
	''' <remarks></remarks>
    Public Sub prc_AcumulaREDevengado(Reg As Collection, tabla As String, i As Integer,
									  ByRef V_BasesRE() As Decimal, ByRef V_TiposRE() As Decimal, ByRef V_CuotasRE() As Decimal,
									  ByRef MensajeIVA As Boolean, ByRef F_Ana As Collection, ByRef V_BaseREFacRectificativa As Decimal,
									  ByRef V_REFacRectificativa As Decimal, V_AbDedIndependiente As Boolean)

        ' Keys are built as prefix, index and table, so i = 1 and tabla "FRE" read "PR1FRE". Rates
        ' 4, 5.2 and 1.75 share slot 0, 1 and 1.4 share slot 1, and 0.5 uses slot 2, so the arrays
        ' need at least three elements.
        If Reg("PR" & i & tabla) = 4 Or Reg("PR" & i & tabla) = 5.2 Or Reg("PR" & i & tabla) = 1.75 Then
            ' Corrective invoices (negative total) go to separate accumulators only when
            ' V_AbDedIndependiente is set, and then leave the arrays untouched.
            If Reg("TOT" & tabla) < 0 And V_AbDedIndependiente = True Then
                V_BaseREFacRectificativa = V_BaseREFacRectificativa + Reg("BA" & i & tabla)
                V_REFacRectificativa = V_REFacRectificativa + Reg("CR" & i & tabla)
            Else
                V_BasesRE(0) = V_BasesRE(0) + Reg("BA" & i & tabla)
                ' Slot 0 keeps the single rate seen so far. Once two different rates fall in the
                ' same slot, it becomes -1. It stays -1, because -1 never equals 0 or any of the
                ' rates checked here.
                If V_TiposRE(0) <> 0 And V_TiposRE(0) <> Reg("PR" & i & tabla) Then
                    V_TiposRE(0) = -1
                Else
                    V_TiposRE(0) = Reg("PR" & i & tabla)
                End If
                V_CuotasRE(0) = V_CuotasRE(0) + Reg("CR" & i & tabla)
            End If
        ElseIf Reg("PR" & i & tabla) = 1 Or Reg("PR" & i & tabla) = 1.4 Then
            If Reg("TOT" & tabla) < 0 And V_AbDedIndependiente = True Then
                V_BaseREFacRectificativa = V_BaseREFacRectificativa + Reg("BA" & i & tabla)
                V_REFacRectificativa = V_REFacRectificativa + Reg("CR" & i & tabla)
            Else
                V_BasesRE(1) = V_BasesRE(1) + Reg("BA" & i & tabla)
                If V_TiposRE(1) <> 0 And V_TiposRE(1) <> Reg("PR" & i & tabla) Then
                    V_TiposRE(1) = -1
                Else
                    V_TiposRE(1) = Reg("PR" & i & tabla)
                End If
                V_CuotasRE(1) = V_CuotasRE(1) + Reg("CR" & i & tabla)
            End If
        ElseIf Reg("PR" & i & tabla) = 0.5 Then
            If Reg("TOT" & tabla) < 0 And V_AbDedIndependiente = True Then
                V_BaseREFacRectificativa = V_BaseREFacRectificativa + Reg("BA" & i & tabla)
                V_REFacRectificativa = V_REFacRectificativa + Reg("CR" & i & tabla)
            Else
                V_BasesRE(2) = V_BasesRE(2) + Reg("BA" & i & tabla)
                If V_TiposRE(2) <> 0 And V_TiposRE(2) <> Reg("PR" & i & tabla) Then
                    V_TiposRE(2) = -1
                Else
                    V_TiposRE(2) = Reg("PR" & i & tabla)
                End If
                V_CuotasRE(2) = V_CuotasRE(2) + Reg("CR" & i & tabla)
            End If
        ElseIf Reg("PR" & i & tabla) <> 0 Then
            MensajeIVA = True
        End If
    End Sub

    ''' <summary>
	''' Dado un diario, acumula los datos de las retenciones y/o devengo de preveedores en las variables
	''' que hay que pasar por referencia en función de los porcentajes: Es un storicode, cortar para reinicirlas si fuera necesario
	''' </summary>
	''' <param name="Reg">Colección con los datos del diario para un registro</param>
	''' <param name="V_BaseIntraDev">Acumulador de las bases cuya cuenta sea devengo de adquisiciones intracomunitarias </param>
	''' <param name="V_CuotaIntraDev">Acumulador de las cuotas cuya cuenta sea devengo de adquisiciones intracomunitarias </param>
	''' <remarks></remarks>
    Public Sub prc_AcumulaIvaDevengadoAdquisicionesREAGP(Reg As Collection, ByRef V_BaseIntraDev As Decimal, ByRef V_CuotaIntraDev As Decimal)

        ' Records with COPFRE = 9 add nothing.
        If Reg("COPFRE") <> 9 Then
            ' Bases are read from six slots (0 to 5) but quotas from five (1 to 5), so a slot-0
            ' base adds no quota.
            V_BaseIntraDev = V_BaseIntraDev + Reg("BA0FRE") + Reg("BA1FRE") + Reg("BA2FRE") + Reg("BA3FRE") + Reg("BA4FRE") + Reg("BA5FRE")
            V_CuotaIntraDev = V_CuotaIntraDev + Reg("CI1FRE") + Reg("CI2FRE") + Reg("CI3FRE") + Reg("CI4FRE") + Reg("CI5FRE")
        End If
    End Sub
    ''' <summary>
    ''' Dado un diario, acumula los datos de las retenciones y/o devengo de preveedores en las variables
    ''' que hay que pasar por referencia en función de los porcentajes: Es un storicode, cortar para reinicirlas si fuera necesario
    ''' </summary>
    ''' <param name="Reg">Colección con los datos del diario para un registro</param>
    ''' <param name="V_BaseISPDev">Acumulador de las bases de inversión del sujeto pasivo</param>
    ''' <param name="V_CuotaISPDev">Acumulador de las cuotas de inversión del sujeto pasivo</param>
    ''' <remarks></remarks>
    Public Sub prc_AcumulaIvaDevengadoISP(Reg As Collection, ByRef V_BaseISPDev As Decimal, ByRef V_CuotaISPDev As Decimal)

        ' Same sums as the intra-community routine, but without the COPFRE filter.
        V_BaseISPDev = V_BaseISPDev + Reg("BA0FRE") + Reg("BA1FRE") + Reg("BA2FRE") + Reg("BA3FRE") + Reg("BA4FRE") + Reg("BA5FRE")
        V_CuotaISPDev = V_CuotaISPDev + Reg("CI1FRE") + Reg("CI2FRE") + Reg("CI3FRE") + Reg("CI4FRE") + Reg("CI5FRE")
    End Sub
	''' <summary>
	''' Función que transforma un numero en texto Español
	''' </summary>
	''' <param name="ImporteOriginal">Numero a transformar</param>
	''' <param name="Moneda">Moneda de la transformación</param>
	''' <param name="Mayus">Si debemos devolver el resultado en mayúsculas o no</param>
	''' <param name="Divisa">Hay años que permite personalizar la divisa</param>
	''' <returns>Texto con la traducción o nada si no se ha podido realizar</returns>
	''' <remarks></remarks>
    Public Function fnc_TraducirImporteATextoEspañol(ImporteOriginal As Decimal, Moneda As String, Mayus As Boolean, Optional Divisa As Integer = 0) As String
		Dim numeroEntero As String = ""
		Dim aMostrar As String = ""
		' Holds five groups: decimals plus four three-digit groups, so up to 999,999,999,999.99. A
		' fifth separator makes the group index run past 4 and throws IndexOutOfRangeException.
		Dim T_Cifrado(0 To 1, 0 To 4) As String
		Dim V_Contador As Integer
		Dim V_Contador2 As Integer
		Dim V_Longitud As Integer
		Dim V_ImporteOriginal As Decimal
		Dim V_NumeroFormateado As String

		' The sign is dropped, so negative amounts are split like positive ones.
		V_ImporteOriginal = Math.Abs(ImporteOriginal)
		' Rounds to two decimals, so the decimal group always has two digits.
		V_NumeroFormateado = Format(V_ImporteOriginal, "##,##0.00").Trim

		V_Contador2 = 0
		V_Longitud = Len(V_NumeroFormateado)
		' Walks the formatted amount right to left, so each group's digits are stored reversed;
		' both "," and "." just close a group. Example: "1,234.56" gives "65", "432", "1", with
		' lengths 2, 3, 1 in row 1.
		For V_Contador = V_Longitud To 1 Step -1
			If Mid(V_NumeroFormateado, V_Contador, 1) <> "," And Mid(V_NumeroFormateado, V_Contador, 1) <> "." Then
				T_Cifrado(0, V_Contador2) = T_Cifrado(0, V_Contador2) + Mid(V_NumeroFormateado, V_Contador, 1)
			Else
				If V_Contador2 = 0 Then T_Cifrado(1, 0) = 2
				T_Cifrado(1, V_Contador2) = Len(T_Cifrado(0, V_Contador2))
				V_Contador2 = V_Contador2 + 1
			End If
		Next
		T_Cifrado(1, V_Contador2) = Len(T_Cifrado(0, V_Contador2))

		Return aMostrar
	End Function
	''' <summary>
	''' Función auxiliar que dado un número decimal contra los decimales
	''' </summary>
	''' <param name="Numero">Número cuyos decimales debemos contar</param>
	''' <returns>Número de decimales que tiene el numero enviado</returns>
	''' <remarks></remarks>
	Public Function fnc_ContarDecimales(Numero As Decimal) As Integer
		' Str always writes "." as the decimal point, whatever the culture, so the search below
		' does not depend on regional settings. Example: 12.345 gives ".345", length 4, so 3
		' decimals.
		Dim Cadena As String = Str(Numero)
		Dim Puntoposicion As Integer = Cadena.LastIndexOf(".")

		If Puntoposicion >= 0 Then
			Return Cadena.Substring(Puntoposicion).Length - 1
		End If

		' Whole numbers have no point and count 0.
		Return 0
	End Function
	''' <summary>
	''' Dada una cadena de caracteres y otra a buscar, si debemos buscar otras combinaciones obligara la busqueda
	''' Y nos devuelve true si no se ha encontrado
	''' </summary>
	''' <param name="Cad">Cadena de caracteres en la que buscar</param>
	''' <param name="CadBuscar">Cadena de caracteres a buscar</param>
	''' <returns>True si no se ha encontrado y False en otro caso</returns>
	''' <remarks></remarks>
    Public Function fnc_NoCoincide(Cad As String, CadBuscar As String) As Boolean
        CadBuscar = fnc_ConSinTilde(CadBuscar)
        ' Only CadBuscar goes through fnc_ConSinTilde, not Cad. Characters such as ?, # and [ in
        ' CadBuscar act as Like pattern characters.
        Return Not Cad Like "*" + CadBuscar + "*"
    End Function
	''' <summary>
	''' Función que nos sustituye un texto original por su equivalente en RTF
	''' </summary>
	''' <param name="Texto">Texto original a formatear</param>
	''' <returns>Texto RTF</returns>
	''' <remarks></remarks>
	Public Function fnc_FormateaRTF(ByVal Texto As String) As String
		' Uses the RTF \'hh escape, the hex code of the character in the Windows-1252 code page.
		' Characters not listed pass through unchanged.
		Texto = Replace(Texto, "á", "\'e1")
		Texto = Replace(Texto, "é", "\'e9")
		Texto = Replace(Texto, "í", "\'ed")
		Texto = Replace(Texto, "ó", "\'f3")
		Texto = Replace(Texto, "ú", "\'fa")
        Texto = Replace(Texto, "Á", "\'c1")
        Texto = Replace(Texto, "É", "\'c9")
        Texto = Replace(Texto, "Í", "\'cd")
        Texto = Replace(Texto, "Ó", "\'d3")
        Texto = Replace(Texto, "Ú", "\'da")
        Texto = Replace(Texto, "ñ", "\'f1")
        Texto = Replace(Texto, "ª", "\'aa")
        Texto = Replace(Texto, "º", "\'ba")
        Return Texto
    End Function
	''' <summary>
	''' Función que nos sustituye un texto original por su equivalente en RTF a la inversa
	''' </summary>
	''' <param name="Texto">Texto original a desformatear</param>
	''' <returns>Texto ortográfico</returns>
	''' <remarks></remarks>
	Public Function fnc_FormateaRTFInverso(ByVal Texto As String) As String
		' Replace is case-sensitive by default, so only lowercase hex escapes such as \'e1 are
		' converted back.
		Texto = Replace(Texto, "\'e1", "á")
		Texto = Replace(Texto, "\'e9", "é")
		Texto = Replace(Texto, "\'ed", "í")
		Texto = Replace(Texto, "\'f3", "ó")
		Texto = Replace(Texto, "\'fa", "ú")
        Texto = Replace(Texto, "\'c1", "Á")
        Texto = Replace(Texto, "\'c9", "É")
        Texto = Replace(Texto, "\'cd", "Í")
        Texto = Replace(Texto, "\'d3", "Ó")
        Texto = Replace(Texto, "\'da", "Ú")
        Texto = Replace(Texto, "\'f1", "ñ")
        Texto = Replace(Texto, "\'aa", "ª")
        Texto = Replace(Texto, "\'ba", "º")
        Return Texto
    End Function


End Module
