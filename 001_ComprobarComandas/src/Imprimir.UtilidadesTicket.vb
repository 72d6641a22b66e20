' Builds receipt and kitchen-order output and sends it to printers. GenerarLinea expands a
' template line by passing each <...> tag to cObtenerDato, which reads the sale header from a
' table chosen by the sale kind, joins the client, and returns the tag's text; TextoCentro and
' TextoDerecha fit text to a column width. imprimirTexto sends an optional image, then the text,
' then either a barcode or the cut sequence through RawPrinterHelper. ImprimirTicket hands off to
' ImprimirTicketOnOff, and imprimirEnvioCocina stores its arguments in instance fields before
' PrintDocument.Print raises pd_ImprimirCocinaPD, which reads them. Settings come through
' bd.ConsultaBD.
Imports System.Drawing.Printing



Partial Public Class Imprimir

#Region "Utilidades relacionadas con el ticket"
    ''' <summary>
    ''' Splits secuencia on "|" and uses up to five fields as decimal character codes, sending them
    ''' as one raw string. A missing or non-numeric field gives Val 0, so Chr(0) is sent in its
    ''' place: "27|105" sends Chr(27), Chr(105) and then three Chr(0).
    ''' </summary>
    Public Sub CortarTicket(ByVal impresora As String, ByVal secuencia As String, ByVal puerto As String)
        Dim c1 As String = ""
        Dim c2 As String = ""
        Dim c3 As String = ""
        Dim c4 As String = ""
        Dim c5 As String = ""

        ' Each field is read only if the split array reaches that index, so shorter sequences keep
        ' "" in the remaining variables.
        If UBound(Split(secuencia, "|")) >= 0 Then
            c1 = Split(secuencia, "|")(0)
        End If
        If UBound(Split(secuencia, "|")) >= 1 Then
            c2 = Split(secuencia, "|")(1)
        End If
        If UBound(Split(secuencia, "|")) >= 2 Then
            c3 = Split(secuencia, "|")(2)
        End If

        If UBound(Split(secuencia, "|")) >= 3 Then
            c4 = Split(secuencia, "|")(3)
        End If

        If UBound(Split(secuencia, "|")) >= 4 Then
            c5 = Split(secuencia, "|")(4)

        End If
        RawPrinterHelper.SendStringToPrinter(impresora, Chr(CInt(Val(c1))) & Chr(CInt(Val(c2))) & Chr(CInt(Val(c3))) & Chr(CInt(Val(c4))) & Chr(CInt(Val(c5))))

    End Sub

    ''' <summary>
    ''' Returns True only when datoa for ImprimirCodBarrasFinalTicket equals "SI". A missing row or
    ''' any other value gives False. The reader is closed before returning.
    ''' </summary>
    Friend Function ImpCodBarras() As Boolean
        Dim consulta As String = "Select datoa from relaciones_fijas where indice = 'ImprimirCodBarrasFinalTicket'"

        Dim dr As OleDb.OleDbDataReader = bd.ConsultaBD(consulta)
        If dr.Read = True Then
            ImpCodBarras = IIf(dr("datoa") = "SI", True, False)
        Else
            ImpCodBarras = False
        End If
        dr.Close()
    End Function

    ''' <summary>
    ''' Cuts text longer than numCaracteres from the end, then pads one space on the right and one
    ''' on the left per pass until the width is reached. Any odd space therefore goes on the right:
    ''' "ABC" at width 8 becomes two spaces, "ABC", three spaces.
    ''' </summary>
    Private Function TextoCentro(ByVal texto As String, ByVal numCaracteres As Integer) As String
        Dim tx As String = ""
        Dim caracteres As Integer = texto.Length
        If caracteres > numCaracteres Then
            Dim numcar As Integer = caracteres - numCaracteres
            tx = texto.Remove(numCaracteres, numcar)
        Else
            tx = texto
        End If
        caracteres = (numCaracteres - tx.Length) \ 2
        While tx.Length < numCaracteres
            tx &= " "
            If tx.Length < numCaracteres Then
                tx = " " + tx
            End If
        End While
        Return tx
    End Function

    ''' <summary>
    ''' Cuts text to numCaracteres, then left-pads it with spaces so it ends at the column edge.
    ''' "12,50" at width 8 becomes three spaces followed by "12,50".
    ''' </summary>
    Private Function TextoDerecha(ByVal texto As String, ByVal numCaracteres As Integer) As String
        Dim tx As String = ""
        Dim caracteres As Integer = texto.Length
        Dim numcar As Integer
        If caracteres > numCaracteres Then
            numcar = caracteres - numCaracteres
            tx = texto.Remove(numCaracteres, numcar)
        Else
            tx = texto
        End If
        caracteres = numCaracteres - tx.Length
        For c = 1 To caracteres
            tx = " " & tx
        Next
        Return tx
    End Function

    ''' <summary>
    ''' Splits the line on spaces. A word starting with "&lt;" opens a tag, and the following words
    ''' are joined with single spaces until one ends with "&gt;"; the whole tag is then resolved by
    ''' cObtenerDato. Plain words are added with a leading space, but tag values are not, so "Total:
    ''' &lt;TOTAL&gt;" becomes "Total:" followed directly by the total. Entregado and Cambio always
    ''' resolve to "0,00" on this path.
    ''' </summary>
    Private Function GenerarLinea(ByVal cadena As String, ByVal numVenta As Long, ByVal numdecimales As Integer, ByVal abono As Boolean, ByVal albaran As Boolean, Optional ByVal Boleta As Boolean = False, Optional ByVal venta_Temporal As Boolean = False) As String
        Dim etiqueta As String = ""
        Dim enEtiqueta As Boolean

        Dim encontrado As Boolean = False

        enEtiqueta = False
        Dim cadenafinal As String = ""

        ' On an abono, the whole line holding <Nro Venta> is replaced by the number and today's
        ' date, so no tags remain. Because that replacement removes the tag, the albaran and
        ' boleta checks below then find nothing to match.
        If abono And InStr(cadena, "<Nro Venta>") <> 0 Then
            cadena = "Abono: " & numVenta & "    " & DateTime.Now.ToShortDateString
        End If

        ' Keeps the text from "<Nro Venta" onward and replaces what comes before it with "Albaran:
        ' ". "Factura: <Nro Venta>" becomes "Albaran: <Nro Venta>", and the tag is still resolved
        ' below.
        If albaran And InStr(cadena, "<Nro Venta>") <> 0 Then
            Dim Elimina As String = Mid(cadena, 1, cadena.IndexOf("<Nro Venta"))
            cadena = "Albaran: " & Mid(cadena, Elimina.Length + 1)
        End If

        ' Same whole-line replacement as for abonos, but with the "Boleta: " prefix.
        If Boleta And InStr(cadena, "<Nro Venta>") <> 0 Then
            cadena = "Boleta: " & numVenta & "    " & DateTime.Now.ToShortDateString
        End If

        Dim p() As String = Split(cadena, " ")
        For a = 0 To UBound(p)


            If EsPrincipioEtiqueta(p(a)) = True Then
                enEtiqueta = True
                etiqueta = p(a)
                If EsFinEtiqueta(p(a)) = True Then
                    Dim etiquetacadena As String = cObtenerDato(etiqueta, numVenta, numdecimales, abono, albaran, Boleta, "0,00", "0,00", venta_Temporal)
                    cadenafinal += etiquetacadena
                    ' If the client name or CIF resolves to blank, the text built so far is
                    ' dropped, so a line such as "CIF: <CIF del Cliente>" prints empty. The
                    ' comparison needs the exact tag spelling.
                    If (etiqueta = "<Nombre del Cliente>" Or etiqueta = "<CIF del Cliente>") And etiquetacadena.Trim.Length = 0 Then
                        cadenafinal = ""
                    End If
                    enEtiqueta = False
                End If
            Else
                If enEtiqueta = True Then
                    etiqueta = etiqueta & " " & p(a)
                    If EsFinEtiqueta(p(a)) = True Then
                        Dim etiquetacadena As String = cObtenerDato(etiqueta, numVenta, numdecimales, abono, albaran, Boleta, "0,00", "0,00", venta_Temporal)
                        cadenafinal += etiquetacadena
                        If (etiqueta = "<Nombre del Cliente>" Or etiqueta = "<CIF del Cliente>") And etiquetacadena.Trim.Length = 0 Then
                            cadenafinal = ""
                        End If
                        enEtiqueta = False
                    End If
                Else
                    cadenafinal += " " & p(a)
                    encontrado = True
                End If
            End If

        Next
        ' Plain words each add a leading space, so the first character is removed when it is a
        ' space.
        If Left(cadenafinal, 1) = " " Then
            cadenafinal = Mid(cadenafinal, 2)
        End If
        ' On abonos, cObtenerDato prefixes the payment method with "Devolucion / ". Any line
        ' containing that prefix is blanked, so the payment line is not printed.
        If abono = True Then
            If cadenafinal.Contains("Devolucion / ") = True Then
                cadenafinal = ""
            End If

        End If
        Return cadenafinal


    End Function

    ''' <summary>
    ''' Only the first character is checked. A one-word tag such as "&lt;fecha&gt;" is both a start
    ''' and an end.
    ''' </summary>
    Private Function EsPrincipioEtiqueta(ByVal cadena As String) As Boolean
        If Left(cadena, 1) = "<" Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function EsFinEtiqueta(ByVal cadena As String) As Boolean
        If Right(cadena, 1) = ">" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Resolves one tag per call and queries the header again on every call. With numVenta -1, the
    ''' number becomes 99999 and the fixed defaults are returned without a query. Later flags
    ''' override earlier ones when choosing the table: temporal, then boleta, then albaran, then
    ''' abono, then cabecera_factura. Tags are matched without regard to case, and an unknown tag
    ''' returns "".
    ''' </summary>
    Private Function cObtenerDato(ByVal cadena As String, ByVal numVenta As Long, ByVal numdecimales As Integer, ByVal abono As Boolean, ByVal albaran As Boolean, ByVal boleta As Boolean, Optional ByVal entrega As String = "0,00", Optional ByVal devolucion As String = "0,00", Optional ByVal Venta_temporal As Boolean = False) As String
        Dim fecha As String = Format(DateTime.Now, "dd/MM/yy")
        Dim hora As String = DateTime.Now.ToShortTimeString
        Dim empleado As String = "Xxxxx Xxxxx"
        Dim nombrecliente As String = "Yyyy Yyyyy"
        Dim cifcliente As String = "8888888A"
        Dim direccionCliente As String = "Paseo Europa 7"
        Dim impuesto As String = "0,00"
        Dim total As String = "XXX,XX"
        Dim formapago As String = "Efectivo"


        If numVenta = -1 Then
            numVenta = 99999
        Else
            'Obtener datos del encabezado:
            Dim TablaConsultar As String
            TablaConsultar = "cabecera_factura"
            If abono = True Then
                TablaConsultar = "Cabecera_Abono"
            End If

            If albaran = True Then
                TablaConsultar = "Cabecera_Albaran"
            End If
            If boleta = True Then
                TablaConsultar = "Cabecera_Boleta"
            End If
            If Venta_temporal = True Then
                TablaConsultar = "Cabecera_Factura_Temp"
            End If
            ' The left join keeps the header when the client code has no match. The client columns
            ' then come back as DBNull and fall back to the values below.
            Dim consulta As String = "Select " & TablaConsultar & ".*, " &
            "      clientes.nombre as nomcli,  " &
            "       clientes.cif as nifcli, " &
            "       clientes.Direccion_Fact   " &
            "from " & TablaConsultar & " left join clientes on " & TablaConsultar & ".cliente = clientes.codigo  " &
            " where numero = " & numVenta
            Dim dr As OleDb.OleDbDataReader = bd.ConsultaBD(consulta)
            If dr.Read = True Then

                If albaran = True Then
                    fecha = Format(dr("fecha"), "dd/MM/yy")
                Else
                    fecha = Format(dr("fecha"), "dd/MM/yy")

                End If

                empleado = obtenerNomEmpleadoXCodigo(dr("empleado"))
                ' A sale with no matching client prints "Cliente Generico", while the CIF and
                ' address become "".
                nombrecliente = IIf(IsDBNull(dr("nomcli")) = True, "Cliente Generico", dr("nomcli"))
                cifcliente = IIf(IsDBNull(dr("nifcli")) = True, "", dr("nifcli"))
                direccionCliente = IIf(IsDBNull(dr("Direccion_Fact")) = True, "", dr("Direccion_Fact"))
                ' Amounts are formatted with the caller's numdecimales, for example 2 decimals
                ' gives "12,50" under a comma-decimal culture.
                impuesto = FormatNumber(dr("impuesto"), numdecimales)
                total = FormatNumber(dr("total"), numdecimales)
                formapago = obtenerFormaPago(numVenta)

            End If
            dr.Close()
        End If
        Dim cadenaDev As String = ""

        Select Case UCase(cadena)
            Case UCase("<Nro Venta>")
                cadenaDev = numVenta
            Case UCase("<fecha>")
                ' Date tags get a leading space because GenerarLinea does not add one before tag
                ' values.
                cadenaDev = " " & fecha
            Case UCase("<Empleado que le atendio>")
                cadenaDev = empleado
            Case UCase("<Nombre del Cliente>")
                cadenaDev = nombrecliente
            Case UCase("<Fecha de Venta>")
                cadenaDev = " " & fecha
            Case UCase("<IMPUESTO>")
                cadenaDev = impuesto
            Case UCase("<TOTAL>")
                cadenaDev = total
            Case UCase("<Entregado>")
                cadenaDev = entrega
            Case UCase("<Cambio>")
                cadenaDev = devolucion
            Case UCase("<Forma de Pago>")
                If abono = True Then
                    cadenaDev = "Devolucion / " & formapago
                Else
                    cadenaDev = formapago
                End If

            Case UCase("<CIF del Cliente>")
                cadenaDev = cifcliente
            Case UCase("<dir del Cliente>")
                cadenaDev = direccionCliente

            Case UCase("<nomIdFiscal>")

                cadenaDev = obtenerNomIDFiscal()

        End Select

        Return cadenaDev

    End Function

    ''' <summary>
    ''' Returns "Director" when the code is zero or negative, or when no employee row matches.
    ''' Otherwise it returns the first name plus the first letter of the surname and a dot: nombre
    ''' "Ana" with apellidos "Ruiz Gil" gives "Ana R.". A blank surname leaves a trailing space.
    ''' </summary>
    Private Function obtenerNomEmpleadoXCodigo(ByVal codEmpleado As Long) As String
        Dim nombre As String = "Director"


        If codEmpleado > 0 Then
            Dim consulta As String = "Select nombre, apellidos from empleados where codigo =" & codEmpleado
            Dim dr As OleDb.OleDbDataReader = bd.ConsultaBD(consulta)
            If dr.Read = True Then
                Dim apellidos As String = IIf(IsDBNull(dr("apellidos")) = True, "", dr("apellidos"))
                If apellidos.Length > 0 Then
                    apellidos = apellidos.Substring(0, 1) & "."
                End If
                nombre = dr("nombre") & " " & apellidos

            End If
            dr.Close()

        End If
        Return nombre
    End Function

    ''' <summary>
    ''' Reads idfiscal from the first row of opciones. It falls back to "CIF" when there is no row
    ''' or the value is null.
    ''' </summary>
    Private Function obtenerNomIDFiscal() As String
        Dim idfiscal As String = "CIF"
        Dim dr As OleDb.OleDbDataReader = bd.ConsultaBD("select idfiscal from opciones")
        If dr.Read = True Then
            idfiscal = IIf(IsDBNull(dr("idfiscal")) = True, "CIF", dr("idfiscal"))
        End If
        dr.Close()
        Return idfiscal

    End Function

    ''' <summary>
    ''' Output order is image, then text, then either the barcode or the cut sequence. When a
    ''' barcode is printed, this method does not send the cut sequence, and a barcode number of -1
    ''' is printed as 9999.
    ''' </summary>
    Private Sub imprimirTexto(ByVal texto As String, _
                     ByVal impresora As String, ByVal secuenciaCorte As String, ByVal codbarras As Boolean, Optional ByVal numeroCodBarras As Long = -1, Optional ByVal imagen As Image = Nothing, _
                      Optional ByVal posImagen As Integer = 0)

        If Not IsNothing(imagen) Then

            ImprimirImagen(impresora, imagen)

        End If


        RawPrinterHelper.SendStringToPrinter(impresora, texto)

        If codbarras = True Then
            If numeroCodBarras = -1 Then
                numeroCodBarras = 9999
            End If

            ImprimirCodigoBarras(impresora, numeroCodBarras)
        Else

            If secuenciaCorte.Length > 0 Then
                CortarTicket(impresora, secuenciaCorte, "")
            End If
        End If


    End Sub

    ''' <summary>
    ''' Sends nothing unless an image is given. In that case text and image go together through
    ''' ImprimirTexto_Imagen at posImagen.
    ''' </summary>
    Private Sub imprimirTextoConImagen(ByVal texto As String, _
                     ByVal impresora As String, ByVal secuenciaCorte As String, ByVal codbarras As Boolean, Optional ByVal numeroCodBarras As Long = -1, Optional ByVal imagen As Image = Nothing, _
                      Optional ByVal posImagen As Integer = 0)
        If Not IsNothing(imagen) Then
            ImprimirTexto_Imagen(impresora, imagen, posImagen, texto)


        End If

    End Sub

    ''' <summary>
    ''' Defaults to True, so the unit price is hidden only when datoa is exactly "NO".
    ''' </summary>
    Private Function MostrarPUnitarioTicket() As Boolean

        Dim resultado As Boolean = True
        Dim dr As OleDb.OleDbDataReader = bd.ConsultaBD("Select datoa from relaciones_Fijas where indice = 'MostrarPUnitarioTicket'")
        If dr.Read = True Then
            resultado = IIf(dr("datoa") = "NO", False, True)
        End If
        dr.Close()
        Return resultado


    End Function

    ''' <summary>
    ''' Acts only when disTicketOnOff is set. The header table is chosen with preticket overriding
    ''' albaran, and albaran overriding Abono. CInt raises an OverflowException for sale numbers
    ''' beyond the Integer range.
    ''' </summary>
    Public Sub ImprimirTicket(ByVal impresora As String, ByVal numCaracteres As Integer, ByVal numVenta As Long, ByVal entrega As String, ByVal cambio As String, ByVal secuenciaCorte As String, ByVal puerto As String, Optional ByVal preticket As Boolean = False, Optional ByVal Abono As Boolean = False, Optional ByVal albaran As Boolean = False)


        If disTicketOnOff = True Then

            Dim tabla As String = "cabecera_factura"
            Dim img As Image = Nothing
            If Abono = True Then
                tabla = "cabecera_abono"
            End If

            If (albaran = True) Then
                tabla = "cabecera_albaran"
            End If

            If (preticket = True) Then
                tabla = "cabecera_factura_temp"
            End If

            If Not IsNothing(logoTicket) Then
                img = logoTicket.Image
            End If

            ImprimirTicketOnOff(impresora, numCaracteres, secuenciaCorte, CInt(numVenta), tabla, entrega, cambio, img)

        Else

        End If

    End Sub

    'Envio cocina:
    Public Function obtenerIndiceEnvioCocina(ByVal numpedido As Long) As Integer

        ' Next kitchen-send index for the order: the current maximum plus one, or 1 when the order
        ' has none. A maximum of 3 gives 4.
        Dim indice As Integer = 1
        Dim consulta As String = "Select max(indice) as numero from cabecera_envios_cocina where numpedido = " & numpedido
        Dim dr As OleDb.OleDbDataReader = bd.ConsultaBD(consulta)
        If dr.Read = True Then
            If IsDBNull(dr("Numero")) = False Then
                indice = dr("Numero") + 1
            End If
        End If
        dr.Close()
        Return indice

    End Function

    ''' <summary>
    ''' Same max-plus-one rule applied to idenvio, filtered by the same order number.
    ''' </summary>
    Public Function obtenerIdEnvioCocina(ByVal numpedido As Long) As Long

        Dim indice As Integer = 1
        Dim consulta As String = "Select max(idenvio) as numero from cabecera_envios_cocina where numpedido = " & numpedido
        Dim dr As OleDb.OleDbDataReader = bd.ConsultaBD(consulta)
        If dr.Read = True Then
            If IsDBNull(dr("Numero")) = False Then
                indice = dr("Numero") + 1
            End If
        End If
        dr.Close()
        Return indice

    End Function
    ''' <summary>
    ''' The PrintPage handler receives only sender and event arguments. Every value it needs is
    ''' therefore copied into the PD fields first, and these must be set before Print is called.
    ''' </summary>
    Public Function imprimirEnvioCocina(ByVal numCaracteres As Integer, ByVal numVenta As Long, ByVal numdecimales As Integer, ByVal impticket As String, ByVal codZona As Long, ByVal nomZona As String, _
        ByVal codMesa As Long, ByVal numMesa As String, ByVal nomSalon As String, ByVal nomEmpleado As String, _
        Optional ByVal esReimpresion As Boolean = False, Optional ByVal indice As Integer = -1) As String
        Dim cadena As String = ""
        Me.numCaracteresPD = numCaracteres
        Me.NumVentaPD = numVenta
        Me.numDecimales = numdecimales
        Me.ImpresoraPD = impticket
        Me.codZonaPD = codZona
        Me.nomZonaPD = nomZona
        Me.codMesaPD = codMesa
        Me.numMesaPD = numMesa
        Me.nomSalonPD = nomSalon
        Me.nomEmpleadoPD = nomEmpleado
        Me.EsReimpresionPD = esReimpresion
        Me.indicePD = indice

        ' Nothing is printed when no printer name is given. Printers whose name contains
        ' "generic", in any case, are also skipped.
        If ImpresoraPD.Length > 0 Then


            Dim VistaPrev As Boolean = True

            If VistaPrev Then

                If Not LCase(ImpresoraPD).Contains("generic") Then

                    Dim pd As New PrintDocument
                    pd.PrinterSettings.PrinterName = ImpresoraPD
                    ' StandardPrintController prints without the progress dialog that
                    ' PrintDocument shows by default.
                    pd.PrintController = New StandardPrintController
                    Dim bandeja As New PaperSource


                    bandeja.SourceName = "Receipt[No feed]"
                    bandeja.RawKind = 276
                    pd.DefaultPageSettings.PaperSource = bandeja

                    ' Each call creates a new PrintDocument, so the handler is attached once per
                    ' document. Print raises PrintPage before it returns.
                    AddHandler pd.PrintPage, AddressOf pd_ImprimirCocinaPD

                    pd.Print()
                End If

            End If


        Else

        End If

        Return cadena

    End Function
#End Region

End Class
