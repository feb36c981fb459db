<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test for each use of the control, then the sign, separator, decimals and conversion rules
''' they rest on.
''' </summary>
Public Class TextBoxExTests

    ''' <summary>
    ''' Typed characters are filtered per format: Text must hold only the accepted ones, and
    ''' KeyPress must see the same characters, so rejected keys never reach its handlers. A minus is
    ''' kept only at the start, a point is shown as a comma, and fixed-point input stops at two
    ''' decimals without rounding (12,345 and 12,344 both give 12,34).
    ''' </summary>
    <Theory>
    <InlineData(tbFormats.SpacedAlphaNumeric, "a b-1", "a b-1")>
    <InlineData(tbFormats.NoSpacedAlphaNumeric, "a b-1", "ab-1")>
    <InlineData(tbFormats.SpacedAlphabetic, "ñá b1", "ñá b")>
    <InlineData(tbFormats.NoSpacedAlphabetic, "ñá b1", "ñáb")>
    <InlineData(tbFormats.NoSpacedAlphabetic, "a€b", "ab")>
    <InlineData(tbFormats.UnsignedNumber, "-1a2", "12")>
    <InlineData(tbFormats.SignedNumber, "-1-2", "-12")>
    <InlineData(tbFormats.SignedNumber, "1-2", "12")>
    <InlineData(tbFormats.UnsignedFloatingPointNumber, "-1.2,3", "1,23")>
    <InlineData(tbFormats.SignedFloatingPointNumber, "-1.5", "-1,5")>
    <InlineData(tbFormats.UnsignedFixedPointNumber, "12,345", "12,34")>
    <InlineData(tbFormats.UnsignedFixedPointNumber, "12,344", "12,34")>
    <InlineData(tbFormats.UnsignedFixedPointNumber, "12.345", "12,34")>
    <InlineData(tbFormats.SignedFixedPointNumber, "-1.234", "-1,23")>
    <InlineData(tbFormats.HexadecNumber, "1fG", "1f")>
    <InlineData(tbFormats.OctalNumber, "789", "7")>
    <InlineData(tbFormats.BynaryNumber, "1021", "101")>
    <InlineData(tbFormats.UserDefined, "SxN", "SN")>
    Public Sub TecleoFiltradoPorFormato(ByVal formato As tbFormats, ByVal tecleado As String, ByVal esperado As String)
        ' CbUserValues is set on every row but only the UserDefined row uses it: with SN, the x in
        ' SxN is dropped.
        Dim caja As New CajaDePrueba With {.CbUserValues = "SN"}
        caja.CbFormat = formato
        Dim recibidas As String = ""
        AddHandler caja.KeyPress, Sub(origen, e) recibidas &= e.KeyChar
        caja.Teclear(tecleado)
        Assert.Equal(esperado, caja.Text)
        Assert.Equal(esperado, recibidas)
    End Sub

    <Fact>
    Public Sub TeclasDeControlPasanYLosNumerosSeAlineanALaDerecha()
        Dim caja As New CajaDePrueba(tbFormats.SignedNumber)
        ' Backspace passes through the filter and removes the 2, so 12, back, 3 leaves 13.
        caja.Teclear("12" & ControlChars.Back & "3")
        Assert.Equal("13", caja.Text)
        Assert.Equal(HorizontalAlignment.Right, caja.TextAlign)
    End Sub

    <Fact>
    Public Sub SeparadorYDecimalesSegunElCursorYLaSeleccion()
        ' With two decimals: a comma after the 1 would leave three decimals and is rejected; after
        ' 12 it gives 12,34; -9 at the start gives -912,34; selecting the 2 and the comma (start
        ' 3, length 2) and typing a point puts one separator in their place, giving -91,34.
        Dim caja As New CajaDePrueba(tbFormats.SignedFixedPointNumber)
        caja.Teclear("1234")
        caja.Select(1, 0)
        caja.Teclear(",")
        Assert.Equal("1234", caja.Text)
        caja.Select(2, 0)
        caja.Teclear(",")
        caja.Select(0, 0)
        caja.Teclear("-9")
        Assert.Equal("-912,34", caja.Text)
        caja.Select(3, 2)
        caja.Teclear(".")
        Assert.Equal("-91,34", caja.Text)
    End Sub

    <Fact>
    Public Sub TextoAsignadoYCambiosDeFormatoSeFiltran()
        ' Assigned text is filtered like typing, and changing the format or the user values
        ' filters the current text again, dropping whatever the new rule rejects.
        Dim caja As New CajaDePrueba(tbFormats.HexadecNumber) With {.CbUserValues = "19"}
        caja.Text = "1fZ9"
        Assert.Equal("1f9", caja.Text)
        caja.CbFormat = tbFormats.UserDefined
        Assert.Equal("19", caja.Text)
        caja.CbUserValues = "9"
        Assert.Equal("9", caja.Text)
    End Sub

    <Fact>
    Public Sub CambiarElSeparadorReescribeLasMarcas()
        ' Changing the separator rewrites the one already in the text; the x is ignored and the
        ' point stays.
        Dim caja As New CajaDePrueba(tbFormats.SignedFloatingPointNumber) With {.Text = "1,5"}
        caja.CbDecSeparator = "."c
        Assert.Equal("1.5", caja.Text)
        caja.CbDecSeparator = "x"c
        Assert.Equal("."c, caja.CbDecSeparator)
        Assert.Equal("1.5", caja.Text)
    End Sub

    <Theory>
    <InlineData(tbFormats.HexadecNumber, "1F", 31)>
    <InlineData(tbFormats.OctalNumber, "17", 15)>
    <InlineData(tbFormats.BynaryNumber, "101", 5)>
    <InlineData(tbFormats.SpacedAlphabetic, "abc", 0)>
    <InlineData(tbFormats.UserDefined, "2,5", 2.5)>
    <InlineData(tbFormats.SignedNumber, "-42", -42)>
    <InlineData(tbFormats.UnsignedFixedPointNumber, "2.5", 2.5)>
    Public Sub ContenidoLeidoComoNumero(ByVal formato As tbFormats, ByVal texto As String, ByVal esperado As Double)
        ' Text is assigned under an alphanumeric format, then refiltered by the format change.
        ' Hexadecimal, octal and binary are read in their base (1F is 31), alphabetic text reads
        ' as 0. CLng rounds halves to even, so 2.5 expects 2 from ToInt64.
        Dim caja As New CajaDePrueba(tbFormats.SpacedAlphaNumeric) With {.CbUserValues = "2,5"}
        caja.Text = texto
        caja.CbFormat = formato
        Assert.Equal(esperado, caja.ToDouble())
        Assert.Equal(CLng(esperado), caja.ToInt64())
    End Sub

    <Fact>
    Public Sub ContenidoNoNumericoFallaEnFormatosNumericos()
        ' An empty box fails by format: InvalidCastException for integers, FormatException for
        ' floating point; twenty nines overflow Int64.
        Assert.Throws(Of InvalidCastException)(Function() New CajaDePrueba(tbFormats.UnsignedNumber).ToDouble())
        Assert.Throws(Of FormatException)(Function() New CajaDePrueba(tbFormats.UnsignedFloatingPointNumber).ToDouble())
        Assert.Throws(Of OverflowException)(Function() New CajaDePrueba(tbFormats.UnsignedNumber) With {.Text = "99999999999999999999"}.ToInt64())
    End Sub

    <Fact>
    Public Sub ConversionAOtrasBases()
        ' 255 is 377 in octal, FF in hex and eight ones in binary; zero gives 0, not an empty
        ' string.
        Dim caja As New CajaDePrueba(tbFormats.UnsignedNumber) With {.Text = "255"}
        Assert.Equal("377", caja.ToOctal())
        Assert.Equal("FF", caja.ToHexadecimal())
        Assert.Equal("11111111", caja.ToBynary())
        caja.Text = "0"
        Assert.Equal("0", caja.ToHexadecimal())
    End Sub

    <Fact>
    Public Sub CampoRequeridoVacioSeSenala()
        ' The extra TextBox gives focus somewhere to go. validar returns True when the required
        ' box is empty and sets the error text, clearing it once there is text.
        Dim caja As New CajaDePrueba With {.CbEsRequerido = True}
        Dim otra As New TextBox
        caja.Formulario.Controls.Add(otra)
        Assert.True(caja.validar())
        Assert.Equal("Un dato es requerido aquí", caja.MensajeDeError)
        caja.Text = "x"
        Assert.False(caja.validar())
        Assert.Equal("", caja.MensajeDeError)
        caja.Text = ""
        ' Leaving the emptied box must raise Validating and set the error again without an
        ' explicit validar call.
        caja.Focus()
        Dim validada As Boolean = False
        AddHandler caja.Validating, Sub(origen, e) validada = True
        otra.Focus()
        Assert.Equal("Un dato es requerido aquí", caja.MensajeDeError)
        Assert.True(validada)
    End Sub

    <Fact>
    Public Sub ModosDeVisualizacion()
        ' Read-only mode shows red text and sets ReadOnly; normal restores black on white;
        ' CbVisible shows five asterisks for the five letters and is read-only as well.
        Dim caja As New CajaDePrueba With {.Text = "clave", .CbTipoTexto = TipTexto.CbSoloLectura}
        Assert.Equal({Color.Red.ToArgb(), Color.FromArgb(223, 228, 244).ToArgb()}, {caja.ForeColor.ToArgb(), caja.BackColor.ToArgb()})
        Assert.True(caja.ReadOnly)
        caja.CbTipoTexto = TipTexto.CbNormal
        Assert.Equal({Color.Black.ToArgb(), Color.White.ToArgb()}, {caja.ForeColor.ToArgb(), caja.BackColor.ToArgb()})
        Assert.False(caja.ReadOnly)
        caja.CbTipoTexto = TipTexto.CbVisible
        Assert.Equal("*****", caja.Text)
        Assert.Equal(Color.Red.ToArgb(), caja.ForeColor.ToArgb())
        Assert.True(caja.ReadOnly)
    End Sub

    <Fact>
    Public Sub DeshabilitadaSePintaConSusColores()
        ' Disabling turns on user painting so the disabled colors are used: a pixel near the top
        ' right must be the blue background and some pixel must be red from the text; enabling
        ' hands painting back.
        Dim caja As New CajaDePrueba With {.Text = "hola", .BackColorDisabled = Color.Blue, .ForeColorDisabled = Color.Red}
        caja.Enabled = False
        Assert.True(caja.PintaElUsuario)
        Dim lienzo As New Bitmap(caja.Width, caja.Height)
        caja.Pintar(lienzo)
        Assert.Equal(Color.Blue.ToArgb(), lienzo.GetPixel(caja.Width - 2, 1).ToArgb())
        Assert.Contains(Enumerable.Range(0, lienzo.Width * lienzo.Height), Function(i) lienzo.GetPixel(i Mod lienzo.Width, i \ lienzo.Width).ToArgb() = Color.Red.ToArgb())
        caja.Enabled = True
        Assert.False(caja.PintaElUsuario)
    End Sub

    <Fact>
    Public Sub ResaltadoAlEditar()
        ' Focus tints the background with the editing color, and losing focus restores white.
        Dim caja As New CajaDePrueba
        Dim otra As New TextBox
        caja.Formulario.Controls.Add(otra)
        caja.Focus()
        Assert.Equal(Color.FromArgb(255, 246, 216).ToArgb(), caja.BackColor.ToArgb())
        otra.Focus()
        Assert.Equal(Color.White.ToArgb(), caja.BackColor.ToArgb())
    End Sub

    <Fact>
    Public Sub IntroEnBinarioPasaAlSiguienteControl()
        Dim caja As New CajaDePrueba(tbFormats.BynaryNumber)
        Dim siguiente As New TextBox
        caja.Formulario.Controls.Add(siguiente)
        Dim enfocada As Control = Nothing
        ' SendKeys is read by the message loop, so the test runs one: the first tick types, the
        ' second looks where the focus went.
        Dim reloj As New Timer With {.Interval = 100, .Enabled = True}
        ' Typing is repeated on each tick while the box stays empty; once 1 is in, the next tick
        ' records the active control and closes the form, which ends Application.Run.
        AddHandler reloj.Tick, Sub()
                                   If caja.Text = "" Then
                                       caja.DarFocoALaVentana()
                                       caja.Focus()
                                       caja.Teclear("1" & ControlChars.Cr)
                                   Else
                                       reloj.Stop()
                                       enfocada = caja.Formulario.ActiveControl
                                       caja.Formulario.Close()
                                   End If
                               End Sub
        Application.Run(caja.Formulario)
        ' The carriage return must add nothing to the text and must move focus to the box added
        ' after it.
        Assert.Equal("1", caja.Text)
        Assert.Same(siguiente, enfocada)
    End Sub
End Class
