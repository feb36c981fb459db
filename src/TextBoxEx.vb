' A TextBox that filters typed and assigned characters by a selected input format, converts its
' content to numbers or other bases, flags empty required input with an ErrorProvider, and paints
' its own colors while disabled. Each WM_CHAR reaching WndProc, and each character assigned
' through Text, goes through the private validar(Message). That method builds an allowed-character
' string from the format, the current text, the selection and the decimal separator, and may
' rewrite the character into the separator. CbFormat and CbUserValues rebuild okValues and then
' reassign Text, so existing content is filtered again. CbTipoTexto and OnValidating apply the
' same normal, read-only or masked look, while OnEnabledChanged turns on user painting so that
' OnPaint can draw the disabled colors.
Imports BrinoVia.tbFormats
Imports BrinoVia.TipTexto

Public Class TextBoxEx
    Inherits System.Windows.Forms.TextBox
    Implements BrinoVia.IDisabled
    ''' <summary>
    ''' One provider per control; OnValidating and the public validar() set or clear its message on
    ''' this control.
    ''' </summary>
    Private ErrorP As ErrorProvider = New ErrorProvider
    ''' <summary>
    ''' Drawn by OnPaint only while the control is disabled, and exposed through the IDisabled
    ''' properties.
    ''' </summary>
    Protected mclrBackColorDisabled As Color = Color.FromArgb(223, 228, 244)
    Protected mclrForeColorDisabled As Color = Color.Red
    ''' <summary>
    ''' The constructor replaces this with SpacedAlphaNumeric.
    ''' </summary>
    Protected mFormat As tbFormats = NoSpacedAlphaNumeric
    ''' <summary>
    ''' Backspace, Tab and carriage return are appended to every allowed set, so editing and Enter
    ''' still pass the character filter.
    ''' </summary>
    Protected ControlKeys As String = ControlChars.Back & _
                                ControlChars.Tab & _
                                ControlChars.Cr
    ''' <summary>
    ''' Allowed characters for UserDefined; they take effect only when CbFormat or CbUserValues is
    ''' set.
    ''' </summary>
    Protected mUserValues As String
    Protected mDecSeparator As Char = ","c
    ''' <summary>
    ''' The maximum number of digits after the separator in fixed-point formats, enforced by
    ''' ComprobarPosicion.
    ''' </summary>
    Protected mDecimals As Byte = 2
    ''' <summary>
    ''' Allowed set for list-based formats, built by CbFormat or CbUserValues and read in validar's
    ''' Case Else.
    ''' </summary>
    Private okValues As String
    Private _CbEsRequerido As Boolean = False
    Private mTipoTexto As BrinoVia.TipTexto = BrinoVia.TipTexto.CbNormal
    Private _CbBuscarPosicion As Integer
    Private _CbBuscarEntidad As String

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        ' SpacedAlphaNumeric accepts every character, so a new box filters nothing until CbFormat
        ' is set.
        mFormat = SpacedAlphaNumeric
        MyBase.Font = New Font("Tahoma", 8!, FontStyle.Bold, GraphicsUnit.Point)
        MyBase.BorderStyle = BorderStyle.FixedSingle
        'Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    ''' <summary>
    ''' Returns True when the character in m.WParam may be inserted. The two alphanumeric formats
    ''' answer at once, and NoSpaced refuses only code 32 (space). Every other format builds Str and
    ''' tests the possibly rewritten character against it. m is ByRef, so a separator substitution
    ''' reaches MyBase.WndProc, and numeric formats also right-align the box as a side effect.
    ''' </summary>
    Private Function validar(ByRef m As System.Windows.Forms.Message)

        Dim Detalles As String = ""
        Dim Str As String = ""
        Select Case mFormat
            Case tbFormats.SpacedAlphaNumeric
                Detalles = "Todos los caracteres y números con espacio"
                Return True
            Case tbFormats.NoSpacedAlphaNumeric
                Detalles = "Todos los caracteres y números sin espacio"
                If (m.WParam.ToInt32 <> 32) Then
                    Return True
                Else
                    Return False
                End If
            Case tbFormats.SignedNumber
                Detalles = " números enteros"
                Str = "0123456789" & ControlKeys
                Me.TextAlign = HorizontalAlignment.Right
                ' Adds a minus to the allowed set only where ComprobarSigno permits one.
                ComprobarSigno(Str)
            Case tbFormats.UnsignedFloatingPointNumber
                Detalles = " números con coma decimal flotante sin signo"
                Me.TextAlign = HorizontalAlignment.Right
                Str = "0123456789" & ControlKeys
                ' A typed '.' or ',' becomes CbDecSeparator inside the message itself; with
                ' separator ',' a typed '.' inserts ','.
                If m.WParam.ToInt32 = Asc(".") OrElse m.WParam.ToInt32 = Asc(",") Then
                    m.WParam = New System.IntPtr(Asc(CbDecSeparator))
                End If
                ' Allows the separator only if the text lacks one or the selection covers the
                ' existing one.
                ComprobarComa(Str)
            Case tbFormats.SignedFloatingPointNumber
                Detalles = " números con coma decimal flotante con signo"
                Me.TextAlign = HorizontalAlignment.Right
                Str = "0123456789" & ControlKeys
                If m.WParam.ToInt32 = Asc(".") OrElse m.WParam.ToInt32 = Asc(",") Then
                    m.WParam = New System.IntPtr(Asc(CbDecSeparator))
                End If
                ComprobarComa(Str)
                ComprobarSigno(Str)
            Case tbFormats.UnsignedFixedPointNumber
                Detalles = " números con coma decimal fija sin signo. El número de decimales se debe especificar en la propiedad Decimals"
                Me.TextAlign = HorizontalAlignment.Right
                ' Digits are not listed here; ComprobarPosicion adds them only where the decimal
                ' limit permits.
                Str = ControlKeys & "."
                If m.WParam.ToInt32 = Asc(",") Then
                    m.WParam = New System.IntPtr(Asc(CbDecSeparator))
                End If
                If m.WParam.ToInt32 = Asc(".") Then
                    m.WParam = New System.IntPtr(Asc(CbDecSeparator))
                End If

                ComprobarPosicion(Str)
            Case tbFormats.SignedFixedPointNumber
                Detalles = " números con coma decimal fija con signo. El número de decimales se debe especificar en la propiedad Decimals"
                Me.TextAlign = HorizontalAlignment.Right
                Str = ControlKeys
                If m.WParam.ToInt32 = Asc(".") OrElse m.WParam.ToInt32 = Asc(",") Then
                    m.WParam = New System.IntPtr(Asc(CbDecSeparator))
                End If
                ComprobarSigno(Str)
                ComprobarPosicion(Str)
            Case Else
                Str = okValues
        End Select
        ' The final check maps the character code back with ChrW; control keys pass because
        ' ControlKeys is always in Str.
        If Str.IndexOf(ChrW(m.WParam.ToInt32)) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Treats every tbFormats value from UnsignedFloatingPointNumber through SignedFixedPointNumber
    ''' as decimal, so it depends on the enum's declared order.
    ''' </summary>
    Private Function EsFormatoDecimal() As Boolean
        Return mFormat >= tbFormats.UnsignedFloatingPointNumber AndAlso _
            mFormat <= tbFormats.SignedFixedPointNumber
    End Function

    ''' <summary>
    ''' Appends to the caller's string through ByRef. For example, with Text "12,5" and nothing
    ''' selected, the separator is refused; if ",5" is selected, it is allowed because typing
    ''' replaces the old one.
    ''' </summary>
    Private Sub ComprobarComa(ByRef values As String)
        If Text.IndexOf(Me.mDecSeparator) < 0 Then
            values += mDecSeparator
        Else
            If SelectedText.IndexOf(Me.mDecSeparator) >= 0 Then values += mDecSeparator
        End If
    End Sub

    ''' <summary>
    ''' A minus is allowed only at position 0 when none exists yet, or when the selection contains
    ''' the existing one. For example, with "-5" and the caret at 0, a second minus is refused.
    ''' </summary>
    Private Sub ComprobarSigno(ByRef values As String)
        If Text.IndexOf("-") < 0 Then
            If SelectionStart = 0 Then values += "-"
        Else
            If SelectedText.IndexOf("-") >= 0 Then values += "-"
        End If
    End Sub

    Private Sub ComprobarPosicion(ByRef values As String)
        Dim index As Integer

        ' The separator is allowed only if at most mDecimals characters follow the selection. For
        ' example, "1234" with mDecimals 2 and the caret at 2 gives 4-2=2, so "12,34" is allowed;
        ' with the caret at 1 it is refused.
        If Text.Length - (SelectionStart + SelectionLength) <= mDecimals Then ComprobarComa(values)
        index = Text.IndexOf(mDecSeparator)
        If index >= 0 Then
            ' Text.Length-index counts the separator itself. With mDecimals 2, "12,3" gives 2, so
            ' a fourth character is accepted; "12,34" gives 3, so a digit after the separator is
            ' refused unless text is selected.
            If SelectionStart <= index OrElse _
                Not (SelectionLength <= 0 AndAlso _
                Text.Length - index > mDecimals) Then
                values += "0123456789."
            End If
        Else
            values += "0123456789."
        End If
    End Sub

    ''' <summary>
    ''' Rewrites every '.' or ',' as mDecSeparator, assigning MyBase.Text so the filtering Text
    ''' setter is bypassed.
    ''' </summary>
    Private Sub ActualizarSeparador()
        Dim chArray() As Char = MyBase.Text.ToCharArray

        Dim i As Integer
        MyBase.Text = ""
        For i = 0 To chArray.Length - 1
            If chArray(i) = "." OrElse chArray(i) = "," Then
                chArray(i) = mDecSeparator
            End If
            MyBase.Text += chArray(i).ToString
        Next
    End Sub

    ''' <summary>
    ''' Walks from the rightmost character, weighting each by base to its position. Digits parse
    ''' directly; letters fail the parse and map from code minus 65 plus 10, so 'A' is 10. Hex "1F"
    ''' gives 15*1 + 1*16 = 31, and empty text gives 0.
    ''' </summary>
    Private Function BaseADecimal(ByVal base As Integer) As Long
        Dim chArray() As Char = Me.Text.ToUpper.ToCharArray
        Dim i As Integer
        Dim b As Double

        BaseADecimal = 0
        For i = chArray.Length - 1 To 0 Step -1
            Try
                b = Double.Parse(chArray(i).ToString)
            Catch
                b = (Asc(chArray(i)) - 65 + 10)
            End Try
            BaseADecimal += CLng(Math.Pow(base, chArray.Length - 1 - i) * b)
        Next
    End Function

    ''' <summary>
    ''' Repeated division prepends each remainder, and values of 10 and up become letters via
    ''' Chr(55+valor), so 10 is "A". For 31 in base 16: 31 Mod 16 = 15 gives "F", 31\16 = 1 gives
    ''' "1", so the result is "1F". The loop runs once even for 0, which yields "0".
    ''' </summary>
    Private Function DecimalABase(ByVal num As Long, ByVal base As Integer) As String
        Dim valor As Integer
        Dim caracter As Char

        Do
            valor = num Mod base
            If valor < 10 Then
                DecimalABase = valor.ToString & DecimalABase
            Else
                caracter = Chr(55 + valor)
                DecimalABase = caracter.ToString & DecimalABase
            End If
            num \= base
        Loop Until num = 0
    End Function

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            ' Clears the text, then replays each character as a synthetic message through validar
            ' and appends only accepted ones. Each character is therefore judged against the
            ' partly rebuilt text. Me.Handle creates the window handle if it doesn't exist yet.
            ' The original car is appended, not a separator substituted in the message.
            Dim chArray() As Char = Value.ToCharArray
            Dim windowsMessage As System.Windows.Forms.Message
            Dim lParam As IntPtr = New IntPtr(0)
            Dim car As Char
            Dim wParam As IntPtr

            MyBase.Text = ""
            For Each car In chArray
                wParam = New IntPtr(Asc(car))
                ' WM_CHAR, with the character code in WParam, which validar reads.
                windowsMessage = System.Windows.Forms.Message.Create(Me.Handle, 258, wParam, lParam)
                If validar(windowsMessage) Then
                    MyBase.Text += car.ToString
                End If
            Next
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If (m.Msg = 258) Then
            ' A rejected character never reaches the base TextBox, so nothing is inserted;
            ' non-character messages always pass.
            If validar(m) Then
                MyBase.WndProc(m)
            End If
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Public Property CbEsRequerido() As Boolean
        Get
            Return _CbEsRequerido
        End Get
        Set(ByVal Value As Boolean)
            _CbEsRequerido = Value
        End Set
    End Property

    Public Property CbTipoTexto() As BrinoVia.TipTexto
        Get
            Return mTipoTexto
        End Get
        Set(ByVal Value As BrinoVia.TipTexto)
            mTipoTexto = Value
            ' The new appearance applies immediately, not only at the next validation.
            AplicarLecturaVisible()
        End Set
    End Property

    Public Property CbDecimals() As Byte
        Get
            Return mDecimals
        End Get
        Set(ByVal Value As Byte)
            mDecimals = Value
        End Set
    End Property

    Public Property CbDecSeparator() As Char
        Get
            Return mDecSeparator
        End Get
        Set(ByVal Value As Char)
            ' Only '.' or ',' is stored, but existing text in decimal formats is rewritten in
            ' either case.
            If Value = "." OrElse Value = "," Then
                mDecSeparator = Value
            End If
            If EsFormatoDecimal() Then ActualizarSeparador()
        End Set
    End Property

    Public Property CbFormat() As tbFormats
        Get
            Return mFormat
        End Get
        Set(ByVal Value As tbFormats)
            mFormat = Value
            Select Case Value
                Case tbFormats.BynaryNumber
                    okValues = "01"
                Case tbFormats.HexadecNumber
                    okValues = "0123456789AaBbCcDdEeFf"
                Case tbFormats.NoSpacedAlphabetic
                    okValues = "abcdefghijklmnñopqrstuvwxyzáéíóúäëïöüàèìòùâêîôû"
                    ' Adds the uppercase forms, including accented letters and Ñ.
                    okValues &= okValues.ToUpper
                Case tbFormats.OctalNumber
                    okValues = "01234567"
                Case tbFormats.SpacedAlphabetic
                    okValues = "abcdefghijklmnñopqrstuvwxyzáéíóúäëïöüàèìòùâêîôû"
                    okValues = okValues & okValues.ToUpper & " "
                Case tbFormats.UnsignedNumber
                    okValues = "0123456789"
                Case tbFormats.UserDefined
                    ' Copies mUserValues as it is now; later changes arrive only through
                    ' CbUserValues.
                    okValues = mUserValues
                Case Else
                    okValues = ""
            End Select
            okValues = okValues & ControlKeys
            ' Reassigning runs the filter over the current content. For example, switching "A1" to
            ' BynaryNumber leaves "1".
            Me.Text = Me.Text
        End Set
    End Property

    Public Property CbUserValues() As String
        Get
            Return mUserValues
        End Get
        Set(ByVal Value As String)
            mUserValues = Value
            ' Changing the values refilters the text only while the format is UserDefined.
            If CbFormat = tbFormats.UserDefined Then
                okValues = Value & ControlKeys
                Me.Text = Me.Text
            End If
        End Set
    End Property

    Public Property CbBuscarPosicion() As Integer
        Get
            Return _CbBuscarPosicion
        End Get
        Set(ByVal Value As Integer)
            _CbBuscarPosicion = Value
        End Set
    End Property

    Public Property CbBuscarEntidad() As String
        Get
            Return _CbBuscarEntidad
        End Get
        Set(ByVal Value As String)
            _CbBuscarEntidad = Value
        End Set
    End Property

    Public Function ToDouble() As Double
        Dim valores As String
        Dim chArray() As Char
        Dim i As Integer

        Select Case Me.CbFormat
            Case tbFormats.HexadecNumber
                Return Me.BaseADecimal(16)
            Case tbFormats.OctalNumber
                Return Me.BaseADecimal(8)
            Case tbFormats.BynaryNumber
                Return Me.BaseADecimal(2)
            ' This range depends on the enum order; unparsable text yields 0 instead of an
            ' exception.
            Case tbFormats.SpacedAlphaNumeric To tbFormats.NoSpacedAlphabetic, tbFormats.UserDefined
                Try
                    Return Double.Parse(Me.Text)
                Catch
                    Return 0
                End Try
            Case tbFormats.UnsignedNumber, tbFormats.SignedNumber
                Return CDbl(Me.Text)
            Case Else
                ' Fixed and floating formats turn '.' into ',' before parsing with
                ' NumberStyles.Float under the current culture.
                chArray = Me.Text.ToCharArray
                valores = ""
                For i = 0 To chArray.Length - 1
                    If chArray(i) = "." Then chArray(i) = ","c
                    valores += chArray(i).ToString
                Next
                Return Double.Parse(valores, Globalization.NumberStyles.Float)
        End Select
    End Function

    Public Function ToInt64() As Long
        ' The Double is converted implicitly to Long, which rounds away any fraction.
        Return ToDouble()
    End Function

    Public Function ToOctal() As String
        ' For example, hex "1F" gives ToInt64 31, and 31 = 3*8+7, so the result is "37".
        Return DecimalABase(ToInt64, 8)
    End Function

    Public Function ToHexadecimal() As String
        Return DecimalABase(ToInt64, 16)
    End Function

    Public Function ToBynary() As String
        Return DecimalABase(ToInt64, 2)
    End Function

    ''' <summary>
    ''' Applies the look for mTipoTexto. CbVisible permanently replaces non-empty text with as many
    ''' asterisks, through the Text setter's filter, so they remain only in formats that accept '*'.
    ''' Empty text is left as it is.
    ''' </summary>
    Public Sub AplicarLecturaVisible()

        With Me

            Select Case Me.mTipoTexto

                Case CbNormal

                    .ForeColor = Color.Black
                    .BackColor = Color.White
                    .ReadOnly = False
                Case CbSoloLectura

                    .ForeColor = Color.Red
                    .BackColor = Color.FromArgb(223, 228, 244)
                    .ReadOnly = True
                Case CbVisible

                    If Me.Text <> "" Then

                        .Text = New String("*"c, Len(.Text))
                        .ForeColor = Color.Red
                        .BackColor = Color.FromArgb(223, 228, 244)
                        .ReadOnly = True

                    End If
            End Select
        End With
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnValidating(e)
        ' The error is shown and focus returned, but e.Cancel is not set, so validation proceeds.
        If (Me.Text.Length = 0 And _CbEsRequerido = True) Then
            ErrorP.SetError(Me, "Un dato es requerido aquí")
            Me.Focus()
        Else
            ErrorP.SetError(Me, "")
        End If

        ' Repeats the AplicarLecturaVisible styling, restoring read-only colors after LostFocus
        ' has set white.
        With Me

            Select Case mTipoTexto

                Case CbNormal

                    .ForeColor = Color.Black
                    .BackColor = Color.White
                    .ReadOnly = False

                Case CbSoloLectura

                    .ForeColor = Color.Red
                    .BackColor = Color.FromArgb(223, 228, 244)
                    .ReadOnly = True

                Case CbVisible

                    If .Text <> "" Then

                        .Text = New String("*"c, Len(.Text))
                        .ForeColor = Color.Red
                        .BackColor = Color.FromArgb(223, 228, 244)
                        .ReadOnly = True

                    End If

            End Select
        End With

    End Sub

    ''' <summary>
    ''' Returns True when the required value is missing and the error was set, and False otherwise.
    ''' </summary>
    Public Function validar() As Boolean
        If (Me.Text.Length = 0 And _CbEsRequerido = True) Then
            ErrorP.SetError(Me, "Un dato es requerido aquí")
            Me.Focus()
            Return True
        Else
            ErrorP.SetError(Me, "")
            Return False
        End If

    End Function

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Select Case Me.CbFormat
            Case tbFormats.BynaryNumber
                ' In binary format Enter is swallowed and sent as Tab, moving focus to the next
                ' control.
                If e.KeyChar = ControlChars.Cr Then
                    e.Handled = True
                    SendKeys.Send("{tab}")
                End If
                If InStr("1234567890" & ControlKeys, e.KeyChar) = 0 Then
                    e.KeyChar = ControlChars.NullChar
                    MsgBox("Solo se admiten numeros", MsgBoxStyle.Critical, "Error")
                End If
        End Select
        MyBase.OnKeyPress(e)
    End Sub
#Region "Deshabilitado"

    Public Property BackColorDisabled() As System.Drawing.Color Implements BrinoVia.IDisabled.BackColorDisabled
        Get
            Return mclrBackColorDisabled
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mclrBackColorDisabled = Value
        End Set
    End Property

    Public Property ForeColorDisabled() As System.Drawing.Color Implements BrinoVia.IDisabled.ForeColorDisabled
        Get
            Return mclrForeColorDisabled
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mclrForeColorDisabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs only while UserPaint is on. Text is drawn with alignment mapped from TextAlign, and a
    ''' disabled box first fills its whole area with BackColorDisabled.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim sf As StringFormat = New StringFormat()
        Select Case Me.TextAlign
            Case HorizontalAlignment.Center
                sf.Alignment = StringAlignment.Center
            Case HorizontalAlignment.Left
                sf.Alignment = StringAlignment.Near
            Case HorizontalAlignment.Right
                sf.Alignment = StringAlignment.Far
        End Select
        Dim rectF As RectangleF = Me.ClientRectangle
        rectF.Inflate(0.0F, 0.0F)
        Dim brush As SolidBrush
        If Me.Enabled Then
            brush = New SolidBrush(Me.ForeColor)
        Else
            brush = New SolidBrush(ForeColorDisabled)
            Dim bsb As New SolidBrush(BackColorDisabled)
            e.Graphics.FillRectangle(bsb, 0.0F, 0.0F, Width, Height)
            bsb.Dispose()
        End If
        e.Graphics.DrawString(Me.Text, Me.Font, brush, rectF, sf)
        brush.Dispose()
        sf.Dispose()

    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        ' User painting is on only while disabled, so an enabled box keeps native drawing and
        ' OnPaint's disabled colors show only when needed.
        If Me.Enabled = False Then Me.SetStyle(ControlStyles.UserPaint, True) Else Me.SetStyle(ControlStyles.UserPaint, False)
        Me.Invalidate()
    End Sub

#End Region

    Private Sub TextBoxEx_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter

        ' Enter and GotFocus both apply the editing highlight; LostFocus restores white, except on a
        ' read-only box, whose colors OnValidating reapplies. A disabled box keeps its colors.
        If Me.Enabled Then Me.BackColor = Color.FromArgb(255, 246, 216)
    End Sub
    Private Sub TextBoxEx_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        If Me.Enabled Then Me.BackColor = Color.FromArgb(255, 246, 216)

    End Sub
    Private Sub TextBoxEx_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        ' A read-only box keeps its color here; OnValidating reapplies it.
        If Me.Enabled And Not Me.ReadOnly Then Me.BackColor = Color.White

    End Sub

End Class
