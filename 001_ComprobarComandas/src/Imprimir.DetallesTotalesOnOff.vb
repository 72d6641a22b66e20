' Builds the text body of a small-printer ticket for an invoice, credit note, delivery note or
' receipt: item lines, totals, discount, amount in words, tax breakdown and footer.
' CrearDetallesTotalesTicketOnOff first reads layout captions and switches from the confticket
' table. It then either reads one document's lines and header from the detail/header table pair
' chosen by its tabla argument, or fills in sample values when no document number is given. The
' Linea* helpers pad each field to a fixed width so every row fills the numCaracteres line width.
' Me.PrecioUnit is set at the start of each call and then read by every item line.
Partial Public Class Imprimir


#Region "imprimir factura peq impresora"

    ''' <summary>
    ''' Returns the whole body as one CRLF-separated string. numVenta is the document number, or -1
    ''' for a sample layout. entrega and cambio arrive already formatted. Sections are appended in a
    ''' fixed order: column headings, item lines, totals, payment and change, discount, amount in
    ''' words, tax breakdown, then either the signature block or the payment and closing texts, and
    ''' finally blank feed lines.
    ''' </summary>
    Private Function CrearDetallesTotalesTicketOnOff(ByVal numCaracteres As Integer, ByVal numVenta As Integer, ByVal numDecimales As Integer, ByVal tabla As String, ByVal entrega As String, ByVal cambio As String) As String
        Dim tablaCabecera As String = "cabecera_factura"
        Dim tablaDEtalle As String = "detalle_factura"
        Dim campoNumero As String = "num_Factura"
        Dim abono As Boolean = False
        ' Any tabla value other than the three listed keeps the invoice tables. albaran and boleta
        ' detail rows link through num_factura, while credit notes use num_abono.
        If tabla = "cabecera_abono" Then
            tablaCabecera = "cabecera_abono"
            tablaDEtalle = "detalle_abono"
            campoNumero = "num_abono"
            abono = True
        ElseIf tabla = "cabecera_albaran" Then
            tablaCabecera = "cabecera_albaran"
            tablaDEtalle = "detalle_albaran"
            campoNumero = "num_factura"
        ElseIf tabla = "cabecera_boleta" Then
            tablaCabecera = "cabecera_boleta"
            tablaDEtalle = "detalle_boleta"
            campoNumero = "num_factura"
        End If

        Dim texto As String = " " & vbCrLf
        Dim ennegrita As Boolean = False
        Dim utilizaSubtotal As Boolean = False
        Dim cuota As String = ""
        Dim totalFinal As String = ""
        Dim textoEntrega As String = ""
        Dim textoCambio As String = ""
        Dim mostrarTotalLetras As Boolean = False
        Dim DesgloseImpuestos As Boolean = False
        Dim nomImpuesto As String = ""
        Dim totalBase As String = ""
        Dim formaPagoCabecera As String = ""
        Dim razonFinal As String = ""
        Dim ImpuestoMsg As String = ""
        Dim comentarioFinal As String = ""
        Dim finTicket As Integer = 0
        Dim ponerCodBarrasDelante As Boolean = False
        Dim variasLineas As Boolean = False
        ' Reset before reading the configuration so a value from an earlier call does not carry
        ' over. It stays False if confticket has no row.
        Me.PrecioUnit = False
        Dim rDatosCabecera As OleDb.OleDbDataReader = bd.ConsultaBD("select * from confticket")
        If rDatosCabecera.Read() Then
            ennegrita = rDatosCabecera("ennegrita")
            utilizaSubtotal = rDatosCabecera("utilizaSubtotal")
            cuota = rDatosCabecera("cuota")
            totalFinal = rDatosCabecera("totalFinal")
            textoEntrega = rDatosCabecera("Entrega")
            textoCambio = rDatosCabecera("cambio")
            mostrarTotalLetras = rDatosCabecera("mostrarTotalLetras")
            ' -1 is the numeric value of True in VB. The unit-price column is turned on only when
            ' configured and the line is at least 32 characters wide.
            If rDatosCabecera("mostrarPunit") = -1 And numCaracteres >= 32 Then
                Me.PrecioUnit = True
            End If
            DesgloseImpuestos = rDatosCabecera("DesgloseImpuestos")
            nomImpuesto = rDatosCabecera("nomImpuesto")
            totalBase = rDatosCabecera("base")
            formaPagoCabecera = rDatosCabecera("formapago")
            razonFinal = rDatosCabecera("gracias")
            ImpuestoMsg = rDatosCabecera("impuestosincluidos")
            comentarioFinal = rDatosCabecera("comentarioFinal")
            finTicket = rDatosCabecera("lineasfinTicket")
            ponerCodBarrasDelante = CBool(rDatosCabecera("CodBarras_DescProducto"))
            variasLineas = CBool(rDatosCabecera("VariasLineas_DescProducto"))
            ' The heading row passes confticket's caption columns through the same LineaDetalles
            ' layout as the items, so the headings line up with the item columns.
            texto = texto & LineaDetalles(variasLineas, numCaracteres, rDatosCabecera("unidades"), " " & rDatosCabecera("descripcion"), rDatosCabecera("PUnitario"), rDatosCabecera("total"), Me.PrecioUnit) & vbCrLf
        End If
        rDatosCabecera.Close()
        texto = texto & CrearGuiones(numCaracteres) & vbCrLf

        ' si se indica num de factura, buscar los datos en la BD
        Dim totalSinIva As String = "88.888,88"
        Dim impuestos As String = "888,88"
        Dim descuento As String = ""
        Dim SumaTotalFactura As String = "88.888,88"
        Dim formaPago As String = "Xxxxxxx"
        Dim txtImpuesto As String = ""

        ' Only a number above -1 reads real data. Otherwise the placeholder amounts set just above
        ' and a sample item line are printed, as a preview of the layout.
        If numVenta > -1 Then
            formaPago = obtenerFormaPago(numVenta) 'obtener la forma de pago de la cabecera.
            'obtener el detalle del ticket
            Dim detalleTicket As String
            ' The join limits the rows to detail lines whose linking column equals numVenta.
            ' impuestoIncluido and tipoitem are selected but not read in the loop below.
            detalleTicket = "Select precio," & tablaDEtalle & ".impuesto, " & tablaDEtalle & ".codItem as codigo, precioUnitario,cantidad,descripcion,tipoitem, impuestoIncluido  " & _
                " from " & tablaDEtalle & " inner join " & tablaCabecera & " on " & tablaDEtalle & "." & campoNumero & " = " & tablaCabecera & ".numero  where " & campoNumero & " = " & numVenta
            Dim rDetalle As OleDb.OleDbDataReader = bd.ConsultaBD(detalleTicket)
            While rDetalle.Read()
                Dim precio As Double = rDetalle("precio")
                Dim precioUnitario As Double = rDetalle("precioUnitario")
                Dim nombre As String = rDetalle("descripcion")
                If ponerCodBarrasDelante Then
                    ' The barcode lookup uses the item code as a Long. An empty result leaves the
                    ' description without a prefix.
                    Dim CodigoNum As String = ObtenerCodBarras(CLng(rDetalle("codigo")))
                    nombre = IIf(CodigoNum.Length > 0, CodigoNum & " - ", "") & nombre
                End If
                texto = texto & LineaDetalles(variasLineas, numCaracteres, rDetalle("cantidad"), nombre, FormatNumber(precioUnitario, numDecimales, , , ), FormatNumber(precio, numDecimales, , , ), PrecioUnit) & vbCrLf
            End While
            rDetalle.Close()
            'obtener suma total y descuentos de la cabecera
            Dim rCabecera As OleDb.OleDbDataReader = bd.ConsultaBD("select * from " & tablaCabecera & " where numero = " & numVenta)
            If rCabecera.Read() Then

                SumaTotalFactura = FormatNumber(rCabecera("total"), numDecimales, , , )
                ' For a header with total 121 and impuesto 21, the base printed is 100 and the
                ' total 121.
                totalSinIva = FormatNumber(rCabecera("total") - rCabecera("impuesto"), numDecimales, , , )

                'factura de abono: total en negativo
                If LCase(tablaCabecera) = "cabecera_abono" Then
                    totalSinIva = FormatNumber(rCabecera("total") + rCabecera("impuesto"), numDecimales, , , )
                    SumaTotalFactura = FormatNumber(-rCabecera("total"), numDecimales, , , )
                End If

                impuestos = FormatNumber(rCabecera("impuesto"), numDecimales, , , )

                ' A discount line is produced only when the header discount is non-zero. It is
                ' printed later with a leading minus sign.
                If rCabecera("descuento") <> 0 Then
                    descuento = FormatNumber(rCabecera("descuento"), numDecimales, , , )
                End If
            End If
            rCabecera.Close()

        Else
            Dim nombre As String = "Xxxxxxx Yxxxxxxxxxxxxxxxxxxx Xxxxxxxxxxxxx Xxxxxxxxxxxxxxxxxxx"
            If ponerCodBarrasDelante Then nombre = "12345678912 - Xxxxxxx Yxxxxxxxxxxxxxxxxxxx Xxxxxxxxxxxxx Xxxxxxxxxxxxxxxxxxx"
            texto = texto & LineaDetalles(variasLineas, numCaracteres, "88", nombre, "8.888,88", "88.888,88", PrecioUnit) & vbCrLf
        End If
        texto = texto & CrearGuiones(numCaracteres) & vbCrLf


        '--- Crear las líneas de totales ---- 
        Dim lineaTot As String = ""
        'subtotal
        If utilizaSubtotal Then
            ' The subtotal block adds two rows: the base under the fixed label SubTotal, and the
            ' tax amount under the cuota caption.
            lineaTot = LineaExtremos(numCaracteres, "SubTotal", totalSinIva)
            texto = texto & AddTextoOnOff(lineaTot, numCaracteres, ennegrita, HorizontalAlignment.Left)
            lineaTot = LineaExtremos(numCaracteres, cuota, impuestos)
            texto = texto & AddTextoOnOff(lineaTot, numCaracteres, ennegrita, HorizontalAlignment.Left)
        End If
        'sumatotal
        lineaTot = LineaTotales(SumaTotalFactura, totalFinal)
        ' The total, payment and change rows use LineaTotales, whose amount is right-aligned in 13
        ' characters regardless of numCaracteres. They are passed -1 instead of a named alignment.
        texto = texto & AddTextoOnOff(lineaTot, numCaracteres, ennegrita, CType(-1, HorizontalAlignment))
        ' These are literal string comparisons. Only exactly "0" hides the payment row and only
        ' exactly "0,00" hides the change row, so the caller's formatting decides whether they
        ' appear.
        If entrega <> "0" Then 'no mostrar linea si no hay Entrega 
            lineaTot = LineaTotales(entrega, textoEntrega)
            texto = texto & AddTextoOnOff(lineaTot, numCaracteres, ennegrita, CType(-1, HorizontalAlignment))
        End If
        If cambio <> "0,00" Then 'no mostrar linea si no hay cambio 
            lineaTot = LineaTotales(cambio, textoCambio)
            texto = texto & AddTextoOnOff(lineaTot, numCaracteres, ennegrita, CType(-1, HorizontalAlignment))
        End If


        If descuento.Length > 0 Then
            texto = texto & CrearGuiones(numCaracteres) & vbCrLf
            lineaTot = LineaExtremos(numCaracteres, "Descuento Aplicado = ", "-" & descuento)
            texto = texto & AddTextoOnOff(lineaTot, numCaracteres, ennegrita, HorizontalAlignment.Left)
        End If

        If mostrarTotalLetras Then
            texto = texto & " " & vbCrLf
            ' EnLetras needs a plain decimal-point number. For example "1.234,50" becomes
            ' "1234.50" after the two replacements below.
            Dim totpendEnLetras As String = FormatNumber(SumaTotalFactura, numDecimales, , , ) 'no se puede pasar a letras el formato alemán
            totpendEnLetras = Replace(totpendEnLetras, ".", "") 'eliminar el punto de miles
            totpendEnLetras = Replace(totpendEnLetras, ",", ".") 'cambiar la coma de decimales por punto
            lineaTot = EnLetras(totpendEnLetras, Me.nomMoneda)
            ' The words are wrapped to the line width before being added left-aligned and never in
            ' bold.
            lineaTot = CortarTextoLargo(numCaracteres, lineaTot)

            texto = texto & AddTextoOnOff(lineaTot, numCaracteres, False, HorizontalAlignment.Left)
        End If


        ' -- IMPUESTOS ---
        If DesgloseImpuestos Then
            texto = texto & CrearGuiones(numCaracteres) & vbCrLf
            texto = texto & LineaDesglose(numCaracteres, nomImpuesto, totalBase, cuota) & vbCrLf
            ' Only -1 prints the sample breakdown row. Any other number queries the detail table.
            If numVenta = -1 Then
                ' crear ejemplo de desglose de impuestos para presupuestos
                txtImpuesto = LineaDesglose(numCaracteres, "XX %", "X.XXX,XX", "XX,XX") & vbCrLf
            Else
                Dim sqlImpuestos As String
                ' Grouping by both rate and the tax-included flag means a rate that has both
                ' included and excluded lines yields two rows.
                sqlImpuestos = "SELECT tipoimpuesto, Sum(" & tablaDEtalle & ".impuesto) as val_impuesto, sum(precio) as total, sum(" & tablaDEtalle & ".descuento) as totalDescuento, impuestoIncluido  " & _
                                " From " & tablaDEtalle & " inner join " & tablaCabecera & " on " & tablaDEtalle & "." & campoNumero & "=" & tablaCabecera & ".numero where " & tablaDEtalle & "." & campoNumero & " = " & numVenta & _
                                " group by tipoimpuesto,impuestoIncluido order by tipoimpuesto"
                Dim rImpuestos As OleDb.OleDbDataReader = bd.ConsultaBD(sqlImpuestos)
                While rImpuestos.Read()
                    Dim valImpuesto As Double = rImpuestos("val_impuesto")
                    Dim valBase As Double
                    ' With included tax, base is total minus tax: a 21% group with total 121 and
                    ' tax 21 gives base 100. Without it, the total 121 is itself the base.
                    If rImpuestos("impuestoincluido") = 0 Then ' IVA no Incluido
                        valBase = rImpuestos("total")
                    Else
                        valBase = rImpuestos("total") - valImpuesto
                    End If
                    ' Rounds to three decimals through a string round trip, so floating-point
                    ' residue such as 0.0000001 becomes 0 and that group is skipped by the check
                    ' below.
                    valBase = FormatNumber(valBase, 3)

                    If (valBase <> 0.0) Then
                        txtImpuesto = txtImpuesto & LineaDesglose(numCaracteres, rImpuestos("tipoimpuesto") & "%", FormatNumber(valBase, numDecimales, , , ), FormatNumber(valImpuesto, numDecimales, , , )) & vbCrLf
                    End If
                End While
                rImpuestos.Close()
            End If
            texto = texto & txtImpuesto
            texto = texto & CrearGuiones(numCaracteres) & vbCrLf
        End If

        'Espacio desde detalles hasta pie
        texto = texto & " " & vbCrLf

        ' Delivery notes get blank space, a signature label and a rule instead of the payment and
        ' closing texts.
        If LCase(tabla) = "cabecera_albaran" Then
            texto = texto & vbCrLf
            texto = texto & vbCrLf
            texto = texto & vbCrLf
            texto = texto & "Firma" & vbCrLf
            texto = texto & CrearGuiones(numCaracteres) & vbCrLf
            Dim fecha As String = DateTime.Now.ToShortDateString
            Dim hora As String = Format(DateTime.Now, "HH:mm")
            ' Left-pads the time so date plus time fill the line. With a 10-character date and a
            ' width of 32, "14:30" is padded to 22 characters.
            While hora.Length < numCaracteres - fecha.Length
                hora = " " & hora
            End While
            texto = texto & fecha & hora & vbCrLf
        Else

            'FORMA DE PAGO
            texto = texto & AddTextoOnOff(formaPagoCabecera & formaPago, numCaracteres, False, HorizontalAlignment.Center)
            'IMPUESTOS INCLUIDOS
            texto = texto & AddTextoOnOff(ImpuestoMsg, numCaracteres, False, HorizontalAlignment.Center)
            'RAZON SOCIAL
            texto = texto & AddTextoOnOff(razonFinal, numCaracteres, False, HorizontalAlignment.Center)
            'separador 
            texto = texto & " " & vbCrLf
            'comentario
            lineaTot = CortarTextoLargo(numCaracteres, comentarioFinal)
            ' The closing comment is wrapped to the line width first, so long text does not
            ' overflow the printer line.
            texto = texto & AddTextoOnOff(lineaTot, numCaracteres, False, HorizontalAlignment.Left)
        End If

        ' Adds finTicket extra feed lines. A value of 0 or less adds none.
        For n As Integer = 1 To finTicket
            'separador 
            texto = texto & vbCrLf
        Next
        Return texto
    End Function

    ''' <summary>
    ''' Lays out an item line with only quantity and name and no amounts. unidades is padded to at
    ''' least one character, and the name gets the rest of the line minus one space.
    ''' </summary>
    Private Function LineaDetallesEnvioAcocina(ByVal variasLineas As Boolean, ByVal numcaracteres As Integer, ByVal unidades As String, ByVal nombre As String) As String
        Dim resultado As String = ""
        'añadir desde derecha hasta izq. unidades 
        While Len(unidades) < 1
            unidades = unidades & " "
        End While

        'calcular espacios junto al nombre
        Dim espacios As Integer = numcaracteres - (Len(unidades) + 1)
        ' Names at least as long as the available width are either wrapped or truncated. Shorter
        ' names are padded with spaces to that width.
        If (Not Len(nombre) < espacios) Then   ' nombre > tamaño restante de linea 
            If variasLineas Then ' si permite un producto en más de una linea
                Dim anchoTexto As Integer = numcaracteres - Len(unidades)
                ' CortarTextoLargo wraps the name to the width after the quantity. Each piece is
                ' split at the line breaks, and any LF left in a piece is removed.
                Dim vargumentos As String() = CortarTextoLargo(anchoTexto, nombre).Split(vbCrLf)

                For l As Integer = 0 To vargumentos.Length - 1
                    Dim linea As String = vargumentos(l).Replace(vbLf, "")

                    If (l = 0) Then
                        'Primera linea
                        resultado = resultado & unidades & linea & vbCrLf
                        'Realiza las siguientes acciones si solo hay una linea
                        'la ultima
                        If (l = vargumentos.Length - 1) Then
                            linea = ""
                            While linea.Length < espacios
                                linea = linea & " "
                            End While
                            ' When wrapping produced a single piece, a further indented line of
                            ' spaces closes the item.
                            resultado = resultado & "   " & linea
                        End If

                        'primera indentado
                    Else
                        'últimas lineas
                        If linea.Length > espacios Then
                            resultado = resultado & "   " & linea & vbCrLf
                            'ultima linea
                            If (l = vargumentos.Length - 1) Then
                                linea = ""
                                While linea.Length < espacios
                                    linea = linea & " "
                                End While
                                resultado = resultado & "   " & linea
                            End If
                        Else
                            'ultima linea
                            While linea.Length < espacios
                                linea = linea & " "
                            End While
                            'ultima indentada
                            resultado = resultado & "   " & linea

                        End If
                    End If
                Next
            Else ' deshabilitar la separación en varias líneas.
                ' Without wrapping, the name is cut to one character less than the width and a
                ' space is appended, so the result keeps the full width.
                nombre = Mid(nombre, 1, espacios - 1) & " "
                resultado = unidades & nombre
            End If
        Else ' si hace falta añadir espacios
            While Len(nombre) < espacios ' añadir espacios de haber: tamañoLinea - oportos 
                nombre = nombre & " "
            End While
            resultado = unidades & nombre
        End If

        Return resultado
    End Function

    ''' <summary>
    ''' Same layout as LineaDetalles but with narrower columns: total right-aligned in at least 7
    ''' characters, quantity in 2, unit price in 6. A space separates the unit price from the total
    ''' on single-line items.
    ''' </summary>
    Private Function LineaDetallesNuevo(ByVal variasLineas As Boolean, ByVal numcaracteres As Integer, ByVal unidades As String, ByVal nombre As String, ByVal precioUnit As String, ByVal total As String, ByVal mostrarPunit As Boolean) As String
        Dim resultado As String = ""
        'añadir desde derecha hasta izq. el precio y el total según el max estimado
        While Len(total) < 7
            total = " " & total
        End While
        'añadir desde derecha hasta izq. unidades precio unitario y total
        While Len(unidades) < 2
            unidades = unidades & " "
        End While
        'añadir precioUnit y total según el maximo de Longitud ¿12 caracteres?
        If mostrarPunit = False Then
            precioUnit = ""
        Else
            While Len(precioUnit) < 6
                precioUnit = " " & precioUnit
            End While
        End If


        'calcular espacios junto al nombre
        Dim espacios As Integer = numcaracteres - (Len(total) + Len(unidades) + Len(precioUnit) + 1)
        ' The extra 1 reserves the separating space before the total. The row then totals
        ' numcaracteres: 2 + espacios + unit price + 1 + total.
        If (Not Len(nombre) < espacios) Then   ' nombre > tamaño restante de linea 
            If variasLineas Then ' si permite un producto en más de una linea
                Dim anchoTexto As Integer = numcaracteres - Len(unidades)
                Dim vargumentos As String() = CortarTextoLargo(anchoTexto, nombre).Split(vbCrLf)

                For l As Integer = 0 To vargumentos.Length - 1
                    Dim linea As String = vargumentos(l).Replace(vbLf, "")

                    If (l = 0) Then 'Primera linea
                        resultado = resultado & unidades & linea & vbCrLf
                        If (l = vargumentos.Length - 1) Then
                            'Realiza las siguientes acciones si solo hay una linea
                            'la ultima
                            linea = ""
                            While linea.Length < espacios
                                linea = linea & " "
                            End While
                            ' Wrapped items print the amounts on their last line after a 3-space
                            ' indent. With the 2-character quantity, that indent takes the place
                            ' of quantity plus separator, so the amounts keep their columns.
                            resultado = resultado & "   " & linea & precioUnit & total
                        End If
                        'primera indentado
                    Else
                        'últimas lineas
                        If linea.Length > espacios Then
                            resultado = resultado & "   " & linea & vbCrLf
                            'ultima linea
                            If (l = vargumentos.Length - 1) Then
                                linea = ""
                                While linea.Length < espacios
                                    linea = linea & " "
                                End While
                                resultado = resultado & "   " & linea & precioUnit & total
                            End If
                        Else
                            'ultima linea
                            While linea.Length < espacios
                                linea = linea & " "
                            End While
                            'ultima indentada
                            resultado = resultado & "   " & linea & precioUnit & total
                        End If
                    End If
                Next
            Else ' deshabilitar la separación en varias líneas.
                ' Without wrapping, the name is cut to one character less than its width plus a
                ' space, keeping the amounts in their columns.
                nombre = Mid(nombre, 1, espacios - 1) & " "
                resultado = unidades & nombre & precioUnit & " " & total
            End If
        Else ' si hace falta añadir espacios
            While Len(nombre) < espacios 'añadir espacios de haber: tamañoLinea - oportos 
                nombre = nombre & " "
            End While
            resultado = unidades & nombre & precioUnit & " " & total
        End If

        Return resultado

    End Function

    ''' <summary>
    ''' Builds one item row: quantity left-aligned in at least 3 characters, name, optional unit
    ''' price right-aligned in 9, total right-aligned in 12 (10 when the instance's numDecimales is
    ''' 0). For example, at width 40 with the unit price shown, the name gets 40 − (12 + 3 + 9) = 16
    ''' characters.
    ''' </summary>
    Private Function LineaDetalles(ByVal variasLineas As Boolean, ByVal numcaracteres As Integer, ByVal unidades As String, ByVal nombre As String, ByVal precioUnit As String, ByVal total As String, ByVal mostrarPunit As Boolean) As String
        Dim resultado As String = ""
        'tamaño minimo para que Ej: 2.888,00 imprima bien
        Dim tamMinTotal As Integer = 12
        'El Total sin decimales tiene 8 caracteres, + '.' de miles en impresión.
        If Me.numDecimales = 0 Then tamMinTotal = 10
        'añadir desde derecha hasta izq. el precio y el total según el max estimado
        While Len(total) < tamMinTotal
            total = " " & total
        End While
        'añadir desde derecha hasta izq. unidades precio unitario y total
        While Len(unidades) < 3
            unidades = unidades & " "
        End While
        'añadir precioUnit y total según el maximo de Longitud ¿12 caracteres?
        If mostrarPunit = False Then
            precioUnit = ""
        Else
            While Len(precioUnit) < 9
                precioUnit = " " & precioUnit
            End While
        End If


        'calcular espacios junto al nombre
        Dim espacios As Integer = numcaracteres - (Len(total) + Len(unidades) + Len(precioUnit))
        ' A name longer than its space is wrapped over several lines, or cut when wrapping is off.
        ' Otherwise it is padded with spaces so the amounts line up.
        If (Len(nombre) > espacios) Then   ' nombre > tamaño restante de linea
            If variasLineas Then ' si permite un producto en más de una linea
                Dim anchoTexto As Integer = numcaracteres - Len(unidades)
                ' The wrap width excludes only the quantity column. Intermediate pieces can
                ' therefore be wider than espacios and are printed on their own lines, with no
                ' amounts.
                Dim vargumentos As String() = CortarTextoLargo(anchoTexto, nombre).Split(vbCrLf)

                For l As Integer = 0 To vargumentos.Length - 1
                    Dim linea As String = vargumentos(l).Replace(vbLf, "")

                    If (l = 0) Then
                        'Primera linea
                        resultado = resultado & unidades & linea & vbCrLf
                        'Realiza las siguientes acciones si solo hay una linea
                        'la ultima
                        If (l = vargumentos.Length - 1) Then
                            linea = ""
                            While linea.Length < espacios
                                linea = linea & " "
                            End While
                            ' The amounts always go on the item's last line. The 3-space indent
                            ' matches the 3-character quantity column, so that line is also
                            ' numcaracteres wide.
                            resultado = resultado & "   " & linea & precioUnit & total
                        End If

                        'primera indentado
                    Else
                        'últimas lineas
                        If linea.Length > espacios Then
                            ' A piece wider than the name space gets its own indented line. If it
                            ' is the last piece, an extra padded line carries the unit price and
                            ' total.
                            resultado = resultado & "   " & linea & vbCrLf
                            'ultima linea
                            If (l = vargumentos.Length - 1) Then
                                linea = ""
                                While linea.Length < espacios
                                    linea = linea & " "
                                End While
                                resultado = resultado & "   " & linea & precioUnit & total
                            End If
                        Else
                            'ultima linea
                            While linea.Length < espacios
                                linea = linea & " "
                            End While
                            'ultima indentada
                            resultado = resultado & "   " & linea & precioUnit & total
                        End If
                    End If
                Next
            Else ' deshabilitar la separación en varias líneas.
                ' Without wrapping, the name is cut to exactly the remaining space, so the row
                ' stays at numcaracteres.
                nombre = Mid(nombre, 1, espacios)
                resultado = unidades & nombre & precioUnit & total
            End If
        Else ' si hace falta añadir espacios
            While nombre.Length < espacios
                nombre = nombre & " "
            End While
            resultado = unidades & nombre & precioUnit & total
        End If

        Return resultado
    End Function

    ''' <summary>
    ''' Puts the caption before the amount, with the amount right-aligned in at least 13 characters.
    ''' The row width does not depend on the ticket width.
    ''' </summary>
    Private Function LineaTotales(ByVal importe As String, ByVal texto As String)
        'añadir importe unitario y total según el estimado de Longitud
        While Len(importe) < 13
            importe = " " & importe
        End While
        Return texto & " " & importe
    End Function

    ''' <summary>
    ''' Pushes derecha to the right edge by left-padding it until both texts together fill
    ''' numcaracteres. For example, at width 32 "SubTotal" (8) plus "100,00" padded to 24. If izq
    ''' already fills the line, the two texts are simply joined.
    ''' </summary>
    Private Function LineaExtremos(ByVal numcaracteres As Integer, ByVal izq As String, ByVal derecha As String) As String
        'Añadir espacios entre 2textos para que cada extremo estén en la misma linea: izquierda y derecha
        While Len(derecha) < (numcaracteres - Len(izq))
            derecha = " " & derecha
        End While
        Return izq & derecha
    End Function


#End Region


End Class
