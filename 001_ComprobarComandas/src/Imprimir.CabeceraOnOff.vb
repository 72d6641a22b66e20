' Builds the plain-text header for tickets sent to online/offline printers.
' CrearCabeceraTicketOnOff reads the first row of confticket for the shop details and the label
' texts. When a sale number is given, it also looks up that sale in the table it is passed to get
' the date, seller and customer. Each resulting line goes through AddTextoOnOff, which drops empty
' text, applies the "#C" centring marker and prefixes "#N#" for bold. The confticket reader stays
' open while the sale query runs and is closed only at the end.
Imports System.Data.OleDb
Imports System.Drawing.Printing

Partial Public Class Imprimir

#Region "TICKET PARA IMPRESORAS ONLINE/OFFLINE (texto plano)"
    ''' <summary>
    ''' Returns an empty string for empty text, so blank config fields add no line at all. A "#C"
    ''' anywhere in the text forces centring and is stripped. For example, "#CMi Tienda" in bold
    ''' gives "#N#" followed by TextoCentro("Mi Tienda", numcaracteres) and a newline. Only the
    ''' centre and left branches add the "#N#" bold prefix; the right-aligned branch ignores
    ''' enNegrita.
    ''' </summary>
    Private Function AddTextoOnOff(ByVal texto As String, ByVal numcaracteres As Integer, ByVal enNegrita As Boolean, Optional ByVal Alineado As HorizontalAlignment = HorizontalAlignment.Left) As String
        AddTextoOnOff = ""
        If IsDBNull(texto) Then texto = ""
        If texto.Contains("#C") Then
            Alineado = HorizontalAlignment.Center
            texto = texto.Replace("#C", "")
        End If
        If (texto.Length) > 0 Then
            If Alineado = HorizontalAlignment.Center Then
                AddTextoOnOff = IIf(enNegrita, "#N#", "") & TextoCentro(texto, numcaracteres) & vbNewLine
            ElseIf Alineado = HorizontalAlignment.Left Then
                AddTextoOnOff = IIf(enNegrita, "#N#", "") & texto & vbNewLine
            Else
                AddTextoOnOff = TextoDerecha(texto, numcaracteres) & vbNewLine
            End If
        End If
    End Function
    ''' <summary>
    ''' The result is built by appending one line at a time from AddTextoOnOff. The tabla value is
    ''' concatenated directly into the sale query and compared against the albaran, abono and boleta
    ''' table names.
    ''' </summary>
    Private Function CrearCabeceraTicketOnOff(ByVal numCaracteres As Integer, ByVal numVenta As Long, numdecimales As Integer, ByVal tabla As String) As String
        CrearCabeceraTicketOnOff = ""

        Dim rsPase As OleDbDataReader = bd.ConsultaBD("select * from confticket")
        ' If confticket has no row, the function returns "" and no header is printed, not even the
        ' ticket number line.
        If rsPase.Read Then
            ' Bold is applied only to the shop detail lines; the ticket, seller and customer lines
            ' below always pass False.
            Dim enNegrita As Boolean = rsPase.Item("enNegrita")
            CrearCabeceraTicketOnOff &= AddTextoOnOff(IIf(IsDBNull(rsPase.Item("nomEmpresa")), "", rsPase.Item("nomEmpresa")), numCaracteres, enNegrita)
            CrearCabeceraTicketOnOff &= AddTextoOnOff(IIf(IsDBNull(rsPase.Item("Direccion")), "", rsPase.Item("Direccion")), numCaracteres, enNegrita)
            CrearCabeceraTicketOnOff &= AddTextoOnOff(IIf(IsDBNull(rsPase.Item("poblacion")), "", rsPase.Item("poblacion")), numCaracteres, enNegrita)
            CrearCabeceraTicketOnOff &= AddTextoOnOff(IIf(IsDBNull(rsPase.Item("provincia")), "", rsPase.Item("provincia")), numCaracteres, enNegrita)
            CrearCabeceraTicketOnOff &= AddTextoOnOff(IIf(IsDBNull(rsPase.Item("cif")), "", rsPase.Item("cif")), numCaracteres, enNegrita)
            CrearCabeceraTicketOnOff &= AddTextoOnOff(IIf(IsDBNull(rsPase.Item("web")), "", rsPase.Item("web")), numCaracteres, enNegrita)
            CrearCabeceraTicketOnOff &= AddTextoOnOff(IIf(IsDBNull(rsPase.Item("telefono")), "", rsPase.Item("telefono")), numCaracteres, enNegrita)
            CrearCabeceraTicketOnOff &= AddTextoOnOff(IIf(IsDBNull(rsPase.Item("email")), "", rsPase.Item("email")), numCaracteres, enNegrita)
            '------------ TIQUE ---------'
            CrearCabeceraTicketOnOff &= " " & vbNewLine

            ' These defaults remain when numVenta is 0 or less or when no sale row is read. The
            ' customer block is printed only when conCliente becomes True.
            Dim fecha As String = Format(Now(), "dd/MM/yy")
            Dim VendedorNombre As String = "Xxxxxx Xxxxxx"
            Dim ClienteNombre As String = "Xxxxxx Xxxxx Xxxxxxxx"
            Dim ClienteCIF As String = "XNNNNNNNNN"
            Dim ClienteTelefono As String = "NNNNNNNNN"
            Dim ClienteDireccion As String = "Xxxxxxxxxxxxx XXX XX XXXXXXXXXXXXXXXX"
            Dim ClienteLocalidad As String = "Xxx Xxxxxx xx xxx Xxxxxxxx"
            Dim conCliente As Boolean = False
            If numVenta > 0 Then
                ' The right joins keep the sale row even when its employee or customer code has no
                ' match. The joined customer fields then come back as DBNull; the employee
                ' name is joined with &, so a missing surname or employee leaves it blank.
                Dim consVenta As String = "SELECT " & tabla & ".Numero, " & _
                       "       " & tabla & ".Fecha, " & _
                       "       " & tabla & ".Cliente, " & _
                       "       " & tabla & ".Empleado, " & _
                       "       Empleados.Nombre & ' ' & Empleados.Apellidos as nomEmpleado, " & _
                       "       Clientes.Nombre as nomCliente, " & _
                       "       Clientes.CIF, " & _
                       "       Clientes.Direccion_Fact, " & _
                       "       Clientes.Poblacion_Fact, " & _
                       "       Clientes.Telefono " & _
                       "  FROM Clientes RIGHT JOIN (Empleados RIGHT JOIN " & tabla & " ON Empleados.Codigo = " & tabla & ".Empleado) " & _
                       "       ON Clientes.codigo = " & tabla & ".Cliente " & _
                       "      WHERE " & tabla & ".Numero=" & numVenta
                Dim rsVenta As OleDbDataReader = bd.ConsultaBD(consVenta)
                If rsVenta.Read Then
                    fecha = Format(IIf(IsDBNull(rsVenta.Item("fecha")), "", rsVenta.Item("fecha")), "dd/MM/yy")
                    ' An employee code greater than 0 uses the joined name, while 0 or a negative
                    ' code prints "Director".
                    VendedorNombre = IIf(rsVenta.Item("empleado") > 0, IIf(IsDBNull(rsVenta.Item("nomEmpleado")), "", rsVenta.Item("nomEmpleado")), "Director")
                    ' Only a positive customer code turns on the customer block. If that code has
                    ' no matching customer, the name becomes "Generico" and the other fields
                    ' become blank.
                    If rsVenta.Item("cliente") > 0 Then
                        conCliente = True
                        ClienteNombre = IIf(IsDBNull(rsVenta.Item("nomCliente")), "Generico", rsVenta.Item("nomCliente"))
                        ClienteCIF = IIf(IsDBNull(rsVenta.Item("CIF")), "", rsVenta.Item("CIF"))
                        ClienteTelefono = IIf(IsDBNull(rsVenta.Item("Telefono")), "", rsVenta.Item("Telefono"))
                        ClienteDireccion = IIf(IsDBNull(rsVenta.Item("Direccion_Fact")), "", rsVenta.Item("Direccion_Fact"))
                        ClienteLocalidad = IIf(IsDBNull(rsVenta.Item("Poblacion_Fact")), "", rsVenta.Item("Poblacion_Fact"))
                    End If
                End If
                rsVenta.Close()
            End If
            ' The configured ticket label is replaced for the three tables below. The comparison
            ' uses LCase, so the table name's capitalisation does not matter.
            Dim nomTicket As String = IIf(IsDBNull(rsPase.Item("nomTicket")), "", rsPase.Item("nomTicket"))
            If LCase(tabla) = "cabecera_albaran" Then
                nomTicket = "Albaran:"
            ElseIf LCase(tabla) = "cabecera_abono" Then
                nomTicket = "Abono:"
            ElseIf LCase(tabla) = "cabecera_boleta" Then
                nomTicket = "Boleta:"
            End If
            ' The label and number are concatenated, so "Albaran:" with sale 125 gives
            ' "Albaran:125", and the date is passed as the second text.
            CrearCabeceraTicketOnOff &= AddTextoOnOff(LineaExtremos(numCaracteres, nomTicket & numVenta, fecha), numCaracteres, False)
            ' Each label from confticket is prefixed directly to its value, with no separator
            ' added here.
            CrearCabeceraTicketOnOff &= AddTextoOnOff(IIf(IsDBNull(rsPase.Item("Empleado")), "", rsPase.Item("Empleado")) & VendedorNombre, numCaracteres, False)
            If conCliente Then
                Dim linea As String = IIf(IsDBNull(rsPase.Item("Cliente")), "", rsPase.Item("Cliente")) & ClienteNombre
                ' Hard truncation: with numCaracteres = 40, a 52-character line keeps only its
                ' first 40 characters. The address line further down uses CortarTextoLargo
                ' instead.
                If linea.Length > numCaracteres Then linea = linea.Substring(0, numCaracteres)
                CrearCabeceraTicketOnOff &= AddTextoOnOff(linea, numCaracteres, False)
                ' CIF and phone share one line, separated by three spaces, and are truncated
                ' together, so a long CIF can cut off the phone number.
                linea = IIf(IsDBNull(rsPase.Item("cifcliente")), "", rsPase.Item("cifcliente")) & ClienteCIF & "   " & IIf(IsDBNull(rsPase.Item("telefonocliente")), "", rsPase.Item("telefonocliente")) & ClienteTelefono
                If linea.Length > numCaracteres Then linea = linea.Substring(0, numCaracteres)
                CrearCabeceraTicketOnOff &= AddTextoOnOff(linea, numCaracteres, False)
                linea = IIf(IsDBNull(rsPase.Item("dirCliente")), "", rsPase.Item("dirCliente")) & ClienteDireccion
                linea = CortarTextoLargo(numCaracteres, linea)
                CrearCabeceraTicketOnOff &= AddTextoOnOff(linea, numCaracteres, False)
                linea = IIf(IsDBNull(rsPase.Item("poblacioncliente")), "", rsPase.Item("poblacioncliente")) & ClienteLocalidad
                If linea.Length > numCaracteres Then linea = linea.Substring(0, numCaracteres)
                CrearCabeceraTicketOnOff &= AddTextoOnOff(linea, numCaracteres, False)
            End If
        End If
        ' rsPase is closed only here, after the sale reader has already been closed.
        rsPase.Close()

    End Function
#End Region

End Class
