' Draws a whole sales ticket onto one printed page, in a single pass from top to bottom. The
' company header comes from the confticket settings row. The sale's header, lines and totals come
' from the header and detail tables named by tablaPD, for sale NumVentaPD. lineaEnHoja is a
' running vertical position that every drawn line advances by a font-dependent step, so the order
' of the blocks is their order on paper. The method reads and changes class state such as
' numCaracteresPD, PrecioUnit and codigoBarras. When NumVentaPD is -1 it draws fixed literal
' values instead of database rows.
Imports System.Drawing.Printing

Partial Public Class Imprimir

    ''' <summary>
    ''' PrintPage handler that lays out the ticket. It never sets e.HasMorePages, which defaults to
    ''' False, so printing ends after this one page. The starting values of the font settings below
    ''' are replaced by the configured values straight away.
    ''' </summary>
    Private Sub pd_PrintPD(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' Horizontal drawing origin: half the printable width for centred blocks, 0 for
        ' left-aligned text.
        Dim posEnHoja As Single = 0
        ' Running Y coordinate in page units; each drawn line first adds its gap to this value.
        Dim lineaEnHoja As Single = 0
        Dim tipoLetraTicket As String = "Courier New"
        Dim tamLetraTicket As Single = 9.2
        Dim tamLetraTicketCuerpo As Single = 7.2

        tipoLetraTicket = obtenerTipoLetra()

        ' The configured sizes are stored as tenths of a point, so a stored 92 becomes a 9.2 pt
        ' font.
        tamLetraTicket = Convert.ToSingle(obtenerTamLetraTitulo())
        tamLetraTicket = tamLetraTicket / 10

        tamLetraTicketCuerpo = Convert.ToSingle(obtenerTamLetraCuerpo())
        tamLetraTicketCuerpo = tamLetraTicketCuerpo / 10

        Dim prFont As New Font(tipoLetraTicket, tamLetraTicket)
        Dim prFontCuerpo As New Font(tipoLetraTicket, tamLetraTicketCuerpo)
        Dim prFontBold As New Font(tipoLetraTicket, tamLetraTicket, FontStyle.Bold)
        Dim prFontCuerpoBold As New Font(tipoLetraTicket, tamLetraTicketCuerpo, FontStyle.Bold)
        Dim formato As New StringFormat()
        formato.Alignment = StringAlignment.Center
        ' Line step for body text, chosen from the body font size. For example, 7.2 falls in the
        ' >7 and <=8 band and gives 12; anything above 9 gives 15.
        Dim incEnter As Integer = 10

        If tamLetraTicketCuerpo <= 7 Then
            incEnter = 10
        ElseIf tamLetraTicketCuerpo > 7 And tamLetraTicketCuerpo <= 8 Then
            incEnter = 12
        ElseIf tamLetraTicketCuerpo > 8 And tamLetraTicketCuerpo <= 9 Then
            incEnter = 14
        ElseIf tamLetraTicketCuerpo > 9 Then
            incEnter = 15
        End If

        ' Shrinks the shared character width in place, by 1 for Consolas and by 3 for any other
        ' face. Everything below, and any later reader of numCaracteresPD, sees the reduced value.
        If tipoLetraTicket = "Consolas" Then
            numCaracteresPD = numCaracteresPD - 1
        Else
            numCaracteresPD = numCaracteresPD - 3
        End If


        Dim texto As String = ""
        Dim linea As String = ""

        ' First read of the settings row, used only for the company header and the ticket label.
        ' If confticket has no row, the whole header block is skipped and drawing starts at Y = 0.
        Dim reader As OleDb.OleDbDataReader = bd.ConsultaBD("select * from confticket")
        If reader.Read() Then
            ' Centre of the printable area; the header lines use it together with the centred
            ' StringFormat.
            posEnHoja = e.PageSettings.PrintableArea.Width / 2

            ' A field that comes back from AddTextoOnOffNuevo as empty text is skipped without
            ' moving the Y position, so missing company data leaves no blank gaps.
            linea = AddTextoOnOffNuevo(IIf(IsDBNull(reader("nomEmpresa")), "", reader("nomEmpresa")))
            If linea <> "" Then
                e.Graphics.DrawString(linea, prFontBold, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja, formato)
            End If

            linea = AddTextoOnOffNuevo(IIf(IsDBNull(reader("Direccion")), "", reader("Direccion")))
            If linea <> "" Then
                ' The gap after the title line depends on the title font size, not on incEnter. A
                ' 9.2 pt title moves down 19.2 units.
                lineaEnHoja = lineaEnHoja + (tamLetraTicket + 10.0)
                e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja, formato)
            End If


            linea = AddTextoOnOffNuevo(IIf(IsDBNull(reader("poblacion")), "", reader("poblacion")))
            If linea <> "" Then
                lineaEnHoja = lineaEnHoja + incEnter
                e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja, formato)
            End If

            linea = AddTextoOnOffNuevo(IIf(IsDBNull(reader("provincia")), "", reader("provincia")))
            If linea <> "" Then
                lineaEnHoja = lineaEnHoja + incEnter
                e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja, formato)
            End If

            linea = AddTextoOnOffNuevo(IIf(IsDBNull(reader("cif")), "", reader("cif")))
            If linea <> "" Then
                lineaEnHoja = lineaEnHoja + incEnter
                e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja, formato)
            End If

            linea = AddTextoOnOffNuevo(IIf(IsDBNull(reader("web")), "", reader("web")))
            If linea <> "" Then
                lineaEnHoja = lineaEnHoja + incEnter
                e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja, formato)
            End If

            linea = AddTextoOnOffNuevo(IIf(IsDBNull(reader("telefono")), "", reader("telefono")))
            If linea <> "" Then
                lineaEnHoja = lineaEnHoja + incEnter
                e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja, formato)
            End If

            linea = AddTextoOnOffNuevo(IIf(IsDBNull(reader("email")), "", reader("email")))
            If linea <> "" Then
                lineaEnHoja = lineaEnHoja + incEnter
                e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja, formato)
            End If
            ' Default date and seller shown when there is no sale row; both are replaced once the
            ' sale header is found.
            Dim fechaTicket As String = System.DateTime.Now.ToString("dd/MM/yyyy HH:mm")
            Dim vendedor As String = "Xxxxxx Xxxxxx"
            Dim nomZona As String = ""
            Dim nomMesa As String = ""


            ' The sale lookup runs only for positive numbers, while the detail block further down
            ' runs for any number above -1.
            If NumVentaPD > 0 Then
                ' Datos del cliente de la venta
                Dim sql As String = "SELECT " & tablaPD & ".Numero, " _
                       & "       " & tablaPD & ".Fecha, " _
                       & "       " & tablaPD & ".Mesa, " _
                       & "       " & tablaPD & ".Cliente, " _
                       & "       " & tablaPD & ".codigo_camarero as empleado, " _
                       & "       " & tablaPD & ".zona_venta, " _
                       & "       Empleados.Nombre & ' ' & Empleados.Apellidos as nomEmpleado, " _
                       & "       Clientes.Nombre as nomCliente, " _
                       & "       Clientes.CIF, " _
                       & "       Clientes.Direccion, " _
                       & "       Clientes.Poblacion, " _
                       & "       Clientes.Telefono  " _
                       & " FROM Clientes RIGHT JOIN (Empleados RIGHT JOIN " & tablaPD & " ON Empleados.Codigo = " & tablaPD & ".codigo_camarero) " _
                       & "       ON Clientes.codigo = " & tablaPD & ".Cliente" _
                       & "       WHERE " & tablaPD & ".Numero=" & NumVentaPD

                ' The right joins keep the sale row even when its waiter code or client code has
                ' no matching employee or client. Those columns then come back as DBNull.
                Dim cursor As OleDb.OleDbDataReader = bd.ConsultaBD(sql)

                If cursor.Read() Then
                    ' A reprint shows only the stored sale date. A first print adds the current
                    ' time to the stored date.
                    If EsReimpresionPD Then
                        fechaTicket = Format(IIf(IsDBNull(cursor("fecha")), "", cursor("fecha")), "dd/MM/yy")
                    Else
                        fechaTicket = Format(IIf(IsDBNull(cursor("fecha")), "", cursor("fecha")), "dd/MM/yy") & " " & System.DateTime.Now.ToString("HH:mm")
                    End If

                    ' Null zone or table numbers become -1, and only positive numbers are looked
                    ' up by name. With no zone, the zone/table line further down is not drawn at
                    ' all.
                    Dim numZona As Integer = IIf(IsDBNull(cursor("zona_venta")), -1, cursor("zona_venta"))
                    If numZona > 0 Then
                        nomZona = obtenerNomSalon(numZona)
                    End If
                    Dim numMesa As Integer = IIf(IsDBNull(cursor("mesa")), -1, cursor("mesa"))
                    If numMesa > 0 Then
                        nomMesa = obtenerNomMesa(numMesa)
                    End If

                    ' A waiter code of 0 or less prints the literal "Director". Otherwise the
                    ' joined employee name is used, or an empty text when it is null.
                    vendedor = IIf(cursor("empleado") > 0, IIf(IsDBNull(cursor("nomEmpleado")), "", cursor("nomEmpleado")), "Director")
                End If
                cursor.Close()
            End If

            ' The label from confticket is overridden for four known table names, compared
            ' case-insensitively. Any other table keeps the configured label.
            Dim nomTicket As String = IIf(IsDBNull(reader("nomTicket")), "", reader("nomTicket"))
            If LCase(tablaPD) = "cabecera_albaran" Then
                nomTicket = "Albaran:"
            ElseIf LCase(tablaPD) = "cabecera_abono" Then
                nomTicket = "Abono:"
            ElseIf LCase(tablaPD) = "cabecera_boleta" Then
                nomTicket = "Boleta:"
            ElseIf LCase(tablaPD) = "cabecera_factura_temp" Then
                nomTicket = "Venta:"
            End If


            ' Ticket number and date share one left-aligned line at X = 0, placed 20 units below
            ' the previous line.
            linea = AddTextoOnOffNuevo(nomTicket & NumVentaPD) & " " & AddTextoOnOffNuevo(fechaTicket)
            posEnHoja = 0
            lineaEnHoja = lineaEnHoja + 20
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)

            ' Linea Empleado
            linea = AddTextoOnOffNuevo(IIf(IsDBNull(reader("Empleado")), "", reader("Empleado")) & vendedor)
            lineaEnHoja = lineaEnHoja + incEnter
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)

            If nomZona.Length > 0 Then
                ' The table part is appended only when a table name was found, giving a line such
                ' as zone name followed by "- Mesa" and the table name.
                linea = AddTextoOnOffNuevo(nomZona & " " & IIf(nomMesa.Length > 0, "- Mesa " & nomMesa, ""))
                lineaEnHoja = lineaEnHoja + incEnter
                e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
            End If

            ' Leaves one blank step between the header and the column captions.
            lineaEnHoja = lineaEnHoja + incEnter
        End If
        reader.Close()

        ' LOS SIGUIENTES DATOS CORRESPONDEN A LAS FACTURAS DE VENTA, A LAS DE ABONO HABRÁ QUE RECUPERAR EL DETALLE DE "detalle_abono" 
        ' Y LA CABECERA DE "cabecera_abono" E IR SACANDO CADA DATO

        Dim cabecera As String = "cabecera_factura"
        Dim detalle As String = "detalle_factura"
        Dim numFactura As String = "num_Factura"
        Dim esAbono As Boolean = False
        Dim tempFac As Boolean = False

        ' Picks the header table, detail table and link column that match tablaPD. Unlike the
        ' label check above, this comparison is exact and not lower-cased. Unknown names fall back
        ' to the cabecera_factura/detalle_factura pair.
        If tablaPD = "cabecera_abono" Then
            cabecera = "cabecera_abono"
            detalle = "detalle_abono"
            numFactura = "num_abono"
            esAbono = True
        ElseIf tablaPD = "cabecera_albaran" Then
            cabecera = "cabecera_albaran"
            detalle = "detalle_albaran"
            numFactura = "num_factura"
        ElseIf tablaPD = "cabecera_boleta" Then
            cabecera = "cabecera_boleta"
            detalle = "detalle_boleta"
            numFactura = "num_factura"
        ElseIf tablaPD = "cabecera_factura_temp" Then
            cabecera = "cabecera_factura_temp"
            detalle = "detalle_factura_temp"
            numFactura = "num_factura"
            tempFac = True
        End If

        linea = " " & vbCrLf
        Dim ennegrita As Boolean = False
        Dim utilizaSubtotal As Boolean = False
        Dim nomCuota As String = ""
        Dim totalFinal As String = ""
        Dim entrega As String = ""
        Dim cambio As String = ""
        Dim mostrarTotalLetras As Boolean = False
        Dim desgloseIMP As Boolean = False
        Dim nombIMP As String = ""
        Dim baseIMP As String = ""
        Dim formaPago As String = ""
        Dim gracias As String = ""
        Dim impinclAlfinal As String = ""
        Dim comentarioFinal As String = ""
        Dim lineasFinTicket As Integer = 0
        Dim ponerCodBarrasDelante As Boolean = False
        Dim variasLineas As Boolean = False

        ' Unit price is hidden unless the settings row enables it below.
        PrecioUnit = False

        ' Second read of confticket, this time for the column captions, the totals captions and
        ' the footer options.
        Dim readerP As OleDb.OleDbDataReader = bd.ConsultaBD("select * from confticket")
        If readerP.Read() Then
            ennegrita = readerP("ennegrita")
            utilizaSubtotal = readerP("utilizaSubtotal")
            nomCuota = readerP("cuota")
            totalFinal = readerP("totalFinal")
            entrega = readerP("Entrega")
            cambio = readerP("cambio")
            mostrarTotalLetras = readerP("mostrarTotalLetras")
            ' The unit price column is enabled only when the setting holds -1 (VB True) and at
            ' least 32 characters remain after the width reduction above.
            If readerP("mostrarPunit") = -1 And numCaracteresPD >= 32 Then
                PrecioUnit = True
            End If
            desgloseIMP = readerP("DesgloseImpuestos")
            nombIMP = readerP("nomImpuesto")
            baseIMP = readerP("base")
            formaPago = readerP("formapago")
            gracias = readerP("gracias")
            impinclAlfinal = readerP("impuestosincluidos")
            comentarioFinal = readerP("comentarioFinal")
            lineasFinTicket = readerP("lineasfinTicket")
            ' The caption row is built by the same column formatter as the item lines, so captions
            ' and values line up. It is drawn in bold and underlined with a row of dashes.
            linea = LineaDetallesNuevo(variasLineas, numCaracteresPD, readerP("unidades"), " " & readerP("descripcion"), readerP("PUnitario"), readerP("total"), PrecioUnit)
            lineaEnHoja = lineaEnHoja + incEnter
            e.Graphics.DrawString(linea, prFontCuerpoBold, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
            lineaEnHoja = lineaEnHoja + incEnter
            linea = CrearGuiones(numCaracteresPD)

            e.Graphics.DrawString(linea, prFontCuerpoBold, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)

        End If
        readerP.Close()

        Dim total As String = "88.888,88"
        Dim impuesto As String = "888,88"
        Dim descuento As String = ""
        Dim totalDetalle As String = "88.888,88"
        Dim formaPagoV As String = "Xxxxxxx"
        Dim recargo As String = ""
        Dim linea2 As String = ""
        Dim sinImpuestos As Boolean = True
        Dim zona_venta As Long = -1

        ' For a real sale, each detail row joined to its header becomes one ticket line, with
        ' money values formatted to numDecimales decimals.
        If NumVentaPD > -1 Then
            formaPagoV = obtenerFormaPago(NumVentaPD)

            Dim sql As String = "Select precio," & detalle & ".impuesto, " & detalle & ".codigo, " _
                & "precio_unit as precioUnitario, " _
                & "unidades as cantidad," _
                & "producto as descripcion, impuestoIncluido  " _
                & " from " & detalle & " inner join " & cabecera & " on " & detalle & "." & numFactura & " = " & cabecera & ".numero " _
                & " where " & numFactura & " = " & NumVentaPD
            reader = bd.ConsultaBD(sql)
            While reader.Read
                Dim precio As Double = reader("precio")
                Dim punit As Double = reader("precioUnitario")
                Dim producto As String = reader("descripcion")
                ' When enabled, the product text is prefixed with its barcode and a dash, but only
                ' when a barcode exists.
                If ponerCodBarrasDelante Then
                    Dim codBarras As String = ObtenerCodBarras(reader("codigo"))
                    producto = IIf(codBarras.Length > 0, codBarras & " - ", "") & producto
                End If
                linea = LineaDetallesNuevo(variasLineas, numCaracteresPD, reader("cantidad"), producto, FormatNumber((punit), numDecimales), FormatNumber(precio, numDecimales), PrecioUnit)
                posEnHoja = 0
                lineaEnHoja = lineaEnHoja + incEnter
                e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
            End While
            reader.Close()

            ' coger los datos de la tabla cabecera factura
            Dim readerCab As OleDb.OleDbDataReader = bd.ConsultaBD("select * from " & cabecera & " where numero = " & NumVentaPD)
            ' Reads the sale header to build the amounts. totalDetalle is the grand total and
            ' total is the subtotal shown above it.
            If readerCab.Read() Then

                zona_venta = IIf(IsDBNull(readerCab("zona_venta")), -1, readerCab("zona_venta"))

                totalDetalle = FormatNumber(readerCab("total"), numDecimales)
                ' When tax is not included, the header tax is added to the stored total. For
                ' example, 100 plus 21 gives a grand total of 121, and the subtotal and tax lines
                ' are switched on.
                If readerCab("impuestoincluido") = False Then
                    impuesto = readerCab("impuesto")
                    totalDetalle = FormatNumber(readerCab("total") + impuesto, numDecimales)
                    sinImpuestos = False
                    utilizaSubtotal = True
                End If

                total = FormatNumber(readerCab("total"), numDecimales)

                ' A discount raises the shown subtotal back to the pre-discount amount. A stored
                ' total of 90 with a discount of 10 shows a subtotal of 100 and a discount line of
                ' -10.
                If readerCab("descuento") <> 0 Then
                    utilizaSubtotal = True
                    descuento = FormatNumber(readerCab("descuento"), numDecimales)
                    total = FormatNumber(readerCab("total") + readerCab("descuento"), numDecimales)
                End If

                ' With a surcharge, the subtotal also removes it again. A stored total of 100, no
                ' discount and a surcharge of 5 give a subtotal of 95.
                If readerCab("recargo") <> 0 Then
                    utilizaSubtotal = True
                    recargo = FormatNumber(readerCab("recargo"), numDecimales)
                    total = FormatNumber(readerCab("total") + readerCab("descuento") - readerCab("recargo"), numDecimales)
                End If
            End If
            readerCab.Close()
        Else
            Dim producto As String = "Xxxxxxx Yxxxxxxxxxxxxxxxxxxx Xxxxxxxxxxxxx Xxxxxxxxxxxxxxxxxxx"
            If ponerCodBarrasDelante Then
                producto = "12345678912 - Xxxxxxx Yxxxxxxxxxxxxxxxxxxx Xxxxxxxxxxxxx Xxxxxxxxxxxxxxxxxxx"
            End If


            ' With no sale, a single line of literal text is drawn using the older LineaDetalles
            ' formatter.
            linea = LineaDetalles(variasLineas, numCaracteresPD, "88", producto, "8.888,88", "88.888,88", PrecioUnit) & vbCrLf

            lineaEnHoja = lineaEnHoja + incEnter
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
            lineaEnHoja = lineaEnHoja + incEnter
        End If

        linea = CrearGuiones(numCaracteresPD)
        lineaEnHoja = lineaEnHoja + incEnter
        e.Graphics.DrawString(linea, prFontCuerpoBold, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)

        ' A tip is applied only when both a concept name and a positive percentage come back. It
        ' is taken on the subtotal and added to the grand total, and it turns off the tax
        ' breakdown.
        Dim conceptoAplic As String = "BASE"
        Dim recargoPropina As Double = 0
        Dim porPropina As Double
        Dim conceptoReca As String = "Propina"
        conceptoReca = ObtenerConceptoPropina(porPropina, conceptoAplic)
        If Len(conceptoReca) > 0 And porPropina > 0 Then
            ' Example: a subtotal of 50 with a 10% tip gives 5, so a grand total of 50 becomes 55.
            recargoPropina = total * (porPropina / 100)
            ' Actualizar total del IVA para que aparezca reflejado en el ticket
            totalDetalle = FormatNumber(recargoPropina + totalDetalle, numDecimales)
            utilizaSubtotal = True
            desgloseIMP = False
        End If
        ' Only temporary sales get a per-zone surcharge. Its percentage is applied to both the
        ' subtotal and the tax.
        If tempFac Then
            ' Obtener el recargo por mesa
            Dim recargoMesa As Double = 0
            Dim recargoMesaIMP As Double = 0
            recargoMesa = ObtenerRecargoSalon(zona_venta)
            If recargoMesa > 0 Then
                ' Example: 10% on a subtotal of 100 with tax 21 gives a surcharge of 10 and extra
                ' tax of 2.1. With tax excluded, the grand total goes from 121 to 133.1 and the
                ' tax to 23.1.
                recargoMesaIMP = impuesto * (recargoMesa / 100)
                recargoMesa = total * (recargoMesa / 100)
                recargo = FormatNumber((recargoMesa), numDecimales)
                If sinImpuestos Then
                    totalDetalle = FormatNumber(CDbl(recargo) + CDbl(totalDetalle), numDecimales)

                Else

                    totalDetalle = FormatNumber(CDbl(recargo) + CDbl(totalDetalle) + recargoMesaIMP, numDecimales)
                    impuesto = FormatNumber(impuesto + recargoMesaIMP, numDecimales)
                End If
                utilizaSubtotal = True
            End If


        End If
        ' The subtotal is printed when the settings ask for it, or when tax, discount, surcharge,
        ' zone surcharge or tip switched it on above.
        If utilizaSubtotal Then
            texto = LineaTotales(total, "SubTotal")
            linea = TextoDerecha(texto, numCaracteresPD)
            lineaEnHoja = lineaEnHoja + incEnter
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
        End If


        If descuento.Length > 0 Then
            ' The discount text is negated numerically so it prints as a negative amount.
            texto = LineaTotales(-descuento, "Descuento")
            linea = TextoDerecha(texto, numCaracteresPD)
            lineaEnHoja = lineaEnHoja + incEnter
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
        End If
        If recargo.Length > 0 Then
            texto = LineaTotales(recargo, "Recargo")
            linea = TextoDerecha(texto, numCaracteresPD)
            lineaEnHoja = lineaEnHoja + incEnter
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
        End If

        ' se añade la linea de recargo propina
        If recargoPropina > 0 Then
            texto = LineaTotales(FormatNumber(recargoPropina, numDecimales), conceptoReca)
            linea = TextoDerecha(texto, numCaracteresPD)
            lineaEnHoja = lineaEnHoja + incEnter
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
        End If

        ' The tax line appears only when the sale header stored tax as not included.
        If utilizaSubtotal And sinImpuestos = False Then
            texto = LineaTotales(FormatNumber(impuesto, numDecimales), "Impuesto")
            linea = TextoDerecha(texto, numCaracteresPD)
            lineaEnHoja = lineaEnHoja + incEnter
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
        End If

        ' línea final de totales
        texto = LineaTotales(totalDetalle, totalFinal)
        linea = TextoDerecha(texto, numCaracteresPD)
        lineaEnHoja = lineaEnHoja + incEnter
        e.Graphics.DrawString(linea, prFontCuerpoBold, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)

        If tempFac Then
            ' Adds a blank step followed by an empty tip field for the customer to fill in, on
            ' temporary sales only.
            If PonerLineaPropina() Then
                ' se añade la linea propina para firmar
                lineaEnHoja = lineaEnHoja + incEnter
                texto = LineaTotales("______", "Propina")
                linea = TextoDerecha(texto, numCaracteresPD)
                lineaEnHoja = lineaEnHoja + incEnter
                e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
            End If
        End If

        If mostrarTotalLetras Then
            ' linea total en letras
            linea = linea & " " & vbCrLf
            ' Turns the grand total into dot-decimal form before spelling it out. For example,
            ' "1.234,56" becomes "1234.56".
            Dim total_ As String = FormatNumber(totalDetalle, numDecimales)
            total_ = Replace(total_, ".", "")
            total_ = Replace(total_, ",", ".")
            texto = EnLetras(total_, nomMoneda)
            texto = CortarTextoLargo(numCaracteresPD, texto)
            linea = AddTextoOnOff(texto, numCaracteresPD, False, HorizontalAlignment.Left)
            lineaEnHoja = lineaEnHoja + incEnter
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
        End If

        ' The tax breakdown is a caption row, dashes, then one row per tax rate. Those rows come
        ' from the fixed literals when there is no sale, or from the grouped query otherwise.
        If desgloseIMP Then
            ' COLOCAR LINEA DE LOS IMPORTES DE IVA DESGLOSADOS
            linea = LineaDesglose(numCaracteresPD, nombIMP, baseIMP, nomCuota) & vbCrLf
            lineaEnHoja = lineaEnHoja + 20
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)

            linea = CrearGuiones(numCaracteresPD) & vbCrLf
            lineaEnHoja = lineaEnHoja + incEnter
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)

            If NumVentaPD = -1 Then
                linea2 = LineaDesglose(numCaracteresPD, "XX %", "X.XXX,XX", "XX,XX") & vbCrLf
                lineaEnHoja = lineaEnHoja + incEnter
                e.Graphics.DrawString(linea2, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
            Else
                ' Groups detail rows by tax rate and by the tax-included flag, summing tax, price,
                ' discount and surcharge for each group.
                Dim sql2 As String = "SELECT tipoimpuesto, Sum(" & detalle & ".impuesto) as val_impuesto, sum(precio) as total, sum(" & detalle & ".descuento) as totalDescuento, sum(" & detalle & ".recargo) as Totalrecargo, impuestoIncluido  " _
                & " From " & detalle & " inner join " & cabecera & " on " & detalle & "." & numFactura & "=" & cabecera & ".numero" _
                & " where " & detalle & "." & numFactura & " = " & NumVentaPD _
                & " group by tipoimpuesto,impuestoIncluido order by tipoimpuesto"
                Dim reader2 As OleDb.OleDbDataReader = bd.ConsultaBD(sql2)
                While reader2.Read
                    Dim impDesg As Double = reader2("val_impuesto")
                    Dim baseImponible As Double
                    ' The base is price plus surcharge minus discount. When tax is included, the
                    ' grouped tax is also taken off: 121 with tax 21 gives a base of 100.
                    If reader2("impuestoincluido") = 0 Then
                        baseImponible = (reader2("total") + reader2("totalrecargo")) - reader2("totaldescuento")
                    Else
                        baseImponible = (reader2("total") + reader2("totalrecargo")) - reader2("totaldescuento") - impDesg

                    End If
                    baseImponible = 100 * baseImponible / 100
                    ' Rounds the base to numDecimales through FormatNumber and converts it back to
                    ' a Double, so bases that round to zero are skipped below.
                    baseImponible = FormatNumber(baseImponible, numDecimales)

                    If Not baseImponible = 0 Then
                        linea2 = LineaDesglose(numCaracteresPD, reader2("tipoimpuesto") & "%", FormatNumber(baseImponible, numDecimales), FormatNumber(impDesg, numDecimales)) & vbCrLf
                        lineaEnHoja = lineaEnHoja + incEnter
                        e.Graphics.DrawString(linea2, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
                    End If
                End While
                reader2.Close()
            End If

            linea = CrearGuiones(numCaracteresPD)
            lineaEnHoja = lineaEnHoja + incEnter
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
            lineaEnHoja = lineaEnHoja + incEnter
        End If

        ' Temporary sales never print a barcode. Delivery notes print a signature block instead of
        ' the payment and thank-you lines.
        Dim imprimirCodBarras As Boolean = ImpCodBarras()
        If LCase(tablaPD) = "cabecera_factura_temp" Then
            imprimirCodBarras = False
        ElseIf LCase(tablaPD) = "cabecera_albaran" Then
            linea = vbCrLf
            linea = linea & vbCrLf
            linea = linea & vbCrLf
            linea = linea & "Firma" & vbCrLf
            linea = linea & CrearGuiones(numCaracteresPD) & vbCrLf
            Dim fechaF As String = System.DateTime.Now.ToShortDateString
            Dim horaF As String = Format(System.DateTime.Now, "HH:mm")
            ' Left-pads the time with spaces so that date plus time fill the full width. A
            ' 10-character date on a 32-character line leaves the time padded to 22 characters.
            Do While horaF.Length < numCaracteresPD - fechaF.Length
                horaF = " " & horaF
            Loop
            linea = linea & fechaF & horaF & vbCrLf
            lineaEnHoja = lineaEnHoja + incEnter
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja)
            ' The block was drawn as one multi-line string, so Y advances by incEnter once for
            ' each carriage return it contains.
            lineaEnHoja = lineaEnHoja + incEnter * (linea.Split(Chr(13)).Length - 1)
            linea = ""

        Else
            ' All other tickets centre the payment method and the configured closing texts; any
            ' text that comes back empty is skipped.
            posEnHoja = e.PageSettings.PrintableArea.Width / 2
            linea = AddTextoOnOffNuevo(formaPago & formaPagoV)
            lineaEnHoja = lineaEnHoja + incEnter
            e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja, formato)

            linea = AddTextoOnOffNuevo(impinclAlfinal)
            If linea.Length > 0 Then
                lineaEnHoja = lineaEnHoja + incEnter
                e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja, formato)
            End If

            linea = AddTextoOnOffNuevo(gracias)
            If linea.Length > 0 Then
                lineaEnHoja = lineaEnHoja + incEnter
                e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja, formato)
            End If

            ' The closing comment is wrapped to the line width first. Y then advances one step for
            ' each wrapped segment so that later drawing starts below it.
            texto = CortarTextoLargo(numCaracteresPD, comentarioFinal)
            linea = AddTextoOnOffNuevo(texto)
            If linea.Length > 0 Then
                lineaEnHoja = lineaEnHoja + incEnter
                e.Graphics.DrawString(linea, prFontCuerpo, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja, formato)
                Dim Lineas() As String = texto.Split(Chr(13))
                For Each Linea1 As String In Lineas
                    lineaEnHoja = lineaEnHoja + incEnter
                Next
            End If
            linea = ""
        End If

        If imprimirCodBarras Then
            Dim privateFonts As New System.Drawing.Text.PrivateFontCollection()
            ' The barcode font file is loaded from the application's startup folder, and its first
            ' family is used at 35 pt.
            privateFonts.AddFontFile(Application.StartupPath & "\c39hrp24dhtt.ttf")
            Dim customFontFamily As FontFamily = privateFonts.Families(0)
            Dim myFont As New Font(customFontFamily, 35)

            Dim formatStr As New StringFormat()
            formatStr.Alignment = StringAlignment.Center
            posEnHoja = e.PageSettings.PrintableArea.Width / 2
            lineaEnHoja = lineaEnHoja + 30
            ' The sale number goes through AñadirCerosAcodBarras, is stored in the shared
            ' codigoBarras, and is drawn centred between asterisks.
            codigoBarras = AñadirCerosAcodBarras(NumVentaPD)
            e.Graphics.DrawString("*" & codigoBarras & "*", myFont, System.Drawing.Brushes.Black, posEnHoja, lineaEnHoja, formatStr)
        End If

        ' The number of closing line breaks comes from the settings row; with zero or a negative
        ' value the loop does not run.
        For i As Integer = 1 To lineasFinTicket
            linea = linea & vbCrLf
        Next
    End Sub

End Class
