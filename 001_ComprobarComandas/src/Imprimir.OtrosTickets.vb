' Builds the text of several printed slips as strings of lines of a fixed character width joined
' with vbCrLf: sale totals with a debt-payment summary, totals with a per-rate tax breakdown and a
' signature area, an appointment slip, a discount voucher and a gift card. Each builder passes SQL
' text to bd.ConsultaBD, reads the OleDbDataReader it returns, and lines up labels and amounts by
' adding spaces in loops until a line reaches numCaracteres. Header and footer lines come from
' rows of datosimpresion chosen by numlinea. Every builder except CrearTicketCita ends by adding
' the number of blank lines that ObtenerNumLineasEnBlanco returns, and CrearTicketCita does the
' same. The small helpers at the end handle dash rules, truncation, wrapping and column layout for
' the builders.
Imports System.Data.OleDb
Imports System.Drawing.Printing
Partial Public Class Imprimir
    ''' <summary>
    ''' Builds the closing block for a sale in Cabecera_factura, plus two lines for the amount paid
    ''' today and the debt still pending. deudainicial and deudapagada do not reach the output. The
    ''' caller passes pagadohoy and pendienteporpagar already formatted, and they are printed
    ''' exactly as given.
    ''' </summary>
    Private Function CrearTotalesTicketCobroDeuda(ByVal numCaracteres As Integer, ByVal numVenta As Integer, ByVal numDecimales As Integer, ByVal deudainicial As String, ByVal deudapagada As String, ByVal pagadohoy As String, ByVal pendienteporpagar As String) As String
        Dim texto As String = ""
        'Líneas en blanco
        Dim lineasblanco As Integer
        Dim lector As OleDb.OleDbDataReader
        Dim txt_linea As String = ""
        Dim total As Double = 0.0
        ' The block opens with a full-width rule of dashes so it stands apart from what is printed
        ' above it.
        texto = CrearGuiones(numCaracteres) & vbCrLf
        '----------------------Cabecera_factura----------------------

        Dim tabla_cabecera As String = "Cabecera_factura"
        Dim consulta_cabecera As String = "Select * from " & tabla_cabecera & " where numero = " & numVenta
        Dim lector_cabecera As OleDb.OleDbDataReader
        lector_cabecera = bd.ConsultaBD(consulta_cabecera)
        ' If no header row matches numVenta, the surcharge, discount, total and split-payment
        ' lines are all left out, but the paid-today, pending-debt and footer lines are still
        ' printed.
        If lector_cabecera.Read = True Then
            total = lector_cabecera.Item("total")

            If Not IsDBNull(lector_cabecera.Item("recargo")) Then
                If lector_cabecera.Item("recargo") > 0 Then
                    Dim recargo As String
                    recargo = FormatNumber(lector_cabecera.Item("recargo"), numDecimales)
                    Dim txtrecargo As String
                    txtrecargo = " Recargo: "
                    ' Right-aligns the amount by padding the label on the right. With
                    ' numCaracteres 40 and the amount "2.50", the label grows to 36 characters, so
                    ' the line is exactly 40 wide. A label longer than numCaracteres minus the
                    ' amount's length is not padded at all, and the line comes out wider.
                    While txtrecargo.Length < numCaracteres - recargo.Length
                        txtrecargo &= " "
                    End While
                    texto &= txtrecargo & recargo & vbCrLf
                End If
            End If
            If Not IsDBNull(lector_cabecera.Item("descuento")) Then
                If lector_cabecera.Item("descuento") > 0 Then
                    Dim descuento As String
                    descuento = FormatNumber(lector_cabecera.Item("descuento"), numDecimales)
                    Dim txtdescuento As String
                    txtdescuento = " Descuento: "
                    While txtdescuento.Length < numCaracteres - descuento.Length
                        txtdescuento &= " "
                    End While
                    texto &= txtdescuento & descuento & vbCrLf
                End If
            End If
            Dim totales As String = FormatNumber(lector_cabecera.Item("total"), numDecimales)
            ' The "/" operator yields a Double, so an odd width gives a fractional limit. With
            ' numCaracteres 40 and the total "12.50", the amount is padded on the left to 14
            ' characters. With "Total:" in front that makes 20, and the second loop then pads on
            ' the left to 40. The label therefore starts at column 21 and the amount ends at the
            ' right edge.
            While totales.Length < numCaracteres / 2 - "Total:".Length
                totales = " " & totales
            End While
            totales = "Total:" & totales
            While totales.Length < numCaracteres
                totales = " " & totales
            End While
            texto &= totales & vbCrLf

            ' Only when pago equals 3 are the efectivo and tarjeta amounts printed, each on its
            ' own line and laid out like the total.
            If lector_cabecera.Item("pago") = 3 Then
                Dim efectivo As String = FormatNumber(lector_cabecera.Item("efectivo"), numDecimales)
                While efectivo.Length < numCaracteres / 2 - "Efectivo:".Length
                    efectivo = " " & efectivo
                End While
                efectivo = "Efectivo:" & efectivo
                While efectivo.Length < numCaracteres
                    efectivo = " " & efectivo
                End While
                texto &= efectivo & vbCrLf
                Dim tarjeta As String = FormatNumber(lector_cabecera.Item("tarjeta"), numDecimales)
                While tarjeta.Length < numCaracteres / 2 - "Tarjeta:".Length
                    tarjeta = " " & tarjeta
                End While
                tarjeta = "Tarjeta:" & tarjeta
                While tarjeta.Length < numCaracteres
                    tarjeta = " " & tarjeta
                End While
                texto &= tarjeta & vbCrLf
            End If
        End If
        texto &= vbCrLf
        ' The amount is joined straight after the colon with no space between them, so any space
        ' has to be part of the value passed in.
        txt_linea = TextoCentro("Pagado hoy:" & pagadohoy, numCaracteres)
        texto &= txt_linea & vbCrLf
        txt_linea = TextoCentro("Deuda pendiente por pagar:" & pendienteporpagar, numCaracteres)
        texto &= txt_linea & vbCrLf
        txt_linea = ""
        ' Rows 11 to 15 of datosimpresion each produce exactly one output line. If a row is
        ' missing or its contenido is null, txt_linea stays empty and a blank line is still
        ' emitted, so the footer always keeps the same height.
        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 11")
        If lector.Read() Then
            If Not IsDBNull(lector.Item("contenido")) Then
                txt_linea = GenerarLinea(lector.Item("contenido"), numVenta, numDecimales, False, False, False, False)
            End If
        End If
        txt_linea = TextoCentro(txt_linea, numCaracteres)
        texto &= txt_linea & vbCrLf

        txt_linea = ""
        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 12")
        If lector.Read() Then
            If Not IsDBNull(lector.Item("contenido")) Then
                txt_linea = GenerarLinea(lector.Item("contenido"), numVenta, numDecimales, False, False, False, False)
            End If
        End If
        txt_linea = TextoCentro(txt_linea, numCaracteres)
        texto &= txt_linea & vbCrLf

        txt_linea = ""
        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 13")
        If lector.Read() Then
            If Not IsDBNull(lector.Item("contenido")) Then
                txt_linea = GenerarLinea(lector.Item("contenido"), numVenta, numDecimales, False, False, False, False)
            End If
        End If
        txt_linea = TextoCentro(txt_linea, numCaracteres)
        texto &= txt_linea & vbCrLf

        txt_linea = ""
        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 14")
        If lector.Read() Then
            If Not IsDBNull(lector.Item("contenido")) Then
                txt_linea = GenerarLinea(lector.Item("contenido"), numVenta, numDecimales, False, False, False, False)
            End If
        End If
        txt_linea = TextoCentro(txt_linea, numCaracteres)
        texto &= txt_linea & vbCrLf

        txt_linea = ""
        lector = bd.ConsultaBD("select * from datosimpresion where numlinea = 15")
        If lector.Read() Then
            If Not IsDBNull(lector.Item("contenido")) Then
                txt_linea = GenerarLinea(lector.Item("contenido"), numVenta, numDecimales, False, False, False, False)
            End If
        End If
        txt_linea = TextoCentro(txt_linea, numCaracteres)
        texto &= txt_linea & vbCrLf

        txt_linea = ""
        ' All remaining rows from 16 upwards, except 18, are joined into one string with nothing
        ' between them and closed with a single vbCrLf. Any line breaks between them must come
        ' from the text that GenerarLinea returns.
        lector = bd.ConsultaBD("select * from datosimpresion where numlinea >= 16 and numlinea <> 18")
        While lector.Read
            If Not IsDBNull(lector.Item("contenido")) Then
                txt_linea &= GenerarLinea(lector.Item("contenido"), numVenta, numDecimales, False, False, False, False)
            End If
        End While
        texto &= txt_linea & vbCrLf
        lineasblanco = ObtenerNumLineasEnBlanco()
        For i As Integer = 1 To lineasblanco
            texto &= vbCrLf
        Next
        Return texto
    End Function
    ''' <summary>
    ''' Builds the closing block for a record in Cabecera_Albaran: one tax line per rate from
    ''' Detalle_Albaran, then IRPF, equivalence surcharge, discount and the total, followed by a
    ''' signature area and the current date and time.
    ''' </summary>
    Private Function CrearTotalesAlbaran(ByVal numCaracteres As Integer, ByVal numVenta As Integer, ByVal numDecimales As Integer) As String
        Dim texto As String = ""
        'Líneas en blanco
        Dim lineasblanco As Integer
        Dim lector As OleDb.OleDbDataReader
        Dim txt_linea As String = ""
        Dim total As Double = 0.0
        texto = CrearGuiones(numCaracteres) & vbCrLf

        '-------------------Detalle_Factura---------------------

        Dim queryLineas As String = ""
        Dim desgloseImpuestos As String = ""
        'Habrá tickects que no tengan líneas, p.e, si cuando se va a imprimir se ha entrado a una deuda antigua
        'En ese caso no apareceran importes
        queryLineas = "SELECT tipoimpuesto, Sum(impuesto) as val_impuesto, sum(precio) as total  From Detalle_Albaran where Detalle_Albaran.num_factura = " & numVenta & " group by tipoimpuesto order by tipoimpuesto"
        lector = bd.ConsultaBD(queryLineas)
        Dim valImpuesto As Double
        While lector.Read()
            valImpuesto = lector.Item("val_impuesto")
            ' Truncates to two decimals instead of rounding. For example, 3.456 becomes 345.6,
            ' which truncates to 345 and gives 3.45.
            valImpuesto = Math.Truncate(100 * valImpuesto) / 100
            Dim valBase As Double = lector.Item("total") - valImpuesto
            valBase = Math.Truncate(100 * valBase) / 100
            ' An empty base is passed, so the middle column of LineaDesglosesImpuestos is all
            ' spaces and only the name and the tax amount appear.
            desgloseImpuestos &= LineaDesglosesImpuestos(ObtenerNombreImpuesto() & " " & lector.Item("tipoimpuesto") & " %", "", FormatNumber(valImpuesto, numDecimales), numCaracteres) & vbCrLf
        End While
        texto &= desgloseImpuestos

        '-------------------Fin Detalle_Factura---------------------
        '----------------------Cabecera_factura----------------------

        Dim consulta_cabecera As String = "Select * from Cabecera_Albaran where numero = " & numVenta
        Dim lector_cabecera As OleDb.OleDbDataReader
        lector_cabecera = bd.ConsultaBD(consulta_cabecera)
        If lector_cabecera.Read = True Then
            total = lector_cabecera.Item("total")

            If Not IsDBNull(lector_cabecera.Item("irpf")) Then
                ' Any value other than zero is printed, negative ones included, whereas the
                ' discount below is shown only when it is greater than zero.
                If lector_cabecera.Item("irpf") <> 0 Then
                    Dim irpf As String = FormatNumber(lector_cabecera.Item("irpf"), numDecimales)
                    Dim txtIrpf As String
                    txtIrpf = "IRPF " & lector_cabecera.Item("Tipo_IRPF") & " %"
                    While txtIrpf.Length < numCaracteres - irpf.Length
                        txtIrpf &= " "
                    End While
                    texto &= txtIrpf & irpf & vbCrLf
                End If
            End If
            If Not IsDBNull(lector_cabecera.Item("RecEquivalencia")) Then
                If lector_cabecera.Item("RecEquivalencia") <> 0 Then
                    Dim RecEquivalencia As String = FormatNumber(lector_cabecera.Item("RecEquivalencia"), numDecimales)
                    Dim txtRecEquivalencia As String
                    txtRecEquivalencia = "Rec. Equiv " & lector_cabecera.Item("Tipo_RecEquivalencia") & " %"
                    While txtRecEquivalencia.Length < numCaracteres - RecEquivalencia.Length
                        txtRecEquivalencia &= " "
                    End While
                    texto &= txtRecEquivalencia & RecEquivalencia & vbCrLf
                End If
            End If
            If Not IsDBNull(lector_cabecera.Item("descuento")) Then
                If lector_cabecera.Item("descuento") > 0 Then
                    Dim descuento As String = FormatNumber(lector_cabecera.Item("descuento"), numDecimales)
                    Dim txtdescuento As String
                    txtdescuento = " Descuento: "
                    While txtdescuento.Length < numCaracteres - descuento.Length
                        txtdescuento &= " "
                    End While
                    texto &= txtdescuento & descuento & vbCrLf
                End If
            End If
            ' A short run of 11 dashes goes through TextoDerecha to set the total apart from the
            ' lines above it.
            texto &= TextoDerecha(CrearGuiones(11), numCaracteres) & vbCrLf

            Dim totales As String = FormatNumber(lector_cabecera.Item("total"), numDecimales)
            While totales.Length < numCaracteres / 2 - "Total:".Length
                totales = " " & totales
            End While
            totales = "Total:" & totales
            While totales.Length < numCaracteres
                totales = " " & totales
            End While
            texto &= totales & vbCrLf
        End If
        ' The three empty lines leave room to sign above the "Firma" label and the rule below it.
        texto &= vbCrLf
        texto &= vbCrLf
        texto &= vbCrLf
        texto &= "Firma" & vbCrLf
        texto &= CrearGuiones(numCaracteres) & vbCrLf

        txt_linea = DateTime.Now.ToShortDateString
        Dim txtHora As String = Format(Date.Now, "HH:mm")
        ' Pads the time on the left so that the date plus the time fill exactly numCaracteres.
        ' With a 10-character date and a width of 40, "HH:mm" is padded to 30, which puts the time
        ' flush right.
        While txtHora.Length < numCaracteres - txt_linea.Length 'La fecha tiene que caber en el alto
            txtHora = " " & txtHora
        End While
        txt_linea &= txtHora
        texto &= txt_linea & vbCrLf
        lineasblanco = ObtenerNumLineasEnBlanco()
        For i As Integer = 1 To lineasblanco
            texto &= vbCrLf
        Next
        Return texto
    End Function
    ''' <summary>
    ''' Builds an appointment slip for numCita. If the join of Agenda with Clientes, Servicios and
    ''' Empleados returns no row, the result contains only the trailing blank lines.
    ''' </summary>
    Private Function CrearTicketCita(ByVal numCaracteres As Integer, ByVal numCita As Long) As String
        Dim txt_total As String = ""
        'Líneas en blanco
        Dim lector As OleDb.OleDbDataReader
        Dim txt_linea As String = ""

        '----------------------Cita----------------------
        Dim query As String = "SELECT Agenda.num_cita, " & _
                       "       Agenda.Fecha, " & _
                       "       Agenda.Hora_Inicio, " & _
                       "       Clientes.Nombre as nomcli, " & _
                       "       Clientes.Apellidos as apecli, " & _
                       "       Empleados.Nombre as nomEmp, " & _
                       "       Empleados.Apellidos as apeEmp, " & _
                       "       Servicios.Nombre as nomServ " & _
                       " FROM ((Agenda INNER JOIN Clientes ON Agenda.Cliente = Clientes.Codigo) INNER JOIN Servicios ON Agenda.Servicio = Servicios.Codigo) INNER JOIN Empleados ON Agenda.Empleado = Empleados.Codigo" & _
                       " WHERE agenda.num_cita = " & numCita
        lector = bd.ConsultaBD(query)
        If lector.Read = True Then
            ' Header rows are the datosimpresion lines below 5, in ascending order. A row whose
            ' centred text is all blanks, whether null or empty, is skipped, so missing header
            ' lines take up no space.
            Dim lector2 = bd.ConsultaBD("Select * from datosimpresion where numlinea < 5 order by numlinea asc")
            Dim txt As String
            While lector2.Read
                txt = TextoCentro(IIf(IsDBNull(lector2.Item("contenido")), "", lector2.Item("contenido")), numCaracteres)
                If Trim(txt).Length > 0 Then
                    txt_total &= txt & vbCrLf
                End If
            End While
            txt_total &= vbCrLf
            txt_linea = "Cliente: " & lector.Item("nomcli") & " " & lector.Item("apecli")
            ' Each detail line is cut to numCaracteres instead of wrapped, so a long client or
            ' employee name loses its end.
            txt_total &= cortarTexto(txt_linea, numCaracteres) & vbCrLf
            txt_linea = "Fecha de cita: " & FormatDateTime(lector.Item("fecha"), DateFormat.ShortDate)
            txt_total &= cortarTexto(txt_linea, numCaracteres) & vbCrLf
            txt_linea = "Hora de cita: " & FormatDateTime(lector.Item("hora_inicio"), DateFormat.ShortTime)
            txt_total &= cortarTexto(txt_linea, numCaracteres) & vbCrLf
            txt_linea = "Sera atendido por: " & lector.Item("nomEmp") & " " & lector.Item("apeEmp")
            txt_total &= cortarTexto(txt_linea, numCaracteres) & vbCrLf
            txt_total &= vbCrLf
            txt_linea = TextoCentro("Servicios x realizar", numCaracteres)
            txt_total &= cortarTexto(txt_linea, numCaracteres) & vbCrLf
            txt_total &= CrearGuiones(numCaracteres) & vbCrLf
            ' The first row has already been read by the If above, so its service is printed here,
            ' and the loop that follows prints one further line for each extra row the join
            ' returns for the same appointment.
            txt_linea = lector.Item("nomServ")
            txt_total &= cortarTexto(txt_linea, numCaracteres) & vbCrLf
            While lector.Read
                txt_linea = lector.Item("nomServ")
                txt_total &= cortarTexto(txt_linea, numCaracteres) & vbCrLf
            End While
            txt_total &= CrearGuiones(numCaracteres) & vbCrLf

            query = "Select observaciones from intervalo"
            ' The lector variable is reused for the observaciones query, which is safe only
            ' because the service loop has already used up the previous reader.
            lector = bd.ConsultaBD(query)
            Dim longitud As System.Int32
            If lector.Read Then
                If Not IsDBNull(lector.Item("observaciones")) Then
                    If lector.Item("observaciones").ToString.Length > 0 Then
                        ' Long observaciones are split into pieces of numCaracteres with 1-based
                        ' Mid. With 50 characters and a width of 40, longitud 1 takes characters 1
                        ' to 40, longitud 41 takes 41 to 50, and longitud 81 stops the loop.
                        If lector.Item("observaciones").ToString.Length > numCaracteres Then
                            longitud = 1
                            While longitud <= lector.Item("observaciones").ToString.Length
                                txt_total &= Mid(lector.Item("observaciones"), longitud, numCaracteres) & vbCrLf
                                longitud += numCaracteres
                            End While
                        Else
                            txt_total &= lector.Item("observaciones") & vbCrLf
                        End If
                    End If
                End If
            End If
        End If
        'Rellenamos con espacios los blancos
        Dim lineasblanco = ObtenerNumLineasEnBlanco()
        For i As Integer = 1 To lineasblanco
            txt_total &= vbCrLf
        Next
        Return txt_total
    End Function
    ''' <summary>
    ''' Builds a discount voucher. The discount text sits centred inside a box of asterisks,
    ''' followed by the code, the usage conditions and, optionally, the validity dates. The discount
    ''' and the other values arrive already formatted as strings.
    ''' </summary>
    Private Function CrearValeDescuento(ByVal numCaracteres As Integer, ByVal descuento As String, ByVal fechahasta As String, ByVal numvale As String, ByVal minproxCompra As String) As String
        Dim texto As String = ""
        Dim cabecera As String = ""
        'Obtenemos el nombre del establecimiento
        Dim sql As String = "Select nombre from opciones"
        ' The establishment name from opciones is kept in texto and is used only inside the
        ' default conditions wording.
        Dim lector As OleDb.OleDbDataReader = bd.ConsultaBD(sql)
        If lector.Read = True Then
            texto = IIf(IsDBNull(lector.Item("nombre")), "", lector.Item("nombre"))
        End If
        Dim lector2 = bd.ConsultaBD("Select * from datosimpresion where numlinea < 5 order by numlinea asc")
        Dim txt As String
        While lector2.Read
            txt = TextoCentro(IIf(IsDBNull(lector2.Item("contenido")), "", lector2.Item("contenido")), numCaracteres)
            If Trim(txt).Length > 0 Then
                cabecera &= txt & vbCrLf
            End If
        End While
        cabecera &= vbCrLf
        cabecera &= TextoCentro("VALE DESCUENTO", numCaracteres) & vbCrLf
        ' The border is 25 asterisks and the inner rows have 23 characters between the two edge
        ' asterisks. The discount is fitted to 25 minus 2, which is 23, and wrapped in asterisks
        ' so that its row is as wide as the border.
        Dim bonitaesquina As String = "*************************"
        cabecera &= TextoCentro(bonitaesquina, numCaracteres) & vbCrLf
        cabecera &= TextoCentro("*                       *", numCaracteres) & vbCrLf
        Dim txtDescuento As String = descuento
        txtDescuento = TextoCentro(txtDescuento, bonitaesquina.Length - 2)
        txtDescuento = "*" & txtDescuento & "*"
        cabecera &= TextoCentro(txtDescuento, numCaracteres) & vbCrLf
        cabecera &= TextoCentro("*                       *", numCaracteres) & vbCrLf
        cabecera &= TextoCentro(bonitaesquina, numCaracteres) & vbCrLf
        cabecera &= TextoCentro("Codigo: " & numvale, numCaracteres) & vbCrLf
        Dim observaciones As String = ObtenerObsFinalesValeDescuento()
        ' When relaciones_fijas holds no custom text, a built-in wording is used, and its lines
        ' are not fitted to numCaracteres. Otherwise the custom text is wrapped to the width.
        If observaciones.Length = 0 Then
            cabecera &= "-Este vale solo podra " & vbCrLf
            cabecera &= "ser utilizado como parte de compras " & vbCrLf
            cabecera &= "realizadas en establecimientos " & vbCrLf & texto & vbCrLf
            cabecera &= vbCrLf
            ' minproxCompra must be text that CDbl can convert to a number, and the
            ' minimum-purchase condition appears only when that number is greater than zero.
            If (CDbl(minproxCompra) > 0) Then
                cabecera &= "-Solo se podra utilizar un" & vbCrLf
                cabecera &= "vale en compras superiores a " & vbCrLf & minproxCompra & vbCrLf
                cabecera &= vbCrLf
            End If
            cabecera &= "-Este vale no es canjeable " & vbCrLf & "en metalico" & vbCrLf
        Else
            cabecera &= CortarTextoLargo(numCaracteres, observaciones)
        End If
        cabecera &= vbCrLf


        ' An empty fechahasta leaves out the validity sentence, and its start date is always
        ' today's date.
        If fechahasta.Length > 0 Then
            cabecera &= "-La utilizacion de este vale descuento " & vbCrLf
            cabecera &= "sera del " & DateTime.Now.ToShortDateString & " al " & fechahasta & "." & vbCrLf
        End If

        Dim lineasblanco = ObtenerNumLineasEnBlanco()
        For i As Integer = 1 To lineasblanco
            cabecera &= vbCrLf
        Next
        Return cabecera
    End Function

    ''' <summary>
    ''' Builds a gift-card slip for numTarjetaRegalo, using the current balance and the expiry date
    ''' stored in tarjetas_regalo.
    ''' </summary>
    Private Function CrearTarjetaRegalo(ByVal numCaracteres As Integer, ByVal numTarjetaRegalo As Long) As String
        Dim texto As String = ""
        Dim cabecera As String = ""
        'Obtenemos el nombre del establecimiento
        Dim sql As String = "Select nombre from opciones"
        Dim lector As OleDb.OleDbDataReader = bd.ConsultaBD(sql)
        If lector.Read = True Then
            texto = IIf(IsDBNull(lector.Item("nombre")), "", lector.Item("nombre"))
        End If
        Dim lector2 = bd.ConsultaBD("Select * from datosimpresion where numlinea < 5 order by numlinea asc")
        Dim txt As String
        While lector2.Read
            txt = TextoCentro(IIf(IsDBNull(lector2.Item("contenido")), "", lector2.Item("contenido")), numCaracteres)
            If Trim(txt).Length > 0 Then
                cabecera &= txt & vbCrLf
            End If
        End While
        cabecera &= vbCrLf
        Dim importe As Double = 0
        ' The date 1 January 1900 marks the expiry as unknown. If no row is found, the amount
        ' stays at 0 and the condition below leaves out the validity sentence.
        Dim fechaHasta As New Date(1900, 1, 1)
        lector = bd.ConsultaBD("select * from tarjetas_regalo where num_Factura = " & numTarjetaRegalo)
        If lector.Read Then
            importe = lector.Item("importe_Actual")
            fechaHasta = lector.Item("hasta")
        End If
        cabecera &= TextoCentro("TARJETA REGALO", numCaracteres) & vbCrLf
        Dim bonitaesquina As String = "*************************"
        cabecera &= TextoCentro(bonitaesquina, numCaracteres) & vbCrLf
        cabecera &= TextoCentro("*                       *", numCaracteres) & vbCrLf
        ' numDecimales is not a parameter of this method, so it resolves to a member of Imprimir,
        ' unlike the totals builders, which receive it as an argument.
        Dim textoimporte As String = FormatNumber(importe, numDecimales)
        textoimporte = TextoCentro(textoimporte, bonitaesquina.Length - 2)
        textoimporte = "*" & textoimporte & "*"
        cabecera &= TextoCentro(textoimporte, numCaracteres) & vbCrLf
        cabecera &= TextoCentro("*                       *", numCaracteres) & vbCrLf
        cabecera &= TextoCentro(bonitaesquina, numCaracteres) & vbCrLf
        cabecera &= TextoCentro("Codigo: " & numTarjetaRegalo, numCaracteres) & vbCrLf
        Dim observaciones As String = ObtenerObsFinalesTRegalo()
        If observaciones.Length = 0 Then
            cabecera &= "-Esta Tarjeta Regalo solo podra " & vbCrLf
            cabecera &= "ser utilizado como parte de compras " & vbCrLf
            cabecera &= "realizadas en establecimientos " & vbCrLf & texto & vbCrLf
            cabecera &= vbCrLf
            ' This last default line has no vbCrLf of its own, so the vbCrLf after the If ends it.
            ' The voucher version, by contrast, ends with a blank line.
            cabecera &= "-Esta Tarjeta Regalo no es " & vbCrLf & "canjeable en metalico"
        Else
            cabecera &= CortarTextoLargo(numCaracteres, observaciones)
        End If
        cabecera &= vbCrLf

        If fechaHasta > New Date(1900, 1, 1) Then
            cabecera &= "-La utilizacion de esta " & vbCrLf
            cabecera &= "tarjeta regalo sera del " & vbCrLf & DateTime.Now.ToShortDateString & " al " & fechaHasta & "." & vbCrLf
        End If
        Dim lineasblanco = ObtenerNumLineasEnBlanco()
        For i As Integer = 1 To lineasblanco
            cabecera &= vbCrLf
        Next
        Return cabecera
    End Function
    ''' <summary>
    ''' Returns a string of exactly numCaracteres dashes, or an empty string when the width is zero
    ''' or less.
    ''' </summary>
    Private Function CrearGuiones(ByVal numCaracteres As Integer) As String
        Dim total As String = ""
        While total.Length < numCaracteres
            total = total & "-"
        End While
        Return total
    End Function
    ''' <summary>
    ''' Keeps only the first numCaracteres characters and returns shorter text unchanged.
    ''' </summary>
    Private Function cortarTexto(ByVal texto As String, ByVal numCaracteres As Integer) As String
        If texto.Length > numCaracteres Then
            Return texto.Substring(0, numCaracteres)
        Else
            Return texto
        End If
    End Function
    ''' <summary>
    ''' Lays out a three-column line with the name padded on the right to 40% of the width and the
    ''' base and the amount padded on the left to 30% each. The comparisons are against Doubles, so
    ''' every column rounds up to a whole character.
    ''' </summary>
    Private Function LineaDesglosesImpuestos(ByVal nombre As String, ByVal base As String, ByVal impuesto As String, ByVal numCaracteres As Integer) As String

        While Len(nombre) < (numCaracteres * 0.4)
            nombre = nombre & " "
        End While
        While Len(base) < (numCaracteres * 0.3)
            base = " " & base
        End While
        While Len(impuesto) < (numCaracteres * 0.3)
            impuesto = " " & impuesto
        End While
        Dim desgloseImpuesto As String = nombre & base & impuesto
        'Por alguna extraña razon, a veces el combo de desgloses de impuestos es
        'Sobrepasa el ancho maximo asignado (aunque el asignado luego (totales) no)
        If desgloseImpuesto.Length > numCaracteres Then
            Dim caractEsceso As Integer = desgloseImpuesto.Length - numCaracteres
            Dim contador As Integer = 1
            While contador <= caractEsceso
                'Elimino primero los espacios que haya en la base
                If Mid(base, 1, 1) = " " Then
                    base = Mid(base, 2)
                End If
                contador += 1
            End While
            desgloseImpuesto = nombre & base & impuesto
        End If
        Return desgloseImpuesto
    End Function
    Private Function ObtenerNombreImpuesto() As String
        ' If Opciones has no row or nomImpuesto is null, the name falls back to "IVA".
        Dim nombreIm As String = "IVA" 'Si no se encuentra es un "IVA"
        Dim SelectOpc As String = "Select nomImpuesto from Opciones"
        Dim oledbreader As OleDb.OleDbDataReader = bd.ConsultaBD(SelectOpc)
        If oledbreader.Read = True Then
            If Not IsDBNull(oledbreader.Item("nomImpuesto")) Then
                nombreIm = oledbreader.Item("nomImpuesto")
            End If
        End If
        Return nombreIm
    End Function
    Private Function TieneDeuda(ByVal numVenta As Long) As Boolean
        Dim deuda As Boolean = False
        Return deuda
    End Function
    Private Function obtenerFormaPago(ByVal numventa As Long) As String
        Dim formapago As String = ""
        ' Gets the name of the payment method for a sale by joining Cabecera_Factura.Pago to
        ' FormaPago.Codigo. It returns an empty string when there is no match or the name is null.
        Dim consulta As String = "SELECT FormaPago.Nombre" & vbCrLf & _
                            "                            FROM Cabecera_Factura INNER JOIN FormaPago ON Cabecera_Factura.Pago = FormaPago.Codigo" & vbCrLf & _
                            "                            WHERE Cabecera_Factura.Numero=" & numventa
        Dim lector As OleDbDataReader = bd.ConsultaBD(consulta)
        If lector.Read() Then
            formapago = IIf(IsDBNull(lector.Item("nombre")), "", lector.Item("nombre"))
        End If
        Return formapago
    End Function
    ''' <summary>
    ''' Reads the custom voucher wording kept under the key 'ObsValeDescuento'. An empty result
    ''' makes CrearValeDescuento use its built-in text.
    ''' </summary>
    Private Function ObtenerObsFinalesValeDescuento() As String
        Dim observaciones As String = ""
        Dim sql As String = "Select datoa from relaciones_fijas where indice = 'ObsValeDescuento'"
        Dim lector As OleDb.OleDbDataReader = bd.ConsultaBD(sql)
        If lector.Read = True Then
            If Not IsDBNull(lector.Item("datoa")) Then
                observaciones = lector.Item("datoa")
            End If
        End If
        Return observaciones
    End Function
    ''' <summary>
    ''' Wraps text that may contain several lines, handling each line on its own through CorteTexto.
    ''' It then removes the final two characters, which are the vbCrLf that CorteTexto added after
    ''' the last piece, so the caller controls the line end.
    ''' </summary>
    Private Function CortarTextoLargo(ByVal numcaracteres As Integer, ByVal texto As String) As String
        Dim textoFinal As String = ""
        If texto.Contains(vbCrLf) Then
            ' CorteTexto removes a leading line feed, which takes care of pieces that still begin
            ' with LF after this split.
            Dim textos() As String = texto.Split(vbCrLf)
            For Each txt As String In textos
                textoFinal &= CorteTexto(numcaracteres, txt)
            Next
        Else
            textoFinal &= CorteTexto(numcaracteres, texto)
        End If
        If textoFinal.Length > 2 Then
            textoFinal = textoFinal.Substring(0, textoFinal.Length - 2)
        End If
        Return textoFinal
    End Function
    ''' <summary>
    ''' Breaks one line into chunks of numCaracteres, each followed by vbCrLf. Empty input returns
    ''' an empty string, and a single line feed at the start is dropped first.
    ''' </summary>
    Private Function CorteTexto(ByVal numCaracteres As Integer, ByVal texto As String) As String
        Dim TextoFinal As String = ""
        If texto.Length > 0 Then
            Dim pos As Integer = 1
            If Asc(texto(0)) = 10 Then
                texto = texto.Substring(1)
            End If
            If texto.Length > numCaracteres Then
                ' Mid is 1-based while Substring is 0-based, hence pos - 1. With a width of 10 and
                ' 25 characters, the chunks are 1 to 10, 11 to 20 and the last 5. When the last
                ' piece is taken, pos is set past the end of the text, which ends the loop.
                TextoFinal &= Mid(texto, pos, numCaracteres) & vbCrLf
                pos = numCaracteres + 1
                While pos <= texto.Length
                    If texto.Substring(pos - 1).Length > numCaracteres Then
                        TextoFinal &= Mid(texto, pos, numCaracteres) & vbCrLf
                        pos += numCaracteres
                    Else
                        TextoFinal &= texto.Substring(pos - 1) & vbCrLf
                        pos = texto.Length + 1
                    End If
                End While
            Else
                TextoFinal &= texto & vbCrLf
            End If
        End If
        Return TextoFinal
    End Function
    ''' <summary>
    ''' Reads the custom gift-card wording kept under 'ObsTarjetaRegalo'. An empty result makes
    ''' CrearTarjetaRegalo use its built-in text.
    ''' </summary>
    Private Function ObtenerObsFinalesTRegalo() As String
        Dim observaciones As String = ""
        Dim sql As String = "Select datoa from relaciones_fijas where indice = 'ObsTarjetaRegalo'"
        Dim lector As OleDb.OleDbDataReader = bd.ConsultaBD(sql)
        If lector.Read = True Then
            If Not IsDBNull(lector.Item("datoa")) Then
                observaciones = lector.Item("datoa")
            End If
        End If
        Return observaciones
    End Function
End Class
