Imports alnoMex

Public Class alnoMexTests

    ''' <summary>Gives the tests the protected key handling of txtCUE, as typing does.</summary>
    Private Class txtCUEPrueba
        Inherits txtCUE
        ''' <summary>
        ''' OnKeyDown is protected, so the subclass reaches it directly, without the reflection that
        ''' Llamar needs.
        ''' </summary>
        Public Sub Pulsar(ByVal Tecla As Keys)
            OnKeyDown(New KeyEventArgs(Tecla))
        End Sub
    End Class

    ''' <summary>Raises a control's protected event method (OnKeyDown, OnValidated, OnClick...) as Windows Forms does.</summary>
    Private Shared Function Llamar(ByVal Control As Object, ByVal Metodo As String, ByVal Argumento As EventArgs) As EventArgs
        ' The method is found by name and by the argument's runtime type, which tells overloads
        ' apart. The same EventArgs is returned, so callers can read the SuppressKeyPress or
        ' Handled value the control set on it.
        Control.GetType().GetMethod(Metodo, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, {Argumento.GetType()}, Nothing).Invoke(Control, {Argumento})
        Return Argumento
    End Function

    ''' <summary>Runs the message loop for a while, so that the controls' timers tick.</summary>
    Private Shared Sub Esperar(ByVal Milisegundos As Integer)
        Dim Reloj = Stopwatch.StartNew()
        While Reloj.ElapsedMilliseconds < Milisegundos
            ' Timer ticks reach the controls only through the message loop, so DoEvents is pumped
            ' on the test thread. The short sleep keeps the loop from spinning.
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>A shown form holding the controls, for the jobs that need a window (focus, the filter list).</summary>
    Private Shared Function Mostrar(ByVal ParamArray Controles() As Control) As Form
        ' The caller's Using disposes the form, and with it the controls added here.
        Dim Formulario As New Form
        Formulario.Controls.AddRange(Controles)
        Formulario.Show()
        Return Formulario
    End Function

    Private Shared Function Formas() As Dictionary(Of Integer, String)
        ' These are keys 1 to 4. The filter tests rely on 'RE' matching three texts and 'tra'
        ' matching only Transferencia.
        Return New Dictionary(Of Integer, String) From {{1, "Contado"}, {2, "Transferencia"}, {3, "Recibo domiciliado"}, {4, "Pagaré"}}
    End Function

    <Fact>
    Public Sub txtCUE_EnterRellenaConCerosHastaLosDigitos()
        Using Cuenta As New txtCUEPrueba
            Cuenta.DigAgr1 = 7
            Cuenta.ForzAgrup = True
            Cuenta.Formateo = "001110000"
            Cuenta.Text = "43.5"
            ' Enter expands the point: '43.5' has 3 digits, so 4 zeros take the point's place to
            ' reach DigAgr1 7, giving 4300005.
            Cuenta.Pulsar(Keys.Enter)
            Assert.Equal("4300005", Cuenta.Valor)
        End Using
    End Sub

    ' ---- One test a job ----

    <Fact>
    Public Sub Descripcion_SeVeEnGrisMientrasNoHayTexto()
        Using Nombre As New txtTEX, Cuenta As New txtCUE
            For Each Caja As TextBox In {Nombre, Cuenta}
                ' CallByName sets Descripcion late-bound, so one loop serves both txtTEX and
                ' txtCUE without a shared type for the property.
                CallByName(Caja, "Descripcion", CallType.Set, "Escriba aquí")
                ' The hint is a grey Label that is the box's only child. Any text removes it, and
                ' clearing the text adds it back.
                Dim Gris As Label = Assert.IsType(Of Label)(Assert.Single(Caja.Controls))
                Assert.Equal("Escriba aquí", Gris.Text)
                Assert.Equal(SystemColors.GrayText, Gris.ForeColor)
                Caja.Text = "1234"
                Assert.Empty(Caja.Controls)
                Caja.Text = ""
                Assert.Single(Caja.Controls)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub txtTEX_ErrorValidacionPoneEnRojoElLabelEnlazado()
        Using Etiqueta As New Label, Caja As New txtTEX With {.LabelEnlazado = Etiqueta, .Formato = txtTEX.eTiposFormato.CuentaCotizacion}
            Caja.ErrorValidacion = True
            Assert.Equal(Color.Red, Etiqueta.ForeColor)
            ' The box taking focus is expected to return the linked label to WindowText, clearing
            ' the red set by ErrorValidacion.
            Llamar(Caja, "OnGotFocus", EventArgs.Empty)
            Assert.Equal(SystemColors.WindowText, Etiqueta.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub txtTEX_FocoConEnterPasaAlSiguienteControl()
        Using Primera As New txtTEX, Segunda As New txtTEX, Formulario = Mostrar(Primera, Segunda)
            Primera.Focus()
            ' Enter moves focus to the next control and suppresses the key press, so no Enter
            ' character reaches the box.
            Dim Tecla = CType(Llamar(Primera, "OnKeyDown", New KeyEventArgs(Keys.Enter)), KeyEventArgs)
            Assert.Same(Segunda, Formulario.ActiveControl)
            Assert.True(Tecla.SuppressKeyPress)
        End Using
    End Sub

    <Fact>
    Public Sub txtTEX_CuentaCotizacionAñadeLosDigitosDeControlYLosValida()
        Using Etiqueta As New Label, Caja As New txtTEX With {.LabelEnlazado = Etiqueta, .Formato = txtTEX.eTiposFormato.CuentaCotizacion}
            Dim Errores As New List(Of String)
            AddHandler Caja.ErrorFormato, Sub(Control, Mensaje) Errores.Add(Mensaje)
            Caja.Text = "281234567"
            ' Enter appends the control digits: 42 is 281234567 mod 97. Validation then finds them
            ' right, so no ErrorFormato is raised and the label stays out of red.
            Llamar(Caja, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Llamar(Caja, "OnValidated", EventArgs.Empty)
            Assert.Equal("28123456742", Caja.Text)
            Assert.Equal("28/123456742", Caja.Lines(0))
            Assert.Empty(Errores)
            Assert.NotEqual(Color.Red, Etiqueta.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub txtTEX_CambiaEstiloTextoYSimbolo()
        Using Caja As New txtTEX With {.Text = "hola mundo"}
            Caja.Select(5, 5)
            ' Alt+Up upper-cases only the selected 'mundo'. Alt+Down with nothing selected is
            ' expected to bring the text back to all lower case.
            Llamar(Caja, "OnKeyDown", New KeyEventArgs(Keys.Alt Or Keys.Up))
            Assert.Equal("hola MUNDO", Caja.Text)
            Caja.Select(0, 0)
            Llamar(Caja, "OnKeyDown", New KeyEventArgs(Keys.Alt Or Keys.Down))
            Assert.Equal("hola mundo", Caja.Text)
            ' The 2 characters 'la' at index 2 are replaced by '€', and the caret lands at 3, just
            ' after the symbol.
            Caja.Simbolo("€", 2, "la", 2)
            Assert.Equal("ho€ mundo", Caja.Text)
            Assert.Equal(3, Caja.SelectionStart)
        End Using
    End Sub

    <Fact>
    Public Sub txtCUE_ValorSeMuestraConElFormateoYTecleadoGuardaLoEscrito()
        Using Cuenta As New txtCUE
            Cuenta.Valor = "4300005"
            Assert.Equal("430.0.0.05", Cuenta.Text)
            Assert.Equal("4300005", Cuenta.Valor)
            Cuenta.Text = "43.5"
            ' Without DigAgr1 7 and ForzAgrup, validation reads '43.5' as 435 padded with zeros at
            ' the end, unlike Enter in the first test. Tecleado keeps what was typed.
            Llamar(Cuenta, "OnValidated", EventArgs.Empty)
            Assert.Equal("43.5", Cuenta.Tecleado)
            Assert.Equal("435.0.0.00", Cuenta.Text)
        End Using
    End Sub

    <Fact>
    Public Sub cmbCOM_CreadoEnCodigoCargaValoresYSelecciona()
        Using Combo As New cmbCOM, Letras As New cmbCOM With {.Tipo = cmbCOM.TiposCombo.Texto}
            Combo.Valores = Formas()
            Assert.Equal(4, Combo.Items.Count)
            ' Seleccionar takes a key of the dictionary, not an index: key 2 shows its text
            ' 'Transferencia'. The Texto type takes string keys the same way.
            Combo.Seleccionar(2)
            Assert.Equal(2, Combo.Seleccionado)
            Assert.Equal("Transferencia", Combo.Text)
            Letras.Valores = New Dictionary(Of String, String) From {{"A", "Alta"}, {"B", "Baja"}}
            Letras.Seleccionar("B")
            Assert.Equal("B", Letras.Seleccionado)
            Assert.Equal("Baja", Letras.Text)
        End Using
    End Sub

    <Fact>
    Public Sub cmbCOM_ColoresPintaLaMuestraDelColorDeCadaClave()
        Using Combo As New cmbCOM With {.DropDownStyle = ComboBoxStyle.DropDownList}, Imagen As New Bitmap(200, 24), Grafico = Graphics.FromImage(Imagen)
            Combo.Valores = Formas()
            Dim Antes = Combo.DrawMode
            ' Setting Colores switches DrawMode to owner-drawn. Key '1' with '255' paints item 0's
            ' swatch in Color.Red, read at pixel (10, 12).
            Combo.Colores = New Dictionary(Of String, String) From {{"1", "255"}}
            Assert.Equal(DrawMode.OwnerDrawFixed, Combo.DrawMode)
            Llamar(Combo, "OnDrawItem", New DrawItemEventArgs(Grafico, Combo.Font, New Rectangle(0, 0, 200, 24), 0, DrawItemState.None))
            Assert.Equal(Color.Red.ToArgb, Imagen.GetPixel(10, 12).ToArgb)
            Combo.Colores = New Dictionary(Of String, String) From {{"2", "65280"}}
            ' Replacing the map and then clearing it must restore the DrawMode held before any
            ' colours, not the owner-draw mode set in between.
            Combo.Colores = Nothing
            Assert.Equal(Antes, Combo.DrawMode)
        End Using
    End Sub

    <Fact>
    Public Sub cmbCOM_TraductorTraduceLoCargadoYLoQueSeCargue()
        Using Combo As New cmbCOM
            Combo.Valores = Formas()
            Combo.Seleccionar(1)
            ' The translator is applied at once to the items already loaded and to the selected
            ' text, and later to any items loaded through Valores.
            Combo.prc_AsignaTraductor(Function(Texto) Texto.ToUpper)
            Assert.Equal("CONTADO", Combo.Text)
            Assert.Equal("PAGARÉ", Combo.GetItemText(Combo.Items(3)))
            Combo.Valores = New Dictionary(Of Integer, String) From {{7, "Efectivo"}}
            Assert.Equal("EFECTIVO", Combo.GetItemText(Combo.Items(0)))
        End Using
    End Sub

    <Fact>
    Public Sub cmbCOM_ListaDeFiltroSeleccionaAlPulsarUnaFila()
        Using Combo As New cmbCOM, Formulario = Mostrar(Combo)
            Combo.Valores = Formas()
            ' Matching ignores case and keeps dictionary order, so 'RE' finds three texts.
            ' Clicking the third row, Pagaré, selects key 4 and hides the list.
            Combo.prc_MostrarItems("RE")
            Dim Lista = Combo.mItemsCombo
            Assert.True(Lista.Visible)
            Assert.Equal(151, Lista.Height)
            Assert.Equal({"Transferencia", "Recibo domiciliado", "Pagaré"}, From Fila As Control In Lista.Controls Select Fila.Text)
            Llamar(Lista.Controls(2), "OnClick", EventArgs.Empty)
            Assert.Equal(4, Combo.Seleccionado)
            Assert.False(Lista.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Calendario_DevuelveLaFechaElegidaY1900AlCancelar()
        Using Eleccion As New Calendario With {.Fecha = New Date(2024, 3, 15)}, Cancelado As New Calendario With {.Fecha = New Date(2024, 3, 15)}
            Eleccion.Show()
            ' Enter on the first child keeps the shown date and sets Salir. Escape on the form
            ' returns 1900-01-01, sets Salir and hides it.
            Llamar(Eleccion.Controls(0), "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Assert.Equal(New Date(2024, 3, 15), Eleccion.Fecha)
            Assert.True(Eleccion.Salir)
            Cancelado.Show()
            Llamar(Cancelado, "OnKeyDown", New KeyEventArgs(Keys.Escape))
            Assert.Equal(New Date(1900, 1, 1), Cancelado.Fecha)
            Assert.True(Cancelado.Salir)
            Assert.False(Cancelado.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub sLine_SeColocaYDibujaSegunSusCoordenadas()
        Using Linea As New sLine With {.X1 = 20, .Y = 30, .BorderWidth = 3, .BorderColor = Color.Red}
            ' Width is X2 - X1 = 100, height is BorderWidth 3, and BackColor carries BorderColor.
            Linea.X2 = 120
            Assert.Equal(New Rectangle(20, 30, 100, 3), Linea.Bounds)
            Assert.Equal(Color.Red, Linea.BackColor)
            ' Moving X1 to 50 shifts the line and keeps its width of 100, so X2 reads 150. An X2
            ' of 40, left of X1, is expected to leave it at 150.
            Linea.X1 = 50
            Assert.Equal(New Rectangle(50, 30, 100, 3), Linea.Bounds)
            Linea.X2 = 40
            Assert.Equal(150, Linea.X2)
        End Using
    End Sub

    ' ---- The rules the jobs rest on ----

    <Fact>
    Public Sub txtCUE_SoloAceptaLongitudesQueCierranUnGrupo()
        Using Cuenta As New txtCUE
            Cuenta.Valor = "430"
            Assert.Equal("430", Cuenta.Text)
            ' '43' does not close a group, so the shown '430' is kept. On validation a typed '4'
            ' expands to 400.0.0.00.
            Cuenta.Valor = "43"
            Assert.Equal("430", Cuenta.Text)
            Cuenta.Text = "4"
            Llamar(Cuenta, "OnValidated", EventArgs.Empty)
            Assert.Equal("400.0.0.00", Cuenta.Text)
            Cuenta.ForzAgrup = False
            Cuenta.Text = "43"
            ' With ForzAgrup off, Enter on '43' clears the box instead of padding it, and swallows
            ' the key.
            Dim Tecla = CType(Llamar(Cuenta, "OnKeyDown", New KeyEventArgs(Keys.Enter)), KeyEventArgs)
            Assert.Equal("", Cuenta.Text)
            Assert.True(Tecla.SuppressKeyPress)
        End Using
    End Sub

    <Fact>
    Public Sub txtCUE_FormateoDeOtraLongitudVuelveAlPorDefecto()
        Using Cuenta As New txtCUE With {.Formateo = "011100000"}
            ' A Formateo of the wrong length throws and falls back to the default '001110000', not
            ' to the '011100000' set before. A DigAgr1 of 11 also throws.
            Assert.Throws(Of ArgumentException)(Sub() Cuenta.Formateo = "0111")
            Assert.Equal("001110000", Cuenta.Formateo)
            Assert.Throws(Of ArgumentException)(Sub() Cuenta.DigAgr1 = 11)
        End Using
    End Sub

    <Fact>
    Public Sub txtCUE_TeclasQueNoCabenEnLaCuentaSeAnulan()
        Using Cuenta As New txtCUE
            Dim Anulada = Function(Tecla As Keys) CType(Llamar(Cuenta, "OnKeyDown", New KeyEventArgs(Tecla)), KeyEventArgs).SuppressKeyPress
            ' Letters and the main-keyboard point are refused in the empty box, a plain digit
            ' passes, and Shift turns the digit key into a refused symbol.
            Assert.True(Anulada(Keys.A))
            Assert.True(Anulada(Keys.OemPeriod))
            Assert.False(Anulada(Keys.D4))
            Assert.True(Anulada(Keys.D4 Or Keys.Shift))
            Cuenta.Text = "43."
            Cuenta.SelectionStart = 3
            ' After '43.', which already holds its point, Decimal is refused while a numpad digit
            ' still passes.
            Assert.True(Anulada(Keys.Decimal))
            Assert.False(Anulada(Keys.NumPad5))
            Cuenta.Text = "4300005"
            Cuenta.SelectionStart = 7
            ' At 7 digits with the caret at the end, one more digit is refused.
            Assert.True(Anulada(Keys.D1))
        End Using
    End Sub

    <Fact>
    Public Sub txtCUE_PermTextoAdmiteTextoQueNoEsCuenta()
        Using Cuenta As New txtCUE With {.PermTexto = True}
            Cuenta.Text = "N4300"
            ' With PermTexto, a leading 'N' marks text. Valor is empty and Tecleado keeps the
            ' digits after the 'N', letters may be typed, 'N43AB' gives an empty Tecleado, and 8
            ' digits count as text too.
            Assert.True(Cuenta.fnc_EsTexto())
            Assert.Equal("", Cuenta.Valor)
            Assert.Equal("4300", Cuenta.Tecleado)
            Assert.False(CType(Llamar(Cuenta, "OnKeyDown", New KeyEventArgs(Keys.B)), KeyEventArgs).SuppressKeyPress)
            Cuenta.Text = "N43AB"
            Assert.Equal("", Cuenta.Tecleado)
            Cuenta.Text = "43000051"
            Assert.True(Cuenta.fnc_EsTexto())
        End Using
    End Sub

    <Fact>
    Public Sub txtTEX_DigitosDeControlSegunEmpresaOTrabajador()
        Using Empresa As New txtTEX With {.Formato = txtTEX.eTiposFormato.CuentaCotizacion}, Trabajador As New txtTEX With {.Formato = txtTEX.eTiposFormato.NumeroSeguridadSocial}
            Trabajador.Text = "2812345678"
            Llamar(Trabajador, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            ' 2812345678 mod 97 = 40. For 2801234567 the part after province 28 is read without
            ' its leading zero, so 281234567 mod 97 = 42. The company 280123456 likewise gives
            ' 28123456 mod 97 = 52.
            Assert.Equal("281234567840", Trabajador.Text)
            Trabajador.Text = "2801234567"
            Llamar(Trabajador, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Assert.Equal("280123456742", Trabajador.Text)
            Empresa.Text = "280123456"
            Llamar(Empresa, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Assert.Equal("28012345652", Empresa.Text)
        End Using
    End Sub

    <Fact>
    Public Sub txtTEX_ErrorFormatoConDigitosMalosOLongitudMala()
        Using Etiqueta As New Label, Empresa As New txtTEX With {.Formato = txtTEX.eTiposFormato.CuentaCotizacion, .LabelEnlazado = Etiqueta}, Trabajador As New txtTEX With {.Formato = txtTEX.eTiposFormato.NumeroSeguridadSocial}
            Dim Errores As New List(Of String)
            AddHandler Empresa.ErrorFormato, Sub(Control, Mensaje) Errores.Add(Mensaje)
            AddHandler Trabajador.ErrorFormato, Sub(Control, Mensaje) Errores.Add(Mensaje)
            Empresa.Text = "28123456700"
            ' '00' is not the control pair for 281234567, so the linked label turns red and a
            ' message is raised.
            Llamar(Empresa, "OnValidated", EventArgs.Empty)
            Assert.Equal(Color.Red, Etiqueta.ForeColor)
            Trabajador.Text = "28123"
            Llamar(Trabajador, "OnValidated", EventArgs.Empty)
            Trabajador.Text = "28ABC"
            Llamar(Trabajador, "OnValidated", EventArgs.Empty)
            ' Provinces 01 to 09 start with a zero.
            Empresa.Text = "08123456700"
            Llamar(Empresa, "OnValidated", EventArgs.Empty)
            Trabajador.Text = "081234567800"
            Llamar(Trabajador, "OnValidated", EventArgs.Empty)
            ' Five validations are run and exactly four messages are expected, in this order,
            ' alternating between the company and the worker control.
            Assert.Equal({"La cuenta de cotización no es correcta", "El número de la Seguridad Social no es correcto", "La cuenta de cotización no es correcta", "El número de la Seguridad Social no es correcto"}, Errores)
        End Using
    End Sub

    <Fact>
    Public Sub cmbCOM_ReglasDeSeleccion()
        Using Combo As New cmbCOM, Diferido As New cmbCOM With {.CargarAlInicio = False}, SinValores As New cmbCOM
            Combo.Valores = Formas()
            ' A key given as the string '3' still finds integer key 3. An unknown key 9 is added
            ' as a fifth item showing '9'.
            Combo.Seleccionar(CObj("3"))
            Assert.Equal(3, Combo.Seleccionado)
            Combo.Seleccionar(9)
            Assert.Equal(5, Combo.Items.Count)
            Assert.Equal("9", Combo.Text)
            ' With CargarAlInicio off, Valores loads nothing, and Seleccionar loads only the
            ' chosen item.
            Diferido.Valores = Formas()
            Assert.Empty(Diferido.Items)
            Diferido.Seleccionar(2)
            Assert.Equal("Transferencia", Diferido.GetItemText(Assert.Single(Diferido.Items)))
            SinValores.Items.AddRange({"a", "b"})
            ' Without Valores, Seleccionar takes an index, and a string argument throws
            ' IndexOutOfRangeException.
            SinValores.Seleccionar(1)
            Assert.Equal(1, SinValores.Seleccionado)
            Assert.Throws(Of IndexOutOfRangeException)(Sub() SinValores.Seleccionar("b"))
        End Using
    End Sub

    <Fact>
    Public Sub cmbCOM_TeclearFiltraTrasUnaPausaYEscapeCierra()
        Using Combo As New cmbCOM, Formulario = Mostrar(Combo)
            Combo.Valores = Formas()
            Combo.Text = "tr"
            Combo.Select(2, 0)
            ' Typing starts a timer instead of filtering at once. After 500 ms of pumped messages,
            ' 'tra' shows only Transferencia.
            Llamar(Combo, "OnKeyDown", New KeyEventArgs(Keys.A))
            Llamar(Combo, "OnKeyPress", New KeyPressEventArgs("a"c))
            Assert.False(Combo.mItemsCombo.Visible)
            Esperar(500)
            Assert.True(Combo.mItemsCombo.Visible)
            Assert.Equal("Transferencia", Assert.Single(Combo.mItemsCombo.Controls).Text)
            ' Escape hides the list and suppresses the key. Its char 27 is then marked Handled, so
            ' it does not reach the combo's own handling.
            Assert.True(CType(Llamar(Combo, "OnKeyDown", New KeyEventArgs(Keys.Escape)), KeyEventArgs).SuppressKeyPress)
            Assert.False(Combo.mItemsCombo.Visible)
            Assert.True(CType(Llamar(Combo, "OnKeyPress", New KeyPressEventArgs(ChrW(27))), KeyPressEventArgs).Handled)
        End Using
    End Sub

    <Fact>
    Public Sub cmbCOM_BusquedaMenuListaTituloYDescripcionYSiempreLasClavesAltas()
        Using Combo As New cmbCOM With {.EsBusquedaMenu = True}, Formulario = Mostrar(Combo)
            ' Each value holds a title and a description split at vbCr, and both are searched.
            ' 'clien' matches Clientes but not Bancos.
            Combo.Valores = New Dictionary(Of Integer, String) From {{10, "Clientes" & vbCr & "Alta de clientes"}, {20, "Bancos" & vbCr & "Cuentas"}, {1000001, "Ayuda" & vbCr & "Ver la ayuda"}}
            Combo.prc_MostrarItems("clien")
            Dim Filas = Combo.mItemsCombo.Controls
            Assert.Equal(481, Combo.mItemsCombo.Height)
            Assert.Equal(2, Filas.Count)
            Assert.Equal("Clientes", Filas(0).Text)
            ' The Tag holds the key padded to 10 characters, followed by the description. Key
            ' 1000001 is listed although 'clien' matches neither its title nor its description.
            Assert.Equal("10        Alta de clientes", Filas(0).Tag)
            Assert.Equal("Ayuda", Filas(1).Text)
            Llamar(Filas(0), "OnClick", EventArgs.Empty)
            Assert.Equal(10, Combo.Seleccionado)
        End Using
    End Sub

End Class
