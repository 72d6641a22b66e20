' Acts as the desktop menu form and as the exporter that packs local tables into text scripts for
' mobile devices. The constructor reads two values from Informes.mdb, opens the main connection,
' takes the program type from the database file name and only then builds the controls. The send
' buttons reset nothing themselves: they append a pipe-separated series of SQL statements to
' CadenaAEnviar through the Exportar routines, called in a fixed order with deletes first, and
' crearArchivo writes one copy per device into the folder read from relaciones_Fijas.
Imports System.IO

Public Class FrmOpciones
    ''' <summary>
    ''' Upper-cased base name of the open database file. When it equals "TPVHOSTELERIA", the export
    ''' adds a VB6 row to the script.
    ''' </summary>
    Private tipo_programa As String
    Public Sub New()

        ' The connection must be open before obtenerNombreBD, which reads con.DataSource.
        ' InitializeComponent runs last through lanzarPrincipal, so no control exists while these
        ' data steps run.
        ObtenerDisco_Procesador(disco_num, procesador)
        bd = ConexionNet.AbrirConexion()
        con = bd._conexion
        tipo_programa = obtenerNombreBD()

        lanzarPrincipal()

    End Sub
    Public Function obtenerNombreBD() As String
        Dim tipo_programa = ""

        ' Only the text before the first dot is kept: a DataSource ending in "\tpvhosteleria.mdb"
        ' gives "tpvhosteleria", upper-cased to "TPVHOSTELERIA", and "Gestion.Bar.mdb" gives
        ' "GESTION".
        tipo_programa = Split(Path.GetFileName(con.DataSource), ".")(0)

        Return UCase(tipo_programa)
    End Function
    Public Sub lanzarPrincipal()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Both ByRef outputs are cleared first, so the caller gets empty strings when listadostemporal
    ''' has no row or the read fails before assignment. Only the first row is used: list2 goes to
    ''' disco and list1 to procesador, through a separate ACE OLE DB connection to Informes.mdb
    ''' beside the executable.
    ''' </summary>
    Public Sub ObtenerDisco_Procesador(ByRef disco As String, ByRef procesador As String)
        disco = ""
        procesador = ""

        Dim strConexion As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Application.StartupPath & "\Informes.mdb"
        Dim con As OleDb.OleDbConnection = Nothing
        Try

            con = New OleDb.OleDbConnection(strConexion)
            con.Open()
            Dim bd As New ConexionNet(con)
            Dim dr As OleDb.OleDbDataReader
            dr = bd.ConsultaBD("select * from listadostemporal")
            If dr.Read Then
                disco = dr("list2")
                procesador = dr("list1")
            End If
            con.Close()
        Catch ex As Exception
            If con IsNot Nothing Then con.Close()
            ' On any failure, such as the provider not being registered, the connection is closed
            ' and AccessDatabaseEngine.exe is started from the startup folder. The constructor
            ' then goes on with whatever values were set.
            Process.Start(Application.StartupPath & "\AccessDatabaseEngine.exe")

        End Try
    End Sub

 
    ''' <summary>
    ''' The label and its button share this handler, and the form opens modally, so the menu waits
    ''' until it closes.
    ''' </summary>
    Private Sub lblAltacomandas_Click(sender As System.Object, e As System.EventArgs) Handles lblAltacomandas.Click, btnAltaComandas.Click
        Dim f As New frmPrincipal
        f.ShowDialog()
    End Sub

    Private Sub lblMantenimiento_Click(sender As System.Object, e As System.EventArgs) Handles lblMantenimiento.Click, btnMantenimiento.Click
        Dim f As New FrmMantenimiento
        f.ShowDialog()

    End Sub


    Private Sub lblRegistro_Click(sender As System.Object, e As System.EventArgs) Handles lblRegistro.Click, btnRegistro.Click
        Dim f As New FrmRegistro
        f.ShowDialog()
    End Sub

    Private Sub bt_salir_Click(sender As System.Object, e As System.EventArgs) Handles bt_salir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Accumulates the export script: every appended statement ends with "|", which is the
    ''' separator between statements in the written files.
    ''' </summary>
    Private CadenaAEnviar As String

    ''' <summary>
    ''' Returns "" when the EmailComandas key is missing or null. The caller's length check then
    ''' blocks sending.
    ''' </summary>
    Private Function ObtenerEmailComandas() As String
        Dim email As String = ""

        Dim dr As OleDb.OleDbDataReader
        Dim sql As String = "select datoa from relaciones_Fijas where indice='EmailComandas'"
        dr = bd.ConsultaBD(sql)
        If dr.Read Then
            If Not IsDBNull(dr.Item("datoa")) Then
                email = dr.Item("datoa")
            End If

        End If
        dr.Close()

        Return email
    End Function

    ''' <summary>
    ''' Returns the current send counter and stores the next one. With daton 7 it returns 7 and
    ''' saves 8. With no row it returns 1 and inserts 2. The reader is closed before each write.
    ''' </summary>
    Public Function ObtenerNumEnvio() As Long
        Dim num As Long = 1
        Dim dr As OleDb.OleDbDataReader
        dr = bd.ConsultaBD("select daton from relaciones_fijas where indice='exportacion'")
        If dr.Read Then
            num = dr.Item("daton")
            dr.Close()
            bd.GrabacionBD("update relaciones_fijas set daton= " & num + 1 & " where indice='exportacion'")
        Else
            dr.Close()
            bd.GrabacionBD("insert into relaciones_fijas (indice, daton) values ('exportacion'," & num + 1 & ")")
        End If


        Return num
    End Function

    Private estado As Integer
    ''' <summary>
    ''' correo and idMovil, with the disk and processor values, select the comandas row that
    ''' exportarTodos updates.
    ''' </summary>
    Private idMovil As String, idAzure As String, correo As String
    Private contador As Integer
    Private existeEnDisp As Boolean = False
    ''' <summary>
    ''' Sending needs a non-empty email and folder, an email that passes ValidarEmail and contains
    ''' "gmail.com" in any case, and an OK from the device-count dialog. Any failed gate or a
    ''' cancelled dialog leaves isEnvio False and ends in the message box.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click, Button2.Click
        Dim email As String = ObtenerEmailComandas()
        rutaGD = ObtenerRutaGD()

        Dim isEnvio As Boolean = False

        If email.Length > 0 And rutaGD.Length > 0 Then
            If ValidarEmail(email) Then
                If LCase(email).Contains("gmail.com") Then
                    'no se permite hotmail
                    Dim frmDisp As New frmNroDispositivos
                    If frmDisp.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        Dim nro As Integer = frmDisp.nroDispositivos
                        ' Deleting before inserting keeps a single nrodispositivos row however
                        ' often data is sent.
                        bd.GrabacionBD("delete from relaciones_fijas where indice = 'nrodispositivos'")
                        bd.GrabacionBD("insert into relaciones_fijas (indice, daton) values ('nrodispositivos', " & nro & ")")
                        Dim numEnvio As Long = ObtenerNumEnvio()
                        ' The script starts with the send number and a pipe, then re-creates the
                        ' exportacion key on the device with that number. For send 7 it begins
                        ' "7|delete ...|insert ... ('exportacion',7)|".
                        CadenaAEnviar = numEnvio & "|"

                        CadenaAEnviar += "delete from relacionesFijas where indice='exportacion'|"
                        CadenaAEnviar += "insert into relacionesfijas (indice, daton) values ('exportacion'," & numEnvio & ")|"

                        ' The delete statements must come before the inserts so each table is
                        ' emptied before it is refilled when the script is run in order.
                        EliminarTodos()

                        ' ExportarMesas runs before ExportarPedidos, so the "update mesas set
                        ' ocupada" statements follow the Mesas inserts in the script.
                        exportarNumpedido()
                            exportarOpciones()
                            ExportarObservaciones()
                            ExportarEmpleados()
                            ExportarSalones()
                            ExportarMesas()
                            ExportarFamilias()
                            ExportarProductos()

                            ExportarPedidos()

                            ' The VB6 row is added only for TPVHOSTELERIA, while nomprograma is
                            ' always added after the deletes in EliminarTodos removed both keys.
                            If tipo_programa = "TPVHOSTELERIA" Then
                                CadenaAEnviar += "insert into RelacionesFijas (indice, datoa) values ('VB6','NO')|"
                            End If
                        CadenaAEnviar += "insert into RelacionesFijas (indice, datoa) values ('nomprograma','" & tipo_programa & "')|"
                        ' Every device file gets the same script; only its closing dispositivo row
                        ' differs.
                        crearArchivo(nro)
                        isEnvio = True
                        Label1.Visible = True
                        Label1.Text = "Los datos de su pc han sido enviados. Pulse el boton Cargar datos eviados de su PC en 123 TPV Hosteleria de su dispositivo movil para sincronizar la informacion"
                    End If


                End If


            End If
        End If

        If isEnvio = False Then
            MsgBox("No puede enviar datos hasta que no sincronice con Google Drive")
        End If

    End Sub
    ''' <summary>
    ''' Clears each table that the later inserts fill, plus the three RelacionesFijas keys the
    ''' script re-inserts (VB6, dispositivo, nomprograma), so a repeated import does not pile up
    ''' duplicate rows.
    ''' </summary>
    Private Sub EliminarTodos()
        CadenaAEnviar += "Delete from empleados|"
        CadenaAEnviar += "Delete from salones|"
        CadenaAEnviar += "Delete from Mesas|"
        CadenaAEnviar += "Delete from Familias|"
        CadenaAEnviar += "Delete from productos|"
        CadenaAEnviar += "Delete from DispositivosMoviles|"
        CadenaAEnviar += "Delete from ObsPredefinidas|"
        CadenaAEnviar += "Delete from Configuracion|"
        CadenaAEnviar += "Delete from CabeceraPedido|"
        CadenaAEnviar += "Delete from DetallePedido|"
        CadenaAEnviar += "Delete from Menu_Productos|"

        CadenaAEnviar += "Delete from RelacionesFijas where indice='VB6'|"
        CadenaAEnviar += "Delete from RelacionesFijas where indice='dispositivo'|"
        CadenaAEnviar += "delete from relacionesfijas where indice='nomprograma'|"
    End Sub
    Private rutaGD As String
    ''' <summary>
    ''' Same lookup pattern as the email: returns "" when the RutaGD key is missing or null, which
    ''' blocks sending.
    ''' </summary>
    Private Function ObtenerRutaGD() As String
        Dim ruta As String = ""

        Dim dr As OleDb.OleDbDataReader
        Dim sql As String = "select datoa from relaciones_Fijas where indice='RutaGD'"
        dr = bd.ConsultaBD(sql)
        If dr.Read Then
            If Not IsDBNull(dr.Item("datoa")) Then
                ruta = dr.Item("datoa")
            End If
        End If
        dr.Close()
        Return ruta
    End Function
    ''' <summary>
    ''' Writes files named "migracion1" up to "migracionN", with no extension, into rutaGD. Any
    ''' existing file is deleted first. With N = 3, the third file ends with "('dispositivo', 3)|".
    ''' A count of zero or less writes nothing. GetBytes emits no byte-order mark, so the files hold
    ''' only the encoded text.
    ''' </summary>
    Public Sub crearArchivo(ByVal numDispositivos As Integer)

        For i = 1 To numDispositivos
            Dim archivo As String = rutaGD & "\migracion" & i
            If File.Exists(archivo) Then
                My.Computer.FileSystem.DeleteFile(archivo)
            End If

            ' insert con numeración de dispositivo
            Dim strdis As String = "insert into RelacionesFijas (indice, daton) values ('dispositivo', " & i & ")|"
            Dim FS As FileStream = File.Create(archivo)
            Dim info As Byte() = New System.Text.UTF8Encoding(True).GetBytes(CadenaAEnviar & strdis)
            FS.Write(info, 0, info.Length)
            FS.Close()

        Next
    End Sub

    Public Function ValidarEmail(ByVal email As String) As Boolean
        Dim rx As New System.Text.RegularExpressions.Regex("^(?<user>[^@]+)@(?<host>.+)$")
        Dim match As System.Text.RegularExpressions.Match = rx.Match(email)
        Return match.Success
    End Function

    ''' <summary>
    ''' Products with a null seccion get "-1" and are left out of the script. Decimal commas become
    ''' dots for the SQL literal, so "3,50" becomes "3.50". An exception shows its message and stops
    ''' the loop, keeping the statements already appended.
    ''' </summary>
    Public Sub ExportarProductos()
        Try
            Dim dr As OleDb.OleDbDataReader
            Dim consulta As String = "select codigo, nombre, precio, color, foto, DescNumerica, seccion, IVA, hechoen from productos order by nombre"
            dr = bd.ConsultaBD(consulta)
            While dr.Read
                Dim codigo As String = dr.Item("codigo").ToString
                Dim nombre As String = dr.Item("nombre").ToString.Replace("'", "-")
                Dim precio As String = dr.Item("precio").ToString
                If precio.Contains(",") Then precio = precio.Replace(",", ".")
                Dim color As String = ""
                ' A null foto becomes "SinImagen.png". Apostrophes in a file name are removed
                ' rather than replaced.
                Dim foto As String = IIf(IsDBNull(dr.Item("foto")), "SinImagen.png", dr.Item("foto").ToString)
                If foto.Length > 0 Then foto = foto.Replace("'", "")

                Dim numerica As String = dr.Item("DescNumerica").ToString
                Dim seccion As String = IIf(IsDBNull(dr.Item("seccion")), -1, dr.Item("seccion"))
                Dim iva As String = dr.Item("IVA").ToString
                If iva.Contains(",") Then iva = iva.Replace(",", ".")

                ' A null hechoen turns into "" through ToString, so the empty-string test is what
                ' catches it and yields "1".
                Dim hechoen As String = IIf(IsDBNull(dr.Item("hechoen").ToString) Or dr.Item("hechoen").ToString = "", "1", dr.Item("hechoen").ToString)

                Dim consulta2 As String = "insert into productos values(" & codigo & ",'" & nombre & "'," & precio & ",'" & color & "','" & foto & "'," & numerica & "," & seccion.TrimEnd() & "," & iva & "," & hechoen & ")|"
                If seccion <> "-1" Then CadenaAEnviar += consulta2
            End While
            dr.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Only the first Opciones row is exported. If the table is empty, nothing is appended, though
    ''' Configuracion is still cleared by EliminarTodos.
    ''' </summary>
    Public Sub exportarOpciones()
        Dim consulta As String = "select nombre, direccion, poblacion, provincia, iva, NumDecimales, moneda, email, telefono from Opciones"
        ' ObtenerPais runs and closes its reader before this reader is opened.
        Dim pais As String = ObtenerPais()
        Dim dr As OleDb.OleDbDataReader
        dr = bd.ConsultaBD(consulta)
        If dr.Read Then
            Dim nombre As String = dr.Item("nombre").ToString.Replace("'", "-")
            Dim direccion As String = dr.Item("direccion").ToString.Replace("'", "-")
            Dim poblacion As String = dr.Item("poblacion").ToString.Replace("'", "-")
            Dim provincia As String = dr.Item("provincia").ToString.Replace("'", "-")

            ' Any iva value other than 0 is sent as the flag 1.
            Dim iva As String = IIf(dr.Item("iva") = 0, "0", "1")
            Dim numdecimales As String = dr.Item("NumDecimales").ToString
            Dim moneda As String = dr.Item("moneda").ToString
            Dim email As String = dr.Item("email").ToString
            Dim telefono As String = dr.Item("telefono").ToString

            Dim consulta2 As String = "insert into Configuracion (nombre, direccion, poblacion, provincia, iva, numdecimales, moneda, email, telefono, pais) " &
                                        "values('" & nombre & "', '" & direccion & "', '" & poblacion & "','" & provincia & "', " & iva & ", " & numdecimales & ",'" &
                                        moneda & "','" & email & "','" & telefono & "','" & pais & "')|"
            CadenaAEnviar += consulta2

        End If
        dr.Close()
    End Sub

    ''' <summary>
    ''' Exports open tickets having both a table and a sales zone above zero. Each header is
    ''' inserted with estado 0 and a fixed terminal, and its table is marked occupied. Its detail
    ''' rows are then read through a second reader while the header reader stays open.
    ''' </summary>
    Public Sub ExportarPedidos()
        Try
            Dim dr As OleDb.OleDbDataReader
            Dim consulta As String = "select * from cabecera_factura_temp where mesa > 0 and zona_venta > 0"
            dr = bd.ConsultaBD(consulta)
            While dr.Read
                Dim total As String = dr.Item("total").ToString
                If total.Contains(",") Then total = total.Replace(",", ".")
                Dim consultaCabecera As String = "insert into cabeceraPedido (numero, estado, total, empleado, codEmp, salon, mesa, fecha, hora, terminal) " &
                                                    "values (" & dr.Item("numero") & ", 0, " & total & ", '" & dr.Item("camarero").ToString.Replace("'", "-") & "'," & dr.Item("codigo_camarero") & "," &
                                                    dr.Item("zona_venta") & "," & dr.Item("mesa") & "," & "'" & dr.Item("fecha") & "'," & "'" & dr.Item("hora") & "'," & "'TER010'" & ")|"

                consultaCabecera &= "update mesas set ocupada=1 where codigo=" & dr.Item("mesa") & "|"


                CadenaAEnviar += consultaCabecera
                ' Details are matched by the header's numero. Mesa, salon and unidades are written
                ' as quoted text in the DetallePedido insert.
                consulta = "select * from detalle_factura_temp where num_factura=" & dr.Item("numero")
                Dim dr2 As OleDb.OleDbDataReader
                dr2 = bd.ConsultaBD(consulta)
                While dr2.Read
                    Dim producto As String = dr2.Item("producto").ToString.Replace("'", "-")
                    Dim preciou As String = dr2.Item("precio").ToString
                    If preciou.Contains(",") Then preciou = preciou.Replace(",", ".")
                    Dim precioUnit As String = dr2.Item("precio_unit").ToString
                    If precioUnit.Contains(",") Then precioUnit = precioUnit.Replace(",", ".")
                    Dim impuesto As String = dr2.Item("impuesto").ToString
                    If impuesto.Contains(",") Then impuesto = impuesto.Replace(",", ".")
                    Dim tipoimpuesto As String = dr2.Item("Tipoimpuesto").ToString
                    If tipoimpuesto.Contains(",") Then tipoimpuesto = tipoimpuesto.Replace(",", ".")

                    Dim consultaDetalle As String = "insert into  DetallePedido (codigo ,numpedido, mesa, salon, empleado, nombre, precio, cantidad, estado, precioUnit, impuesto, tipoimpuesto) values " &
                                                         "(" & dr2.Item("codigo") & "," & dr.Item("numero") & " , '" & dr.Item("mesa") & "', '" & dr.Item("zona_venta") & "', " & "'" & dr.Item("camarero").ToString.Replace("'", "-") & "','" & producto & "', " & preciou & ", '" & dr2.Item("unidades") & "', " & 0 & "," & precioUnit & "," & impuesto & "," & tipoimpuesto & ")|"

                    CadenaAEnviar += consultaDetalle
                End While
                dr2.Close()
            End While
            dr.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first configuracionRegional row. A null name or no row gives "", and apostrophes
    ''' become "-".
    ''' </summary>
    Public Function ObtenerPais() As String
        Dim Pais = ""
        Dim dr As OleDb.OleDbDataReader
        Dim consulta As String = "select nombre from configuracionRegional"
        dr = bd.ConsultaBD(consulta)
        If dr.Read Then
            Pais = IIf(IsDBNull(dr.Item("nombre")), "", dr.Item("nombre").ToString.Replace("'", "-"))
        End If
        dr.Close()

        Return Pais
    End Function

    ''' <summary>
    ''' Copies every predefined note. Only descripcion is cleaned of apostrophes, and cod and
    ''' posicion go in unquoted.
    ''' </summary>
    Public Sub ExportarObservaciones()
        Dim dr As OleDb.OleDbDataReader
        Dim consulta As String = "select cod, descripcion, posicion from ObsPredefinidas"
        dr = bd.ConsultaBD(consulta)
        While dr.Read
            Dim cod As String = dr.Item("cod").ToString
            Dim descripcion As String = dr.Item("descripcion").ToString.Replace("'", "-")
            Dim posicion As String = dr.Item("posicion").ToString

            Dim consulta2 As String = "insert into ObsPredefinidas (cod, descripcion, posicion) values(" & cod & ",'" & descripcion & "'," & posicion & ")|"
            CadenaAEnviar += consulta2
        End While
        dr.Close()
    End Sub

    ''' <summary>
    ''' Only employees not marked as baja are sent, with empty password and color. The first row the
    ''' reader returns also sets opciones.nomempleado to name plus surname initial: "Ana" and
    ''' "Lopez" give "Ana L.", and an empty surname gives "Ana .".
    ''' </summary>
    Public Sub ExportarEmpleados()

        Dim dr As OleDb.OleDbDataReader
        Dim consulta As String = "select codigo, nombre, color, apellidos from empleados where baja=false"
        dr = bd.ConsultaBD(consulta)
        Dim cont As Integer = 1
        While dr.Read

            Dim apellido As String = dr.Item("apellidos").ToString.Replace("'", "-")
            If apellido.Length > 0 Then apellido = apellido.Substring(0, 1)
            Dim codigo As String = dr.Item("codigo").ToString
            Dim nombre As String = dr.Item("nombre").ToString.Replace("'", "-")
            Dim password As String = ""
            Dim color As String = ""
            Dim consulta2 As String = "insert into Empleados values(" & codigo & ",'" & nombre & "','" & password & "','" & color & "')|"
            If cont = 1 Then
                consulta2 += "Update opciones set nomempleado = '" & nombre & " " & apellido & ".', codEmp= " & codigo & "|"

            End If
            cont += 1

            CadenaAEnviar += consulta2
        End While
        dr.Close()
    End Sub

    Public Sub ExportarSalones()
        Dim contTipo As Integer = 0
        ' Salons alternate between two color prefixes joined to "01579B": the first gets
        ' "#4D01579B", the second "#3301579B", the third the first again, because contTipo is
        ' reset once it passes 1.
        Dim tipoMesa As String() = {"#4D", "#33"}
        Dim dr As OleDb.OleDbDataReader
        Dim consulta As String = "select codigo, nombre, posicion, recargo from salones where activo = true and barra=false"
        dr = bd.ConsultaBD(consulta)
        While dr.Read
            Dim mitadColor As String = "01579B"
            Dim codigo As String = dr.Item("codigo").ToString
            Dim nombre As String = dr.Item("nombre").ToString.Replace("'", "-")
            ' A null or empty posicion is sent as 1.
            Dim posicion As String = If(IsDBNull(dr.Item("posicion")) Or dr.Item("posicion").ToString = "", "1", dr.Item("posicion").ToString)
            Dim recargo As String = dr.Item("recargo").ToString
            If recargo.Contains(",") Then recargo = recargo.Replace(",", ".")
            If contTipo > 1 Then contTipo = 0

            Dim color As String = tipoMesa(contTipo) & mitadColor

            contTipo += 1

            Dim consulta2 As String = "insert into Salones values(" & codigo & ", '" & nombre & "', " & posicion & "," & recargo & ",'" & color & "')|"
            CadenaAEnviar += consulta2
        End While
        dr.Close()
    End Sub
    ''' <summary>
    ''' Only tables with TipoMesa 0 are sent. NumMesa goes in unquoted, recargo is always 0, and
    ''' colors alternate exactly as in ExportarSalones.
    ''' </summary>
    Public Sub ExportarMesas()
        Dim contTipo As Integer = 0
        Dim tipoMesa As String() = {"#4D", "#33"}
        Dim dr As OleDb.OleDbDataReader
        Dim consulta As String = "select codigo, NumMesa, salon from mesas where TipoMesa = 0"
        dr = bd.ConsultaBD(consulta)
        While dr.Read
            Dim mitadColor As String = "01579B"

            Dim codigo As String = dr.Item("codigo").ToString
            Dim nombre As String = dr.Item("NumMesa").ToString
            Dim codSalon As String = dr.Item("salon").ToString

            Dim recargo As String = "0"
            If contTipo > 1 Then contTipo = 0

            Dim color As String = tipoMesa(contTipo) & mitadColor

            contTipo += 1
            Dim consulta2 As String = "insert into Mesas values(" & codigo & ", " & nombre & ", " & codSalon & "," & recargo & ",'" & color & "')|"
            CadenaAEnviar += consulta2
        End While
        dr.Close()
    End Sub

    ''' <summary>
    ''' Families cycle through six colors, so the seventh family gets the first color again. The
    ''' counter advances even for families skipped because they have no products, so skipped rows
    ''' still shift the colors of those that follow.
    ''' </summary>
    Public Sub ExportarFamilias()
        Dim arrayColor As String() = {"#F5B7B1", "#D2B4DE", "#AED6F1", "#A2D9CE", "#FAD7A0", "#E5E7E9"}
        Dim cont As Integer = 0
        Dim dr As OleDb.OleDbDataReader
        Dim consulta1 As String = "select codigo, nombre, color, imagen, orden, menu, precio" &
        " from seccion where menu=0 and borrar=0 and MostrarEnCaja=0 order by orden"

        dr = bd.ConsultaBD(consulta1)
        While dr.Read
            Dim codigo As String = dr.Item("codigo").ToString
            Dim nombre As String = dr.Item("nombre").ToString.Replace("'", "-")
            Dim mitadColor As String = "01579B"
            Dim imagen As String = IIf(IsDBNull(dr.Item("imagen")), "SinImagen.png", dr.Item("imagen").ToString.Replace("'", "-"))
            Dim orden As String = dr.Item("orden").ToString
            ' The menu value is compared as text: only "False" maps to 0, and any other value maps
            ' to 1.
            Dim menu As String = IIf(dr.Item("menu").ToString = "False", "0", "1")

            Dim precio As String = IIf(IsDBNull(dr.Item("precio")), "0", dr.Item("precio").ToString)
            If precio.Contains(",") Then precio = precio.Replace(",", ".")

            If cont > 5 Then cont = 0
            Dim color As String = arrayColor(cont)
            cont += 1


            Dim consulta2 As String = "insert into Familias values(" & codigo & ", '" & nombre & "', '" & color & "','" & imagen & "', " & orden & ", " & menu & ", " & precio & ")|"
            If FamiliaTieneProductos(codigo) Then
                CadenaAEnviar += consulta2
            End If
        End While
        dr.Close()

    End Sub
    ''' <summary>
    ''' True when at least one product has this section code. Apostrophes in the code are doubled to
    ''' keep the quoted literal intact.
    ''' </summary>
    Private Function FamiliaTieneProductos(ByVal cod As String) As Boolean
        Dim existe As Boolean = False
        Dim dr As OleDb.OleDbDataReader
        Dim consulta1 As String = "select * from productos where seccion = '" & Replace(cod, "'", "''") & "'"
        dr = bd.ConsultaBD(consulta1)
        If dr.Read Then
            existe = True

        End If
        dr.Close()
        Return existe
    End Function
    ''' <summary>
    ''' Copies each dispositivosmoviles row into the script with its identifier, invoice number and
    ''' date.
    ''' </summary>
    Public Sub exportarNumpedido()

        Dim dr As OleDb.OleDbDataReader
        Dim consulta1 As String = "select * from dispositivosmoviles"
        dr = bd.ConsultaBD(consulta1)
        While dr.Read
            Dim identificador As String = dr.Item("identificador")
            Dim fecha As String = dr.Item("fecha")
            Dim num_factura As Integer = dr.Item("num_factura")
            Dim consulta2 As String = "insert into dispositivosmoviles values('" & identificador & "'," & num_factura & ",'" & fecha & "')|"
            CadenaAEnviar += consulta2
        End While
        dr.Close()

    End Sub
    ''' <summary>
    ''' Builds a smaller script than Button1_Click: it starts from an empty string and has no send
    ''' number, delete statements, orders or nomprograma row. The result goes into comandas.Campo1
    ''' instead of files.
    ''' </summary>
    Public Sub exportarTodos()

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
        If tipo_programa = "TPVHOSTELERIA" Then

            CadenaAEnviar += "insert into RelacionesFijas (indice, datoa) values ('VB6','NO')|"
        End If

        ' The row is matched on correo, on the disk and processor values joined as the terminal,
        ' and on idMovil in campo2. Apostrophes in each value are doubled.
        Principal.EjecutarConsulta("update comandas set Campo1='" & Replace(CadenaAEnviar, "'", "''") & "' where Email='" & Replace(correo, "'", "''") & "' and terminal='" & Replace(disco_num & procesador, "'", "''") & "' and campo2='" & Replace(idMovil, "'", "''") & "'")


    End Sub


    ''' <summary>
    ''' Clearing Label1 hides any previous confirmation text. rutaGD is read here and again on every
    ''' send, so a changed folder setting is picked up.
    ''' </summary>
    Private Sub FrmOpciones_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Label1.Text = ""
        rutaGD = ObtenerRutaGD()

    End Sub

End Class
