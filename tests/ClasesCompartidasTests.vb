Imports System.Drawing
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Las clases compartidas, hechas como las hacen los formularios de los programas: con la conexion
''' que abre el programa (hosteleria.mdb), el disco y procesador del equipo (listadostemporal) y un
''' formulario del programa (FrmOpciones). ConexionNet y ColorearNet son un solo fuente (de 002,
''' enlazado en 001); IdiomasNet y RedimensionarNet tienen una copia en cada programa y se prueba cada una.
''' </summary>
<TestFixture>
Public Class ClasesCompartidasTests

    <SetUp>
    Public Sub Preparar()
        ' The Opciones_terminal row's identificador is the disk followed by the processor from
        ' listadostemporal. It gives employee 5 and colour scheme 2, which the incident, colour
        ' and permission tests rely on.
        EntornoNuevo()
        Ejecutar("Informes.mdb", "insert into listadostemporal (list1, list2) values ('PROC1', 'DISCO1')")
        Ejecutar("hosteleria.mdb", "insert into Opciones_terminal (identificador, empleado, id_color) values ('DISCO1PROC1', 5, 2)")
    End Sub

    ''' <summary>La conexion que abre el programa 001 o 002 (ConexionNet.AbrirConexion, como Form1 y FrmOpciones).</summary>
    Private Function Conexion(ByVal programa As String) As Object
        ' Returns Object, so callers bind late and the same test code runs against each program's
        ' own copy of a class; _conexion is the connection AbrirConexion opened.
        If programa = "001" Then Return ComprobarComandas.ConexionNet.AbrirConexion()._conexion
        Return ConexionAndroid.ConexionNet.AbrirConexion()._conexion
    End Function

    ''' <summary>La copia de RedimensionarNet del programa, con su conexion y el disco y procesador de listadostemporal.</summary>
    Private Function Redimensionar(ByVal programa As String) As Object
        ' DISCO1 and PROC1 match the setup row, so the sizes the copy saves land in the
        ' Opciones_terminal row that the tests read back with Valor.
        If programa = "001" Then Return New ComprobarComandas.RedimensionarNet(Conexion(programa), "DISCO1", "PROC1")
        Return New ConexionAndroid.RedimensionarNet(Conexion(programa), "DISCO1", "PROC1")
    End Function

    Private Function Traductor(ByVal programa As String) As Object
        If programa = "001" Then Return New ComprobarComandas.IdiomasNet
        Return New ConexionAndroid.IdiomasNet
    End Function

    Private Function Colorear() As ConexionAndroid.ColorearNet
        Return New ConexionAndroid.ColorearNet(ConexionAndroid.Principal.con, ConexionAndroid.Principal.disco_num, ConexionAndroid.Principal.procesador, "ConexionAndroid-FrmOpciones")
    End Function

    ' ---- ConexionNet ----

    <Test>
    Public Sub ConexionNet_GrabaLeeYBorraConElTipoDeCadaColumna()
        Dim bd = ConexionAndroid.ConexionNet.AbrirConexion()
        ' Values go in as Name=value| pairs: a day-first date, 1.234,5 with dot thousands and
        ' comma decimals, a True flag and an apostrophe inside the text.
        bd.Insert_BD_Local("Cabecera_Factura_Temp", "Numero=7|Fecha=15/12/2026|Mesa=3|Total=1.234,5|ImpuestoIncluido=True|Observaciones=sin sal, l'agua|", "", False)
        bd.Update_BD_Local("Cabecera_Factura_Temp", "Mesa=4|Total=2,5|", "", False, "Numero=7")

        Dim dr = bd.ConsultaBD("select * from Cabecera_Factura_Temp where Numero = 7")
        Assert.That(dr.Read())
        ' Reading back shows each conversion: the text date becomes the Date 2026-12-15, Mesa the
        ' Integer 4 from the update, "2,5" the Double 2.5, and the apostrophe in l'agua comes back
        ' as ´.
        Assert.That({dr("Fecha"), dr("Mesa"), dr("Total"), dr("ImpuestoIncluido"), dr("Observaciones")}, [Is].EqualTo(New Object() {New Date(2026, 12, 15), 4, 2.5, True, "sin sal, l´agua"}))
        Assert.That(bd.ConsultaBD_DataTable("select Numero from Cabecera_Factura_Temp").Rows.Count, [Is].EqualTo(1))
        Assert.That(bd.GrabacionBD("update Cabecera_Factura_Temp set Mesa = 5"), [Is].EqualTo(1))
        ' A statement that fails gives -1 instead of throwing, and the empty Mensajes at the end
        ' shows that it raises no message either.
        Assert.That(bd.GrabacionBD("update TablaQueNoExiste set Mesa = 5"), [Is].EqualTo(-1))
        bd.Delete_BD_Local("Cabecera_Factura_Temp", "", False, "Numero=7")
        ' The count is read with Valor straight from the file, so the delete is checked apart from
        ' the connection that made it.
        Assert.That(Valor("hosteleria.mdb", "select count(*) from Cabecera_Factura_Temp"), [Is].EqualTo(0))
        Assert.That(Mensajes, [Is].Empty)
    End Sub

    <Test>
    Public Sub ConexionNet_UpdateAnotaLaIncidenciaSoloDeLosValoresQueCambian()
        Dim bd = ConexionAndroid.ConexionNet.AbrirConexion()
        Ejecutar("hosteleria.mdb", "insert into Cabecera_Factura_Temp (Numero, Total, Observaciones) values (7, 2.5, 'sin sal')")
        ' Both values equal what the row already holds, so no incident is written even though code
        ' 3, the watched fields and author 4 are given.
        bd.Update_BD_Local("Cabecera_Factura_Temp", "Total=2,5|Observaciones=sin sal|", "", False, "Numero=7", True, "3", "Total|Observaciones|", "", 4)
        Assert.That(Valor("hosteleria.mdb", "select count(*) from Incidencias"), [Is].EqualTo(0))

        bd.Update_BD_Local("Cabecera_Factura_Temp", "Total=2,5|Observaciones=con sal|", "", False, "Numero=7", True, "3", "Total|Observaciones|", "", 4)
        ' Only Observaciones changed, so Dato1 names Total with an empty before and after, while
        ' Dato2 holds Observaciones with the old and new text upper-cased.
        Assert.That(Valor("hosteleria.mdb", "select Cod_Incidencia || ';' || Tabla || ';' || CodTabla || ';' || Dato1 || ';' || Dato1_Anterior || ';' || Dato1_Nuevo || ';' || Dato2 || ';' || Dato2_Anterior || ';' || Dato2_Nuevo || ';' || codEmpleado_Autor from Incidencias"),
                    [Is].EqualTo("3;Cabecera_Factura_Temp;Numero=7;Total;;;Observaciones;SIN SAL;CON SAL;4"))

        ' The watched list names Importe, which is absent from the values, so changing Total to 3
        ' records nothing. SQLite's || prints the stored real as 3.0, and the incident count stays
        ' at 1.
        bd.Update_BD_Local("Cabecera_Factura_Temp", "Total=3|", "", False, "Numero=7", True, "3", "Importe||", "", 4)
        Assert.That(Valor("hosteleria.mdb", "select Total || ' ' || (select count(*) from Incidencias) from Cabecera_Factura_Temp"), [Is].EqualTo("3.0 1"))
    End Sub

    <Test>
    Public Sub ConexionNet_MigracionAnadeLaSentenciaAlFicheroDeLaTiendaODelServidor()
        ' Both script files exist before the statements run and are deleted in Finally, so a
        ' failed assertion does not leave them behind for other tests.
        Dim tienda As String = Path.Combine(Carpeta, "t_0001.sql")
        Dim servidor As String = Path.Combine(Carpeta, "s_servidor0001.sql")
        File.WriteAllText(tienda, "")
        File.WriteAllText(servidor, "")
        Try
            ' The unique index makes the second insert of NumLinea 1 fail, so the shop file must
            ' hold only the first statement: a failed insert adds no line.
            Ejecutar("hosteleria.mdb", "create unique index linea on DatosImpresion (NumLinea)")
            Dim bd = ConexionAndroid.ConexionNet.AbrirConexion()
            bd.Insert_BD_Local("DatosImpresion", "NumLinea=1|Contenido=Bar Pepe|", "", True)
            bd.Insert_BD_Local("DatosImpresion", "NumLinea=1|Contenido=Bar Pepa|", "", True)
            ' Passing Servidor sends the delete to s_servidor0001.sql instead of t_0001.sql, as
            ' the two assertions below check.
            bd.Delete_BD_Local("DatosImpresion", "Servidor", True, "NumLinea=1")
            Assert.That(File.ReadAllLines(tienda), [Is].EqualTo({"Insert into DatosImpresion (NumLinea, Contenido) values (1, 'Bar Pepe')"}))
            Assert.That(File.ReadAllLines(servidor), [Is].EqualTo({"Delete from DatosImpresion where NumLinea=1"}))
        Finally
            File.Delete(tienda)
            File.Delete(servidor)
        End Try
    End Sub

    <Test>
    Public Sub ConexionNet_AbrirConexionXTipoPrograma_AbreElAccdbDelTipoJuntoAlPrograma()
        Dim accdb As String = Path.Combine(Carpeta, "TpvHosteleria.ACCDB")
        ' The copy sits in Carpeta under the program type's name with an .ACCDB extension, which
        ' is the file AbrirConexionXTipoPrograma must open.
        File.Copy(Path.Combine(Carpeta, "hosteleria.mdb"), accdb, True)
        Try
            Dim bd = ConexionAndroid.ConexionNet.AbrirConexionXTipoPrograma("TpvHosteleria")
            Assert.That(bd.obtenerNombreBD(), [Is].EqualTo("TPVHOSTELERIA"))
            Assert.That(bd.ConsultaBD("select empleado from Opciones_terminal").Read())
            ' A type with no such file gives Nothing and exactly one message, which names the
            ' missing TpvPeluqueria.ACCDB.
            Assert.That(ConexionAndroid.ConexionNet.AbrirConexionXTipoPrograma("TpvPeluqueria"), [Is].Null)
            Assert.That(Mensajes.Single(), Does.Contain("TpvPeluqueria.ACCDB"))
        Finally
            File.Delete(accdb)
        End Try
    End Sub

    <Test>
    Public Sub ConexionNet_ConUnaConexionDeServidorPasaElSqlDeAccessAlDeSqlServer()
        Ejecutar("BDComandas.db", "insert into comandasPcs (Email, Terminal, Numerico1) values ('a@b.es', 'TER1', 0)")
        ' Campo1 holds the month-first text 12/15/2026, which the #12/15/2026# literal in the
        ' query below must match.
        Ejecutar("BDComandas.db", "insert into comandas (id, Email, Campo1) values ('1', 'a@b.es', '12/15/2026')")
        Dim bd As New ConexionAndroid.ConexionNet(ConexionAndroid.Principal.AbrirConexion())
        Assert.That(bd.GrabacionBD("update comandasPcs set deleted = true where Email = 'a@b.es'"), [Is].EqualTo(1))
        Dim dr = bd.ConsultaBD("select Email & '-' & Terminal as quien from comandasPcs where deleted = True")
        Assert.That(dr.Read() AndAlso dr("quien") = "a@b.es-TER1")
        Assert.That(bd.ConsultaBD_DataTable("select id from comandas where Campo1 = #12/15/2026#").Rows.Count, [Is].EqualTo(1))
    End Sub

    ' ---- IdiomasNet (cada copia) ----

    <TestCase("001"), TestCase("002")>
    Public Sub IdiomasNet_TraduceLosTextosDelFormularioYDeSusControlesAnidados(ByVal programa As String)
        ' Row 3 has an empty translation and lblMantenimiento has no row at all, so both controls
        ' keep their Spanish text.
        Ejecutar("hosteleria.mdb", "insert into traducciones (identificador, caption, traduccion) values (1, 'Salir', 'Exit'), (2, 'Conexion con dispositivo movil - android', 'Mobile device connection'), (3, 'Enviar datos a dispositivo movil', '')")
        Using f As New ConexionAndroid.FrmOpciones
            ' A control named ct_Spa keeps its text, even though Salir has a translation.
            f.Button2.Name = "ct_Spa"
            f.Button2.Text = "Salir"
            Traductor(programa).TraducirFormulario(Conexion(programa), f)
            Assert.That(f.bt_salir.Text, [Is].EqualTo("Exit"))
            Assert.That(f.Label3.Text, [Is].EqualTo("Mobile device connection"))
            Assert.That(f.Button1.Text, [Is].EqualTo("Enviar datos a dispositivo movil"))
            Assert.That(f.lblMantenimiento.Text, [Is].EqualTo("Pasar licencia a otro dispositivo movil"))
            Assert.That(f.Button2.Text, [Is].EqualTo("Salir"))
        End Using
    End Sub

    <TestCase("001"), TestCase("002")>
    Public Sub IdiomasNet_TraducirPrincipalWindows8_TraduceLosHijosYNoElControl(ByVal programa As String)
        ' The single quote in Don't is doubled inside the SQL literal.
        Ejecutar("hosteleria.mdb", "insert into traducciones (identificador, caption, traduccion) values (1, 'Menu', 'Menu (en)'), (2, 'Don''t', 'No'), (3, 'Precio', 'Price')")
        Using marco As New GroupBox With {.Text = "Menu"}, rejilla As New DataGridView
            rejilla.Columns.Add("precio", "Precio")
            marco.Controls.Add(New Label With {.Text = "Don't"})
            marco.Controls.Add(rejilla)
            Traductor(programa).TraducirPrincipalWindows8(Conexion(programa), marco)
            ' The GroupBox passed in keeps Menu although a translation exists, while its child
            ' label and the grid's column header are translated.
            Assert.That({marco.Text, marco.Controls(0).Text, rejilla.Columns(0).HeaderText}, [Is].EqualTo({"Menu", "No", "Price"}))
        End Using
    End Sub

    ' ---- RedimensionarNet (cada copia) ----

    <TestCase("001"), TestCase("002")>
    Public Sub RedimensionarNet_CambiarTamano_EscalaLosControlesYGuardaElTamanoDelTerminal(ByVal programa As String)
        Using f As New ConexionAndroid.FrmOpciones
            ' Tag # marks Button1 as fixed, so its bounds must be unchanged after scaling.
            f.Button1.Tag = "#"
            Dim boton As Rectangle = f.bt_salir.Bounds
            Dim fijo As Rectangle = f.Button1.Bounds
            Dim tam = Redimensionar(programa)
            ' tam is Object, so CambiarTamaño binds late to the program's own copy. Going from the
            ' form's size to half of it halves every control that is not fixed.
            tam.CambiarTamaño(f, f.Width, f.Height, f.Width / 2, f.Height / 2)
            ' The halves are Doubles that VB rounds to the nearest even Integer for Rectangle: an
            ' X of 13 gives 6.5 and then 6, and an X of 15 gives 7.5 and then 8.
            Assert.That(f.bt_salir.Bounds, [Is].EqualTo(New Rectangle(boton.X / 2, boton.Y / 2, boton.Width / 2, boton.Height / 2)))
            ' The 9.75-point font is halved to 4.875 and keeps its bold style.
            Assert.That(f.bt_salir.Font.Size, [Is].EqualTo(9.75F / 2))
            Assert.That(f.bt_salir.Font.Bold)
            Assert.That(f.Button1.Bounds, [Is].EqualTo(fijo))
            Dim x, y As Integer
            tam.ObtenerDimensiones(x, y)
            ' Both the size ObtenerDimensiones returns and the aumento_x column equal the form's
            ' size after the call.
            Assert.That({x, y}, [Is].EqualTo({f.Width, f.Height}))
            Assert.That(Valor("hosteleria.mdb", "select aumento_x from Opciones_terminal"), [Is].EqualTo(f.Width))
        End Using
    End Sub

    <TestCase("001"), TestCase("002")>
    Public Sub RedimensionarNet_AlAgrandarNoAgrandaLasFuentesNiGuardaSiNoSePide(ByVal programa As String)
        Using f As New ConexionAndroid.FrmOpciones
            Dim ancho As Integer = f.bt_salir.Width
            ' Growing from 100x100 to 200x200 doubles the width but leaves the font at 9.75, and
            ' with False as the last argument aumento_x stays at 0.
            Redimensionar(programa).CambiarTamaño(f, 100, 100, 200, 200, False)
            Assert.That({f.bt_salir.Width, f.bt_salir.Font.Size}, [Is].EqualTo({ancho * 2, 9.75F}))
            Assert.That(Valor("hosteleria.mdb", "select aumento_x from Opciones_terminal"), [Is].EqualTo(0))
        End Using
    End Sub

    <TestCase("001"), TestCase("002")>
    Public Sub RedimensionarNet_ReducirResolucion_LlevaElFormularioDeSuMinimoALaPantallaYAhiLoDeja(ByVal programa As String)
        ' The form starts at its minimum size of 400x300; that is the case in which
        ' ReducirResolucion scales it to the screen.
        Using f As New Form With {.Size = New Size(400, 300), .MinimumSize = New Size(400, 300)}, boton As New Button With {.Bounds = New Rectangle(100, 100, 100, 50)}
            f.Controls.Add(boton)
            Redimensionar(programa).ReducirResolucion(f)
            Dim pantalla = Screen.PrimaryScreen.WorkingArea
            ' Controls scale by the working-area width over the form's 400: on a 1920-pixel-wide
            ' area, the 100-wide button becomes 480.
            Assert.That(boton.Width, [Is].EqualTo(CInt(100 * pantalla.Width / 400)))
            Assert.That(Valor("hosteleria.mdb", "select aumento_x || 'x' || aumento_y from Opciones_terminal"), [Is].EqualTo(f.Width & "x" & f.Height))
            ' Fuera de su minimo conserva su tamano.
            Redimensionar(programa).ReducirResolucion(f)
            Assert.That(boton.Width, [Is].EqualTo(CInt(100 * pantalla.Width / 400)))
        End Using
    End Sub

    <TestCase("001"), TestCase("002")>
    Public Sub RedimensionarNet_ObtenerDimensiones_SinTamanoGuardadoDaElDeLaPantalla(ByVal programa As String)
        ' With aumento_x and aumento_y null there is no saved size, so ObtenerDimensiones falls
        ' back to the primary screen's working area.
        Ejecutar("hosteleria.mdb", "update Opciones_terminal set aumento_x = null, aumento_y = null")
        Dim x, y As Integer
        Redimensionar(programa).ObtenerDimensiones(x, y)
        Assert.That(New Size(x, y), [Is].EqualTo(Screen.PrimaryScreen.WorkingArea.Size))
    End Sub

    <TestCase("001"), TestCase("002")>
    Public Sub RedimensionarNet_AbrirAyuda_AbreElVideoSiHayWebYSiNoLaAyudaLocal(ByVal programa As String)
        ' registro is the file where the xdg-open in stubs/bin writes each file or URL it
        ' receives; XDG_OPEN_REGISTRO points it there and is cleared in Finally.
        Dim registro As String = Path.Combine(Carpeta, "xdg-open.urls")
        Dim ayuda As String = Path.Combine(Carpeta, "ayuda.html")
        Dim video As String = "http://video.example/ayuda"
        ' Deleting the log first makes the line counts checked below start from zero.
        File.Delete(registro)
        File.WriteAllText(ayuda, "<html></html>")
        Environment.SetEnvironmentVariable("XDG_OPEN_REGISTRO", registro)
        Dim tam = Redimensionar(programa)
        Try
            ' With a proxy that refuses connections the video cannot be reached, so the local
            ' ayuda.html is opened instead.
            Using New Web(responde:=False)
                tam.AbrirAyuda(video, ayuda)
            End Using
            ' The opener runs apart from the test, so Abierto polls until the expected number of
            ' lines appears.
            Assert.That(Abierto(registro, 1), [Is].EqualTo({ayuda}))
            Using New Web(responde:=True)
                tam.AbrirAyuda(video, ayuda)
            End Using
            ' The log keeps the lines of both calls, so the second check expects the help file
            ' followed by the video URL.
            Assert.That(Abierto(registro, 2), [Is].EqualTo({ayuda, video}))
        Finally
            Environment.SetEnvironmentVariable("XDG_OPEN_REGISTRO", Nothing)
            File.Delete(ayuda)
        End Try
    End Sub

    <TestCase("001", 0), TestCase("002", 1)>
    Public Sub RedimensionarNet_AbrirAyuda_SinVideoNiAyudaLocalSoloAvisaLaCopiaDe002(ByVal programa As String, ByVal avisos As Integer)
        ' With an empty video URL and a missing local file, the 001 copy stays silent while the
        ' 002 copy shows one message; Enumerable.Repeat with 0 gives the empty list expected for
        ' 001.
        Redimensionar(programa).AbrirAyuda("", Path.Combine(Carpeta, "no-existe.html"))
        Assert.That(Mensajes, [Is].EqualTo(Enumerable.Repeat("Archivo de ayuda no encontrado", avisos)))
    End Sub

    ''' <summary>Las URL y ficheros que ha recibido el xdg-open de stubs/bin, cuando son n (o a los 10 s).</summary>
    Private Function Abierto(ByVal registro As String, ByVal n As Integer) As String()
        ' Polls every 50 ms until n lines exist or 10 s pass. On timeout it returns whatever lines
        ' there are, so the assertion shows what was actually opened.
        Dim limite As Date = Date.Now.AddSeconds(10)
        While (Not File.Exists(registro) OrElse File.ReadAllLines(registro).Length < n) And Date.Now < limite
            Threading.Thread.Sleep(50)
        End While
        Return If(File.Exists(registro), File.ReadAllLines(registro), New String() {})
    End Function

    ''' <summary>
    ''' La web, sin salir a internet: WebRequest pasa por un proxy HTTP de este equipo que responde 200
    ''' a cada peticion (responde) o que no acepta conexiones (no hay web).
    ''' </summary>
    Private Class Web
        Implements IDisposable
        ''' <summary>
        ''' Port 0 lets the system pick a free loopback port, which the constructor reads back from
        ''' LocalEndpoint for the proxy.
        ''' </summary>
        Private ReadOnly escucha As New TcpListener(IPAddress.Loopback, 0)
        ''' <summary>
        ''' The proxy in force before the test, put back in Dispose so that later requests do not go
        ''' through this port.
        ''' </summary>
        Private ReadOnly anterior As IWebProxy = WebRequest.DefaultWebProxy

        Public Sub New(ByVal responde As Boolean)
            escucha.Start()
            WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", CType(escucha.LocalEndpoint, IPEndPoint).Port)
            If responde Then
                ' A background thread, so that a blocked AcceptTcpClient does not keep the test
                ' process alive.
                Dim hilo As New Threading.Thread(AddressOf Responder) With {.IsBackground = True}
                hilo.Start()
            Else
                ' Stopping the listener at once leaves the port closed, so each request through
                ' the proxy fails to connect, as when there is no web.
                escucha.Stop()
            End If
        End Sub

        Private Sub Responder()
            ' Stopping the listener in Dispose makes AcceptTcpClient throw, which ends the loop
            ' and the thread through the empty Catch.
            Try
                While True
                    Using cliente = escucha.AcceptTcpClient(), flujo = cliente.GetStream()
                        Dim lector As New StreamReader(flujo)
                        ' Skips the request headers up to the blank line. At end of stream
                        ' ReadLine gives Nothing, which VB's <> treats as equal to "", so the loop
                        ' stops there too.
                        While lector.ReadLine() <> ""
                        End While
                        ' A bare 200 with an empty body answers every request, whatever URL it
                        ' asked for.
                        Dim respuesta = System.Text.Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & "Content-Length: 0" & vbCrLf & vbCrLf)
                        flujo.Write(respuesta, 0, respuesta.Length)
                    End Using
                End While
            Catch ex As Exception
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            WebRequest.DefaultWebProxy = anterior
            escucha.Stop()
        End Sub
    End Class

    ' ---- ColorearNet ----

    <Test>
    Public Sub ColorearNet_ColoreaElFormularioConLosColoresDelTerminal()
        ' Scheme 2 is the one the setup row gives this terminal, and each colour is stored as "r,
        ' g, b" text. Scheme 1 is there so that picking the wrong scheme shows in the colours.
        Ejecutar("hosteleria.mdb", "insert into colores (id_color, Color_Padre, color_Hijo, color_Letra, color_Boton, Color_Barras, color_Marco_Boton) values (1, '1, 1, 1', '1, 1, 1', '1, 1, 1', '1, 1, 1', '1, 1, 1', '1, 1, 1'), (2, '10, 20, 30', '40, 50, 60', '70, 80, 90', '100, 110, 120', '130, 140, 150', '160, 170, 180')")
        Using f As New ConexionAndroid.FrmOpciones
            ' Tag & on Button2 keeps it out of the button colour, as the assertion on its
            ' BackColor checks.
            f.Button2.Tag = "&"
            ' One DateTimePicker sits on the form and one inside PanelFondo, and both must keep
            ' their default background.
            Dim fechas() As DateTimePicker = {New DateTimePicker, New DateTimePicker}
            f.Controls.Add(fechas(0))
            f.PanelFondo.Controls.Add(fechas(1))
            Dim fondo As Color = fechas(0).BackColor
            Colorear().ColorearFormulario(f)
            Assert.That(fechas.Select(Function(d) d.BackColor), [Is].EqualTo({fondo, fondo}))
            ' PanelFondo takes Color_Padre, fr_SeparacionSuperior takes Color_Barras and Label3's
            ' text takes color_Letra. bt_salir takes color_Boton, with color_Marco_Boton as its
            ' flat border.
            Assert.That(f.PanelFondo.BackColor, [Is].EqualTo(Color.FromArgb(10, 20, 30)))
            Assert.That(f.fr_SeparacionSuperior.BackColor, [Is].EqualTo(Color.FromArgb(130, 140, 150)))
            Assert.That(f.Label3.ForeColor, [Is].EqualTo(Color.FromArgb(70, 80, 90)))
            Assert.That(f.bt_salir.BackColor, [Is].EqualTo(Color.FromArgb(100, 110, 120)))
            Assert.That(f.bt_salir.FlatAppearance.BorderColor, [Is].EqualTo(Color.FromArgb(160, 170, 180)))
            Assert.That(f.Button2.BackColor, [Is].Not.EqualTo(Color.FromArgb(100, 110, 120)))
            Assert.That(Valor("hosteleria.mdb", "select count(*) from traducciones where caption = 'Salir'"), [Is].EqualTo(1))
        End Using
    End Sub

    <Test>
    Public Sub ColorearNet_AumentarIndicecol_PasaAlSiguienteEsquemaYVuelveAlPrimero()
        ' Three schemes with the terminal on 2: three steps give 3, then 1 after wrapping, then 2.
        Ejecutar("hosteleria.mdb", "insert into colores (id_color) values (1), (2), (3)")
        Using f As New ConexionAndroid.FrmOpciones
            Dim col = Colorear()
            Dim vistos As New List(Of Integer) From {col.ObtenerIndicecol()}
            For i = 1 To 3
                col.AumentarIndicecol()
                vistos.Add(col.ObtenerIndicecol())
            Next
            Assert.That(vistos, [Is].EqualTo({2, 3, 1, 2}))
            Ejecutar("hosteleria.mdb", "delete from Opciones_terminal")
            ' With the terminal row deleted, this call gives 1, so the index is read again rather
            ' than kept from the steps above.
            Assert.That(col.ObtenerIndicecol(), [Is].EqualTo(1))
        End Using
    End Sub

    <Test>
    Public Sub ColorearNet_ObtenerRestriccionModificar_MiraLosPermisosDelEmpleadoDelTerminal()
        ' Employee 5 is the terminal's employee. The FrmOpciones row grants it, so there is no
        ' restriction (False), while the FrmRegistro row belongs to employee 6, so employee 5 is
        ' restricted there (True).
        Ejecutar("hosteleria.mdb", "insert into permisosempleados (codigo_empleado, dll, form, boton) values (5, 'ConexionAndroid', 'FrmOpciones', 'modificar'), (6, 'ConexionAndroid', 'FrmRegistro', 'modificar')")
        Using f As New ConexionAndroid.FrmOpciones
            Dim col = Colorear()
            Assert.That(col.ObtenerRestriccionModificar("FrmOpciones"), [Is].False)
            Assert.That(col.ObtenerRestriccionModificar("FrmRegistro"), [Is].True)
        End Using
    End Sub

End Class
