Imports System.Data.OleDb
Imports System.IO

''' <summary>
''' Runs as a nearly invisible form whose timer polls a folder for order files. It replays the SQL
''' in each file through bd, merges the Android header and detail tables into the local temporary
''' sale tables, and then prints kitchen, bar and pre-ticket output for what was merged.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Shared database helper used by every query here. New sets it from ConexionNet.AbrirConexion,
    ''' and Form1_Load replaces it with a new ConexionNet built on con.
    ''' </summary>
    Dim bd As ConexionNet
    ''' <summary>
    ''' Filled by ObtenerTerminal from the Opciones row keyed by disco_num, with "TER000" when the
    ''' column is null. It selects the printers in obtenerImpresora and is written into new sale
    ''' headers.
    ''' </summary>
    Public Terminal As String
    ''' <summary>
    ''' Receives the line width that obtenerImpresora writes back through its ByRef argument, which
    ''' is 35 when the printer has no width configured.
    ''' </summary>
    Public numCaracteres_ImpTicket As String
    Public numCaracteres_ImpCocina As String
    Public numCaracteres_ImpBarra As String
    Public secuenciaCorte As String = ""
    Public puerto As String = ""
    Public impTicket As String = ""
    Public impCocina As String = ""
    Public impBarra As String = ""
    ''' <summary>
    ''' Reset to 0 by procesarPedido after each order file with content has been applied and
    ''' printed.
    ''' </summary>
    Public contadorTiempo As Long = 0
    Public correo As String = ""
    Dim con As OleDbConnection
    Dim tam As RedimensionarNet
    Dim col As ColorearNet
    ''' <summary>
    ''' Set by ObtenerDisco_Procesador in New. disco_num is the key for the Opciones lookup, and
    ''' disco_num followed by procesador forms Idterminal.
    ''' </summary>
    Dim disco_num As String
    Dim procesador As String
    ''' <summary>
    ''' Form size captured at ResizeBegin, so ResizeEnd can scale the controls from the old size to
    ''' the new one.
    ''' </summary>
    Dim anchoOrigen As Double
    Dim altoOrigen As Double
    Dim conexionInformes As OleDbConnection
    Dim idioma As String
    Dim Idterminal As String
    Dim tipo_programa As String
    Dim traductor As IdiomasNet
    Dim colorMarcoBoton As System.Drawing.Color
    Dim colorletralabel As System.Drawing.Color
    ''' <summary>
    ''' New changes this to "yyyyMMdd" and sets bdAzure when the connection string contains "tcp:"
    ''' or "server".
    ''' </summary>
    Dim formatoFecha As String = "MM/dd/yyyy"
    Dim bdAzure As Boolean = False


    ''' <summary>
    ''' Moving the form to -10,-10 and shrinking it to 1x1 keeps the window out of sight while its
    ''' timer keeps running. Terminal is resolved here because disco_num is already known from New.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Top = -10
        Me.Left = -10
        Me.Size = New Size(1, 1)
        bd = New ConexionNet(con)

        ObtenerTerminal()

    End Sub

    ''' <summary>
    ''' Called on every timer tick. When there is no connectivity nothing is read, so the order
    ''' files stay in the folder for a later tick.
    ''' </summary>
    Private Sub comprobarPedidos()

        If TieneConexionAInternet() Then
            procesarPedido()
        End If


    End Sub

    ''' <summary>
    ''' Returns an open connection, or Nothing when opening throws.
    ''' </summary>
    Private Function AbrirConexion(Optional ByVal codPrograma As Integer = -1) As OleDbConnection

        Dim m_Conexion As OleDbConnection = Nothing
        Dim m_strConexion As String

        m_strConexion = "Provider=SQLOLEDB;Server=tcp:db-server.example,1433;Database=BDComandas;User ID=app_user;Password=<password>;Trusted_Connection=False;Encrypt=True;Connection Timeout=30;"
        Try
            m_Conexion = New OleDbConnection(m_strConexion)
            m_Conexion.Open()
        Catch ex As Exception
            m_Conexion = Nothing
        End Try
        Return m_Conexion
    End Function


    ''' <summary>
    ''' Returns True only when the statement affects at least one row. Any exception is caught,
    ''' including the one raised when AbrirConexion returned Nothing, and then the result stays
    ''' False.
    ''' </summary>
    Public Function EjecutarConsulta(ByVal consulta As String) As Boolean

        Dim resultado As Boolean

        Try

            Dim objConsulta As OleDbCommand
            Dim m_Conexion As OleDbConnection = AbrirConexion()

            If m_Conexion.State = ConnectionState.Open Then
                objConsulta = New OleDbCommand(consulta, m_Conexion)

                If objConsulta.ExecuteNonQuery > 0 Then
                    resultado = True
                End If
                objConsulta.Dispose()
            End If

            m_Conexion.Close()
        Catch ex As Exception
        End Try

        Return resultado
    End Function


    ''' <summary>
    ''' Se comprueba la conexión a internet haciendo un ping a google a través de la propiedad de My.Network.Ping()
    ''' </summary>
    ''' <returns>true o false</returns>
    ''' <remarks></remarks>
    Function TieneConexionAInternet() As Boolean
        Dim bTieneConexion As Boolean = False

        ' Errors from the network checks are suppressed here instead of being raised to the timer
        ' handler.
        On Error Resume Next
        If My.Computer.Network.IsAvailable = True Then
            If My.Computer.Network.Ping("www.google.es", 1000) Then
                bTieneConexion = True
            End If
        End If

        On Error GoTo 0
        Return bTieneConexion
    End Function

    ''' <summary>
    ''' Reads the whole file as UTF-8. It returns "" when the file does not exist, and Nothing after
    ''' showing a message box when reading fails. procesarPedido relies on that Nothing to leave the
    ''' file for a later pass.
    ''' </summary>
    Private Function LeerFicheroDesdeLinea(nombreFichero As String) As String
        Dim fichero As FileInfo = New FileInfo(nombreFichero)
        Dim resultado As String = ""

        If fichero.Exists Then
            Dim sr As StreamReader
            Try
                sr = New StreamReader(fichero.FullName, _
             System.Text.Encoding.UTF8)


                resultado = sr.ReadToEnd()


            Catch ex As Exception
                MsgBox("No se pudo ejecutar la operación")
                resultado = Nothing
            Finally
                If Not sr Is Nothing Then
                    sr.Close()
                    sr.Dispose()
                End If
            End Try


        End If

        Return resultado
    End Function


    ''' <summary>
    ''' Reads the order folder from the relaciones_Fijas row whose indice is 'RutaGD'. It returns ""
    ''' when the row is missing or null, and procesarPedido then does nothing.
    ''' </summary>
    Private Function ObtenerRutaGD() As String
        Dim ruta As String = ""
        Dim csql As String = "select datoa from relaciones_Fijas where indice='RutaGD'"
        Dim Dr As OleDbDataReader = bd.ConsultaBD(csql)
        If Dr.Read Then
            If Not IsDBNull(Dr("datoa")) Then
                ruta = Dr("datoa")
            End If
        End If
        Dr.Close()

        Return ruta

    End Function

    ''' <summary>
    ''' Handles each top-level file whose name starts with "comanda". Its text is split on '|' and
    ''' each piece is run through GrabacionBD. Then the Android tables are merged, kitchen and bar
    ''' orders are printed, and pre-tickets are printed. Finally the file is deleted, or renamed
    ''' with an "error_" prefix if any statement failed. Returns True when at least one file had
    ''' content.
    ''' </summary>
    Private Function procesarPedido() As Boolean
        Dim devuelve As Boolean = False
        Dim ruta As String = ObtenerRutaGD()

        If ruta.Length > 0 Then

            ' From here on, a failing query, rename or delete does not stop the loop. Execution
            ' continues with the next statement.
            On Error Resume Next


            ' The matching names are collected before any file is renamed or deleted.
            Dim ficheros As New List(Of String)
            For Each strFile In My.Computer.FileSystem.GetFiles(ruta, FileIO.SearchOption.SearchTopLevelOnly, "comanda*")
                ficheros.Add(strFile)
            Next

            For Each Item As String In ficheros

                Dim textoFichero As String = LeerFicheroDesdeLinea(Item)
                ' Un fichero que no se pudo leer (el movil aun lo escribe) se deja para la siguiente vuelta.
                If textoFichero Is Nothing Then Continue For
                Dim conError As Boolean = False

                ' A file of zero or one character skips the SQL and the printing. conError stays
                ' False, so that file is still deleted.
                If textoFichero.Length > 1 Then

                    ' For example, "INSERT ...|UPDATE ..." yields two statements. A trailing '|'
                    ' yields an extra empty element, which is also passed to GrabacionBD.
                    Dim sentencias() As String = textoFichero.Split("|"c)

                    For Each consultaGrabacion As String In sentencias
                        ' A negative result from GrabacionBD marks the whole file as failed, but
                        ' the remaining statements still run.
                        If bd.GrabacionBD(consultaGrabacion) < 0 Then conError = True
                    Next


                    ' Headers and details must be merged first, because obtenerDatosPedido prints
                    ' from the local tables that this call fills. Printing runs even when conError
                    ' is set.
                    ActualizarCabeceraFacturaTemp()
                    obtenerDatosPedido()
                    imprimirPreticket()
                    contadorTiempo = 0
                    devuelve = True

                End If

                ' Una comanda con alguna sentencia que no se pudo grabar se guarda como error_comanda...
                If conError Then
                    ' For example, "comanda12.txt" becomes "error_comanda12.txt". That name no
                    ' longer starts with "comanda", so later passes skip it.
                    My.Computer.FileSystem.RenameFile(Item, "error_" & Path.GetFileName(Item))
                Else
                    My.Computer.FileSystem.DeleteFile(Item)
                End If

            Next

        End If

        On Error GoTo 0

        Return devuelve
    End Function

    Sub ObtenerTerminal()
        ' Single quotes in disco_num are doubled before concatenation. When no row matches,
        ' Terminal keeps its previous value.
        Dim consulta As String = "Select * from Opciones where identificador = " & "'" & Replace(disco_num, "'", "''") & "'"
        Dim Datos As OleDb.OleDbDataReader = bd.ConsultaBD(consulta)
        If Datos.Read Then
            Terminal = IIf(IsDBNull(Datos.Item("Terminal")), "TER000", Datos.Item("Terminal"))
        End If
        Datos.Close()
    End Sub

    ''' <summary>
    ''' Tipo is "T" for ticket, "C" for kitchen or "B" for bar. The printer is looked up for the
    ''' current Terminal, which is refreshed first. Returns "" and a width of 35 when no printer is
    ''' assigned, and a width of 35 when the assigned printer has a null numcaracteres.
    ''' </summary>
    Function obtenerImpresora(Tipo As String, ByRef numCaracteres As Integer) As String
        Dim impresora As String
        ObtenerTerminal()
        Dim Consulta As String = "Select impresoras.impresora,impresoras.fuente,impresoras.numcaracteres from impresoras,terminalimpresora where terminalimpresora.impresora = impresoras.codigo and terminalimpresora.tipoimpresora = " & "'" & Replace(Tipo, "'", "''") & "' and terminalimpresora.terminal = '" & Replace(Terminal, "'", "''") & "'"
        Dim Datos As OleDb.OleDbDataReader = bd.ConsultaBD(Consulta)
        impresora = ""
        If Datos.Read Then
            impresora = Datos.Item("impresora")
            numCaracteres = IIf(IsDBNull(Datos("numCaracteres")), 35, Datos("numCaracteres"))
        Else
            numCaracteres = 35
        End If
        Datos.Close()
        Return impresora
    End Function

    ''' <summary>
    ''' Prints one ticket per row of cierre_pedidos_android whose enviado is 0. Each row is then
    ''' deleted by num_pedido so that the next tick does not print it again.
    ''' </summary>
    Sub imprimirPreticket()

        ObtenerTerminal()

        impTicket = obtenerImpresora("T", numCaracteres_ImpTicket)

        Dim numDecimales As Integer = obtenerNumdecimales()
        Dim consulta As String = "select * from cierre_pedidos_android where enviado=0"
        Dim Datos As OleDbDataReader = bd.ConsultaBD(consulta)

        While Datos.Read
            Dim im As Imprimir = New Imprimir(bd, Idterminal, numDecimales)
            Dim numVenta As Long = obtenernumventaCabecera(Datos.Item("num_pedido"))
            im.ImprimirTicket(impTicket, numCaracteres_ImpTicket, numVenta, "0", "0,00", secuenciaCorte, puerto, True, False, False)
            bd.GrabacionBD("delete from cierre_pedidos_android where num_pedido='" & Datos("num_pedido") & "'")
        End While
        Datos.Close()
    End Sub

    ''' <summary>
    ''' Prints only the zones that still have unserved lines. Products whose Hechoen is 1 go to the
    ''' bar printer and those with 2 go to the kitchen printer, each at its own character width.
    ''' </summary>
    Sub ImprimirPedido(numVenta As String, numDecimales As String, codMesa As String, nomMesa As String, nomSalon As String, nomEmpleado As String)

        Dim im As Imprimir
        Dim resultado As Boolean
        'obtener impresoras
        impCocina = obtenerImpresora("C", numCaracteres_ImpCocina)
        impBarra = obtenerImpresora("B", numCaracteres_ImpBarra)

        im = New Imprimir(bd, Idterminal, numDecimales)
        resultado = HayPendientes(numVenta, "1")
        If resultado = True Then  'hay productos para la barra
            im.imprimirEnvioCocina(numCaracteres_ImpBarra, numVenta, numDecimales, impBarra, 1, "Barra", codMesa, nomMesa, nomSalon, nomEmpleado, False, -1)
        End If
        resultado = HayPendientes(numVenta, "2")
        If resultado = True Then  'hay productos para la cocina
            im.imprimirEnvioCocina(numCaracteres_ImpCocina, numVenta, numDecimales, impCocina, 2, "Cocina", codMesa, nomMesa, nomSalon, nomEmpleado, False, -1)
        End If
    End Sub

    ''' <summary>
    ''' Walks the Android headers not yet sent to the kitchen, in ascending numero order. If any
    ''' line is pending, the first five characters of the waiter are stored as the table name (for
    ''' example "Alejandro" becomes "Aleja") and the orders are printed. The header is then flagged
    ''' enviadococina = 1 in every case, so it is not revisited until ActualizarCabeceraFacturaTemp
    ''' resets the flag.
    ''' </summary>
    Sub obtenerDatosPedido()

        Dim numDecimales As Integer = obtenerNumdecimales()

        Dim consulta As String = "Select * from Cabecera_Factura_Temp where enviadococina = 0 and android = 1 order by numero"
        Dim Datos As OleDbDataReader = bd.ConsultaBD(consulta)

        Dim numVenta As String, codMesa As String, nommesa As String, nomSalon As String, nomEmpleado As String
        Dim resultado As Boolean
        While Datos.Read
            numVenta = Datos("numero")
            codMesa = Datos("mesa")
            nommesa = ObtenerNumMesaXCodigo(codMesa)
            nomSalon = ObtenerNomSalonXCodigo(Datos("zona_venta"))
            nomEmpleado = Datos("camarero")
            resultado = HayPendientes(numVenta)
            If resultado Then
                bd.GrabacionBD("update mesas set  nombre = '" & Replace(Strings.Left(nomEmpleado, 5), "'", "''") & "' where codigo = " & codMesa)
                ImprimirPedido(numVenta, numDecimales, codMesa, nommesa, nomSalon, nomEmpleado)
            End If
            bd.GrabacionBD("update cabecera_factura_temp set enviadococina = 1 where numero = " & Datos("numero"))
        End While
        Datos.Close()

    End Sub

    ''' <summary>
    ''' Builds "Mesa " plus numMesa, so a numMesa of 7 gives "Mesa 7". When there is no row or the
    ''' value is null, only "Mesa " is returned.
    ''' </summary>
    Function ObtenerNumMesaXCodigo(codigo As Long) As String
        Dim nommesa As String = "Mesa "
        Dim Datos As OleDbDataReader = bd.ConsultaBD("Select numMesa from mesas where codigo = " & codigo)
        If Datos.Read Then
            If Not IsDBNull(Datos("numMesa")) Then
                nommesa = nommesa & Datos("numMesa")
            End If
        End If
        Datos.Close()
        Return nommesa
    End Function

    ''' <summary>
    ''' Falls back to "Salon" when the room has no row or its name is null.
    ''' </summary>
    Function ObtenerNomSalonXCodigo(codigo As Long) As String
        Dim nomsalon As String = "Salon"
        Dim Datos As OleDbDataReader = bd.ConsultaBD("Select nombre from salones where codigo = " & codigo)
        If Datos.Read Then
            If Not IsDBNull(Datos("nombre")) Then
                nomsalon = Datos("nombre")
            End If
        End If
        Datos.Close()
        Return nomsalon
    End Function


    ''' <summary>
    ''' Merges the Android detail rows of one table into Detalle_Factura_Temp under the sale number
    ''' of that table's local header, which is -1 when there is none. Lines are matched by product
    ''' code only. A matching line gets its precio, unidades and impuesto overwritten, with null
    ''' treated as 0, rather than added to. A line with no match is inserted. Each Android row is
    ''' deleted once handled. The field lists use the "name=value|" form taken by Update_BD_Local
    ''' and Insert_BD_Local.
    ''' </summary>
    Sub ActualizarDetalleFacturaTemp(ByVal codMesa As Long)

        Dim camposact As String
        Dim consultagrabacion As String
        Dim Datos As OleDbDataReader
        Dim Datos2 As OleDbDataReader
        Dim codVenta As Long

        'Seleccionamos los item de la otra tabla
        Datos = bd.ConsultaBD("select * from Detalle_Factura_Temp_Android where mesa=" & codMesa)
        While Datos.Read
            codVenta = obtenernumventaCabecera(codMesa)
            Datos2 = bd.ConsultaBD("select * from Detalle_Factura_Temp where num_factura=" & codVenta & " and Codigo='" & Datos("codigo") & "'")
            If Datos2.Read Then
                'Existe ese item en la Base de datos Local
                camposact = "precio=" & IIf(IsDBNull(Datos("precio")), 0, Datos("precio")) & "|"
                camposact = camposact & "unidades=" & IIf(IsDBNull(Datos("unidades")), 0, Datos("unidades")) & "|"
                camposact = camposact & "impuesto=" & IIf(IsDBNull(Datos("impuesto")), 0, Datos("impuesto")) & "|"
                bd.Update_BD_Local("Detalle_Factura_Temp", camposact, "", False, "Num_Factura=" & codVenta & " and Codigo='" & Datos("codigo") & "'", False, "", "", "", -1)
                'Borramos de la tabla web el item procesado
                consultagrabacion = "delete from Detalle_Factura_Temp_Android where mesa=" & Datos("mesa") & " and Codigo='" & Datos("codigo") & "'"
                bd.GrabacionBD(consultagrabacion)
            Else
                'No existe el item, así que insertaremos el item en la tabla de la base de datos local
                Dim camposorigen As String = ""

                camposorigen = "Codigo=" & Datos("codigo") & "|"
                camposorigen = camposorigen & "Producto=" & Datos("producto") & "|"
                camposorigen = camposorigen & "Precio=" & Datos("precio") & "|"
                camposorigen = camposorigen & "Num_Factura=" & codVenta & "|"
                camposorigen = camposorigen & "NombreCamarero=" & Datos("nombrecamarero") & "|"
                camposorigen = camposorigen & "Indice=" & Datos("indice") & "|"
                camposorigen = camposorigen & "unidades=" & Datos("unidades") & "|"
                camposorigen = camposorigen & "Precio_Unit=" & Datos("Precio_Unit") & "|"
                camposorigen = camposorigen & "impuesto=" & Datos("impuesto") & "|"
                camposorigen = camposorigen & "TipoImpuesto=" & Datos("tipoimpuesto") & "|"
                camposorigen = camposorigen & "Descuento=" & Datos("Descuento") & "|"
                camposorigen = camposorigen & "recargo=" & Datos("recargo") & "|"
                camposorigen = camposorigen & "codMenu=" & Datos("codMenu") & "|"
                camposorigen = camposorigen & "orden=" & Datos("orden") & "|"
                camposorigen = camposorigen & "codcamarero=" & Datos("codcamarero") & "|"
                camposorigen = camposorigen & "Android=" & Datos("android") & "|"

                bd.Insert_BD_Local("Detalle_Factura_temp", camposorigen, "", False, "")

                consultagrabacion = "delete from Detalle_Factura_Temp_Android where mesa=" & Datos("mesa") & " and Codigo='" & Datos("codigo") & "'"
                bd.GrabacionBD(consultagrabacion)
            End If

            Datos2.Close()
        End While
        Datos.Close()
    End Sub



    ''' <summary>
    ''' Returns 4 when the product's zona is null. When no product row exists the function is never
    ''' assigned, so it returns the Integer default 0.
    ''' </summary>
    Function obtenerZonaXcodigo(cod As String) As Integer
        Dim consulta As String = "select zona from productos where codigo = " & cod
        Dim Datos As OleDbDataReader = bd.ConsultaBD(consulta)
        If Datos.Read Then
            obtenerZonaXcodigo = IIf(IsDBNull(Datos("zona")), 4, Datos("zona"))
        End If
        Datos.Close()
    End Function

    ''' <summary>
    ''' Sums the precio column of each line, with null counted as 0, then rounds to the configured
    ''' number of decimals through FormatNumber. For example, 1.2 + 3.456 with 2 decimals gives
    ''' 4.66.
    ''' </summary>
    Function calcularTotal(numero As String) As Double
        Dim consulta As String
        Dim Datos As OleDbDataReader
        Dim total As Double = 0
        Dim importe As Double
        consulta = "select * from detalle_factura_temp where num_factura=" & numero
        Datos = bd.ConsultaBD(consulta)
        While Datos.Read
            importe = IIf(IsDBNull(Datos.Item("precio")), 0, Datos.Item("precio"))
            total = total + importe
        End While
        Datos.Close()
        total = FormatNumber(total, obtenerNumdecimales)
        Return total
    End Function

    ''' <summary>
    ''' Moves each Android header, in ascending Numero order, into Cabecera_Factura_Temp by table.
    ''' An existing local header gets new totals and the current date and time, and EnviadoCocina is
    ''' reset to 0 so obtenerDatosPedido prints it again. Otherwise a header is inserted with the
    ''' next sale number. In both cases the Android header is deleted, and then the table's details
    ''' are merged. The details merge finds the sale through the local header, so the local header
    ''' must exist before ActualizarDetalleFacturaTemp runs.
    ''' </summary>
    Sub ActualizarCabeceraFacturaTemp()
        Dim camposact As String
        Dim consultagrabacion As String
        Dim Datos As OleDbDataReader
        Dim Datos2 As OleDbDataReader
        Dim numero As Long

        'Seleccionamos las cabeceras de la otra tabla
        Datos = bd.ConsultaBD("select * from Cabecera_Factura_Temp_Android Order By Numero")
        While Datos.Read

            Datos2 = bd.ConsultaBD("select * from Cabecera_Factura_Temp where mesa=" & Datos("mesa"))
            numero = 1


            If Datos2.Read Then
                'Existe esa cabecera en la Base de datos Local
                camposact = "total=" & Datos("total") & "|"
                camposact = camposact & "impuesto=" & Datos("impuesto") & "|"
                ' The date uses the current culture's short format. The time uses a 24-hour clock,
                ' for example 21:05.
                camposact = camposact & "fecha=" & Date.Now.ToShortDateString & "|"
                camposact = camposact & "hora=" & Format(Date.Now, "HH:mm") & "|"
                camposact = camposact & "EnviadoCocina=0|"
                camposact = camposact & "android=1|"
                camposact = camposact & "observaciones=" & IIf(IsDBNull(Datos.Item("observaciones")), "", Datos.Item("observaciones")) & "|"

                bd.Update_BD_Local("Cabecera_Factura_Temp", camposact, "", False, "mesa=" & Datos("mesa"), False, "", "", "", -1)
                consultagrabacion = "delete from Cabecera_Factura_Temp_Android where mesa=" & Datos("mesa")
                bd.GrabacionBD(consultagrabacion)

                numero = Datos2("numero")
                ActualizarDetalleFacturaTemp(Datos.Item("mesa"))
            Else
                'No existe Cabecera, así que insertaremos la cabecera en la tabla de la base de datos local
                numero = ObtenerNumVenta()
                Dim camposorigen As String = "Numero=" & numero & "|"
                camposorigen = camposorigen & "Fecha=" & Date.Now.ToShortDateString & "|"
                camposorigen = camposorigen & "Cliente=0|"
                camposorigen = camposorigen & "mesa=" & Datos.Item("mesa") & "|"
                camposorigen = camposorigen & "comensales= 0|"
                camposorigen = camposorigen & "Camarero=" & Datos("camarero") & "|"
                camposorigen = camposorigen & "Zona_Venta=" & Datos("zona_venta") & "|"
                camposorigen = camposorigen & "Total=" & Datos("total") & "|"
                camposorigen = camposorigen & "pago=0|"
                camposorigen = camposorigen & "descuento=0|"
                camposorigen = camposorigen & "hora=" & Format(Date.Now, "HH:mm") & "|"
                camposorigen = camposorigen & "Codigo_Camarero=" & Datos("codigo_camarero") & "|"
                camposorigen = camposorigen & "impuestoincluido=" & Datos("ImpuestoIncluido") & "|"
                camposorigen = camposorigen & "terminal=" & Terminal & "|"
                camposorigen = camposorigen & "cierre=0|"
                camposorigen = camposorigen & "repartidor=-1|"
                camposorigen = camposorigen & "android=1|"

                camposorigen = camposorigen & "Observaciones=" & IIf(IsDBNull(Datos("observaciones")), "", Datos("observaciones")) & "|"

                bd.Insert_BD_Local("Cabecera_Factura_Temp", camposorigen, "", False, "")

                consultagrabacion = "delete from Cabecera_Factura_Temp_Android where mesa=" & Datos("mesa")
                bd.GrabacionBD(consultagrabacion)

                ActualizarDetalleFacturaTemp(Datos.Item("mesa"))

            End If
            Datos2.Close()
        End While
        Datos.Close()
    End Sub

    ''' <summary>
    ''' Returns the number of the first local header found for the table, or -1 when that table has
    ''' none.
    ''' </summary>
    Function obtenernumventaCabecera(ByVal mesa As Long) As Long
        Dim num As Long
        Dim consultaTemporal As String = "select numero from cabecera_factura_temp where mesa=" & mesa
        Dim Datos As OleDbDataReader = bd.ConsultaBD(consultaTemporal)
        num = -1
        If Datos.Read Then
            num = Datos.Item("numero")
        End If
        Datos.Close()
        Return num
    End Function

    ''' <summary>
    ''' Advances the counter in valores_fijos and returns the new value. For example, a stored 41 is
    ''' written back as 42 and 42 is returned. A null counter is set to 1 and 1 is returned. With no
    ''' row, 1 is returned and nothing is written. The read and the update are separate statements.
    ''' </summary>
    Function ObtenerNumVenta() As Long

        Dim numero As Long
        Dim upVenta As String

        numero = 1

        On Error Resume Next

        Dim consultaVenta As String = "Select num_factura from valores_fijos"
        Dim Datos As OleDbDataReader = bd.ConsultaBD(consultaVenta)
        If Datos.Read Then
            If IsDBNull(Datos("num_factura")) Then
                numero = 1
                bd.GrabacionBD("update valores_fijos set num_factura=1")
            Else
                numero = Datos("num_factura") + 1
                upVenta = "update valores_fijos set num_factura=" & numero
                bd.GrabacionBD(upVenta)
            End If
        End If
        Datos.Close()

        On Error GoTo 0
        Return numero

    End Function

    ''' <summary>
    ''' Returns True as soon as any line's servido differs from unidades. For example, servido 1
    ''' with unidades 3 counts as pending. When codZona is given, only products whose Hechoen equals
    ''' it are checked.
    ''' </summary>
    Function HayPendientes(numVenta As String, Optional codZona As String = "") As Boolean
        Dim retorno As Boolean = False
        Dim consulta As String
        Dim Datos As OleDb.OleDbDataReader

        consulta = "select * from detalle_factura_temp where num_factura=" & numVenta
        If codZona.Length > 0 Then
            consulta = "select * from detalle_factura_temp INNER JOIN Productos ON Detalle_Factura_Temp.Codigo = Productos.Codigo where num_factura = " & numVenta & " and Productos.Hechoen=" & codZona
        End If

        Datos = bd.ConsultaBD(consulta)

        While Datos.Read
            retorno = (Datos("servido") - Datos("unidades") <> 0)
            If retorno Then
                Exit While
            End If
        End While
        Datos.Close()

        Return retorno
    End Function

    ''' <summary>
    ''' Defaults to 2 decimals when Opciones has no row, and to 0 when the column is null.
    ''' </summary>
    Function obtenerNumdecimales() As Integer
        Dim num As Integer = 2
        Dim consulta As String = "Select numdecimales from opciones"
        Dim Datos As OleDb.OleDbDataReader = bd.ConsultaBD(consulta)
        If Datos.Read Then
            num = IIf(IsDBNull(Datos("NumDecimales")), 0, Datos("NumDecimales"))
        End If
        Datos.Close()
        Return num
    End Function

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        comprobarPedidos()
    End Sub


    ''' <summary>
    ''' The disk and processor ids are read before the shared connection is opened and before the
    ''' form is initialised, because Idterminal and the later Opciones lookup in Load depend on
    ''' them. A server-style connection string switches the date format to "yyyyMMdd".
    ''' </summary>
    Public Sub New()

        ObtenerDisco_Procesador(disco_num, procesador)
        bd = ConexionNet.AbrirConexion
        con = bd._conexion

        Idterminal = disco_num & procesador

        lanzarPrincipal()

        ' For example, a connection string containing "Server=" matches the second test even when
        ' "tcp:" is absent.
        If LCase(bd._conexion.ConnectionString).Contains("tcp:") Or LCase(bd._conexion.ConnectionString).Contains("server") Then
            bdAzure = True
            formatoFecha = "yyyyMMdd"
        End If


    End Sub

    Sub lanzarPrincipal()
        InitializeComponent()
    End Sub

    Private Sub CargarIdiomaSeleccionado()
        ' The form is translated through IdiomasNet unless idioma is "Castellano".
        If idioma <> "Castellano" Then
            traductor = New IdiomasNet
            traductor.TraducirFormulario(con, Me)
        End If
    End Sub

    Sub AbroConexionInformes()
        ' Only builds the connection to Informes.accdb in the startup folder. It is not opened
        ' here.
        Dim ConexInfo As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Application.StartupPath & "\Informes.accdb"
        conexionInformes = New OleDbConnection(ConexInfo)
    End Sub

    ''' <summary>
    ''' Lets the user pick an .accdb file and replaces con with a connection to it. A failure to
    ''' open is swallowed by the inner Try, so no message is shown for it.
    ''' </summary>
    Private Sub ObtenerConexionManual()
        Dim ofd1 As New OpenFileDialog
        ofd1.Title = "Selecciona el archivo de base de datos"
        ofd1.InitialDirectory = "C:\Restaurantes_Net\"
        ofd1.Filter = "Access files (*.accdb)|*.accdb"
        ofd1.FilterIndex = 2
        ofd1.RestoreDirectory = True
        If ofd1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Try
                Dim nom As String = ofd1.FileName
                If nom.Length > 0 Then
                    Dim cadena As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & nom
                    con = New OleDbConnection(cadena)
                    Try
                        con.Open()
                    Catch ex As Exception
                    End Try


                End If


            Catch Ex As Exception
                MessageBox.Show("No se ha podido establecer conexion. Original error: " & Ex.Message)
            End Try
        Else

        End If
    End Sub

    Function obtenerNombreBD() As String
        Dim nombreBd As String = ""
        ' Keeps the file name up to its first dot and uppercases it, so "C:\x\Bar.Central.accdb"
        ' gives "BAR".
        nombreBd = Split(Path.GetFileName(con.DataSource), ".")(0)
        Return UCase(nombreBd)
    End Function

    ''' <summary>
    ''' Reads list2 as the disk id and list1 as the processor id from the first row of
    ''' listadostemporal in Informes.mdb. Any failure, or an empty table, leaves both as "".
    ''' </summary>
    Sub ObtenerDisco_Procesador(ByRef disco As String, ByRef procesador As String)
        disco = ""
        procesador = ""

        Dim conexInf As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Application.StartupPath & "\" & "Informes.mdb"
        Try
            Dim cninf As OleDbConnection = New OleDbConnection(conexInf)
            cninf.Open()
            Dim bdinf As ConexionNet = New ConexionNet(cninf)
            Dim dr As OleDbDataReader
            dr = bdinf.ConsultaBD("select * from listadostemporal")
            If dr.Read Then
                disco = dr.Item("list2")
                procesador = dr.Item("list1")
            End If
            cninf.Close()
        Catch ex As Exception

        End Try

    End Sub
    Private Sub Form1_ResizeBegin(sender As Object,
                                          e As EventArgs) Handles Me.ResizeBegin
        ' Almacenamos el tamaño original del formulario.
        anchoOrigen = Me.Width
        altoOrigen = Me.Height
    End Sub

    Private Sub Form1_ResizeEnd(sender As Object,
                                        e As EventArgs) Handles Me.ResizeEnd
        ' Creamos dos variables con el ancho y alto actual
        ' del formulario.
        Dim anchoActual As Double = Me.Width
        Dim altoActual As Double = Me.Height
        ' Restablecemos el tamaño gráfico original del
        ' formulario para poder cambiar el tamaño
        ' correctamente.
        Me.Width = anchoOrigen
        ' The form is set back to its original size so that tam scales every control by the ratio
        ' between the original and the new dimensions.
        Me.Height = altoOrigen

        tam.CambiarTamaño(Me,
                          anchoOrigen, altoOrigen,
                          anchoActual, altoActual,
                          True)
        ' Una vez cambiado el tamaño actualizamos las
        ' variables con el que es nuestro tamaño original.
        anchoOrigen = Me.Width
        altoOrigen = Me.Height
    End Sub

    Private Sub Form1_Resize(sender As Object,
                                     e As EventArgs) Handles Me.Resize

    End Sub

End Class
