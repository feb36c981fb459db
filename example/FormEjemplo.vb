''' <summary>
''' Formulario de ejemplo: una caja TextBoxEx por cada uso de la biblioteca y un botón que valida
''' la caja requerida y convierte las numéricas.
''' </summary>
Public Class FormEjemplo
    Inherits Form

    ''' <summary>
    ''' Only this box is checked by Convertir for presence; the four numeric boxes below it are the
    ''' ones Convertir reads back as numbers.
    ''' </summary>
    Private ReadOnly requerida As New TextBoxEx With {.CbFormat = tbFormats.SpacedAlphabetic, .CbEsRequerido = True}
    Private ReadOnly flotante As New TextBoxEx With {.CbFormat = tbFormats.SignedFloatingPointNumber, .Text = "12,5"}
    Private ReadOnly fija As New TextBoxEx With {.CbFormat = tbFormats.UnsignedFixedPointNumber, .CbDecimals = 2, .Text = "3,75"}
    Private ReadOnly hexadecimal As New TextBoxEx With {.CbFormat = tbFormats.HexadecNumber, .Text = "1F"}
    Private ReadOnly binaria As New TextBoxEx With {.CbFormat = tbFormats.BynaryNumber, .Text = "101"}
    Private ReadOnly resultado As New Label With {.AutoSize = True}

    Public Sub New()
        Text = "Ejemplo de TextBoxEx"
        Agregar("Requerida, alfabética", requerida)
        Agregar("Flotante con signo", flotante)
        Agregar("Fija con 2 decimales", fija)
        Agregar("Hexadecimal", hexadecimal)
        Agregar("Binaria (Intro pasa a la siguiente)", binaria)
        ' Plain box placed right after the binary one, so that Intro in the binary box has a
        ' control to move to.
        Agregar("Siguiente", New TextBoxEx)
        Agregar("Definida por el usuario (S o N)", New TextBoxEx With {.CbUserValues = "SsNn", .CbFormat = tbFormats.UserDefined})
        Agregar("Sólo lectura", New TextBoxEx With {.Text = "No editable", .CbTipoTexto = TipTexto.CbSoloLectura})
        Agregar("Oculta", New TextBoxEx With {.Text = "secreto", .CbTipoTexto = TipTexto.CbVisible})
        Agregar("Deshabilitada", New TextBoxEx With {.Text = "Deshabilitada", .Enabled = False})
        Dim boton As New Button With {.Text = "Validar y convertir", .AutoSize = True}
        AddHandler boton.Click, AddressOf Convertir
        Agregar("", boton)
        Agregar("", resultado)
        AutoSize = True
    End Sub

    Private Sub Agregar(ByVal titulo As String, ByVal control As Control)
        ' Each call adds exactly two controls, a label and the control, so half the count is the
        ' row index; the fourth call sees 6 controls, row 3, label at top 103 and control at 100.
        Dim fila As Integer = Controls.Count \ 2
        Controls.Add(New Label With {.Text = titulo, .Left = 10, .Top = 13 + fila * 30, .Width = 220})
        control.Location = New Point(240, 10 + fila * 30)
        ' Keeps any wider control, such as the auto-sized button, and widens narrower ones to 150.
        control.Width = Math.Max(control.Width, 150)
        Controls.Add(control)
    End Sub

    Private Sub Convertir(ByVal sender As Object, ByVal e As EventArgs)
        ' validar returns True when the required data is missing, hence the order of the two
        ' messages.
        Dim lineas As String = If(requerida.validar(), "Falta el dato requerido", "Dato requerido presente")
        For Each caja As TextBoxEx In {flotante, fija, hexadecimal, binaria}
            ' Each box converts inside its own Try, so text that a conversion rejects only turns
            ' that box's line into the exception message, and the remaining boxes still report.
            Try
                lineas &= String.Format("{0}{1}: {2}, entero {3}, hex {4}, octal {5}, binario {6}", vbCrLf, caja.CbFormat,
                    caja.ToDouble(), caja.ToInt64(), caja.ToHexadecimal(), caja.ToOctal(), caja.ToBynary())
            Catch ex As Exception
                lineas &= vbCrLf & caja.CbFormat.ToString() & ": " & ex.Message
            End Try
        Next
        resultado.Text = lineas
    End Sub

    <STAThread>
    Public Shared Sub Main()
        Application.Run(New FormEjemplo)
    End Sub
End Class
