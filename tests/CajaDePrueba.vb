''' <summary>
''' TextBoxEx held in a form, as a caller's program holds it, with the protected members the tests
''' reach: typing goes in as WM_CHAR through WndProc, as the message loop hands it.
''' </summary>
Public Class CajaDePrueba
    Inherits TextBoxEx

    Public ReadOnly Formulario As New Form

    Public Sub New(Optional ByVal formato As tbFormats = tbFormats.SpacedAlphaNumeric)
        Formulario.Controls.Add(Me)
        Formulario.Show()
        CbFormat = formato
    End Sub

    Public Sub Teclear(ByVal texto As String)
        For Each caracter As Char In texto
            Dim mensaje As Message = Message.Create(Handle, 258, New IntPtr(AscW(caracter)), IntPtr.Zero)
            WndProc(mensaje)
        Next
    End Sub

    Public ReadOnly Property PintaElUsuario() As Boolean
        Get
            Return GetStyle(ControlStyles.UserPaint)
        End Get
    End Property

    Public Sub Pintar(ByVal lienzo As Bitmap)
        Using grafico As Graphics = Graphics.FromImage(lienzo)
            OnPaint(New PaintEventArgs(grafico, ClientRectangle))
        End Using
    End Sub

    Public ReadOnly Property MensajeDeError() As String
        Get
            Dim proveedor = GetType(TextBoxEx).GetField("ErrorP", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Me)
            Return CType(proveedor, ErrorProvider).GetError(Me)
        End Get
    End Property

    ' Xvfb has no window manager to give the form the keyboard focus that SendKeys writes to, so
    ' the tests do the window manager's part.
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal nombre As IntPtr) As IntPtr
    Private Declare Function XSetInputFocus Lib "libX11.so.6" (ByVal pantalla As IntPtr, ByVal ventana As IntPtr, ByVal revertir As Integer, ByVal tiempo As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal pantalla As IntPtr) As Integer

    Public Sub DarFocoALaVentana()
        Dim pantalla As IntPtr = XOpenDisplay(IntPtr.Zero)
        XSetInputFocus(pantalla, Formulario.Handle, 2, IntPtr.Zero)
        XCloseDisplay(pantalla)
    End Sub
End Class
