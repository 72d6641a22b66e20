Imports ComprobarComandas.ConexionNet
Imports System.Drawing.Printing
Partial Public Class Imprimir

    ''' <summary>
    ''' Draws the receipt through impresionTicket and returns a separate text string built
    ''' alongside. With numVenta = -1 the detail and tax lines use fixed placeholder values instead
    ''' of a sale, so the layout can be checked without data.
    ''' </summary>
    Private Function CrearCabeceraTicketOnOffCalvaza(ByVal numCaracteres As Integer, ByVal numVenta As Long, ByVal numdecimales As Integer, ByVal tabla As String, ByVal impticket As String, ByVal entrega As String, ByVal cambio As String, ByVal ImpCodBarras As Boolean, Optional ByVal numeroCodBarras As Long = -1, Optional ByVal esReimpresion As Boolean = False) As String
        '
        ' En esta función pretendo crear la imagen del ticket en sí.
        '
        tipoLetra = obtenerTipoLetra()
        tamLetraTitulo = Convert.ToSingle(obtenerTamLetraTitulo())
        ' Font sizes are stored in tenths, so a stored 72 gives 7.2.
        tamLetraTitulo /= 10
        tamLetraCuerpo = Convert.ToSingle(obtenerTamLetraCuerpo())
        tamLetraCuerpo /= 10
        If (tipoLetra = "Consolas") Then
            ' The usable width drops by one column for Consolas and by three for any other font.
            ' For example 42 becomes 41 or 39. Every later width, including the 32-column test for
            ' the unit price, uses the reduced value.
            numCaracteres = numCaracteres - 1
        Else
            numCaracteres = numCaracteres - 3
        End If
        Dim impre As impresionTicket = New impresionTicket()

        Dim linea As String = ""
        Dim texto As String = ""
        'En la select pondremos las sentencias sql para obtener todos los datos
        'que necesitemos
        '
        ' Obtenemos un juego de registros en tipo datareader 
        '
        Dim rs As OleDb.OleDbDataReader = bd.ConsultaBD("select * from confticket")
        If rs.Read Then
            '
            ' Si al sacar el registro no está vacío pasamos a la acción
            '
            ' Colocamos el Nombre de la empresa arriba del todo centrado.
            '
            impre.InicioImpresion(impticket)
            impre.FontName = tipoLetra
            impre.AsignarTamFuente(tamLetraTitulo)

            impre.EscogerDiseno(2) 'Se escribirán las líneas del texto la mitad con más ancho.
            impre.Bold = True
            impre.AlignCenter()


            ' A null field becomes an empty string, and empty results are not printed, so missing
            ' header data leaves no blank line.
            texto = AddTextoOnOffNuevo(IIf(IsDBNull(rs.Item("nomEmpresa")), "", rs.Item("nomEmpresa")))
            If texto <> "" Then
                impre.EscribirLinea(texto)

            End If
            ' Only the company name uses the title size. Everything after it uses the body size.
            impre.AsignarTamFuente(tamLetraCuerpo)
            impre.Bold = False


            '
            ' Escribo la Dirección
            ' 
            texto = AddTextoOnOffNuevo(IIf(IsDBNull(rs.Item("Direccion")), "", rs.Item("Direccion")))
            If texto <> "" Then
                impre.EscribirLinea(texto)

            End If


            texto = AddTextoOnOffNuevo(IIf(IsDBNull(rs.Item("poblacion")), "", rs.Item("poblacion")))
            If texto <> "" Then
                impre.EscribirLinea(texto)

            End If

            texto = AddTextoOnOffNuevo(IIf(IsDBNull(rs.Item("provincia")), "", rs.Item("provincia")))
            If texto <> "" Then
                impre.EscribirLinea(texto)

            End If

            texto = AddTextoOnOffNuevo(IIf(IsDBNull(rs.Item("cif")), "", rs.Item("cif")))
            If texto <> "" Then
                impre.EscribirLinea(texto)

            End If
            'Web
            texto = AddTextoOnOffNuevo(IIf(IsDBNull(rs.Item("web")), "", rs.Item("web")))
            If texto <> "" Then
                impre.EscribirLinea(texto)

            End If
            'Telefono
            texto = AddTextoOnOffNuevo(IIf(IsDBNull(rs.Item("telefono")), "", rs.Item("telefono")))
            If texto <> "" Then
                impre.EscribirLinea(texto)

            End If
            'Mail
            texto = AddTextoOnOffNuevo(IIf(IsDBNull(rs.Item("email")), "", rs.Item("email")))
            If texto <> "" Then
                impre.EscribirLinea(texto)

            End If
            Dim Fecha As String = Date.Now.ToString("dd/MM/yyyy HH:mm")
            Dim vendedor As String = "Xxxxxx Xxxxxx"
            ' The document number, date and employee are printed only when numVenta > 0. The item
            ' lines below run for numVenta > -1, so 0 gets item lines without this block.
            If numVenta > 0 Then
                '
                ' Si la impresión se hace del siguiente modo, sacamos el detalle de la factura
                ' y rellenamos el ticket, si no, se rellena con datos aleatorios.
                '
                ' Preparamos la consulta
                Dim consulta As String = "SELECT " &
                                        tabla & ".Numero,        " &
                                        tabla & ".Fecha,        " &
                                        tabla & ".Cliente,        " &
                                        tabla & ".codigo_camarero as empleado,        " &
                                        "Empleados.Nombre & ' ' & Empleados.Apellidos as nomEmpleado,        " &
                                        "Clientes.Nombre as nomCliente,        " &
                                        "Clientes.CIF,        " &
                                        "Clientes.Direccion,        " &
                                        "Clientes.Poblacion,        " &
                                        "Clientes.Telefono  " &
                                        " FROM Clientes RIGHT JOIN (Empleados RIGHT JOIN " & tabla & " ON Empleados.Codigo = " & tabla & ".codigo_camarero) " &
                                        "       ON Clientes.codigo = " & tabla & ".Cliente " &
                                        "      WHERE " & tabla & ".Numero=" & numVenta
                ' The RIGHT JOINs keep the sale row even when no matching employee or customer
                ' exists.
                Dim rsVenta As OleDb.OleDbDataReader = bd.ConsultaBD(consulta)
                ' If the sale row is missing, the current date and time and the placeholder name
                ' stay. An employee code of 0 or less prints "Director" instead of a name.
                If rsVenta.Read Then
                    '
                    ' Si no está vacío, cargamos los datos, con las funciones
                    '
                    ' Fecha
                    '
                    ' Dependiendo de si se trata de una reimpresión cogemos unos datos u otros
                    If esReimpresion Then
                        ' A reprint shows only the stored date. A first print adds the current
                        ' time to it.
                        Fecha = Format(IIf(IsDBNull(rsVenta.Item("fecha")), "", rsVenta.Item("fecha")), "dd/MM/yy")
                    Else
                        Fecha = Format(IIf(IsDBNull(rsVenta.Item("fecha")), "", rsVenta.Item("fecha")), "dd/MM/yy") & " " & Date.Now.ToString("HH:mm")
                    End If
                    '
                    ' Empleado (Nombre)
                    '
                    vendedor = IIf(rsVenta.Item("empleado") > 0, IIf(IsDBNull(rsVenta.Item("nomEmpleado")), "", rsVenta.Item("nomEmpleado")), "Director")
                End If
                rsVenta.Close()
                ' nomTicket from confticket is the default label. The table names below, compared
                ' in lower case, replace it.
                Dim nomTicket As String = IIf(IsDBNull(rs.Item("nomTicket")), "", rs.Item("nomTicket"))

                If LCase(tabla) = "cabecera_albaran" Then
                    'reasignamos l nombre del documento a imprimirse
                    nomTicket = "Albaran:"
                ElseIf LCase(tabla) = "cabecera_abono" Then
                    'reasignamos l nombre del documento a imprimirse
                    nomTicket = "Abono:"
                ElseIf LCase(tabla) = "cabecera_boleta" Then
                    'reasignamos l nombre del documento a imprimirse
                    nomTicket = "Boleta:"
                ElseIf LCase(tabla) = "cabecera_factura_temp" Then
                    'reasignamos l nombre del documento a imprimirse
                    nomTicket = "Preticket:"
                End If

                impre.AlignLeft()
                impre.Bold = False
                impre.IrTabs(1)
                texto = AddTextoOnOffNuevo(nomTicket & numVenta)
                impre.EscribirLetras(texto)
                ' The date starts at column 50 on the same line as the document number, and the
                ' empty EscribirLinea ends that line.
                impre.IrColum(50)
                texto = AddTextoOnOffNuevo(Fecha)
                impre.EscribirLetras(texto)
                impre.EscribirLinea("")
                ' The confticket label is joined straight to the name with no separator.
                texto = AddTextoOnOffNuevo(IIf(IsDBNull(rs.Item("Empleado")), "", rs.Item("Empleado")) & vendedor)
                impre.EscribirLinea(texto)
                '
                ' Recogemos el codigo del camarero y lo mostramos con su nombre
                '

            End If
            'Dejamos una línea en blanco y presentamos los siguientes datos alineados
            'a la izquierda
            impre.FeedPaper(1)
        End If
        rs.Close()
        '
        ' Ahora vamos a colocar el detalle que lo obtenemos del select que nos 
        ' dice que tipo de documento es, cabecera_factura, cabecera_albaran, etc.
        '
        ' Establecemos valores por defecto
        Dim cabecera As String = "cabecera_factura"
        ' Along with cabecera, these name the detail table and the detail column that links to the
        ' header's numero. Any tabla not listed here uses the invoice tables.
        Dim detalle As String = "detalle_factura"
        Dim numero As String = "num_Factura"
        Dim blnAbono As Boolean = False
        '
        If tabla = "cabecera_abono" Then
            cabecera = "cabecera_abono"
            detalle = "detalle_abono"
            numero = "num_abono"
            blnAbono = True
        ElseIf tabla = "cabecera_albaran" Then
            cabecera = "cabecera_albaran"
            detalle = "detalle_albaran"
            numero = "num_factura"
        ElseIf tabla = "cabecera_boleta" Then
            cabecera = "cabecera_boleta"
            detalle = "detalle_boleta"
            numero = "num_factura"
        ElseIf tabla = "cabecera_factura_temp" Then
            cabecera = "cabecera_factura_temp"
            detalle = "detalle_factura_temp"
            numero = "num_factura"
        End If
        texto = " " & vbCrLf
        Dim cuerpoNegrita As Boolean = False
        Dim utilizaSubtotal As Boolean = False
        Dim cuota As String = ""
        Dim totalFinal As String = ""
        Dim textoEntrega As String = ""
        Dim textoCambio As String = ""
        Dim mostrarTotalLetras As Boolean = False
        Dim desgloseImpuestos As Boolean = True
        Dim nomImpuesto As String = ""
        Dim base_imp As String = ""
        Dim formaPago As String = ""
        Dim textoImpInclu As String = ""
        Dim gracias As String = ""
        Dim comentarioFinal As String = ""
        Dim numlineasFinal As Integer = 0
        Dim ponerCodBarrasDelante As Boolean = False
        Dim variasLineas As Boolean = False
        '
        ' Recogemos los datos de la confticket
        '
        PrecioUnit = False
        Dim rsConf As OleDb.OleDbDataReader = bd.ConsultaBD("select * from confticket")
        If rsConf.Read Then 'Si contiene registro seleccionado
            cuerpoNegrita = rsConf.Item("ennegrita") 'Asignamos a los predeterminados.
            cuota = rsConf.Item("cuota")
            totalFinal = rsConf.Item("totalFinal")
            textoEntrega = rsConf.Item("Entrega")
            textoCambio = rsConf.Item("cambio")
            mostrarTotalLetras = rsConf.Item("mostrarTotalLetras")
            ' -1 is the stored true value. The unit price column also needs at least 32 usable
            ' columns.
            If rsConf.Item("mostrarPunit") = -1 And numCaracteres >= 32 Then
                PrecioUnit = True
            End If
            nomImpuesto = rsConf.Item("nomImpuesto")
            base_imp = rsConf.Item("base")
            formaPago = rsConf.Item("formapago")
            gracias = rsConf.Item("gracias")
            textoImpInclu = rsConf.Item("impuestosincluidos")
            comentarioFinal = rsConf.Item("comentarioFinal")
            ' The number of blank lines added at the end of the returned text. Zero or less adds
            ' none.
            numlineasFinal = rsConf.Item("lineasfinTicket")
            ' The column header row uses the titles set in confticket, prints in bold and is
            ' followed by a rule.
            texto = LineaDetallesNuevo(variasLineas, numCaracteres, rsConf.Item("unidades"), " " & rsConf.Item("descripcion"), rsConf.Item("PUnitario"), rsConf.Item("total"), PrecioUnit)
            impre.Bold = True
            impre.IrTabs(1)
            impre.EscribirLetras(texto)
            impre.Bold = False
            impre.EscribirLinea("")
            impre.DrawLine()
        End If
        rsConf.Close()
        ' These placeholders remain when numVenta is -1 or the header row is not found.
        Dim strTotal As String = "88.888,88"
        Dim strImpuesto As String = "888,88"
        Dim strDescuento As String = ""
        Dim strTotalFinal As String = "88.888,88"
        Dim strFormapago As String = "Xxxxxxx"
        Dim totalFinalTicket As String = ""

        If numVenta > -1 Then
            '
            ' Hacemos todo esto si es un ticket de factura posterior a los cambios, si es algo antiguo, antes de los cambios
            ' para incluir la observación en el detalle de la factura saltamos a la otra parte del if.
            '
            'Obtener la forma de pago.
            strFormapago = obtenerFormaPago(numVenta)
            '
            ' Obtenemos el detalle de la venta que queremos imprimir.
            '
            Dim consultaBD As String = "Select precio," & detalle & ".impuesto, " & detalle & ".codigo, precio_unit as precioUnitario, unidades as cantidad,producto as descripcion, impuestoIncluido   " &
                                       "from " & detalle & " inner join " & cabecera & " on " & detalle & "." & numero & " = " & cabecera & ".numero " &
                                       " where " & numero & " = " & numVenta

            rs = bd.ConsultaBD(consultaBD)

            '
            ' Recorremos las líneas de producto de la factura
            '  
            While rs.Read
                ' precio is the line amount and precioUnitario the unit price. Both are shown with
                ' numdecimales decimals.
                Dim precio As Double = rs.Item("precio")
                Dim preciounitario As Double = rs.Item("precioUnitario")
                Dim descrip As String = rs.Item("descripcion")
                If ponerCodBarrasDelante Then
                    Dim codbarras As String = ObtenerCodBarras(rs.Item("codigo"))
                    descrip = IIf(codbarras.Length > 0, codbarras & " - ", "") & descrip
                End If
                texto = LineaDetallesNuevo(variasLineas, numCaracteres, rs.Item("cantidad"), descrip, FormatNumber(preciounitario, numdecimales), FormatNumber(precio, numdecimales), PrecioUnit)
                impre.IrTabs(1)
                impre.EscribirLetras(texto)
                impre.EscribirLinea("")
            End While
            rs.Close()
            Dim rsFactura As OleDb.OleDbDataReader = bd.ConsultaBD("select * from " & cabecera & " where numero = " & numVenta)
            '
            'Líneas totales .......
            '
            If rsFactura.Read Then 'Si contiene registro debe ser el que nos buscan.
                strTotalFinal = FormatNumber(rsFactura.Item("total"), numdecimales)
                ' Base = total - impuesto. For example 12,10 - 2,10 gives 10,00. For an abono the
                ' tax is added instead.
                strTotal = FormatNumber(rsFactura.Item("total") - rsFactura.Item("impuesto"), numdecimales)
                If LCase(cabecera) = "cabecera_abono" Then
                    strTotal = FormatNumber(rsFactura.Item("total") + rsFactura.Item("impuesto"), numdecimales)
                    strTotalFinal = FormatNumber(-rsFactura.Item("total"), numdecimales)
                End If
                strImpuesto = FormatNumber(rsFactura.Item("impuesto"), numdecimales)
                ' The discount line appears only when the stored discount is not zero.
                If rsFactura.Item("descuento") <> 0 Then
                    strDescuento = FormatNumber(rsFactura.Item("descuento"), numdecimales)
                End If
            End If
            rsFactura.Close()
        Else
            Dim Descripcion As String = "Xxxxxxx Yxxxxxxxxxxxxxxxxxxx Xxxxxxxxxxxxx Xxxxxxxxxxxxxxxxxxx"
            If ponerCodBarrasDelante Then
                Descripcion = "12345678912 - " & Descripcion
            End If
            texto = LineaDetalles(variasLineas, numCaracteres, "88", Descripcion, "8.888,88", "88.888,88", PrecioUnit) & vbCrLf
            impre.EscribirLetras(texto)
            impre.EscribirLinea("")
        End If
        'Ya hemos presentado la línea de productos.
        impre.DrawLine()
        ' Totals print in this order: discount, base and tax, total in bold, tendered, change.
        If strDescuento.Length > 0 Then
            impre.IrTabs(1)
            linea = LineaTotales(strDescuento, "Descuento")
            texto = TextoDerecha(linea, numCaracteres)
            impre.EscribirLetras(texto)
            impre.EscribirLinea("")
        End If
        If utilizaSubtotal Then
            impre.IrTabs(1)
            linea = LineaTotales(strTotal, base_imp)
            texto = TextoDerecha(linea, numCaracteres)
            impre.EscribirLetras(texto)
            impre.EscribirLinea("")
            linea = LineaTotales(strImpuesto, cuota)
            texto = TextoDerecha(linea, numCaracteres)
            impre.EscribirLetras(texto)
            impre.EscribirLinea("")
        End If
        impre.IrTabs(1)
        impre.Bold = True
        linea = LineaTotales(strTotalFinal, totalFinal)
        texto = TextoDerecha(linea, numCaracteres)
        impre.EscribirLetras(texto)
        impre.Bold = False
        impre.EscribirLinea("")
        '
        ' Si hubiese existido Entrega y devolución lo pondriamos ahora despues
        ' del Total final.
        '
        If entrega <> "0" Then
            ' The tendered line is skipped only when entrega is exactly "0", and the change line
            ' only when cambio is exactly "0,00". Any other spelling of zero, such as "0,00" for
            ' entrega, still prints.
            linea = LineaTotales(entrega, textoEntrega)
            texto = TextoDerecha(linea, numCaracteres)
            impre.EscribirLetras(texto)
            impre.EscribirLinea("")
        End If
        If cambio <> "0,00" Then
            linea = LineaTotales(cambio, textoCambio)
            texto = TextoDerecha(linea, numCaracteres)
            impre.EscribirLetras(texto)
            impre.EscribirLinea("")
        End If
        If mostrarTotalLetras Then
            texto = texto & " " & vbCrLf
            Dim stotalim As String = FormatNumber(strTotalFinal, numdecimales)
            ' Turns the formatted total into plain decimal text for EnLetras. For example
            ' "1.234,56" loses the thousands dot to become "1234,56", and the comma then becomes a
            ' point, giving "1234.56".
            stotalim = Replace(stotalim, ".", "")
            stotalim = Replace(stotalim, ",", ".")
            linea = EnLetras(stotalim, nomMoneda)
            linea = CortarTextoLargo(numCaracteres, linea)
            texto = AddTextoOnOff(linea, numCaracteres, False, HorizontalAlignment.Left)
            impre.EscribirLinea(linea)
        End If
        If desgloseImpuestos Then
            texto = texto & CrearGuiones(numCaracteres) & vbCrLf
            texto = texto & LineaDesglose(numCaracteres, nomImpuesto, base_imp, cuota) & vbCrLf
            impre.FeedPaper(1)
            impre.CabeceraImpuestos(nomImpuesto, base_imp, cuota)
            '
            ' Necesitamos hacer rellenar con datos de la factura que queremos imprimir.
            '
            If numVenta = -1 Then
                totalFinalTicket = LineaDesglose(numCaracteres, "XX %", "X.XXX,XX", "XX,XX") & vbCrLf
                impre.DetalleImpuestos("XX %", "X.XXX,XX", "XX,XX")
            Else
                '
                ' Necesitamos saber si el impuesto esta incluido en el precio o no
                '
                Dim sqlImpuestos As String = "SELECT tipoimpuesto, Sum(" & detalle & ".impuesto) as val_impuesto, sum(precio) as total, sum(" & detalle & ".descuento) as totalDescuento, impuestoIncluido " &
                                  "  From " & detalle & " inner join " & cabecera & " on " & detalle & "." & numero & "=" & cabecera & ".numero" &
                                  " where " & detalle & "." & numero & " = " & numVenta & " group by tipoimpuesto,impuestoIncluido" &
                                  " order by tipoimpuesto"
                ' Rows are grouped by rate and by impuestoIncluido, so one rate can give two rows.
                ' Where the tax is included, the summed price already holds it and the base is the
                ' price minus the tax.
                Dim rsImpuestos As OleDb.OleDbDataReader = bd.ConsultaBD(sqlImpuestos)
                Dim total As Double
                Dim impuesto As Double
                While rsImpuestos.Read
                    impuesto = rsImpuestos.Item("val_impuesto")
                    If rsImpuestos.Item("impuestoincluido") = 0 Then
                        total = rsImpuestos.Item("total")
                    Else
                        total = rsImpuestos.Item("total") - impuesto
                    End If
                    ' Cuts the base to two decimals instead of rounding, whatever numdecimales is.
                    ' For example 10.456 becomes 10.45. Rows whose base ends up as zero are not
                    ' printed.
                    total = Math.Truncate(total * 100) / 100
                    If total <> 0 Then
                        '
                        ' en diferentes líneas.
                        '
                        totalFinalTicket = totalFinalTicket & LineaDesglose(numCaracteres, rsImpuestos.Item("tipoimpuesto") & "%", FormatNumber(total, numdecimales), FormatNumber(impuesto, numdecimales)) & vbCrLf
                        impre.DetalleImpuestos(rsImpuestos.Item("tipoimpuesto") & "%", FormatNumber(total, numdecimales), FormatNumber(impuesto, numdecimales))
                    End If
                End While
                rsImpuestos.Close()
            End If
            impre.DrawLine()
        End If
        texto = texto & " " & vbCrLf
        ' A pre-ticket never prints the barcode, even if the caller asked for it.
        If LCase(tabla) = "cabecera_factura_temp" Then
            'Forzamos la no impresión del código de barras
            ImpCodBarras = False
        ElseIf LCase(tabla) = "cabecera_albaran" Then
            'Colocamos firma, fecha y hora del ticket.
            '
            ' Dejamos 3 líneas en blanco.
            '
            texto = texto & vbCrLf
            ' The albarán signature block goes only into the returned text, not to impre.
            texto = texto & vbCrLf
            texto = texto & vbCrLf
            texto = texto & "Firma" & vbCrLf
            texto = texto & CrearGuiones(numCaracteres) & vbCrLf
            Dim fech As String = Date.Now.ToShortDateString
            Dim horas As String = Format(Date.Now, "HH:mm")
            ' Pads the time on the left so that date plus time fill the width. For example, with
            ' 39 columns and a 10-character date, the time is padded to 29 characters.
            While horas.Length < (numCaracteres - fech.Length)
                horas = " " & horas
            End While
            texto = texto & fech & horas & vbCrLf
        Else
            impre.AlignCenter()
            ' The payment method label from confticket is followed by the name of this sale's
            ' payment method.
            texto = AddTextoOnOffNuevo(formaPago & strFormapago)
            impre.EscribirLinea(texto)
            texto = AddTextoOnOffNuevo(textoImpInclu)
            If texto.Length > 0 Then
                impre.EscribirLinea(texto)
            End If
            texto = AddTextoOnOffNuevo(gracias)
            If texto.Length > 0 Then
                impre.EscribirLinea(texto)
            End If
            '
            ' Presentamos los comentarios de la tabla confticket
            ' Pondremos el texto de atras hacia adelante obligando a que la última
            ' línea este completa y dejamos el resto de los caracteres si no suficientes
            ' en la anterior y así sucesivamente hasta la primera.
            '
            linea = CortarTextoLargo(numCaracteres, comentarioFinal)
            ' Empty comment text is not printed.
            texto = AddTextoOnOffNuevo(linea)
            If texto.Length > 0 Then
                impre.EscribirLinea(texto)
            End If
            ' From here on the returned text holds only the trailing blank lines.
            texto = ""
            impre.AlignLeft()
            impre.IrTabs(1)
        End If
        For k As Integer = 1 To numlineasFinal
            texto = texto & vbCrLf
        Next
        If ImpCodBarras Then
            ' A missing barcode number becomes 9999 before zero padding.
            If numeroCodBarras = -1 Then numeroCodBarras = 9999
            Dim codBarras As String = AñadirCerosAcodBarras(numeroCodBarras.ToString())
            impre.FeedPaper(1)
            impre.AlignCenter()
            ' The font is switched only after all other text, so the barcode font applies to
            ' nothing else.
            impre.FontName = "c39hrp24dhtt"
            impre.FontSize = 35
            impre.ImprimirCodBarras(codBarras)
        End If
        ' Ends the print job, so every impre call has to come before it.
        impre.FinImpresion()
        Return texto

    End Function
    ''' <summary>
    ''' Clase para imprimir caracteres y averiguar el número de estos 
    ''' soportados en una línea por la impresora. Esta función servirá para crear
    ''' tickets que se lean bien en la pantalla del tpv.
    ''' </summary>
    ''' <param name="impresora">Cadena con el nombre de la impresora a usar</param>
    ''' <param name="secuenciaCorte">Secuencia de caracteres que envió la impresora el corte del ticket</param>
    Public Sub ImprimirCaracteresImpresora(ByVal impresora As String, ByVal secuenciaCorte As String, ByVal puerto As String, Optional ByVal nomFuente As String = "Consolas", Optional ByVal tamLetra As String = "72")
        '
        'Vamos a imprimir yn texto con los caracteres mínimos que caben en una línea de la impresora.
        '
        If impresora.Length > 0 Then
            '
            'Si hay impresora definida en las opciones.
            '
            Dim linea As String = "888888888-888888888-888888888-888888888-888888888-888888888-888888888-" & vbCrLf & "Cuente cuantos son los numeros" & vbCrLf & " de caracteres que soporta " & vbCrLf & "su impresora"
            ' Printer names containing "generic", in any case, get two extra line breaks after the
            ' text.
            If LCase(impresora).Contains("generic") Then
                linea = linea & vbCrLf & vbCrLf
            End If
            Dim impre As impresionTicket = New impresionTicket()
            ' The size is in tenths, so the default "72" gives 7.2.
            tamLetraCuerpo = Convert.ToSingle(tamLetra)
            tamLetraCuerpo /= 10
            tipoLetra = nomFuente
            ' Here the font is set before the job starts.
            impre.SetFont(tamLetraCuerpo, tipoLetra, False)
            impre.InicioImpresion(impresora)
            impre.EscribirLinea(linea)
            impre.FinImpresion()
            ' The ticket is cut only when both a cut sequence and a port are given.
            If secuenciaCorte.Length > 0 And puerto.Length > 0 Then
                CortarTicket(impresora, secuenciaCorte, puerto)
            End If
        Else
        End If

    End Sub

End Class
