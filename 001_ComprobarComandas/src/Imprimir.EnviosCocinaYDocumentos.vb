' Prints kitchen sends and several kinds of customer receipts for the Imprimir class. The kitchen
' path draws on a PrintDocument page in pd_ImprimirCocinaPD. That handler reads shared fields set
' before printing, such as NumVentaPD, codZonaPD and nomZonaPD, and writes send header and detail
' rows. ReimpresionEnvioCocina later reads those rows back to print the same send as text. Each
' receipt method joins header, detail and totals strings from Crear* builders, pads the result
' with blank lines depending on barcode use and "generic" printer names, and passes it to
' imprimirTexto. The image and barcode methods set shared fields (imagen, textoImpresion,
' pos_Imagen, codigoBarras) before calling Print, because their PrintPage handlers read those
' fields rather than parameters.
Imports System.Drawing.Printing
Imports System.Data.OleDb

Partial Public Class Imprimir

    'variables para imprimir ticket personalizado (Logotipo y texto libre) 03/10/2016

    ''' <summary>
    ''' PrintPage handler for one kitchen send. It prints only the products of sale NumVentaPD whose
    ''' preparation zone is codZonaPD. While drawing, it also writes to the database: it adds a send
    ''' header, marks units as served, records each printed line and takes its part out of the
    ''' observations. Running it again for the same sale and zone therefore finds nothing new to print.
    ''' A reprint (EsReimpresionPD) prints every unit of the zone and writes no send.
    ''' </summary>
    Private Sub pd_ImprimirCocinaPD(ByVal sender As Object, ByVal e As PrintPageEventArgs)

        Dim str As String = ""
        ' The count of sale rows whose product is made in zone codZonaPD decides whether anything
        ' is drawn. With zero matches the handler only closes the reader, so the page comes out
        ' blank and no send is written.
        Dim sql As String = "select count(Detalle_Factura_Temp.Codigo) as numProd from detalle_factura_temp INNER JOIN Productos ON Detalle_Factura_Temp.Codigo = Productos.Codigo where num_factura = " & NumVentaPD & " and Productos.Hechoen=" & codZonaPD
        Dim Rs As OleDbDataReader = bd.ConsultaBD(sql)

        If Rs.Read = True Then

            ' COUNT returns a number even when no rows match, so the -1 fallback applies only if
            ' the provider returns DBNull. IIf evaluates both branches, which has no side effect
            ' here.
            Dim numProductos As Long = IIf(IsDBNull(Rs("numProd")), -1, Rs("numProd"))

            If numProductos > 0 Then
                Dim lineaX As Single = 0.0
                Dim lineaY As Single = 0.0
                Dim tabla As String = "cabecera_factura_temp"
                ' Title and body sizes are fixed at 16 and 9 for this page. ReimpresionEnvioCocina
                ' reads them from configuration instead.
                tipoLetra = obtenerTipoLetra()

                tamLetraTitulo = 16
                tamLetraCuerpo = 9

                Dim fontTit As Font = New Font(tipoLetra, tamLetraTitulo)
                Dim fontDet As Font = New Font(tipoLetra, tamLetraCuerpo)
                Dim fontTitNegrita As Font = New Font(tipoLetra, tamLetraTitulo, FontStyle.Bold)
                Dim fontDetNegrita As Font = New Font(tipoLetra, tamLetraCuerpo, FontStyle.Bold)
                Dim stringFormat As New StringFormat
                stringFormat.Alignment = StringAlignment.Center

                ' Line spacing follows the body size. With the body fixed at 9 the third branch
                ' applies, so every step down the page is 14 units.
                Dim sumaLinea As Integer = 10
                If tamLetraCuerpo <= 7 Then
                    sumaLinea = 10
                ElseIf tamLetraCuerpo > 7 And tamLetraCuerpo <= 8 Then
                    sumaLinea = 12
                ElseIf tamLetraCuerpo > 8 And tamLetraCuerpo <= 9 Then
                    sumaLinea = 14
                ElseIf tamLetraCuerpo > 9 Then
                    sumaLinea = 15
                End If

                ' This lowers the shared field numCaracteresPD itself, by 1 for Consolas and by 3
                ' for any other font. Every later width use in this handler, such as the
                ' 32-character test for unit prices and the dash lines, sees the reduced value.
                If tipoLetra = "Consolas" Then
                    numCaracteresPD = numCaracteresPD - 1
                Else
                    numCaracteresPD = numCaracteresPD - 3
                End If
                Dim observacion As String = ""
                Dim Rs1 As OleDbDataReader
                Dim idEnvio As Integer = 1
                ' A new send takes its id from obtenerIdEnvioCocina. A reprint uses indicePD set
                ' by the caller, draws a title first, and moves the next line down by 16 + 14 =
                ' 30.
                If EsReimpresionPD = False Then
                    idEnvio = obtenerIdEnvioCocina(CLng(NumVentaPD))
                Else  'Si es reimpresion el indice nos lo pasa la funcion y no lo averiguamos
                    str = "Reimpresion"
                    e.Graphics.DrawString(str, fontTitNegrita, Brushes.Black, lineaX, lineaY)
                    idEnvio = indicePD
                    lineaY = tamLetraTitulo + sumaLinea
                End If

                ' Header lines are stacked with explicit Y offsets. The send title is at lineaY,
                ' the order number and time are one title height plus spacing lower, and the
                ' employee and table lines are one spacing each below that.
                str = "Envio-" & idEnvio & "- " & nomZonaPD
                e.Graphics.DrawString(str, fontTitNegrita, Brushes.Black, lineaX, lineaY)
                Dim ahora As String = DateTime.Now.ToString("dd/MM/yyyy HH:mm")
                Dim numPedido As String = "Nro. Pedido:"
                str = AddTextoOnOffNuevo(numPedido & NumVentaPD) + " " + AddTextoOnOffNuevo(ahora)
                lineaY = lineaY + tamLetraTitulo + sumaLinea
                e.Graphics.DrawString(str, fontDetNegrita, Brushes.Black, lineaX, lineaY)

                str = "Empleado:" & nomEmpleadoPD

                lineaY = lineaY + sumaLinea
                e.Graphics.DrawString(str, fontDetNegrita, Brushes.Black, lineaX, lineaY)

                str = "Mesa:" & numMesaPD & " -> " & nomSalonPD

                lineaY = lineaY + sumaLinea
                e.Graphics.DrawString(str, fontDetNegrita, Brushes.Black, lineaX, lineaY)

                ' tabla is set to cabecera_factura_temp above, so this selection always takes the
                ' last branch: detalle_factura_temp is the detail table and num_factura is the key
                ' column.
                Dim tablaCabecera As String = "cabecera_factura"
                Dim tablaDetalle As String = "detalle_factura"
                Dim numero_factura As String = "num_Factura"
                Dim esAbonada As Boolean = False
                If tabla = "cabecera_abono" Then
                    tablaCabecera = "cabecera_abono"
                    tablaDetalle = "detalle_abono"
                    numero_factura = "num_abono"
                    esAbonada = True
                ElseIf tabla = "cabecera_albaran" Then
                    tablaCabecera = "cabecera_albaran"
                    tablaDetalle = "detalle_albaran"
                    numero_factura = "num_factura"
                ElseIf tabla = "cabecera_boleta" Then
                    tablaCabecera = "cabecera_boleta"
                    tablaDetalle = "detalle_boleta"
                    numero_factura = "num_factura"
                ElseIf tabla = "cabecera_factura_temp" Then
                    tablaCabecera = "cabecera_factura_temp"
                    tablaDetalle = "detalle_factura_temp"
                    numero_factura = "num_factura"
                End If

                str = " " & vbCrLf

                ' VARIABLES QUE TODAS LAS LAS IMPRESORAS TIENEN
                Dim ennegrita As Boolean = False
                Dim utilizaSubTotal As Boolean = False
                Dim cuota As String = ""
                Dim totalFinal As String = ""
                Dim entrega As String = ""
                Dim cambio As String = ""
                Dim mostrarTotalLetra As Boolean = False
                Dim DesgloseImpuestos As Boolean = False
                Dim nomImpuesto As String = ""
                Dim base As String = ""
                Dim formapago As String = ""
                Dim gracias As String = ""
                Dim ImpuestosIncluidos As String = ""
                Dim comentarioFinal As String = ""
                Dim lineasfinTicket As Integer = 0

                Dim ponerCodBarrasDelante As Boolean = False
                Dim variasLineas As Boolean = False
                ' PrecioUnit is a shared field, so it is reset before the configuration row can
                ' set it. Otherwise a True left by an earlier ticket would carry over.
                PrecioUnit = False

                ' Only the first confticket row is used. If there is none, no dash separator is
                ' drawn here, PrecioUnit stays False and lineasfinTicket stays 0.
                Dim RsConf As OleDbDataReader = bd.ConsultaBD("select * from confticket")
                If RsConf.Read = True Then

                    ennegrita = RsConf("ennegrita")
                    utilizaSubTotal = RsConf("utilizaSubtotal")
                    cuota = RsConf("cuota")
                    totalFinal = RsConf("totalFinal")
                    entrega = RsConf("Entrega")
                    cambio = RsConf("cambio")
                    mostrarTotalLetra = RsConf("mostrarTotalLetras")

                    ' Unit prices are enabled only when the stored flag equals -1, the value VB
                    ' and Access use for True, and the reduced width is at least 32 characters.
                    If RsConf("mostrarPunit") = -1 And numCaracteresPD >= 32 Then PrecioUnit = True
                    DesgloseImpuestos = RsConf("DesgloseImpuestos")
                    nomImpuesto = RsConf("nomImpuesto")
                    base = RsConf("base")
                    formapago = RsConf("formapago")

                    gracias = RsConf("gracias")
                    ImpuestosIncluidos = RsConf("impuestosincluidos")

                    comentarioFinal = RsConf("comentarioFinal")
                    lineasfinTicket = RsConf("lineasfinTicket")
                    str = CrearGuiones(numCaracteresPD)
                    lineaY = lineaY + sumaLinea

                    e.Graphics.DrawString(str, fontDetNegrita, Brushes.Black, lineaX, lineaY)
                End If
                RsConf.Close()

                'Añadimos  a la tabla de envios a cocina una linea para controlar el estado
                Dim campos As String = ""
                ' The send header is built as name=value pairs separated by "|". Both nombre and
                ' empleado carry nomEmpleadoPD, and time and date are taken in two separate reads
                ' of DateTime.Now.
                campos = "idEnvio=" & idEnvio & "|"
                campos = campos & "numpedido=" & NumVentaPD & "|"
                campos = campos & "nombre=" & nomEmpleadoPD & "|"
                campos = campos & "hora=" & DateTime.Now.ToShortTimeString & "|"
                campos = campos & "empleado=" & nomEmpleadoPD & "|"
                campos = campos & "fecha=" & DateTime.Now.ToShortDateString & "|"
                campos = campos & "mesa=" & codMesaPD & "|"
                campos = campos & "zona=" & nomZonaPD & "|"
                ' indice comes from a separate call to obtenerIndiceEnvioCocina and is stored next
                ' to idEnvio, not in place of it.
                campos = campos & "indice=" & obtenerIndiceEnvioCocina(CLng(NumVentaPD)) & "|"

                ' The header row is written before any detail row, and both are keyed by the same
                ' send id imp. A reprint keeps the send it reprints.
                If EsReimpresionPD = False Then bd.Insert_BD_Local("cabecera_envios_cocina", campos, "", False, "")

                Dim formaPagoVenta As String = "Xxxxxxx"

                ' When NumVentaPD is -1 or lower, no sale is read and one fixed sample line is
                ' drawn through LineaDetalles instead of real products. ponerCodBarrasDelante is
                ' False here, so the sample text with the leading code is never chosen.
                If NumVentaPD > -1 Then

                    'Cuando el comensal paga la cuenta y se esta facturando la venta, obtenemos la forma de pago para imprimirla
                    formaPagoVenta = obtenerFormaPago(NumVentaPD)
                    ' The query joins the detail table to its header and to Productos, so only
                    ' products made in zone codZonaPD come back. Quantity and description are read
                    ' from detalle_factura_temp, the same table tablaDetalle names here.
                    sql = "Select " & tablaDetalle & ".servido, " & tablaDetalle & ".impuesto, " & tablaDetalle & ".codigo, " & _
                               " detalle_factura_temp.unidades as cantidad,detalle_factura_temp.producto as descripcion " & _
                               "  from (" & tablaDetalle & " inner join " & tablaCabecera & " on " & tablaDetalle & "." & numero_factura & " = " & tablaCabecera & ".numero) " & _
                               " INNER JOIN Productos ON Detalle_Factura_Temp.Codigo = Productos.Codigo " & _
                               " where " & numero_factura & " = " & NumVentaPD & " and Productos.HechoEn = " & codZonaPD
                    Rs1 = bd.ConsultaBD(sql)

                    Dim desProd As String
                    Dim totalimprimir As Long
                    While Rs1.Read = True
                        ' Only units not yet sent are printed. For example, 5 ordered with 3
                        ' already served prints 2. The check is <> 0, so a negative difference
                        ' (units removed after sending) is also printed and recorded. A reprint
                        ' prints every unit and records nothing.
                        totalimprimir = Rs1("cantidad") - IIf(EsReimpresionPD, 0, Rs1("servido"))
                        desProd = Rs1("descripcion")
                        ' Rows with an empty description are skipped even when units are pending.
                        ' They are neither marked as served nor recorded in detalle_envios_cocina.
                        If totalimprimir <> 0 And desProd.Length > 0 Then
                            If EsReimpresionPD = False Then
                                ' servido is set to the full ordered quantity, so the next run
                                ' computes zero for this product. The update matches on sale and
                                ' product code, so every row of the sale with that code gets this
                                ' row's quantity. Quotes are doubled to keep the code and
                                ' description valid inside SQL string literals.
                                bd.GrabacionBD("update detalle_factura_temp set servido=" & Rs1("cantidad") & " where num_factura = " & NumVentaPD & " and codigo='" & Rs1("codigo").ToString().Replace("'", "''") & "'")
                                bd.GrabacionBD("insert into detalle_envios_cocina (idenvio, numPedido, producto, zonaimpresion, cantidad) values (" & idEnvio & "," & NumVentaPD & ",'" & desProd.Replace("'", "''") & "','" & Replace(nomZonaPD, "'", "''") & "'," & totalimprimir & ")")
                            End If
                            ' Each product line is drawn one spacing below the previous one.
                            ' HasMorePages is never set, so all lines go on a single page, however
                            ' many products there are.
                            str = LineaDetallesEnvioAcocina(variasLineas, numCaracteresPD, totalimprimir, " " & desProd)
                            lineaY = lineaY + sumaLinea
                            e.Graphics.DrawString(str, fontDetNegrita, Brushes.Black, lineaX, lineaY)
                        End If

                    End While

                    Rs1.Close()

                Else ' Una vez añadido el imprimir al final del detalle debemso imprimir el total
                    ' IMPRIMIR TOTALES DEL PLETER
                    Dim descripcion As String = "Xxxxxxx Yxxxxxxxxxxxxxxxxxxx Xxxxxxxxxxxxx Xxxxxxxxxxxxxxxxxxx"
                    If ponerCodBarrasDelante = True Then
                        descripcion = "12345678912 - Xxxxxxx Yxxxxxxxxxxxxxxxxxxx Xxxxxxxxxxxxx Xxxxxxxxxxxxxxxxxxx"
                    End If
                    str = LineaDetalles(variasLineas, numCaracteresPD, "88", descripcion, "8.888,88", "88.888,88", PrecioUnit) & vbCrLf
                    lineaY = lineaY + sumaLinea
                    e.Graphics.DrawString(str, fontDetNegrita, Brushes.Black, lineaX, lineaY)

                End If

                ' A dash line of numCaracteresPD characters closes the product list before the
                ' observations block. It is drawn in both the sale and the sample branch.
                str = CrearGuiones(numCaracteresPD)
                lineaY = lineaY + sumaLinea
                e.Graphics.DrawString(str, fontDetNegrita, Brushes.Black, lineaX, lineaY)

                'Leemos las observaciones para la zona a imprimir
                lineaY = lineaY + sumaLinea
                e.Graphics.DrawString("Observaciones *****", fontDetNegrita, Brushes.Black, lineaX, lineaY)
                lineaY = lineaY + sumaLinea
                ' Observations are read from the sale header only when its android flag is 1.
                ' Texts of 5 characters or fewer are ignored and left as they are.
                sql = "select observaciones from cabecera_factura_temp where numero =" & NumVentaPD & " and android=1"
                Rs1 = bd.ConsultaBD(sql)
                If Rs1.Read Then
                    Dim observ As String = IIf(IsDBNull(Rs1("observaciones")), "", Rs1("observaciones"))
                    If observ.Length > 5 Then

                        Dim indiceObserv As Integer
                        Dim indiceObserv2 As Integer
                        Dim resto As String = ""
                        ' Zone 1 takes the text between the first "[" and the first "]". For "[sin
                        ' sal]resto", the brackets are at 1 and 9, so Mid(s, 2, 7) gives "sin
                        ' sal", and "resto" is left for the other zones. A text with no brackets
                        ' gives nothing here.
                        If codZonaPD = 1 Then 'Si es comida rapida
                            indiceObserv = InStr(observ, "[")
                            indiceObserv2 = InStr(observ, "]")
                            ' resto is everything after the last "]". With no "]" at all it is the
                            ' whole text, but then observ becomes empty, so nothing is printed or
                            ' updated.
                            resto = Mid(observ, InStrRev(observ, "]", -1) + 1)
                            observ = If(indiceObserv > 0 And indiceObserv2 > indiceObserv, Mid(observ, indiceObserv + 1, indiceObserv2 - indiceObserv - 1), "")
                        Else 'Imprimimos lo que se puso para producció
                            ' For any zone other than 1, the text after the last "]" is printed.
                            ' For "sin sal]extra" this prints "extra". With no "]", InStrRev gives
                            ' 0 and the whole text is printed.
                            indiceObserv = InStrRev(observ, "]", -1) 'buscamos el corchete ] empezando por el final
                            observ = Mid(observ, indiceObserv + 1, Len(observ) - indiceObserv)
                        End If

                        observacion = observ
                        ' The stored observations are rewritten only when something was printed
                        ' for this zone. A zone with no matching part leaves the text unchanged
                        ' for the next zone.
                        If observacion.Length > 0 Then
                            str = observacion
                            lineaY = lineaY + sumaLinea
                            e.Graphics.DrawString(str, fontDetNegrita, Brushes.Black, lineaX, lineaY)
                            ' Once this zone prints its part, the sale keeps only what is left
                            ' for the others: the text after the last "]" after zone 1, nothing
                            ' after any other zone.
                            Dim cmdObserv As New OleDbCommand("update cabecera_factura_temp set observaciones=? where numero =" & NumVentaPD, bd._conexion)
                            cmdObserv.Parameters.AddWithValue("?", resto)
                            cmdObserv.ExecuteNonQuery()
                        End If

                    End If
                End If
                Rs1.Close()

                For i As Integer = 1 To lineasfinTicket
                    str = str & vbCrLf
                Next
                ' The four fonts are created and disposed only inside the branch that prints
                ' products.
                fontTit.Dispose()
                fontDet.Dispose()
                fontTitNegrita.Dispose()
                fontDetNegrita.Dispose()

            End If
        End If
        Rs.Close()

    End Sub

    Public Sub GuardarEnvioCocina()

    End Sub
    ''' <summary>
    ''' Rebuilds a send as text output from the rows pd_ImprimirCocinaPD wrote. The header comes
    ''' from cabecera_envios_cocina, the lines from detalle_envios_cocina filtered by zone name, and
    ''' the observations from observacionescocina filtered by zone code. Nothing is written back to
    ''' the database.
    ''' </summary>
    Public Sub ReimpresionEnvioCocina(ByVal numCaracteres As Integer, ByVal numVenta As Long, ByVal numdecimales As Integer, ByVal impticket As String, idEnvio As Long, codZona As Long, nomZona As String, nomSalon As String)

        tipoLetra = obtenerTipoLetra()

        ' Stored sizes are divided by 10, so a stored 90 gives a body size of 9.
        tamLetraTitulo = Convert.ToSingle(obtenerTamLetraTitulo)
        tamLetraTitulo = tamLetraTitulo / 10

        tamLetraCuerpo = Convert.ToSingle(obtenerTamLetraCuerpo)
        tamLetraCuerpo = tamLetraCuerpo / 10

        ' This applies the same width reduction as the page handler, on the local parameter, so
        ' the caller's value is unchanged.
        If tipoLetra = "Consolas" Then
            numCaracteres = numCaracteres - 1
        Else
            numCaracteres = numCaracteres - 3
        End If

        Dim impresion As impresionTicket = New impresionTicket() ' objeto para imprimir tickets en texto
        Dim str As String = ""
        Dim observacion As String = ""
        ' The header block is written only if a send header row exists for this sale and send id.
        ' Title lines use size 16 in bold before the configured body size takes over.
        Dim Sql As String = "select * from cabecera_envios_cocina where numpedido=" & numVenta & " and idenvio = " & idEnvio
        Dim Rs As OleDbDataReader = bd.ConsultaBD(Sql)
        If Rs.Read = True Then

            impresion.InicioImpresion(impticket)

            impresion.FontName = tipoLetra

            impresion.AsignarTamFuente(16)
            impresion.EscogerDiseno(2)
            impresion.Bold = True

            impresion.AlignLeft()
            str = "Reimpresion"
            impresion.EscribirLinea(str)

            str = "Envio-" & idEnvio & "- " & nomZona
            impresion.EscribirLinea(str)
            Dim ahora As String = DateTime.Now.ToString("dd/MM/yyyy HH:mm")
            Dim numPedido As String = "Nro. Pedido:"

            impresion.AsignarTamFuente(tamLetraCuerpo)

            impresion.AlignLeft()
            impresion.Bold = False
            impresion.IrTabs(1)
            str = AddTextoOnOffNuevo(numPedido & numVenta)
            impresion.EscribirLetras(str)
            impresion.IrColum(50)

            str = AddTextoOnOffNuevo(ahora)
            impresion.EscribirLetras(str)
            impresion.EscribirLinea("")
            str = "Empleado:" & Rs("empleado")
            impresion.EscribirLinea(str)
            impresion.Bold = True
            ' The table name is looked up from the stored mesa code through obtenerNomMesa. The
            ' salon name comes from the caller.
            str = "Mesa:" & obtenerNomMesa(Rs("mesa")) & " -> " & nomSalon
            impresion.EscribirLinea(str)
            impresion.Bold = False
            impresion.EscribirLinea("")
            impresion.Bold = True
            impresion.EscribirLinea("")

            impresion.DrawLine()

        End If
        Rs.Close()

        ' Detail rows are matched on zone name, not zone code, because the send stored nomZonaPD
        ' as zonaimpresion. The name passed in must match the stored one exactly.
        Sql = "select * from detalle_envios_cocina where numPedido=" & numVenta & " and idEnvio=" & idEnvio & " and zonaImpresion = '" & Replace(nomZona, "'", "''") & "'"

        Rs = bd.ConsultaBD(Sql)

        While Rs.Read = True
            impresion.Bold = True
            ' Quantities come from the stored cantidad, which is the difference printed at send
            ' time, so a reprint shows the same numbers as the original send.
            str = LineaDetallesEnvioAcocina(False, numCaracteres, Rs("cantidad"), " " & Rs("producto"))
            impresion.EscribirLinea(str)
        End While
        Rs.Close()

        impresion.DrawLine()
        impresion.Bold = False
        str = " " & vbCrLf

        'Obtenemos las observaciones y el nombre del producto q se escribió en la comanda
        impresion.EscribirLinea("Observaciones *****")
        ' Only observations with estado 1 for this sale, zone code and send are printed, ordered
        ' by comensal. Each is shown as product name, " = ", then the text.
        Dim Sql1 As String = "select * from observacionescocina where numventa =" & numVenta & " and zonaimpresion = " & codZona & " and idEnvio =" & idEnvio & " and estado=1 order by comensal"
        Rs = bd.ConsultaBD(Sql1)
        While Rs.Read
            Dim observ As String = IIf(IsDBNull(Rs("observacion")), "", Rs("observacion"))
            Dim nomBre As String = IIf(IsDBNull(Rs("nomProd")), "", Rs("nomProd"))
            observacion = nomBre & " = " & observ

            If observacion.Length > 0 Then
                ' Lines longer than the width are cut into fixed chunks. With 70 characters and a
                ' width of 31, j takes 1, 32 and 63, which gives pieces of 31, 31 and 8
                ' characters. Words may be split across lines.
                If observacion.Length > numCaracteres Then
                    For j = 1 To observacion.Length Step numCaracteres
                        str = Mid(observacion, j, numCaracteres)
                        impresion.EscribirLinea(str)
                    Next
                Else
                    str = observacion
                    impresion.EscribirLinea(str)
                End If
            End If

        End While
        Rs.Close()

        impresion.FinImpresion()

    End Sub

    Public Sub ImprimirAbono(ByVal impresora As String, ByVal numCaracteres As Integer, ByVal numVenta As Long, ByVal entrega As String, ByVal cambio As String, secuenciaCorte As String, puerto As String, Optional Abono As Boolean = False, Optional ByVal albaran As Boolean = False)

        Dim imprimirCodBarras As Boolean = ImpCodBarras()
        Dim str As String
        ' The three parts are built before the printer check, so the builders run even when
        ' impresora is empty. The Abono and albaran flags are passed through to them.
        Dim cabeceraTicket As String = CrearCabeceraTicket(numCaracteres, numVenta, numDecimales, Abono, False)
        Dim DetallesTicket As String = CrearDetallesTicket(numCaracteres, numVenta, numDecimales, Abono, False)
        Dim totalesTicket As String = CrearTotalesTicket(numCaracteres, numVenta, numDecimales, Abono, albaran, entrega, cambio)
        str = cabeceraTicket & DetallesTicket & totalesTicket

        ' Without a barcode, two blank lines are added, and two more for a credit note, so a
        ' credit note gets four.
        If imprimirCodBarras = False Then
            str = str & vbCrLf & vbCrLf
            If Abono = True Then
                str = str & vbCrLf & vbCrLf
            End If
        End If

        If impresora.Length > 0 Then
            imprimirTexto(str, impresora, secuenciaCorte, imprimirCodBarras, numVenta, Nothing, 0)
        End If

    End Sub


    Public Sub ImprimirBoleta(ByVal impresora As String, ByVal numCaracteres As Integer, ByVal numVenta As Long, ByVal entrega As String, ByVal cambio As String, secuenciaCorte As String, puerto As String)

        ' With disTicketOnOff set, the custom ticket path gets the table name cabecera_boleta and
        ' the logo image, or Nothing when logoTicket is not set. Otherwise the boleta builders are
        ' used, and two blank lines are added when no barcode follows.
        If disTicketOnOff = True Then
            ImprimirTicketOnOff(impresora, numCaracteres, secuenciaCorte, numVenta, "cabecera_boleta", entrega, cambio, If(IsNothing(logoTicket), Nothing, logoTicket.Image))
        Else
            Dim imprimirCodBarras As Boolean = ImpCodBarras()

            Dim str As String = CrearCabeceraBoleta(numCaracteres, numVenta, numDecimales) & CrearDetallesBoleta(numCaracteres, numVenta, numDecimales) & CrearTotalesBoleta(numCaracteres, numVenta, numDecimales, entrega, cambio)

            If imprimirCodBarras = False Then
                str = str & vbCrLf & vbCrLf
            End If

            If impresora.Length > 0 Then

                imprimirTexto(str, impresora, secuenciaCorte, imprimirCodBarras, numVenta, Nothing, 0)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Funcion para crear el ticket de cobro de deuda
    ''' </summary>
    ''' <param name="impresora"></param>
    ''' <param name="numCaracteres"></param>
    ''' <param name="numVenta"></param>
    ''' <param name="deudainicial"></param>
    ''' <param name="deudapagada"></param>
    ''' <param name="pagadohoy"></param>
    ''' <param name="pendienteporpagar"></param>
    ''' <param name="secuenciaCorte"></param>
    ''' <param name="puerto"></param>
    ''' <remarks></remarks>
    Public Sub ImprimirTicketCobroDeuda(ByVal impresora As String, ByVal numCaracteres As Integer, ByVal numVenta As Long, deudainicial As String, deudapagada As String, pagadohoy As String, pendienteporpagar As String, secuenciaCorte As String, puerto As String)

        Dim imprimirCodBarras As Boolean = ImpCodBarras()

        ' Debt payment tickets reuse the normal header and detail builders with both flags False.
        ' Only the totals differ, with the four amounts passed through as text.
        Dim str As String = CrearCabeceraTicket(numCaracteres, numVenta, numDecimales, False, False) & CrearDetallesTicket(numCaracteres, numVenta, numDecimales, False, False) & CrearTotalesTicketCobroDeuda(numCaracteres, numVenta, numDecimales, deudainicial, deudapagada, pagadohoy, pendienteporpagar)

        If imprimirCodBarras = False Then
            str = str & vbCrLf & vbCrLf & vbCrLf & vbCrLf
        End If

        If impresora.Length > 0 Then

            imprimirTexto(str, impresora, secuenciaCorte, imprimirCodBarras, numVenta, Nothing, 0)

        End If

    End Sub

    Public Sub ImprimirTicketRegalo(ByVal impresora As String, ByVal numCaracteres As Integer, ByVal numVenta As Long, ByVal ListaProductosTicket As List(Of String), secuenciaCorte As String, puerto As String, ByVal Temporal As Boolean)

        Dim imprimirCodBarras As Boolean = ImpCodBarras()

        ' The gift ticket lists only the products in ListaProductosTicket. Temporal reaches only
        ' the header builder.
        Dim str As String = CrearCabeceraTicketRegalo(numCaracteres, numVenta, numDecimales, Temporal) & CrearDetallesTicketRegalo(numCaracteres, ListaProductosTicket) & CrearTotalesTicketRegalo(numCaracteres)

        If imprimirCodBarras = False Then
            str = str & vbCrLf & vbCrLf & vbCrLf & vbCrLf
        End If

        If impresora.Length > 0 Then

            imprimirTexto(str, impresora, secuenciaCorte, imprimirCodBarras, numVenta, Nothing, 0)

        End If

    End Sub

    Public Sub ImprimirValeDescuento(ByVal impresora As String, ByVal numCaracteres As Integer, ByVal numvale As Long, descuento As String, fechahasta As String, minproximaCompra As String, secuenciaCorte As String, puerto As String)

        Dim imprimirCodBarras As Boolean = ImpCodBarras()

        Dim str As String = CrearValeDescuento(numCaracteres, descuento, fechahasta, numvale, minproximaCompra)

        ' Vouchers pad on the printer name, not on the barcode setting: a name containing
        ' "generic", in any case, gets four blank lines.
        If LCase(impresora).Contains("generic") Then
            str = str & vbCrLf & vbCrLf & vbCrLf & vbCrLf
        End If
        ' A number of -1 reaches imprimirTexto as 9999, but the voucher text was already built
        ' with the original number. The barcode flag passed is always True, whatever ImpCodBarras
        ' returned.
        If numvale = -1 Then
            numvale = 9999
        End If

        If impresora.Length > 0 Then
            imprimirTexto(str, impresora, secuenciaCorte, True, numvale, Nothing, 0)
        End If
    End Sub

    Public Sub ImprimirTarjetaRegalo(ByVal impresora As String, ByVal numCaracteres As Integer, ByVal numTarjetaRegalo As Long, secuenciaCorte As String, puerto As String)

        Dim imprimirCodBarras As Boolean = ImpCodBarras()

        ' Gift cards follow the same padding rule as vouchers and always pass True as the barcode
        ' flag, with the card number as the value.
        Dim str As String = CrearTarjetaRegalo(numCaracteres, numTarjetaRegalo)

        If LCase(impresora).Contains("generic") Then
            str = str & vbCrLf & vbCrLf & vbCrLf & vbCrLf
        End If

        If impresora.Length > 0 Then
            imprimirTexto(str, impresora, secuenciaCorte, True, numTarjetaRegalo, Nothing, 0)
        End If
    End Sub

    Public Sub imprimirResguardoArreglo(ByVal impresora As String, ByVal numCaracteres As Integer, ByVal numVenta As Long, fechaRecogida As DateTime,
                                       cliente As String, telefono As String, num_arreglo As Long, secuenciaCorte As String, puerto As String)
        Dim str As String

        Dim cabeceraTicket As String = CrearCabeceraTicketResguardoArreglo(numCaracteres, numVenta, fechaRecogida, cliente, telefono)
        Dim DetallesTicket As String = CrearDetallesTicketResguardoArreglo(numCaracteres, num_arreglo)
        Dim totalesTicket As String = CrearTotalesTicketTicketResguardoArreglo(numCaracteres, num_arreglo)
        ' The repair receipt joins header, repair details and totals, then leaves padding and
        ' sending to ImpresionResguardo.
        str = cabeceraTicket & DetallesTicket & totalesTicket

        If impresora.Length > 0 Then
            ImpresionResguardo(impresora, str, numVenta, secuenciaCorte, puerto)
        End If

    End Sub
    Private Sub ImpresionResguardo(ByVal impresora As String, ByVal texto As String, numVenta As Long, secuenciaCorte As String, puerto As String)
        Dim imprimirCodBarras As Boolean = ImpCodBarras()
        ' The padding adds up: no barcode gives four blank lines and a "generic" printer two more,
        ' so six when both apply. No empty-name check happens here; the caller makes it.
        If imprimirCodBarras = False Then
            texto = texto & vbCrLf & vbCrLf & vbCrLf & vbCrLf
        End If
        If LCase(impresora).Contains("generic") Then
            texto = texto & vbCrLf & vbCrLf
        End If
        imprimirTexto(texto, impresora, secuenciaCorte, imprimirCodBarras, numVenta, Nothing, 0)
    End Sub


    Public Sub ImprimirTrabajoTaller(ByVal numCopias As Integer, ByVal impresora As String, ByVal numCaracteres As Integer, ByVal numVenta As Long, fechaRecogida As DateTime,
                                         cliente As String, telefono As String, taller As String, numArreglo As Long, secuenciaCorte As String, puerto As String)

        Dim imprimirCodBarras As Boolean = ImpCodBarras()

        Dim cabeceraTicket As String = CrearCabeceraTrabajoTaller(numCaracteres, numVenta, fechaRecogida, cliente, telefono, taller)
        Dim DetallesTicket As String = CrearDetallesTicketResguardoArreglo(numCaracteres, numArreglo)
        Dim totalesTicket As String = CrearTotalesTicketTicketResguardoArreglo(numCaracteres, numArreglo)
        ' The header comes from the workshop builder, while details and totals reuse the repair
        ' receipt builders for the same repair number.
        Dim str = cabeceraTicket & DetallesTicket & totalesTicket

        If imprimirCodBarras = False Then
            str = str & vbCrLf & vbCrLf & vbCrLf & vbCrLf
        End If
        If LCase(impresora).Contains("generic") Then
            str = str & vbCrLf & vbCrLf
        End If

        If impresora.Length > 0 Then
            ' The same text is sent numCopias times, so zero or a negative count sends nothing.
            For i = 1 To numCopias
                imprimirTexto(str, impresora, secuenciaCorte, imprimirCodBarras, numVenta, Nothing, 0)
            Next
        End If
    End Sub

    Public Sub ImprimirAlbaran(ByVal impresora As String, ByVal numCaracteres As Integer, ByVal numVenta As Long, secuenciaCorte As String, puerto As String)

        If disTicketOnOff = True Then
            ' The custom path gets 0 for both entrega and cambio, with cabecera_albaran as the
            ' table name.
            ImprimirTicketOnOff(impresora, numCaracteres, secuenciaCorte, numVenta, "cabecera_albaran", 0, 0, If(IsNothing(logoTicket), Nothing, logoTicket.Image))
        Else
            Dim imprimirCodBarras As Boolean = ImpCodBarras()

            ' The second flag, True, is passed to the shared header and detail builders for
            ' delivery notes, and the totals come from CrearTotalesAlbaran.
            Dim str As String = CrearCabeceraTicket(numCaracteres, numVenta, numDecimales, False, True) & CrearDetallesTicket(numCaracteres, numVenta, numDecimales, False, True) & CrearTotalesAlbaran(numCaracteres, numVenta, numDecimales)

            If imprimirCodBarras = False Then
                str = str & vbCrLf & vbCrLf & vbCrLf & vbCrLf
            End If
            If LCase(impresora).Contains("generic") Then
                str = str & vbCrLf & vbCrLf
            End If

            If impresora.Length > 0 Then
                imprimirTexto(str, impresora, secuenciaCorte, imprimirCodBarras, numVenta, Nothing, 0)
            End If
        End If

    End Sub


    Private Sub ImprimirCodigoBarras(ByVal impresora As String, ByVal numVenta As Long)

        If impresora.Length > 0 Then
            If Not (LCase(impresora).Contains("generic")) Then
                ' codigoBarras is a shared field set before Print, because pd_PrintPageCodBarras
                ' reads it while drawing. Printers whose name contains "generic" are skipped.
                codigoBarras = AñadirCerosAcodBarras(numVenta.ToString())

                Dim pd As New PrintDocument
                AddHandler pd.PrintPage, AddressOf pd_PrintPageCodBarras
                pd.PrinterSettings.PrinterName = impresora
                Dim printController As New StandardPrintController
                ' StandardPrintController prints without the status dialog that PrintDocument
                ' shows by default.
                pd.PrintController = printController
                pd.Print()
                pd.Dispose()
            End If
        End If
    End Sub

    Public Sub ImprimirImagen(ByVal impresora As String, ByVal _imagen As Image)
        If impresora.Length > 0 Then
            If Not (LCase(impresora).Contains("generic")) Then
                Dim pd As New PrintDocument
                pd.PrinterSettings.PrinterName = impresora
                Dim printController As New StandardPrintController
                pd.PrintController = printController

                ' The image is passed through the shared imagen field, which pd_PrintImagen reads
                ' when the page is drawn.
                imagen = _imagen

                Dim ps As PaperSource
                ps = New PaperSource()
                ps.SourceName = "Receipt[No feed]"
                ps.RawKind = 276

                pd.DefaultPageSettings.PaperSource = ps
                AddHandler pd.PrintPage, AddressOf pd_PrintImagen
                pd.Print()
                pd.Dispose()
            End If
        End If
    End Sub

    Public Sub ImprimirTexto_Imagen(ByVal impresora As String, ByVal _imagen As Image, ByVal _PosImagen As Integer, ByVal texto As String)
        If impresora.Length > 0 Then
            If Not (LCase(impresora).Contains("generic")) Then
                ' The text, image and position go into shared fields before printing, because the
                ' page handlers read those fields rather than parameters. The image sits at X =
                ' _PosImagen, Y = 0.
                textoImpresion = texto
                imagen = _imagen
                pos_Imagen = New Point(_PosImagen, 0)
                Dim pd As New PrintDocument

                ' A non-zero AltoHoja sets a custom page height of AltoHoja × 39.3701 in PaperSize
                ' units, keeping the default width. AltoHoja 10 gives 393.701, which CInt rounds
                ' to 394.
                If AltoHoja <> 0 Then
                    Dim height As Single = AltoHoja * 39.3701
                    Dim width As Single = pd.DefaultPageSettings.PaperSize.Width
                    pd.DefaultPageSettings.PaperSize =
                        New PaperSize("", CInt(width), CInt(height))
                End If

                ' Both handlers subscribe to the same PrintPage event and run in the order added,
                ' on one page: pd_PrintImagen first, then pd_PrintPage.
                AddHandler pd.PrintPage, AddressOf pd_PrintImagen
                AddHandler pd.PrintPage, AddressOf pd_PrintPage

                pd.PrinterSettings.PrinterName = impresora
                Dim printController As New StandardPrintController
                pd.PrintController = printController
                pd.Print()
                pd.Dispose()
            End If
        End If
    End Sub

    Private Sub pd_PrintPageCodBarras(ByVal sender As Object, ByVal e As PrintPageEventArgs)

        Dim pfc As New Drawing.Text.PrivateFontCollection
        ' The barcode font is loaded from a file in the application folder on every page, and the
        ' first family of the collection is used.
        pfc.AddFontFile(Application.StartupPath & "\c39hrp24dhtt.ttf")

        Dim ff As FontFamily = pfc.Families(0)
        Dim f = New Font(ff, 35)

        Dim stringFormat As New StringFormat
        stringFormat.Alignment = StringAlignment.Center
        ' The value is wrapped in "*" on each side and drawn centred on half the printable width
        ' at size 35. With a printable width of 280, the centre is X = 140.
        Dim centro = e.PageSettings.PrintableArea.Width / 2

        e.Graphics.DrawString("*" & codigoBarras & "*", f, Brushes.Black, centro, 0, stringFormat)
        f.Dispose()
        pfc.Dispose()

    End Sub

End Class
