' Builds the plain-text bodies of the printed tickets and draws them on a page. The header
' builders read numbered template rows from the datosimpresion table through bd.ConsultaBD, turn
' most of them into text with GenerarLinea, and end with a heading and a line of dashes from
' CrearGuiones. The detail builders then add one fixed-width line per item read from the detail
' tables, padded to numCaracteres so that amounts line up in a right-hand column. The resulting
' strings go either to imprimirTexto, as ImprimirCita does, or to the PrintPage handlers, which
' draw the shared imagen centered at the top and the shared textoImpresion under it. Header and
' detail builders both read the class-level PrecioUnit flag, so it must hold one value for the
' whole ticket for the columns to match.
Imports System.Data.OleDb
Imports System.Drawing.Printing

Partial Public Class Imprimir

    ''' <summary>
    ''' Print handler that draws only the shared imagen, centered across the page at the top. The
    ''' left edge is half the printable width minus half the image width, so a 280-wide printable
    ''' area and a 200-wide image give posX = 140 - 100 = 40. Nothing here sets e.HasMorePages, so a
    ''' job using this handler prints one page.
    ''' </summary>
    Private Sub pd_PrintImagen(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Get the printable area.
        Dim printableArea As RectangleF = e.PageSettings.PrintableArea

        ' Center point of the image
        Dim posX As Single = printableArea.Width / 2 - imagen.Width / 2

        ' Draw the image
        e.Graphics.DrawImage(imagen, posX, 0)

    End Sub

    ''' <summary>
    ''' Print handler for ticket text, drawn as a single string from the shared textoImpresion at
    ''' the left edge; newlines inside the string become separate printed lines.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Consolas is a fixed-width font, which the space padding in the builders below relies on
        ' to keep amounts aligned in one column.
        Dim fuente As New System.Drawing.Font("Consolas", 9, FontStyle.Regular)

        ' Vertical start of the text. It stays 0 when there is no image, so the text starts at the
        ' top. Otherwise it is the image height plus a 10-unit gap, so a 120-high image puts the
        ' text at y = 130.
        Dim alto As Single = 0
        ' Any failure while reading the image size is swallowed, leaving the offset at 0 so the
        ' text still prints.
        Try
            If Not IsNothing(imagen) Then
                alto = imagen.Height + 10
            End If
        Catch ex As Exception

        End Try

        e.Graphics.DrawString(textoImpresion, fuente, Brushes.Black, 0, alto)

    End Sub

    ''' <summary>
    ''' Left-pads a barcode value with zeros to at least three characters. The loop runs from the
    ''' current length up to 2, adding one zero per pass. "7" (length 1) passes for n = 1 and 2 and
    ''' becomes "007", an empty string gets three zeros, and a value of three or more characters
    ''' skips the loop and comes back unchanged.
    ''' </summary>
    Private Function AñadirCerosAcodBarras(codigo As String) As String
        Dim nuevoTexto As String = codigo
        'Para asegurar que el string del codigo de barras tiene 3 caracteres minimo
        For n As Integer = Len(codigo) To 2
            nuevoTexto = "0" & nuevoTexto
        Next
        Return nuevoTexto
    End Function


    ''' <summary>
    ''' Builds the appointment ticket with CrearTicketCita and sends it to the named printer through
    ''' imprimirTexto, together with the given cut sequence.
    ''' </summary>
    Public Sub ImprimirCita(impresora As String, numCaracteres As Integer, numCita As Long, secuenciaCorte As String, puerto As String)
        Dim ticket As String
        ticket = CrearTicketCita(numCaracteres, numCita)
        ' Four newlines are added after the ticket text, feeding paper past the last printed line.
        ticket = ticket & vbNewLine & vbNewLine & vbNewLine & vbNewLine

        ' Printer names containing "generic" in any letter case get two more newlines, six in
        ' total.
        If LCase(impresora).Contains("generic") Then
            ticket = ticket & vbNewLine & vbNewLine
        End If

        ' An empty printer name skips printing; the ticket is still built but not sent.
        If impresora.Length > 0 Then
            imprimirTexto(ticket, impresora, secuenciaCorte, False, -1, Nothing, 0)
        End If
    End Sub

    ''' <summary>
    ''' Builds the header of a sale ticket, a refund (Abono) or a delivery note (Albaran). Template
    ''' rows numlinea 0 to 9 are each fetched with their own query and passed through GenerarLinea
    ''' with the sale number, decimals and flags. A row that is missing, NULL or renders as only
    ''' whitespace adds nothing, so unused template rows take no space. A blank line separates rows
    ''' 0–4 from rows 5–9, and the column heading and dashes follow.
    ''' </summary>
    Private Function CrearCabeceraTicket(numCaracteres As Integer, numVenta As Long, numdecimales As Integer, Abono As Boolean, Optional Albaran As Boolean = False) As String
        Dim ticket As String = ""
        Dim linea As String
        Dim lector As OleDbDataReader
        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 0")
        ' Read returns True only when the row exists, so a missing row and a NULL contenido are
        ' both skipped in the same way.
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, Abono, Albaran, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 1")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, Abono, Albaran, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 2")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, Abono, Albaran, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 3")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, Abono, Albaran, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 4")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, Abono, Albaran, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If
        ' Extra newline after the first five rows, separating the shop block from the sale data
        ' block.
        ticket = ticket & vbNewLine


        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 5")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                Dim contenido As String = lector.Item("contenido")
                ' Row 5 gets special handling only for an ordinary sale (neither refund nor
                ' delivery note) when numFacturaEspecial is set and the row contains the "<Nro
                ' Venta>" tag. InStr returns the tag position, which is non-zero only when the tag
                ' is found, so the And chain is true only then.
                If numFacturaEspecial.Length > 0 And Abono = False And Albaran = False And InStr(contenido, "<Nro Venta>") Then
                    ' The special number is placed before the tag rather than replacing it. With
                    ' numFacturaEspecial "A7", the text "<Nro Venta>" becomes "A7- <Nro Venta>",
                    ' and the tag is still there for GenerarLinea.
                    contenido = contenido.Replace("<Nro Venta>", numFacturaEspecial & "- <Nro Venta>")
                    ' When the row also holds "<Fecha>", that tag is removed from the row, and the
                    ' date is printed on its own line after it.
                    If contenido.Contains("<Fecha>") Then
                        contenido = contenido.Replace("<Fecha>", "")
                        linea = GenerarLinea(contenido, numVenta, numdecimales, Abono, Albaran, False, False)
                        If linea.Trim.Length > 0 Then
                            ticket = ticket & linea & vbNewLine
                        End If
                        ' This date is the current date and time at printing, taken from Date.Now,
                        ' not a value read with the sale.
                        ticket = ticket & "Fecha: " & Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString & vbNewLine
                    Else
                        linea = GenerarLinea(contenido, numVenta, numdecimales, Abono, Albaran, False, False)
                        If linea.Trim.Length > 0 Then
                            ticket = ticket & linea & vbNewLine
                        End If
                    End If
                Else
                    ' In every other case row 5 is rendered exactly like the other rows.
                    linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, Abono, Albaran, False, False)
                    If linea.Trim.Length > 0 Then
                        ticket = ticket & linea & vbNewLine
                    End If
                End If
            End If
        End If


        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 6")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, Abono, Albaran, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 7")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, Abono, Albaran, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 8")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, Abono, Albaran, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 9")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, Abono, Albaran, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        'Linea en blanco
        ticket = ticket & " " & vbNewLine
        ' Column heading: "Producto" is padded with spaces so the fixed 18-character suffix ends
        ' at column numCaracteres. With numCaracteres 40, "Producto" (8) grows to 22 and the
        ' suffix brings it to 40. When numCaracteres is under 26, no padding is added and the line
        ' is simply longer.
        Dim dentro As String
        dentro = "Producto"

        ' PrecioUnit chooses between a unit-price-plus-total heading and a total-only heading.
        ' CrearDetallesTicket reads the same flag when it lays out each item.
        If PrecioUnit Then
            While dentro.Length < numCaracteres - "   P. Unit   Total".Length
                dentro = dentro & " "
            End While
            dentro = dentro & "   P. Unit   Total"
        Else
            ' This suffix has the same 18-character width as the unit-price one, so "Total" ends
            ' at the same column in both layouts.
            While dentro.Length < numCaracteres - "             Total".Length
                dentro = dentro & " "
            End While
            dentro = dentro & "             Total"
        End If
        ticket = ticket & dentro & vbNewLine

        'Linea de guiones
        ticket = ticket & CrearGuiones(numCaracteres) & vbNewLine

        ' For a delivery note, every "Ticket" in the whole header built so far is replaced with
        ' "Albaran", including text that came from template rows. String.Replace is
        ' case-sensitive, so "TICKET" or "ticket" is left as is.
        If Albaran Then
            'Si se va a imprimir un albaran el titulo no es tiquet si o albaran
            ticket = ticket.Replace("Ticket", "Albaran")
        End If
        Return ticket
    End Function

    ''' <summary>
    ''' Builds a boleta header with the same layout as CrearCabeceraTicket: rows 0–4, a blank line,
    ''' rows 5–9, then the column heading and dashes. It differs in three ways. It passes the sixth
    ''' GenerarLinea flag as True and the refund and delivery-note flags as False. It has no
    ''' numFacturaEspecial handling of row 5. It does no Ticket-to-Albaran replacement.
    ''' </summary>
    Private Function CrearCabeceraBoleta(numCaracteres As Integer, numVenta As Long, numdecimales As Integer) As String
        Dim ticket As String = ""
        Dim linea As String
        Dim lector As OleDbDataReader
        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 0")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, True, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 1")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, True, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 2")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, True, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 3")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, True, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 4")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, True, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If
        ' Blank line between the shop block (rows 0–4) and the sale block (rows 5–9).
        ticket = ticket & vbNewLine

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 5")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, True, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 6")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, True, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 7")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, True, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 8")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, True, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 9")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, True, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        'Linea en blanco
        ticket = ticket & " " & vbNewLine
        ' Same heading rule as in CrearCabeceraTicket: "Producto" is padded so the 18-character
        ' suffix ends at column numCaracteres.
        Dim dentro As String
        dentro = "Producto"

        If PrecioUnit Then
            While dentro.Length < numCaracteres - "   P. Unit   Total".Length
                dentro = dentro & " "
            End While
            dentro = dentro & "   P. Unit   Total"
        Else
            While dentro.Length < numCaracteres - "             Total".Length
                dentro = dentro & " "
            End While
            dentro = dentro & "             Total"
        End If
        ticket = ticket & dentro & vbNewLine

        'Linea de guiones
        ticket = ticket & CrearGuiones(numCaracteres) & vbNewLine

        Return ticket
    End Function

    ''' <summary>
    ''' Builds a gift ticket header: a centered title, the shop rows, the sale rows 5, 6, 7 and 18,
    ''' then a heading with only "Producto" and no amount labels.
    ''' </summary>
    Private Function CrearCabeceraTicketRegalo(numCaracteres As Integer, numVenta As Long, numdecimales As Integer, temporal As Boolean) As String
        Dim ticket As String = ""
        Dim linea As String
        ticket = TextoCentro("**** Ticket Regalo ****", numCaracteres) & vbNewLine

        Dim lector As OleDbDataReader
        ' Rows 0–4 come from a single query ordered by numlinea. They are only centered with
        ' TextoCentro, not passed through GenerarLinea. NULL content becomes an empty string and
        ' is then dropped as blank.
        lector = bd.ConsultaBD("Select * from datosimpresion where numlinea < 5 order by numlinea asc")

        While lector.Read
            linea = TextoCentro(IIf(IsDBNull(lector.Item("contenido")), "", lector.Item("contenido")), numCaracteres)
            If Trim(linea).Length > 0 Then
                ticket = ticket & linea & vbNewLine
            End If
        End While
        ticket = ticket & vbNewLine

        ' Sale rows go through GenerarLinea with three flags False: refund, delivery note, and the
        ' one CrearCabeceraBoleta sets. The caller's temporal flag is passed as the last argument.
        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 5")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, False, temporal)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 6")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, False, temporal)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 7")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, False, temporal)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        ' Row 18 takes the place that rows 8 and 9 have in the sale ticket header.
        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 18")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, numdecimales, False, False, False, temporal)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        'Linea en blanco
        ticket = ticket & " " & vbNewLine
        ' The heading has no padding or price labels, matching CrearDetallesTicketRegalo, which
        ' prints the product lines as given.
        ticket = ticket & "Producto" & vbNewLine

        'Linea de guiones
        ticket = ticket & CrearGuiones(numCaracteres) & vbNewLine

        Return ticket
    End Function

    ''' <summary>
    ''' Builds a pickup note for a repair. It has a centered title, shop rows 0–4, sale rows 5, 6, 7
    ''' and 18, then the caller's pickup date, customer and phone, a blank line and dashes. Unlike
    ''' the sale headers it has no column heading, and it always renders with 2 decimals.
    ''' </summary>
    Private Function CrearCabeceraTicketResguardoArreglo(numCaracteres As Integer, numVenta As Long, fechaRecogida As Date, cliente As String, telefono As String) As String
        Dim ticket As String
        ticket = TextoCentro("**** Nota de Recogida ****", numCaracteres)

        Dim lector As OleDbDataReader
        Dim linea As String
        ' Rows 0–4 are read in one ordered query and only centered; NULL content becomes an empty
        ' string and is skipped as blank.
        lector = bd.ConsultaBD("Select * from datosimpresion where numlinea < 5 order by numlinea asc")

        While lector.Read
            linea = TextoCentro(IIf(IsDBNull(lector.Item("contenido")), "", lector.Item("contenido")), numCaracteres)
            If Trim(linea).Length > 0 Then
                ticket = ticket & linea & vbNewLine
            End If
        End While
        ticket = ticket & vbNewLine


        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 5")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                ' Decimals are fixed at 2 here rather than taken from a parameter, and all
                ' GenerarLinea flags are False.
                linea = GenerarLinea(lector.Item("contenido"), numVenta, 2, False, False, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 6")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, 2, False, False, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 7")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, 2, False, False, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 18")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, 2, False, False, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If
        ' The pickup date is printed in the current culture's short date format, without a time.
        ticket = ticket & "Fecha Recogida: " & fechaRecogida.ToShortDateString() & vbNewLine

        ' cliente and telefono are printed as given, so empty values still print their labels.
        ticket = ticket & "Cliente: " & cliente & vbNewLine
        ticket = ticket & "Telefono: " & telefono & vbNewLine

        'Linea en blanco
        ticket = ticket & " " & vbNewLine

        'Linea de guiones
        ticket = ticket & CrearGuiones(numCaracteres) & vbNewLine

        Return ticket
    End Function


    ''' <summary>
    ''' Builds a workshop work note with the same content as CrearCabeceraTicketResguardoArreglo
    ''' plus the workshop name. It has a centered title, shop rows, sale rows 5, 6, 7 and 18, then
    ''' pickup date, customer, phone, a blank line and dashes.
    ''' </summary>
    Private Function CrearCabeceraTrabajoTaller(numCaracteres As Integer, numVenta As Long, fechaRecogida As Date, cliente As String, telefono As String, nomTaller As String) As String
        Dim ticket As String
        ticket = TextoCentro("**** Nota de Trabajo ****", numCaracteres)

        Dim lector As OleDbDataReader
        Dim linea As String
        lector = bd.ConsultaBD("Select * from datosimpresion where numlinea < 5 order by numlinea asc")

        While lector.Read
            linea = TextoCentro(IIf(IsDBNull(lector.Item("contenido")), "", lector.Item("contenido")), numCaracteres)
            If Trim(linea).Length > 0 Then
                ticket = ticket & linea & vbNewLine
            End If
        End While
        ticket = ticket & vbNewLine


        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 5")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, 2, False, False, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 6")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, 2, False, False, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 7")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, 2, False, False, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If

        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 18")
        If lector.Read = True Then
            If IsDBNull(lector.Item("contenido")) = False Then 'Si la linea tiene contenido lo mostramos
                linea = GenerarLinea(lector.Item("contenido"), numVenta, 2, False, False, False, False)
                If linea.Trim.Length > 0 Then
                    ticket = ticket & linea & vbNewLine
                End If
            End If
        End If
        ' Right after these three lines, a "Taller: " line with nomTaller is inserted before every
        ' "Ticket" in the text built so far, including these values. If nothing contains "Ticket",
        ' the workshop name does not appear at all.
        ticket = ticket & "Fecha Recogida: " & fechaRecogida.ToShortDateString() & vbNewLine

        ticket = ticket & "Cliente: " & cliente & vbNewLine
        ticket = ticket & "Telefono: " & telefono & vbNewLine

        'Linea en blanco
        'Añadir linea si no se va a dejar resguardo del trabajo
        ticket = Replace(ticket, "Ticket", "Taller: " & nomTaller & vbNewLine & "Ticket")
        ticket = ticket & " " & vbNewLine

        'Linea de guiones
        ticket = ticket & CrearGuiones(numCaracteres) & vbNewLine

        Return ticket
    End Function


    ''' <summary>
    ''' Builds the item lines for a sale, refund or delivery note, one fixed-width line per detail
    ''' row. When numVenta is -1 or lower it builds a single sample line instead, for the
    ''' configurable test ticket. The column widths match the heading built by CrearCabeceraTicket.
    ''' </summary>
    Private Function CrearDetallesTicket(numCaracteres As Integer, numVenta As Integer, numDecimales As Integer, abono As Boolean, Optional albaran As Boolean = False) As String
        Dim ticket As String = ""
        'Si el numero de factura es -1 es el tqt de prueba parametrizable
        If numVenta > -1 Then
            ' Table and key column default to invoices, and abono switches them to the refund
            ' tables. albaran is checked after abono, so when both flags are True the
            ' delivery-note tables win.
            Dim tabla, tablaDet, nomfactura As String
            tabla = "cabecera_factura"
            tablaDet = "detalle_factura"
            nomfactura = "num_Factura"

            If abono Then
                tabla = "cabecera_abono"
                tablaDet = "detalle_abono"
                nomfactura = "num_abono"
            End If

            If albaran Then
                tabla = "cabecera_albaran"
                tablaDet = "detalle_albaran"
                nomfactura = "num_factura"
            End If

            ' Detail rows are joined to their header where the detail key column equals the
            ' header's numero and are filtered by the sale number, which is placed into the SQL
            ' text as an integer.
            Dim cadconsulta As String = "Select precio," & tablaDet & ".impuesto ,precioUnitario,cantidad,descripcion,tipoitem, impuestoIncluido   from " & tablaDet & " inner join " & tabla & " on " & tablaDet & "." & nomfactura & " = " & tabla & ".numero " & " where " & nomfactura & " = " & numVenta
            Dim lectorCD As OleDbDataReader = bd.ConsultaBD(cadconsulta)
            Dim precio As Double, puIVA As Double
            Dim importeItem As String, dentro As String

            ' Each detail row yields one line, in whatever order the database returns them, since
            ' the query has no ORDER BY.
            While lectorCD.Read
                precio = lectorCD.Item("precio")
                puIVA = lectorCD.Item("precioUnitario")
                ' FormatNumber follows the current regional settings, so the decimal and group
                ' separators of the printed amount depend on the machine.
                importeItem = FormatNumber(precio, numDecimales)
                ' Refund amounts are shown as negative by putting a minus sign in front of the
                ' text; the number itself is not changed.
                If abono Then importeItem = "-" & importeItem

                ' With unit price, the total is right-aligned in 8 characters and the unit price
                ' is put unpadded in front of it. A unit price of 3 and a total of 12.5 at 2
                ' decimals give "3.00" followed by "   12.50". Without unit price, the total is
                ' right-aligned in 12 characters plus one leading space, 13 in all.
                If PrecioUnit Then
                    While importeItem.Length < "   Total".Length
                        importeItem = " " & importeItem
                    End While
                    importeItem = FormatNumber(puIVA, numDecimales) & importeItem
                Else
                    While importeItem.Length < "       Total".Length
                        importeItem = " " & importeItem
                    End While
                    importeItem = " " & importeItem
                End If

                ' Items consumed from a bono or a pack show a label instead of an amount. "SF"
                ' items show no amount at all, so their description gets the full line width.
                If lectorCD.Item("tipoitem") = "CB" Or lectorCD.Item("tipoitem") = "CBF" Then
                    importeItem = " Consumo Bono"
                End If

                If lectorCD.Item("tipoitem") = "CSF" Or lectorCD.Item("tipoitem") = "CPSPA" Then
                    importeItem = " Consumo Pack"
                End If
                If lectorCD.Item("tipoitem") = "SF" Then
                    importeItem = ""
                End If

                ' The left part is quantity, a space and description, with a leading minus on
                ' refunds.
                dentro = lectorCD.Item("cantidad") & " " & lectorCD.Item("descripcion")
                If abono Then dentro = "-" & dentro

                ' The left part is cut or padded so the whole line is exactly numCaracteres wide.
                ' With numCaracteres 40 and a 13-character amount it gets 27 characters, so a
                ' 30-character left part becomes its first 24 characters plus "...". numCaracteres
                ' must exceed the amount width by at least 3, or Substring gets a negative length
                ' and throws.
                If dentro.Length > numCaracteres - importeItem.Length Then
                    dentro = dentro.Substring(0, numCaracteres - importeItem.Length - 3) & "..."
                Else
                    While dentro.Length < numCaracteres - importeItem.Length
                        dentro = dentro & " "
                    End While
                End If
                importeItem = dentro & importeItem
                ticket = ticket & importeItem & vbNewLine
            End While
        Else 'Si se va a mostrar como unidades el texto del tqt de prueba
            ' Sample for the test ticket: fixed texts "888,88" as the total and "111,11" as the
            ' unit price. They are padded like real amounts but always use a comma, whatever the
            ' culture.
            Dim importeItem As String = "888,88"
            Dim dentro As String
            If PrecioUnit Then
                While importeItem.Length < "   Total".Length
                    importeItem = " " & importeItem
                End While
                importeItem = "111,11" & importeItem
            Else
                While importeItem.Length < "       Total".Length
                    importeItem = " " & importeItem
                End While
            End If

            ' Sample left part, padded to fill the rest of the line; unlike real rows it is never
            ' truncated.
            dentro = "8 XXXXXXXX"
            While dentro.Length < numCaracteres - importeItem.Length
                dentro = dentro & " "
            End While
            importeItem = dentro & importeItem
            ticket = ticket & importeItem & vbNewLine
        End If


        Return ticket
    End Function

    ''' <summary>
    ''' Builds boleta item lines from detalle_boleta with the same layout as CrearDetallesTicket,
    ''' but with no join, refund sign or table switching. A numVenta of -1 or lower yields an empty
    ''' string, with no sample line.
    ''' </summary>
    Private Function CrearDetallesBoleta(numCaracteres As Integer, numVenta As Integer, numDecimales As Integer) As String
        Dim ticket As String = ""
        Dim cadconsulta As String
        'Si el numero de factura es -1 es el tqt de prueba parametrizable
        If numVenta > -1 Then
            cadconsulta = "Select precio,precioUnitario,cantidad,descripcion,tipoitem from detalle_boleta where num_Factura = " & numVenta
            Dim lectorCD As OleDbDataReader = bd.ConsultaBD(cadconsulta)
            Dim importeItem As String, dentro As String = ""

            While lectorCD.Read
                ' The total is right-aligned in 8 characters behind an unpadded unit price, or in
                ' 12 characters plus one leading space without unit price, matching the boleta
                ' heading.
                importeItem = FormatNumber(lectorCD.Item("precio"), numDecimales)
                If PrecioUnit Then
                    While importeItem.Length < "   Total".Length
                        importeItem = " " & importeItem
                    End While
                    importeItem = FormatNumber(lectorCD.Item("precioUnitario"), numDecimales) & importeItem
                Else
                    While importeItem.Length < "       Total".Length
                        importeItem = " " & importeItem
                    End While
                    importeItem = " " & importeItem
                End If

                ' Same label rules as the sale ticket: bono and pack consumptions show a label,
                ' and "SF" items show no amount.
                If lectorCD.Item("tipoitem") = "CB" Or lectorCD.Item("tipoitem") = "CBF" Then
                    importeItem = " Consumo Bono"
                End If

                If lectorCD.Item("tipoitem") = "CSF" Or lectorCD.Item("tipoitem") = "CPSPA" Then
                    importeItem = " Consumo Pack"
                End If
                If lectorCD.Item("tipoitem") = "SF" Then
                    importeItem = ""
                End If

                dentro = lectorCD.Item("cantidad") & " " & lectorCD.Item("descripcion")

                ' The left part is cut with "..." or padded so each line is exactly numCaracteres
                ' wide, which again needs at least 3 spare characters beyond the amount.
                If dentro.Length > numCaracteres - importeItem.Length Then
                    dentro = dentro.Substring(0, numCaracteres - importeItem.Length - 3) & "..."
                Else
                    While dentro.Length < numCaracteres - importeItem.Length
                        dentro = dentro & " "
                    End While
                End If
                importeItem = dentro & importeItem
                ticket = ticket & importeItem & vbNewLine
            End While
        End If

        Return ticket

    End Function

    ''' <summary>
    ''' Lists the gift ticket products, already formatted as strings, one per line in list order,
    ''' closed by a line of dashes; an empty list gives just the dashes.
    ''' </summary>
    Private Function CrearDetallesTicketRegalo(numCaracteres As Integer, ListaProductosTicket As List(Of String)) As String
        Dim ticket As String = ""
        For Each prod As String In ListaProductosTicket
            ticket = ticket & prod & vbNewLine
        Next
        'Linea de guiones
        ticket = ticket & CrearGuiones(numCaracteres) & vbNewLine
        Return ticket
    End Function

End Class
