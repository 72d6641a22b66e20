' Builds the closing text blocks of printed receipts as plain strings joined with vbCrLf. It
' covers the repair-slip detail and observations, the gift-receipt comment, the totals block for
' sales and credit notes (abono), and the totals block for boleta documents. Each builder reads
' its figures through bd.ConsultaBD and formats amounts with FormatNumber to numDecimales places.
' It right-aligns label/amount pairs by padding with spaces up to numCaracteres. Every builder
' ends with the count of blank lines from ObtenerNumLineasEnBlanco, so that single setting
' controls the tail of every receipt built here.
Imports System.Drawing.Printing

Partial Public Class Imprimir

    ''' <summary>
    ''' Returns two lines for one repair number: "Prenda: " followed by the products of every row
    ''' whose tipo_venta is "P", and "Arreglo: " followed by the products of every other row.
    ''' Products are appended with no separator, so rows "Falda" (P) and "Bajo" (S) give "Prenda:
    ''' Falda" and "Arreglo: Bajo". Two P rows "A" and "B" would give "Prenda: AB". numCaracteres
    ''' does not take part, so these lines are not wrapped to the paper width.
    ''' </summary>
    Private Function CrearDetallesTicketResguardoArreglo(ByVal numCaracteres As Integer, _
                                                     ByVal numArreglo As Long) As String
        Dim cadena As String = ""
        Dim cadenaPrendas As String = "Prenda: "
        Dim cadenaArreglos As String = "Arreglo: "
        Dim consulta As String = "Select producto, tipo_venta from detalle_factura where num_arreglo = " & numArreglo
        Dim respBD As OleDb.OleDbDataReader = bd.ConsultaBD(consulta)
        While respBD.Read
            If respBD.Item("tipo_venta") = "P" Then
                cadenaPrendas = cadenaPrendas & respBD.Item("producto")
            Else
                cadenaArreglos = cadenaArreglos & respBD.Item("producto")
            End If
        End While

        ' Both lines are emitted even when the query returns no rows, leaving just the two labels.
        cadena = cadena & cadenaPrendas & vbCrLf
        cadena = cadena & cadenaArreglos & vbCrLf


        Return cadena
    End Function


    ''' <summary>
    ''' Returns a dashed rule, an "Observaciones:" heading, and the observation text of the repair
    ''' wrapped to numCaracteres characters per line, followed by the configured trailing blank
    ''' lines.
    ''' </summary>
    Private Function CrearTotalesTicketTicketResguardoArreglo(ByVal numCaracteres As Integer, _
                                                     ByVal numArreglo As Long) As String
        Dim cadena As String = ""

        cadena = CrearGuiones(numCaracteres) & vbCrLf
        cadena = cadena & "Observaciones:" & vbCrLf

        Dim textoObservaciones As String = ""
        ' Only detail rows of sale type 'S' are joined with the repair's observation record, so
        ' garments sold as type "P" never contribute text here.
        Dim consulta As String = "Select detalle_factura.producto, " & _
                                "       arreglos_productos.observaciones  " & _
                                " from arreglos_productos inner join detalle_factura on detalle_factura.num_arreglo = arreglos_productos.num_arreglo " & _
                                " where arreglos_productos.num_arreglo = " & numArreglo & _
                                "   and tipo_venta = 'S'"
        Dim respBd As OleDb.OleDbDataReader = bd.ConsultaBD(consulta)
        ' Each row overwrites textoObservaciones, so when several rows match only the last one
        ' read is printed. The query has no ORDER BY, so which row comes last is up to the
        ' database.
        While respBd.Read
            textoObservaciones = respBd.Item("producto") & " -> " & respBd.Item("observaciones")
        End While

        ' i is a 1-based position for Mid, and Substring(i - 1) converts it to 0-based. Example
        ' with numCaracteres 10 and a 25-character text: characters 1-10 are printed and i becomes
        ' 11. The remaining 15 characters exceed 10, so characters 11-20 are printed and i becomes
        ' 21. The remaining 5 are printed whole and i becomes 26, which ends the loop.
        Dim i As Integer = 1
        If textoObservaciones.Length > numCaracteres Then
            cadena = cadena & Mid(textoObservaciones, i, numCaracteres) & vbCrLf
            i = numCaracteres + 1
            While i <= textoObservaciones.Length
                If textoObservaciones.Substring(i - 1).Length > numCaracteres Then
                    cadena = cadena & Mid(textoObservaciones, i, numCaracteres) & vbCrLf
                    i = i + numCaracteres
                Else
                    cadena = cadena & textoObservaciones.Substring(i - 1) & vbCrLf
                    i = textoObservaciones.Length + 1
                End If
            End While

        Else
            ' A text no longer than the width, including an empty one when nothing matched, is
            ' printed as a single line.
            cadena = cadena & textoObservaciones & vbCrLf
        End If

        Dim numLineasEnBlanco As Integer = ObtenerNumLineasEnBlanco()
        For i = 1 To numLineasEnBlanco
            cadena = cadena & vbCrLf
        Next

        Return cadena
    End Function


    ''' <summary>
    ''' Fetches the configurable gift-receipt comment and hands it to CortarTextoLargo together with
    ''' the width. The configured trailing blank lines are then added after it.
    ''' </summary>
    Private Function CrearTotalesTicketRegalo(ByVal numCaracteres As Integer)
        Dim cadena As String = ""
        Dim comentarioRegalo As String = ""

        ' The query joins the datoa and otros columns into one column named comentario, so the
        ' stored comment can be split across both fields.
        Dim consulta As String = "Select datoa & otros as comentario " & _
                                 "from relaciones_fijas where indice = 'ComentarioTicketRegalo'"
        Dim resp As OleDb.OleDbDataReader = bd.ConsultaBD(consulta)
        ' With no configuration row, an empty string is passed to CortarTextoLargo.
        If resp.Read Then
            comentarioRegalo = resp.Item("comentario")
        End If

        cadena = CortarTextoLargo(numCaracteres, comentarioRegalo)

        Dim numLineasEnBlanco As Integer = ObtenerNumLineasEnBlanco()
        For i As Integer = 1 To numLineasEnBlanco
            cadena = cadena & vbCrLf
        Next

        Return cadena
    End Function

    ''' <summary>
    ''' Builds the totals section for a sale, or for a credit note when abono is True. A numVenta of
    ''' -1 or less prints an "XXX,XX" placeholder total instead of real figures. albaran is only
    ''' forwarded to GenerarLinea. entrega and devolucion are the cash given and the change as text;
    ''' they are printed only for non-credit documents.
    ''' </summary>
    Private Function CrearTotalesTicket(ByVal numCaracteres As Integer, _
                                        ByVal numVenta As Integer, _
                                        ByVal numDecimales As Integer, _
                                        ByVal abono As Boolean, _
                                        ByVal albaran As Boolean, _
                                        Optional ByVal entrega As String = "", _
                                    Optional ByVal devolucion As String = "") As String
        Dim cadena As String = ""
        Dim resp As OleDb.OleDbDataReader
        Dim totalVenta As Double = 0
        Dim textoImpuestos As String = ""
        ' The section always starts with a full-width dashed rule, whatever branch follows.
        cadena = CrearGuiones(numCaracteres) & vbCrLf
        If numVenta > -1 Then
            Dim totalSuplidos As Double = 0
            Dim resultadoDesglose As String = ""

            textoImpuestos = LineaDesglosesImpuestos("Tipo " & ObtenerNombreImpuesto(), "Base", "Cuota", numCaracteres) & vbCrLf
            Dim consulta As String = ""

            ' Grouping by both tipoimpuesto and impuestoIncluido yields one row per combination,
            ' so the same rate can appear twice when some lines include tax and others do not.
            consulta = "SELECT tipoimpuesto," & _
                                " Sum(detalle_factura.impuesto) as val_impuesto," & _
                                " sum(precio) as total," & _
                                " impuestoIncluido " & _
                            " From detalle_Factura inner join cabecera_factura" & _
                                               " on detalle_factura.num_factura = cabecera_Factura.numero " & _
                            " where detalle_Factura.num_factura = " & numVenta & _
                            " group by tipoimpuesto,impuestoIncluido order by tipoimpuesto"
            ' For credit notes the query is replaced by one of the same shape over the abono
            ' tables, so the loop below reads the same columns either way.
            If abono = True Then
                consulta = "SELECT tipoimpuesto," & _
                                    " Sum(detalle_abono.impuesto) as val_impuesto," & _
                                    " sum(precio) as total," & _
                                    " impuestoIncluido " & _
                                " From detalle_abono inner join cabecera_abono" & _
                                   " on detalle_abono.num_abono = cabecera_abono.numero " & _
                                " where detalle_abono.num_abono = " & numVenta & _
                                " group by tipoimpuesto,impuestoIncluido order by tipoimpuesto"
            End If
            resp = bd.ConsultaBD(consulta)
            Dim val_impuesto As Double
            Dim val_base As Double
            Dim val_suplidos As Double
            While resp.Read
                val_impuesto = resp.Item("val_impuesto")
                ' Tax is rounded half away from zero, so 1.125 with 2 decimals becomes 1.13 rather
                ' than the banker's 1.12.
                val_impuesto = Math.Round(val_impuesto, numDecimales, MidpointRounding.AwayFromZero)
                val_base = resp.Item("total")
                ' When tax is included in the price, the rounded tax is taken off the total to get
                ' the base. Example: total 12.10, tax 2.10 gives a base of 10.00. Otherwise the
                ' total already is the base.
                If resp.Item("impuestoincluido") = 0 Then
                    val_base = resp.Item("total")
                Else
                    val_base = resp.Item("total") - val_impuesto
                End If
                ' The base is truncated to two decimals whatever numDecimales says, so 12.349
                ' prints as 12.34.
                val_base = Math.Truncate(100 * val_base) / 100
                ' The net amount summed into totalSuplidos subtracts the unrounded tax column, so
                ' it can differ slightly from the printed base.
                val_suplidos = resp.Item("total")
                If resp.Item("impuestoIncluido") = True Then
                    val_suplidos = resp.Item("total") - resp.Item("val_impuesto")
                End If
                totalSuplidos = totalSuplidos + val_suplidos
                ' resultadoDesglose holds one line per row with the tax name, rate and cuota only.
                ' It is printed directly under the net total.
                resultadoDesglose = resultadoDesglose & _
                                 LineaDesglosesImpuestos(ObtenerNombreImpuesto() & " " & resp.Item("tipoimpuesto") & " %", "", FormatNumber(val_impuesto, numDecimales), numCaracteres) & vbCrLf


                textoImpuestos = textoImpuestos & _
                                 LineaDesglosesImpuestos(resp.Item("tipoimpuesto") & " %", FormatNumber(val_base, numDecimales), _
                                                         FormatNumber(val_impuesto, numDecimales), numCaracteres) & vbCrLf
            End While


            Dim cadCabVenta As String = ""
            cadCabVenta = "Total Neto"
            ' UCase makes the country check case-insensitive, so "ecuador" also switches the label
            ' to "Subtotal".
            If UCase(paisEmp) = "ECUADOR" Then
                cadCabVenta = "Subtotal"
            End If

            ' The net total is the sum of the per-row net amounts, rounded the same way as the
            ' tax.
            cadena = cadena & LineaDesglosesImpuestos(cadCabVenta, "", Math.Round(totalSuplidos, numDecimales, MidpointRounding.AwayFromZero), numCaracteres) & vbCrLf
            cadena = cadena & resultadoDesglose

            Dim cadenaCabecera As String = "Cabecera_factura"
            If abono = True Then
                cadenaCabecera = "Cabecera_Abono"
            End If
            ' The header row supplies the printed total and the extra charges. If it is missing,
            ' totalVenta stays 0 and no IRPF, discount or total lines appear.
            resp = bd.ConsultaBD("Select * from " & cadenaCabecera & " where numero = " & numVenta)
            If resp.Read Then
                totalVenta = resp.Item("total")
                Dim txtIrpf As String

                ' The IRPF line appears only when the column is non-null and non-zero. The label
                ' is padded so the amount ends at column numCaracteres. With width 32 and amount
                ' "1,50" the label grows to 28 characters, and a longer label is left uncut.
                If Not IsDBNull(resp.Item("irpf")) Then
                    If resp.Item("irpf") <> 0 Then
                        Dim porIrpf As String

                        porIrpf = FormatNumber(resp.Item("irpf"), numDecimales)
                        txtIrpf = "IRPF " & resp.Item("Tipo_IRPF") & " %"
                        While txtIrpf.Length < numCaracteres - porIrpf.Length
                            txtIrpf = txtIrpf & " "
                        End While
                        cadena = cadena & txtIrpf & porIrpf & vbCrLf
                    End If
                End If

                ' Equivalence surcharge uses the same layout rule as IRPF and reuses the txtIrpf
                ' variable for its label.
                If Not IsDBNull(resp.Item("RecEquivalencia")) Then
                    If resp.Item("RecEquivalencia") <> 0 Then
                        Dim porRec As String

                        porRec = FormatNumber(resp.Item("RecEquivalencia"), numDecimales)
                        txtIrpf = "Rec. Equiv " & resp.Item("Tipo_RecEquivalencia") & " %"
                        While txtIrpf.Length < numCaracteres - porRec.Length
                            txtIrpf = txtIrpf & " "
                        End While
                        cadena = cadena & txtIrpf & porRec & vbCrLf
                    End If
                End If

                ' Discount is shown only when strictly positive. Its label starts with a space.
                If Not IsDBNull(resp.Item("descuento")) Then
                    If resp.Item("descuento") > 0 Then
                        Dim valorDesc As String = FormatNumber(resp.Item("descuento"), numDecimales)
                        Dim txtDesc As String = " Descuento: "

                        While txtDesc.Length < numCaracteres - valorDesc.Length
                            txtDesc = txtDesc & " "
                        End While
                        cadena = cadena & txtDesc & valorDesc & vbCrLf
                    End If
                End If

                cadena = cadena & TextoDerecha(CrearGuiones(11), numCaracteres) & vbCrLf


                Dim totalVer As String
                ' The printed total comes from the header row, not from the sums above. For credit
                ' notes a minus sign is put in front of it.
                totalVer = FormatNumber(resp.Item("total"), numDecimales)
                If abono = True Then
                    totalVer = "-" & totalVer
                End If
                ' Layout takes two passes: the amount is left-padded until "Total:" plus amount
                ' fills half the width, then the whole text is left-padded to full width.
                ' numCaracteres / 2 is a Double. With width 40 and "25,00" the amount grows to 14
                ' characters, the text to 20, then to 40. With width 41 the amount grows to 15,
                ' because padding stops only once the length reaches 14.5.
                While totalVer.Length < numCaracteres / 2 - "Total:".Length
                    totalVer = " " & totalVer
                End While
                totalVer = "Total:" & totalVer
                While totalVer.Length < numCaracteres
                    totalVer = " " & totalVer
                End While
                cadena = cadena & totalVer & vbCrLf

            End If
        Else
            ' Without a sale number the same two-pass layout is applied to the fixed "XXX,XX"
            ' placeholder.
            Dim totalVer As String
            totalVer = "XXX,XX"
            While totalVer.Length < numCaracteres / 2 - "Total:".Length
                totalVer = " " & totalVer
            End While
            totalVer = "Total:" & totalVer
            While totalVer.Length < numCaracteres
                totalVer = " " & totalVer
            End While
            cadena = cadena & totalVer & vbCrLf
        End If
        ' Payment lines are skipped entirely for credit notes, and otherwise printed only when
        ' entrega is not empty.
        If abono = False Then
            If entrega.Length > 0 Then
                Dim valorEntrega, valorDevolucion As String
                valorEntrega = entrega
                While valorEntrega.Length < numCaracteres / 2 - "Entrega:".Length
                    valorEntrega = " " & valorEntrega
                End While
                valorEntrega = "Entrega:" & valorEntrega
                While valorEntrega.Length < numCaracteres
                    valorEntrega = " " & valorEntrega
                End While
                cadena = cadena & valorEntrega & vbCrLf

                valorDevolucion = "0"
                ' entrega is converted to a number for this comparison and subtraction, so it must
                ' hold numeric text. A total of 25 with entrega "20" prints "Deuda:" with 5.
                ' Otherwise "Cambio:" prints devolucion exactly as passed in. Both branches size
                ' their padding from the 7-character "Cambio:" label.
                If totalVenta > entrega Then
                    valorDevolucion = totalVenta - entrega
                    While valorDevolucion.Length < numCaracteres / 2 - "Cambio:".Length
                        valorDevolucion = " " & valorDevolucion
                    End While
                    valorDevolucion = "Deuda:" & valorDevolucion
                Else
                    valorDevolucion = devolucion
                    While valorDevolucion.Length < numCaracteres / 2 - "Cambio:".Length
                        valorDevolucion = " " & valorDevolucion
                    End While
                    valorDevolucion = "Cambio:" & valorDevolucion
                End If

                While valorDevolucion.Length < numCaracteres
                    valorDevolucion = " " & valorDevolucion
                End While
                cadena = cadena & valorDevolucion & vbCrLf

            End If
            ' The breakdown block is framed by a blank line and two dashed rules. Without a sale
            ' number textoImpuestos is empty, so only the two rules appear.
            resp = bd.ConsultaBD("select contenido from datosimpresion where numlinea = 10 and contenido = 'Impuestos: <Impuesto> '")
            If resp.Read Then
                cadena = cadena & vbCrLf
                cadena = cadena & CrearGuiones(numCaracteres) & vbCrLf
                cadena = cadena & textoImpuestos
                cadena = cadena & CrearGuiones(numCaracteres) & vbCrLf

            End If

        End If

        Dim texto As String = ""
        resp = bd.ConsultaBD("select * from datosimpresion where numlinea = 11")
        If resp.Read Then
            If Not IsDBNull(resp.Item("contenido")) Then
                texto = GenerarLinea(resp.Item("contenido"), numVenta, numDecimales, abono, albaran, False, False)
            End If
        End If
        texto = TextoCentro(texto, numCaracteres)
        cadena = cadena & texto & vbCrLf

        texto = ""
        resp = bd.ConsultaBD("select * from datosimpresion where numlinea = 12")
        If resp.Read Then
            If Not IsDBNull(resp.Item("contenido")) Then
                texto = GenerarLinea(resp.Item("contenido"), numVenta, numDecimales, abono, albaran, False, False)
            End If
        End If
        texto = TextoCentro(texto, numCaracteres)
        cadena = cadena & texto & vbCrLf
        texto = ""
        resp = bd.ConsultaBD("select * from datosimpresion where numlinea = 13")
        If resp.Read Then
            If Not IsDBNull(resp.Item("contenido")) Then
                texto = GenerarLinea(resp.Item("contenido"), numVenta, numDecimales, abono, albaran, False, False)
            End If
        End If
        texto = TextoCentro(texto, numCaracteres)
        cadena = cadena & texto & vbCrLf

        texto = ""
        resp = bd.ConsultaBD("select * from datosimpresion where numlinea = 14")
        If resp.Read Then
            If Not IsDBNull(resp.Item("contenido")) Then
                texto = GenerarLinea(resp.Item("contenido"), numVenta, numDecimales, abono, albaran, False, False)
            End If
        End If
        texto = TextoCentro(texto, numCaracteres)
        cadena = cadena & texto & vbCrLf

        texto = ""
        resp = bd.ConsultaBD("select * from datosimpresion where numlinea = 15")
        If resp.Read Then
            If Not IsDBNull(resp.Item("contenido")) Then
                texto = GenerarLinea(resp.Item("contenido"), numVenta, numDecimales, abono, albaran, False, False)
            End If
        End If
        texto = TextoCentro(texto, numCaracteres)
        cadena = cadena & texto & vbCrLf

        If abono = False Then
            texto = ""
            resp = bd.ConsultaBD("select * from datosimpresion where numlinea = 16")
            If resp.Read Then
                If Not IsDBNull(resp.Item("contenido")) Then
                    texto = IIf(IsDBNull(resp.Item("contenido")), "", resp.Item("contenido"))
                    If texto.Length > 0 Then
                        texto = texto.Replace(vbCrLf, "")

                        cadena = cadena & vbCrLf
                        If texto.Length > numCaracteres Then
                            Dim ind As Integer = 1
                            While ind <= texto.Length
                                cadena = cadena & Mid(texto, ind, numCaracteres) & vbCrLf
                                ind = ind + numCaracteres
                            End While

                        Else
                            cadena = cadena & texto & vbCrLf
                        End If


                    End If
                End If
            End If
        End If


        ' The configured blank lines are added last, after the footer.
        Dim numLineasEnBlanco As Integer = ObtenerNumLineasEnBlanco()
        For i As Integer = 1 To numLineasEnBlanco
            cadena = cadena & vbCrLf
        Next

        Return cadena
    End Function

    ''' <summary>
    ''' Builds the totals section for a boleta from detalle_Boleta and cabecera_boleta. It differs
    ''' from CrearTotalesTicket in four ways: rates are grouped by tipoimpuesto alone, tax is
    ''' truncated rather than rounded, only the tax cuota per rate is printed, and there is no
    ''' credit-note or payment handling.
    ''' </summary>
    Private Function CrearTotalesBoleta(ByVal numCaracteres As Integer, _
                                        ByVal numVenta As Integer, _
                                        ByVal numDecimales As Integer, _
                                        Optional ByVal entrega As String = "", _
                                    Optional ByVal devolucion As String = "") As String
        Dim cadena As String = ""
        Dim resp As OleDb.OleDbDataReader
        Dim totalVenta As Double = 0
        cadena = CrearGuiones(numCaracteres) & vbCrLf
        If numVenta > -1 Then
            Dim textoImpuestos As String = ""
            Dim consulta As String = ""

            consulta = "SELECT tipoimpuesto," & _
                                " Sum(impuesto) as val_impuesto," & _
                                " sum(precio) as total " & _
                            " From detalle_Boleta" & _
                            " where detalle_Boleta.num_factura = " & numVenta & _
                            " group by tipoimpuesto order by tipoimpuesto"

            resp = bd.ConsultaBD(consulta)
            Dim val_impuesto As Double
            Dim val_base As Double
            While resp.Read
                val_impuesto = resp.Item("val_impuesto")
                ' Truncation drops digits past the second decimal, so 1.239 prints as 1.23 and
                ' never rounds up.
                val_impuesto = Math.Truncate(100 * val_impuesto) / 100
                val_base = resp.Item("total") - val_impuesto
                val_base = Math.Truncate(100 * val_base) / 100
                ' Each rate produces one line with the tax name, rate and cuota, placed directly
                ' under the opening rule.
                textoImpuestos = textoImpuestos & _
                                 LineaDesglosesImpuestos(ObtenerNombreImpuesto() & " " & resp.Item("tipoimpuesto") & " %", "", FormatNumber(val_impuesto, numDecimales), numCaracteres) & vbCrLf


            End While

            cadena = cadena & textoImpuestos
            ' IRPF, surcharge, discount and total use the same right-aligned layout as the ticket
            ' totals. If no header row exists, those lines are omitted.
            resp = bd.ConsultaBD("Select * from cabecera_boleta where numero = " & numVenta)
            If resp.Read Then
                totalVenta = resp.Item("total")
                Dim txtIrpf As String

                If Not IsDBNull(resp.Item("irpf")) Then
                    If resp.Item("irpf") <> 0 Then
                        Dim porIrpf As String

                        porIrpf = FormatNumber(resp.Item("irpf"), numDecimales)
                        txtIrpf = "IRPF " & resp.Item("Tipo_IRPF") & " %"
                        While txtIrpf.Length < numCaracteres - porIrpf.Length
                            txtIrpf = txtIrpf & " "
                        End While
                        cadena = cadena & txtIrpf & porIrpf & vbCrLf
                    End If
                End If

                If Not IsDBNull(resp.Item("RecEquivalencia")) Then
                    If resp.Item("RecEquivalencia") <> 0 Then
                        Dim porRec As String

                        porRec = FormatNumber(resp.Item("RecEquivalencia"), numDecimales)
                        txtIrpf = "Rec. Equiv " & resp.Item("Tipo_RecEquivalencia") & " %"
                        While txtIrpf.Length < numCaracteres - porRec.Length
                            txtIrpf = txtIrpf & " "
                        End While
                        cadena = cadena & txtIrpf & porRec & vbCrLf
                    End If
                End If

                If Not IsDBNull(resp.Item("descuento")) Then
                    If resp.Item("descuento") > 0 Then
                        Dim valorDesc As String = FormatNumber(resp.Item("descuento"), numDecimales)
                        Dim txtDesc As String = " Descuento: "

                        While txtDesc.Length < numCaracteres - valorDesc.Length
                            txtDesc = txtDesc & " "
                        End While
                        cadena = cadena & txtDesc & valorDesc & vbCrLf
                    End If
                End If


                cadena = cadena & TextoDerecha(CrearGuiones(11), numCaracteres) & vbCrLf
                Dim totalVer As String
                totalVer = FormatNumber(resp.Item("total"), numDecimales)
                While totalVer.Length < numCaracteres / 2 - "Total:".Length
                    totalVer = " " & totalVer
                End While
                totalVer = "Total:" & totalVer
                While totalVer.Length < numCaracteres
                    totalVer = " " & totalVer
                End While
                cadena = cadena & totalVer & vbCrLf

            End If
        End If


        Dim texto As String = ""
        resp = bd.ConsultaBD("select * from datosimpresion where numlinea = 11")
        If resp.Read Then
            If Not IsDBNull(resp.Item("contenido")) Then
                texto = GenerarLinea(resp.Item("contenido"), numVenta, numDecimales, False, False, False, False)
            End If
        End If
        texto = TextoCentro(texto, numCaracteres)
        cadena = cadena & texto & vbCrLf

        texto = ""
        resp = bd.ConsultaBD("select * from datosimpresion where numlinea = 12")
        If resp.Read Then
            If Not IsDBNull(resp.Item("contenido")) Then
                texto = GenerarLinea(resp.Item("contenido"), numVenta, numDecimales, False, False, False, False)
            End If
        End If
        texto = TextoCentro(texto, numCaracteres)
        cadena = cadena & texto & vbCrLf
        texto = ""
        resp = bd.ConsultaBD("select * from datosimpresion where numlinea = 13")
        If resp.Read Then
            If Not IsDBNull(resp.Item("contenido")) Then
                texto = GenerarLinea(resp.Item("contenido"), numVenta, numDecimales, False, False, False, False)
            End If
        End If
        texto = TextoCentro(texto, numCaracteres)
        cadena = cadena & texto & vbCrLf

        texto = ""
        resp = bd.ConsultaBD("select * from datosimpresion where numlinea = 14")
        If resp.Read Then
            If Not IsDBNull(resp.Item("contenido")) Then
                texto = GenerarLinea(resp.Item("contenido"), numVenta, numDecimales, False, False, False, False)
            End If
        End If
        texto = TextoCentro(texto, numCaracteres)
        cadena = cadena & texto & vbCrLf

        texto = ""
        resp = bd.ConsultaBD("select * from datosimpresion where numlinea = 15")
        If resp.Read Then
            If Not IsDBNull(resp.Item("contenido")) Then
                texto = GenerarLinea(resp.Item("contenido"), numVenta, numDecimales, False, False, False, False)
            End If
        End If
        texto = TextoCentro(texto, numCaracteres)
        cadena = cadena & texto & vbCrLf

        texto = ""
        ' Every configured line numbered 16 or above except 18 is run through GenerarLinea.
        ' Results are appended with no separator or centering and finished with a single vbCrLf.
        ' The query has no ORDER BY, so their order depends on the database.
        resp = bd.ConsultaBD("select * from datosimpresion where numlinea >= 16 and numlinea <> 18")
        While resp.Read
            If Not IsDBNull(resp.Item("contenido")) Then
                texto = texto & GenerarLinea(resp.Item("contenido"), numVenta, numDecimales, False, False, False, False)
            End If
        End While
        cadena = cadena & texto & vbCrLf

        Dim numLineasEnBlanco As Integer = ObtenerNumLineasEnBlanco()
        For i As Integer = 1 To numLineasEnBlanco
            cadena = cadena & vbCrLf
        Next

        Return cadena

    End Function


    ''' <summary>
    ''' Returns how many blank lines end every receipt built in this file, read from the daton
    ''' column of the NumLineasEnBlancoFinalTicket setting in relaciones_fijas. A missing row, a
    ''' null value or an empty value all give 0, so receipts then end right after their last text
    ''' line.
    ''' </summary>
    Friend Function ObtenerNumLineasEnBlanco() As Integer

        Dim numLineas As Integer = 0
        Dim resp As OleDb.OleDbDataReader = bd.ConsultaBD("select daton from relaciones_fijas where indice = 'NumLineasEnBlancoFinalTicket'")
        If resp.Read Then
            If Not IsDBNull(resp.Item("daton")) Then
                If resp.Item("daton").ToString.Length > 0 Then
                    ' The stored value is converted implicitly to Integer, so it must hold numeric
                    ' text.
                    numLineas = resp.Item("daton")
                End If
            End If
        End If
        Return numLineas
    End Function

End Class
