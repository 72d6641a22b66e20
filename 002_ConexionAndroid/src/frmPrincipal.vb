''' <summary>
''' Connects a desktop sales database to mobile devices by exchanging batches of SQL statements
''' separated by "|". The user saves a contact email and a sync folder path as rows of
''' relaciones_Fijas. ObtenerCorreo copies devices registered in comandas under that email into
''' DispositivosMoviles, and cargarGrid lists those devices in gridCorreos. Clicking a listed device
''' whose comandas row has Numerico1 = 2 runs exportarTodos, which builds the CadenaAEnviar buffer,
''' stores it in comandas.Campo1 and writes it to a file named migracion in the chosen folder.
''' Timer1_Tick reads files beginning with "dispositivo" from that folder and runs each statement
''' locally. Form fields such as estado, idMovil, correo, existeEnDisp and contador carry state
''' between these routines, so the order in which they are called matters.
''' </summary>
Public Class frmPrincipal
    ''' <summary>
    ''' Last state read from comandas. ObtenerCorreo copies it from Numerico1 on each row it reads,
    ''' and ObtenerCorreoGrid sets it to 2 when a matching row exists. The grid click exports only
    ''' when it is 2.
    ''' </summary>
    Dim estado As Integer
    ''' <summary>
    ''' Outgoing batch. Each export routine appends statements that each end in "|", so the
    ''' receiving side can split on that character. exportarTodos resets the buffer to "" before
    ''' appending.
    ''' </summary>
    Dim CadenaAEnviar As String
    ''' <summary>
    ''' Device id currently in use. The grid click sets it from the "id" cell, and ObtenerCorreo
    ''' sets it from comandas.campo2. It filters the comandas update in exportarTodos.
    ''' </summary>
    Dim idMovil As String
    ''' <summary>
    ''' Value of comandas.id for the row being processed, or "1" when that value is null. It is
    ''' written as the first value of a new DispositivosMoviles row.
    ''' </summary>
    Dim idAzure As String
    Dim correo As String
    ''' <summary>
    ''' Number of successful exports made from the grid during the life of the form. Once it reaches
    ''' 2, clicks on cells other than borrar do nothing.
    ''' </summary>
    Dim contador As Integer
    ''' <summary>
    ''' Flag set only as a side effect of obtenerCorreoDispositivo. ObtenerCorreo clears it before
    ''' each call and reads it afterwards to decide whether to register the device.
    ''' </summary>
    Dim existeEnDisp As Boolean = False

    ''' <summary>
    ''' Only when this equals "TPVHOSTELERIA" does exportarTodos append the extra RelacionesFijas
    ''' row with indice 'VB6'.
    ''' </summary>
    Dim tipo_programa As String
    Private Sub FrmPrincipal_Load(sender As Object, e As EventArgs) Handles Me.Load
        PantallaInicial()
    End Sub

    ''' <summary>
    ''' Fills both text boxes from the stored settings. Each box gets "" when no setting row exists
    ''' or its datoa is null.
    ''' </summary>
    Sub PantallaInicial()
        txtCorreo.Text = ObtenerEmailComandas()
        txtRutaGD.Text = ObtenerRutaGD()
    End Sub

    ''' <summary>
    ''' Returns True when dispositivosmoviles has at least one row, and False for an empty table.
    ''' The reader is closed before returning.
    ''' </summary>
    Function MostrarGrid() As Boolean
        MostrarGrid = False
        Dim miConsulta As String = "select * from dispositivosmoviles"
        Dim reg1 As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(miConsulta)
        If reg1.Read() Then
            MostrarGrid = True
        End If
        reg1.Close()
    End Function
    ''' <summary>
    ''' Handles clicks on both the button and the label. It shows the email panel and its prompt,
    ''' hides the result label, and puts the cursor in the email box.
    ''' </summary>
    Private Sub lblAltacomandas_Click(sender As Object, e As EventArgs) Handles btAltacomandas.Click, lblAltacomandas.Click
        Label6.Visible = True
        Label1.Visible = False
        PanelEmail.Visible = True
        txtCorreo.Focus()
    End Sub

    ''' <summary>
    ''' Reads the first relaciones_Fijas row whose indice is 'RutaGD'. Returns "" when there is no
    ''' such row or datoa is null.
    ''' </summary>
    Private Function ObtenerRutaGD() As String
        ObtenerRutaGD = ""
        Dim consulta As String = "select datoa from relaciones_Fijas where indice='RutaGD'"
        Dim registro As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(consulta)
        If registro.Read() Then
            If (Not IsDBNull(registro("datoa"))) Then
                ObtenerRutaGD = registro("datoa")
            End If

        End If
        registro.Close()
    End Function

    ''' <summary>
    ''' Same pattern as ObtenerRutaGD, but for the 'EmailComandas' setting. crearArchivo and the
    ''' import both depend on the path ObtenerRutaGD returns.
    ''' </summary>
    Private Function ObtenerEmailComandas() As String
        ObtenerEmailComandas = ""
        Dim consulta As String = "select datoa from relaciones_Fijas where indice='EmailComandas'"
        Dim registro As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(consulta)
        If registro.Read() Then
            If (Not IsDBNull(registro("datoa"))) Then
                ObtenerEmailComandas = registro("datoa")
            End If

        End If
        registro.Close()
    End Function


    Private Sub bt_aceptar_Click(sender As Object, e As EventArgs) Handles bt_aceptar.Click
        ' This notice appears on every click, before any validation runs.
        MsgBox("Es posible que el antivirus le pida que permita ejecutar esta aplicacion, en el caso de que le suceda lo único que tiene que hace es pulsar en la opcion de permitir del mensaje del antivirus para poder usar este modulo del programa")
        Label1.Visible = True
        If (txtCorreo.Text.Length > 4) Then
            If (ValidarEmail(txtCorreo.Text)) Then
                If (LCase(txtCorreo.Text).Contains("gmail.com")) Then
                    If ExisteEmailTerminal(txtCorreo.Text) Then
                        ' Deleting first and then inserting leaves exactly one EmailComandas row.
                        ' Single quotes are doubled so the typed text stays inside the SQL
                        ' literal.
                        Principal.bd.GrabacionBD("Delete from relaciones_fijas where indice='EmailComandas'")
                        Principal.bd.GrabacionBD("insert into relaciones_Fijas (indice, datoa) values ('EmailComandas','" & Replace(txtCorreo.Text, "'", "''") & "')")
                        Label1.Text = "Los datos han sido enviados para sincronizar con su dispositivo movil"
                    Else
                        Principal.bd.GrabacionBD("Delete from relaciones_fijas where indice='EmailComandas'")
                        Principal.bd.GrabacionBD("insert into relaciones_Fijas (indice, datoa) values ('EmailComandas','" & Replace(txtCorreo.Text, "'", "''") & "')")
                        Label1.Text = "Descargue la aplicacion movil y ponga el mismo correo que ha puesto aquí"
                    End If
                    Label1.Visible = True
                    ' Button1 is shown only after a valid address, so the user can open the mobile
                    ' app's store page.
                    Button1.Visible = True

                Else
                    Label1.Text = "Formato de email no valido"
                End If
            Else

                Label1.Text = "Formato de email no valido"
            End If
        Else
            Label1.Text = "Formato de email no valido"

        End If

    End Sub

    Function ExisteEmailTerminal(email As String) As Boolean
        Dim existe As Boolean = False

        Try
            Dim _Conex As OleDb.OleDbConnection = Principal.AbrirConexion()
            Dim cmdpro As New OleDb.OleDbCommand
            Dim rdrpro As OleDb.OleDbDataReader
            Dim consultapro As String = "select * from comandas where email = ? and numerico5=1"
            cmdpro = New OleDb.OleDbCommand(consultapro, _Conex)
            cmdpro.Parameters.AddWithValue("@email", If(email, ""))
            rdrpro = cmdpro.ExecuteReader()
            ' The reader and command are released only when the connection reports Open. The
            ' connection is closed in either case.
            If _Conex.State = ConnectionState.Open Then
                If rdrpro.Read() Then
                    existe = True
                End If
                rdrpro.Close()
                cmdpro.Dispose()
            End If
            _Conex.Close()
        Catch ex As Exception

        End Try

        Return existe
    End Function

    Public Function ValidarEmail(email As String) As Boolean
        Dim regex As New System.Text.RegularExpressions.Regex("^(?<user>[^@]+)@(?<host>.+)$")
        Dim match As System.Text.RegularExpressions.Match = regex.Match(email)
        Return match.Success

    End Function

    ''' <summary>
    ''' Swaps the email panel for the device grid, then rebuilds the grid from DispositivosMoviles
    ''' ordered by num_factura. The column names email, dispositivo and id must exist in
    ''' gridCorreos.
    ''' </summary>
    Private Sub cargarGrid()
        Label7.Visible = True
        PanelEmail.Visible = False
        Label9.Visible = True
        Label9.Text = "Seleccione de la lista el dispositivo al que quiere enviar los datos"
        gridCorreos.Visible = True
        'Este codigo es para borrar todos los datos el grid
        While gridCorreos.Rows.Count > 0
            ' Rows are removed from the front one at a time until none remain, so no stale device
            ' is left when the list is reloaded after a delete.
            gridCorreos.Rows.RemoveAt(0)
        End While
        Dim cont As Integer
        cont = 1
        Dim consulta As String = "select * from DispositivosMoviles order by num_factura"
        Dim registro As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(consulta)
        While registro.Read()

            gridCorreos.Rows.Add()
            Dim NumFila As Integer = gridCorreos.Rows.Count - 1
            gridCorreos.Rows(NumFila).Cells("email").Value = registro("email")
            gridCorreos.Rows(NumFila).Cells("dispositivo").Value = registro("nomdispositivo")
            gridCorreos.Rows(NumFila).Cells("id").Value = registro("idmovil")
            cont = cont + 1
        End While
        registro.Close()
    End Sub

    ''' <summary>
    ''' Next order number is the largest num_factura plus 1000. For example, a maximum of 3000 gives
    ''' 4000. An empty table or a null maximum gives 1000.
    ''' </summary>
    Function obtenerNumPedido() As Integer
        Dim numpedido As Integer = 1000
        Dim consulta As String = "select max(num_factura) as Maximo from dispositivosmoviles"
        Dim registro As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(consulta)
        If registro.Read() Then
            If (Not IsDBNull(registro("Maximo"))) Then

                ' IIf evaluates both branches. The outer null test therefore matters, because it
                ' keeps the addition from running on a DBNull value.
                numpedido = IIf(IsDBNull(registro("Maximo")), 1000, registro("Maximo") + 1000)
            End If
        End If
        registro.Close()
        Return numpedido
    End Function

    ''' <summary>
    ''' Returns True when comandas has a row with this email, campo2 equal to the device id, and
    ''' numerico1 = 2. Each matching row sets estado to 2. When nothing matches, estado keeps its
    ''' previous value, so callers test the return value first. Errors are shown in a message box
    ''' and give False.
    ''' </summary>
    Function ObtenerCorreoGrid(correo As String, id As String) As Boolean
        Dim existe As Boolean = False

        Try
            Dim _Conex As OleDb.OleDbConnection = Principal.AbrirConexion()
            If _Conex.State = ConnectionState.Open Then
                Dim cmdpro As New OleDb.OleDbCommand
                Dim rdrpro As OleDb.OleDbDataReader
                Dim consultapro As String = "select * from comandas where email = ? and campo2 = ? and numerico1=2"
                cmdpro = New OleDb.OleDbCommand(consultapro, _Conex)
                cmdpro.Parameters.AddWithValue("@email", If(correo, ""))
                cmdpro.Parameters.AddWithValue("@campo2", If(id, ""))
                rdrpro = cmdpro.ExecuteReader()

                While rdrpro.Read()
                    estado = 2

                    existe = True
                End While
                rdrpro.Close()
                cmdpro.Dispose()
            End If
            _Conex.Close()
        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try
        Return existe

    End Function


    ''' <summary>
    ''' For each comandas row with this email, the routine reads the row's state and ids, then
    ''' registers the device in DispositivosMoviles if its idmovil is unknown. It moves state 1 to
    ''' 2, stamping this terminal, and makes sure a comandasPcs row exists. It returns True when at
    ''' least one row was read. Exceptions are swallowed, and rows already handled stay written.
    ''' </summary>
    Function ObtenerCorreo(correo As String) As Boolean
        Dim existe As Boolean = False

        Try
            Dim _Conex As OleDb.OleDbConnection = Principal.AbrirConexion()
            If _Conex.State = ConnectionState.Open Then
                Dim cmdpro As New OleDb.OleDbCommand
                Dim rdrpro As OleDb.OleDbDataReader
                Dim consultapro As String = "select * from comandas where email = ?"
                Dim filtro As String = ""
                cmdpro = New OleDb.OleDbCommand(consultapro, _Conex)
                cmdpro.Parameters.AddWithValue("@email", If(correo, ""))
                rdrpro = cmdpro.ExecuteReader()

                While rdrpro.Read()
                    'estado =1, el registro lo ha puesto el servidor pero no el cliente el (programa movil).
                    'estado=2, el registro esta totalmente grabado, Es decir se han insertado todos los datos en azure de un correo
                    estado = IIf(IsDBNull(rdrpro("Numerico1")), 0, rdrpro("Numerico1"))
                    ' Null id and campo2 both default to "1", and a null campo3 defaults to
                    ' "MODELO".
                    idAzure = IIf(IsDBNull(rdrpro("id")), "1", rdrpro("id"))
                    idMovil = IIf(IsDBNull(rdrpro("campo2")), "1", rdrpro("campo2"))

                    Dim modeloMovil As String = IIf(IsDBNull(rdrpro("campo3")), "MODELO", rdrpro("campo3"))
                    existeEnDisp = False
                    ' The call is made for its side effect on existeEnDisp. The flag becomes True
                    ' only when a DispositivosMoviles row with this idmovil has a non-null email.
                    filtro = obtenerCorreoDispositivo(idMovil)
                    If existeEnDisp = False Then
                        Dim numpedido As Integer = obtenerNumPedido()
                        ' Positional insert, so the values must follow the table's column order:
                        ' id, order number from obtenerNumPedido, today's short date, email,
                        ' device id, model.
                        Principal.bd.GrabacionBD("insert into DispositivosMoviles values('" & Replace(idAzure, "'", "''") & "'," & numpedido & ",'" & Date.Now.ToShortDateString & "','" & Replace(correo, "'", "''") & "','" & Replace(idMovil, "'", "''") & "','" & Replace(modeloMovil, "'", "''") & "')")
                    End If
                    If estado = 1 Then
                        ' The terminal identifier is Principal.disco_num followed directly by
                        ' Principal.procesador. The same value is used in every Terminal column in
                        ' this form.
                        Principal.EjecutarConsulta("update comandas set Numerico1=2, Terminal='" & Principal.disco_num & Principal.procesador & "' where Email = '" & Replace(correo, "'", "''") & "' and campo2='" & Replace(idMovil, "'", "''") & "'")
                    End If

                    ' A new comandasPcs row gets Numerico1 = 2, the other numeric fields set to 0,
                    ' and the email typed in txtCorreo. In both branches the comandas rows for
                    ' this email are stamped with this terminal.
                    If existeEnComandasPcs(correo) = False Then
                        Principal.EjecutarConsulta("insert into comandasPcs (deleted, Email, Terminal, Numerico1, Numerico2, Numerico3,Numerico4,Numerico5) values (0,'" & Replace(txtCorreo.Text, "'", "''") & "','" & Principal.disco_num & Principal.procesador & "', 2, 0,0,0,0)")
                        Principal.EjecutarConsulta("update comandas set Terminal='" & Principal.disco_num & Principal.procesador & "' where Email = '" & Replace(correo, "'", "''") & "'")
                    Else

                        Principal.EjecutarConsulta("update comandasPCs set Terminal='" & Principal.disco_num & Principal.procesador & "' where Email = '" & Replace(correo, "'", "''") & "'")
                        Principal.EjecutarConsulta("update comandas set Terminal='" & Principal.disco_num & Principal.procesador & "' where Email = '" & Replace(correo, "'", "''") & "'")
                    End If

                    existe = True
                End While
                rdrpro.Close()
                cmdpro.Dispose()
            End If
            _Conex.Close()
        Catch ex As Exception

        End Try
        Return existe

    End Function

    ''' <summary>
    ''' Returns the email of the first DispositivosMoviles row with this idmovil, or "" when there
    ''' is none. It sets existeEnDisp to True when found but never sets it to False, so the caller
    ''' must reset it.
    ''' </summary>
    Private Function obtenerCorreoDispositivo(id As String) As String
        obtenerCorreoDispositivo = ""
        Dim consulta As String = "select email from dispositivosmoviles where idmovil='" & Replace(id, "'", "''") & "'"
        Dim registro As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(consulta)
        If registro.Read() Then
            If (Not IsDBNull(registro("email"))) Then
                obtenerCorreoDispositivo = IIf(IsDBNull(registro("email")), "", registro("email"))
                existeEnDisp = True
            End If

        End If
        registro.Close()
    End Function

    ''' <summary>
    ''' Returns True when comandasPcs has any row with this email. Any exception is swallowed and
    ''' gives False.
    ''' </summary>
    Private Function existeEnComandasPcs(correo As String) As Boolean
        Dim existe As Boolean = False

        Try
            Dim _Conex As OleDb.OleDbConnection = Principal.AbrirConexion()
            Dim cmdpro As New OleDb.OleDbCommand
            Dim rdrpro As OleDb.OleDbDataReader
            Dim consultapro As String = "select * from comandasPcs where email = ?"
            cmdpro = New OleDb.OleDbCommand(consultapro, _Conex)
            cmdpro.Parameters.AddWithValue("@email", If(correo, ""))
            rdrpro = cmdpro.ExecuteReader()
            If _Conex.State = ConnectionState.Open Then
                If rdrpro.Read() Then
                    existe = True
                End If
                rdrpro.Close()
                cmdpro.Dispose()
            End If
            _Conex.Close()
        Catch ex As Exception

        End Try

        Return existe
    End Function

    Private Sub bt_salir_Click(sender As Object, e As EventArgs) Handles bt_salir.Click
        Me.Close()


    End Sub

    ''' <summary>
    ''' Turns each product into an "insert into productos" statement. Decimal commas become dots so
    ''' the numbers parse as SQL literals, for example "12,50" becomes "12.50". Apostrophes in names
    ''' become "-" and are removed from photo names. A failure shows its message and stops the loop,
    ''' but statements already appended stay in the buffer.
    ''' </summary>
    Sub ExportarProductos()
        Try
            Dim miconsulta As String = "select codigo, nombre, precio, color, foto, DescNumerica, seccion," &
                                    " IVA, hechoen from productos order by nombre"
            Dim reg As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(miconsulta)
            While reg.Read()
                Dim codigo As String = reg("codigo").ToString()
                Dim nombre As String = reg("nombre").ToString.Replace("'", "-")
                Dim precio As String = reg("precio").ToString
                If precio.Contains(",") Then
                    precio = precio.Replace(",", ".")
                End If
                Dim color As String = ""
                ' A null photo is sent as "SinImagen.png".
                Dim foto As String = IIf(IsDBNull(reg("foto")), "SinImagen.png", reg("foto").ToString)
                If foto.Length > 0 Then
                    foto = foto.Replace("'", "")
                End If
                Dim NumeroArticulo As String = reg("DescNumerica").ToString
                ' A null section becomes the Integer -1, which converts to the string "-1". That
                ' value keeps the product out of the batch below.
                Dim seccion As String = IIf(IsDBNull(reg("seccion")), -1, reg("seccion"))

                Dim iva As String = reg("IVA").ToString
                If iva.Contains(",") Then
                    iva = iva.Replace(",", ".")
                End If
                ' DBNull prints as "", so both a null and an empty hechoen are sent as "1".
                Dim hechoEn As String = IIf(IsDBNull(reg("hechoen").ToString()) Or reg("hechoen").ToString = "", "1", reg("hechoen").ToString())

                Dim cadena As String = "insert into productos values(" & codigo & ",'" & nombre & "'," &
                precio & ",'" & color & "','" & foto & "'," & NumeroArticulo & "," &
                seccion.TrimEnd() & "," &
                iva & "," & hechoEn & ")|"
                If seccion <> "-1" Then
                    CadenaAEnviar = CadenaAEnviar & cadena
                End If


            End While
            reg.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Only the first Opciones row is exported. The country is read before the Opciones reader is
    ''' opened. An iva value of 0 is sent as "0", and any other value as "1".
    ''' </summary>
    Sub exportarOpciones()
        Dim miconsulta As String = "select nombre, direccion, poblacion, provincia, iva," &
            " NumDecimales, moneda, email, telefono from Opciones"
        Dim pais As String = ObtenerPais()
        Dim reg As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(miconsulta)
        If reg.Read() Then
            Dim nombre As String = reg("nombre").ToString.Replace("'", "-")
            Dim direccion As String = reg("direccion").ToString.Replace("'", "-")
            Dim poblacion As String = reg("poblacion").ToString.Replace("'", "-")
            Dim provincia As String = reg("provincia").ToString.Replace("'", "-")
            Dim tipoIva As String = IIf(reg("iva") = 0, "0", "1")
            Dim numdecimales As String = reg("NumDecimales").ToString
            Dim moneda As String = reg("moneda").ToString
            Dim email As String = reg("email").ToString
            Dim telefono As String = reg("telefono").ToString
            Dim sqlConfiguracion As String = "insert into Configuracion (nombre, direccion, poblacion, provincia, iva, numdecimales, moneda, email, telefono, pais) values('" & nombre & "', '" & direccion & "', '" & poblacion & "','" & provincia & "', " & tipoIva & ", " & numdecimales & ",'" & moneda & "','" & email & "','" & telefono & "','" & pais & "')|"
            CadenaAEnviar = CadenaAEnviar & sqlConfiguracion
        End If
        reg.Close()
    End Sub

    ''' <summary>
    ''' For each pending header with a table and a sales zone greater than 0, emits a cabeceraPedido
    ''' insert with estado 0 and terminal 'TER010'. It then emits an update marking that table as
    ''' occupied, followed by one DetallePedido insert per detail line with comma decimals converted
    ''' to dots.
    ''' </summary>
    Sub ExportarPedidos()
        Try
            Dim miconsulta As String = "select * from cabecera_factura_temp where mesa > 0 and zona_venta > 0"
            Dim reg As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(miconsulta)

            While reg.Read()

                Dim total As String = reg("total").ToString
                If total.Contains(",") Then
                    total = total.Replace(",", ".")
                End If

                Dim cadena As String = "insert into cabeceraPedido (numero, estado, total, empleado, codEmp, salon, mesa, fecha, hora, terminal) values (" & reg("numero") & ", 0, " & total & ", '" & reg("camarero").ToString.Replace("'", "-") & "'," & reg("codigo_camarero") & "," & reg("zona_venta") & "," & reg("mesa") & "," & "'" & reg("fecha") & "'," & "'" & reg("hora") & "'," & "'TER010'" & ")|"
                cadena = cadena & "update mesas set ocupada=1 where codigo=" & reg("mesa") & "|"
                CadenaAEnviar = CadenaAEnviar & cadena
                ' The detail query is keyed on the header number, and its reader is opened while
                ' the header reader is still open.
                miconsulta = "select * from detalle_factura_temp where num_factura=" & reg("numero")

                Dim reg2 As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(miconsulta)
                While reg2.Read()
                    Dim producto As String = reg2("producto").ToString.Replace("'", "-")
                    total = reg2("precio").ToString

                    If total.Contains(",") Then
                        total = total.Replace(",", ".")
                    End If

                    Dim precioUnit As String = reg2("precio_unit").ToString
                    If precioUnit.Contains(",") Then
                        precioUnit = precioUnit.Replace(",", ".")
                    End If

                    Dim impuesto As String = reg2("impuesto").ToString
                    If impuesto.Contains(",") Then
                        impuesto = impuesto.Replace(",", ".")
                    End If

                    Dim Tipoimpuesto As String = reg2("Tipoimpuesto").ToString
                    If Tipoimpuesto.Contains(",") Then
                        Tipoimpuesto = Tipoimpuesto.Replace(",", ".")
                    End If

                    ' Positionally, the header number becomes numpedido. Table and zone are sent
                    ' as quoted text, and unidades becomes cantidad.
                    cadena = "insert into  DetallePedido (codigo ,numpedido, mesa, salon, empleado, nombre, precio, cantidad, estado, precioUnit, impuesto, tipoimpuesto) values (" & reg2("codigo") & "," & reg("numero") & " , '" & reg("mesa") & "', '" & reg("zona_venta") & "', 'Carlos M.','" & producto & "', " & total & ", '" & reg2("unidades") & "', 0," & precioUnit & "," & impuesto & "," & Tipoimpuesto & ")|"
                    CadenaAEnviar = CadenaAEnviar & cadena
                End While
                reg2.Close()
            End While
            reg.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the name from the first configuracionRegional row, with apostrophes replaced by "-".
    ''' Returns "" when there is no row or the name is null.
    ''' </summary>
    Function ObtenerPais() As String
        ObtenerPais = ""
        Dim miconsulta As String = "select nombre from configuracionRegional"
        Dim reg As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(miconsulta)
        If reg.Read() Then
            ObtenerPais = IIf(IsDBNull(reg("nombre")), "", reg("nombre").ToString.Replace("'", "-"))
        End If
        reg.Close()
    End Function

    ''' <summary>
    ''' Emits one insert per predefined note. Code and position are sent unquoted, so they must
    ''' print as numbers.
    ''' </summary>
    Sub ExportarObservaciones()
        Dim miconsulta As String = "select cod, descripcion, posicion from ObsPredefinidas"
        Dim reg As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(miconsulta)
        While reg.Read

            Dim cod As String = reg("cod").ToString
            Dim nombre As String = reg("descripcion").ToString.Replace("'", "-")
            Dim posicion As String = reg("posicion").ToString
            Dim sql As String = "insert into ObsPredefinidas (cod, descripcion, posicion) values(" & cod & ",'" & nombre & "'," & posicion & ")|"
            CadenaAEnviar = CadenaAEnviar & sql
        End While
        reg.Close()
    End Sub

    ''' <summary>
    ''' Exports only employees with baja = false. Values go in the order codigo, nombre, then empty
    ''' strings for color and photo.
    ''' </summary>
    Sub ExportarEmpleados()
        Dim miconsulta As String = "select codigo, nombre, color, apellidos from empleados where baja=false"
        Dim reg As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(miconsulta)
        While reg.Read

            Dim iniciales As String = reg("apellidos").ToString.Replace("'", "-")
            If iniciales.Length > 0 Then
                iniciales = iniciales.Substring(0, 1)
            End If
            Dim cod As String = reg("codigo").ToString
            Dim nombre As String = reg("nombre").ToString.Replace("'", "-")
            Dim color As String = ""
            Dim foto As String = ""
            Dim sql As String = "insert into Empleados values(" & cod & ",'" & nombre & "','" & color & "','" & foto & "')|"
            CadenaAEnviar = CadenaAEnviar & sql
        End While
        reg.Close()
    End Sub

    ''' <summary>
    ''' Exports active salons that are not bars. Colours alternate between the two prefixes followed
    ''' by "01579B": row 1 gets "#4D01579B", row 2 "#3301579B", and row 3 "#4D01579B" again. A null
    ''' or empty position is sent as "1".
    ''' </summary>
    Sub ExportarSalones()
        Dim posColor As Integer = 0
        Dim color() As String = {"#4D", "#33"}
        Dim miconsulta As String = "select codigo, nombre, posicion, recargo from salones where activo = true and barra=false"
        Dim reg As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(miconsulta)
        While reg.Read

            Dim color2 As String = "01579B"
            Dim cod As String = reg("codigo").ToString
            Dim nombre As String = reg("nombre").ToString.Replace("'", "-")
            Dim posicion As String = If(IsDBNull(reg("posicion")) Or reg("posicion").ToString = "", "1", reg("posicion").ToString)
            Dim recargo As String = reg("recargo").ToString
            If recargo.Contains(",") Then
                recargo = recargo.Replace(",", ".")
            End If
            ' Resetting before the lookup keeps posColor at 0 or 1, the only valid indexes of the
            ' two-element array.
            If posColor > 1 Then
                posColor = 0
            End If

            Dim ColorCompleto As String = color(posColor) & color2
            posColor += 1

            Dim sql As String = "insert into Salones values(" & cod & ", '" & nombre & "', " & posicion & "," & recargo & ",'" & ColorCompleto & "')|"
            CadenaAEnviar = CadenaAEnviar & sql
        End While
        reg.Close()
    End Sub

    ''' <summary>
    ''' Exports tables with TipoMesa = 0, using the same two-colour alternation as the salons.
    ''' mesaContigua is always "0". NumMesa and salon are inserted unquoted, so they must print as
    ''' numbers.
    ''' </summary>
    Sub ExportarMesas()
        Dim posColor As Integer = 0
        Dim color() As String = {"#4D", "#33"}
        Dim miconsulta As String = "select codigo, NumMesa, salon from mesas where TipoMesa = 0"
        Dim reg As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(miconsulta)
        While reg.Read
            Dim color2 As String = "01579B"
            Dim cod As String = reg("codigo").ToString
            Dim nombre As String = reg("NumMesa").ToString
            Dim salon As String = reg("salon").ToString
            Dim mesaContigua As String = "0"
            If posColor > 1 Then
                posColor = 0
            End If

            Dim ColorCompleto As String = color(posColor) & color2
            posColor += 1
            Dim sql As String = "insert into Mesas values(" & cod & ", " & nombre & ", " & salon & "," & mesaContigua & ",'" & ColorCompleto & "')|"
            CadenaAEnviar = CadenaAEnviar & sql
        End While
        reg.Close()
    End Sub

    ''' <summary>
    ''' Exports visible sections in orden order, cycling through the six colours, so the seventh row
    ''' reuses the first. A section is sent only if FamiliaTieneProductos finds a product for it,
    ''' which costs one query per section. A null image becomes "SinImagen.png" and a null price
    ''' becomes "0".
    ''' </summary>
    Sub ExportarFamilias()
        Dim color() As String = {"#F5B7B1", "#D2B4DE", "#AED6F1", "#A2D9CE", "#FAD7A0", "#E5E7E9"}
        Dim poscolor As Integer = 0
        Dim miconsulta As String = "select codigo, nombre, color, imagen, orden, menu, precio from seccion where menu=0 and borrar=0 and MostrarEnCaja=0 order by orden"
        Dim reg As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(miconsulta)
        While reg.Read

            Dim cod As String = reg("codigo").ToString
            Dim nombre As String = reg("nombre").ToString.Replace("'", "-")
            Dim color2 As String = "01579B"
            Dim foto As String = IIf(IsDBNull(reg("imagen")), "SinImagen.png", reg("imagen").ToString.Replace("'", "-"))
            Dim posicion As String = reg("orden").ToString
            ' The flag comes from comparing the printed value of menu with the text "False". That
            ' text gives "0", and anything else gives "1".
            Dim MostrarEnMenu As String = IIf(reg("menu").ToString = "False", "0", "1")
            Dim Precio As String = IIf(IsDBNull(reg("precio")), "0", reg("precio").ToString)
            If Precio.Contains(",") Then
                Precio = Precio.Replace(",", ".")
            End If
            ' The reset keeps poscolor within 0 to 5, matching the six colours.
            If poscolor > 5 Then
                poscolor = 0
            End If

            Dim ColorCompleto As String = color(poscolor)
            poscolor += 1


            Dim sql As String = "insert into Familias values(" & cod & ", '" & nombre & "', '" & ColorCompleto & "','" & foto & "', " & posicion & ", " & MostrarEnMenu & ", " & Precio & ")|"
            If FamiliaTieneProductos(cod) Then
                CadenaAEnviar = CadenaAEnviar & sql

            End If
        End While
        reg.Close()
    End Sub

    ''' <summary>
    ''' Returns True when at least one product has seccion equal to the code, which is compared as a
    ''' quoted string.
    ''' </summary>
    Private Function FamiliaTieneProductos(cod As String) As Boolean
        FamiliaTieneProductos = False
        Dim miconsulta As String = "select * from productos where seccion = '" & cod & "'"
        Dim reg As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(miconsulta)
        If reg.Read() Then
            FamiliaTieneProductos = True
        End If
        reg.Close()
    End Function

    ''' <summary>
    ''' Emits a three-value insert per registered device: identificador, num_factura and fecha.
    ''' These are assigned straight to String and Integer variables, so a null in any of these
    ''' columns raises a conversion exception.
    ''' </summary>
    Sub exportarNumpedido()
        Dim miconsulta As String = "select * from dispositivosmoviles"
        Dim reg As OleDb.OleDbDataReader = Principal.bd.ConsultaBD(miconsulta)
        While reg.Read

            Dim idmovil As String = reg("identificador")
            Dim fecha As String = reg("fecha")
            Dim numpedido As Integer = reg("num_factura")
            Dim sql As String = "insert into dispositivosmoviles values('" & idmovil & "'," & numpedido & ",'" & fecha & "')|"
            CadenaAEnviar = CadenaAEnviar & sql
        End While
        reg.Close()
    End Sub

    ''' <summary>
    ''' Builds the full batch in a fixed order: device numbers, configuration, notes, employees,
    ''' salons, tables, families, then products. It stores the batch in comandas.Campo1 for the row
    ''' matching correo, this terminal and idMovil, so both fields must be set first, as the grid
    ''' click does. It then writes the migracion file.
    ''' </summary>
    Sub exportarTodos()
        CadenaAEnviar = ""
        Label1.Visible = True
        exportarNumpedido()
        exportarOpciones()
        ExportarObservaciones()
        ExportarEmpleados()
        ExportarSalones()
        ExportarMesas()
        ExportarFamilias()
        ExportarProductos()
        If (tipo_programa = "TPVHOSTELERIA") Then
            CadenaAEnviar = CadenaAEnviar & "insert into RelacionesFijas (indice, datoa) values ('VB6','NO')|"
        End If

        ' Quotes are doubled across the whole buffer because it becomes a single SQL string
        ' literal.
        Principal.EjecutarConsulta("update comandas set Campo1='" & Replace(CadenaAEnviar, "'", "''") & "' where Email='" & Replace(correo, "'", "''") & "' and terminal='" & Principal.disco_num & Principal.procesador & "' and campo2='" & Replace(idMovil, "'", "''") & "'")
        crearArchivo()
    End Sub

    ''' <summary>
    ''' Writes the buffer to "migracion" in the chosen folder, replacing any existing file. GetBytes
    ''' does not emit the byte order mark even when the encoding is created with True, so the file
    ''' starts directly with the text.
    ''' </summary>
    Sub crearArchivo()
        Dim ruta As String = txtRutaGD.Text & "\migracion"
        If IO.File.Exists(ruta) Then
            My.Computer.FileSystem.DeleteFile(ruta)
        End If

        Dim fs As IO.FileStream = IO.File.Create(ruta)
        Dim byt() As Byte = New System.Text.UTF8Encoding(True).GetBytes(CadenaAEnviar)
        fs.Write(byt, 0, byt.Length)
        fs.Close()
    End Sub

    ''' <summary>
    ''' Opens the mobile app's store page with the system's default handler.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        'Esto es para abrir el programa:
        Dim URL As String = "https://play.google.com/store/apps/details?id=com.tpv123.hosteleria"
        System.Diagnostics.Process.Start(URL)

    End Sub

    ''' <summary>
    ''' Header clicks (RowIndex -1) are ignored. Any other click loads that row's email and id into
    ''' correo and idMovil. A click in the borrar column deletes the device and reloads the grid.
    ''' Any other cell exports only while fewer than two exports have been made and the device's
    ''' comandas row has reached state 2. On success the row is marked "Enviado" and the user is
    ''' told where to import the data on the device.
    ''' </summary>
    Private Sub gridCorreos_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles gridCorreos.CellClick
        If (e.RowIndex > -1) Then
            Dim numFila As Integer = e.RowIndex
            correo = gridCorreos.Rows(numFila).Cells("email").Value
            idMovil = gridCorreos.Rows(numFila).Cells("id").Value
            If (e.ColumnIndex = gridCorreos.Columns("borrar").Index) Then
                Principal.bd.GrabacionBD("delete from dispositivosmoviles where idmovil='" & Replace(idMovil, "'", "''") & "'")
                cargarGrid()
            ElseIf contador < 2 Then

                If ObtenerCorreoGrid(correo, idMovil) = True Then
                    If estado = 2 Then

                        exportarTodos()
                        gridCorreos.Rows(numFila).Cells("enviados").Value = "Enviado"
                        Label8.Text = "Los datos para el usuario " & correo & " han sido almacenados en la nube, Vaya a su dispositivo movil y pulse la opcion de configuracion\Importar Datos"
                        Label8.Visible = True
                        contador = contador + 1

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' On OK, shows the chosen folder and replaces the single RutaGD setting, with quotes doubled.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If (FolderBrowserDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            txtRutaGD.Text = FolderBrowserDialog1.SelectedPath
            Principal.bd.GrabacionBD("delete from relaciones_fijas where indice='RutaGD'")
            Principal.bd.GrabacionBD("insert into relaciones_fijas (indice, datoa) values ('RutaGD','" & Replace(txtRutaGD.Text, "'", "''") & "')")
        End If


    End Sub

    ''' <summary>
    ''' Opens a download page for the sync client in the default browser.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        'Esto es para abrir el programa:
        Dim URL As String = "https://www.google.com/drive/download/"
        System.Diagnostics.Process.Start(URL)
    End Sub

    ''' <summary>
    ''' Opens the store page of the mobile file client.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        'Esto es para abrir el programa:
        Dim URL As String = "https://play.google.com/store/apps/details?id=com.google.android.apps.docs"
        System.Diagnostics.Process.Start(URL)
    End Sub

    ''' <summary>
    ''' When a folder is set, collects the top-level files whose names start with "dispositivo".
    ''' Each file's UTF-8 text is split on "|", and every piece is run as a statement against the
    ''' local database. A text of 0 or 1 characters is skipped.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs)

        If txtRutaGD.Text.Length > 0 Then
            Dim ficherosAImportar As New List(Of String)
            For Each fichero As String In My.Computer.FileSystem.GetFiles(txtRutaGD.Text, FileIO.SearchOption.SearchTopLevelOnly, "dispositivo*")
                ficherosAImportar.Add(fichero)
            Next
            If ficherosAImportar.Count > 0 Then
                For Each elemento As String In ficherosAImportar
                    Dim texto As String = LeerFicheroDesdeLinea(elemento)
                    If texto.Length > 1 Then
                        Dim datos As String() = texto.Split("|")
                        For Each fila As String In datos
                            Principal.bd.GrabacionBD(fila)
                        Next
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the whole file as UTF-8 text. Returns "" when the file does not exist, and also ""
    ''' when reading fails, in which case a message is shown. The Finally block closes the reader
    ''' whenever it was created.
    ''' </summary>
    Private Function LeerFicheroDesdeLinea(nombreFichero As String) As String
        Dim fichero As IO.FileInfo = New IO.FileInfo(nombreFichero)
        Dim texto = ""
        If fichero.Exists Then
            Dim sr As IO.StreamReader
            Try
                sr = New IO.StreamReader(fichero.FullName, System.Text.Encoding.UTF8)
                texto = sr.ReadToEnd()
            Catch ex As Exception

                MsgBox("No se pudo ejecutar la operación")
            Finally
                If Not sr Is Nothing Then
                    sr.Close()
                    sr.Dispose()
                End If

            End Try
        End If
        Return texto
    End Function
    ''' <summary>
    ''' InitializeComponent runs through lanzarPrincipal, so the controls exist before the Load
    ''' handler fills them.
    ''' </summary>
    Public Sub New()
        'Se llama al procedimiento que inicializa los datos
        lanzarPrincipal()
    End Sub

    Public Sub lanzarPrincipal()

        InitializeComponent()

    End Sub

    Private Sub CargarIdiomaSeleccionado()

    End Sub
    Sub AbroConexionInformes()

    End Sub

    ''' <summary>
    ''' Lets the user pick an .accdb file and replaces Principal.con with a new ACE OLEDB connection
    ''' to it. A failure to open is ignored silently. Only errors while building the connection are
    ''' reported.
    ''' </summary>
    Private Sub ObtenerConexionManual()

        Dim ofdBD As New OpenFileDialog
        ofdBD.Title = "Selecciona el archivo de base de datos"
        ofdBD.InitialDirectory = "C:\Restaurantes_Net\"
        ofdBD.Filter = "Access files (*.accdb)|*.accdb"
        ofdBD.FilterIndex = 2
        ofdBD.RestoreDirectory = True

        If ofdBD.ShowDialog() = DialogResult.OK Then

            Try

                Dim path As String = ofdBD.FileName

                If path.Length > 0 Then
                    'creación de la conexión con la cadena de conexión
                    Dim cadena As String
                    cadena = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & path
                    Principal.con = New OleDb.OleDbConnection(cadena)
                    'Abrimos la conexión
                    Try
                        Principal.con.Open()

                    Catch ex As Exception


                    End Try

                End If
            Catch ex As Exception
                MessageBox.Show("No se ha podido establecer conexion. Original error: " & ex.Message)
            End Try

        Else

        End If

    End Sub

    ''' <summary>
    ''' Takes the data source's file name up to its first dot and upper-cases it. For example,
    ''' "C:\Datos\Bar.Central.accdb" gives "BAR".
    ''' </summary>
    Public Function obtenerNombreBD() As String
        Dim nombreBd As String = ""

        nombreBd = Split(IO.Path.GetFileName(Principal.con.DataSource), ".")(0)

        Return UCase(nombreBd)

    End Function

    ''' <summary>
    ''' Opens Informes.mdb in the startup folder and returns list2 as disco and list1 as procesador
    ''' from the first listadostemporal row. Both stay "" when the table is empty. On any failure
    ''' the connection is closed and a message is shown.
    ''' </summary>
    Public Sub ObtenerDisco_Procesador(ByRef disco As String, ByRef procesador As String)

        disco = ""
        procesador = ""

        Dim ruta As String = Application.StartupPath + "\Informes.mdb"
        Dim cadena As String
        cadena = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ruta
        Dim conex As OleDb.OleDbConnection = Nothing
        Try
            conex = New OleDb.OleDbConnection(cadena)
            conex.Open()
            'Al crear un objeto de clase conexion le pasamos la conexion abierta a la BD
            Dim obj As New ConexionNet(conex)

            Dim registro As OleDb.OleDbDataReader = obj.ConsultaBD("select * from listadostemporal")
            If registro.Read Then
                disco = registro("list2")
                procesador = registro("list1")
            End If
            'Cerramos la conexión con la bd
            conex.Close()
        Catch ex As Exception
            If conex IsNot Nothing Then conex.Close()
            MsgBox("Tiene que instalar el framework 4.0")
        End Try
    End Sub

    Private Sub frm_Principal_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin

    End Sub

    Private Sub frm_Principal_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd

    End Sub

    Private Sub frm_Principal_Resize(sender As Object, e As EventArgs) Handles Me.Resize

    End Sub

    Private Sub tmrIdiomas_Tick(sender As Object, e As EventArgs) Handles tmrIdiomas.Tick
        ' The timer turns itself off on its first tick, so this handler runs once each time the
        ' timer is enabled.
        tmrIdiomas.Enabled = False

    End Sub


End Class
