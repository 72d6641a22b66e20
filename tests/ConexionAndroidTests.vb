Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports ConexionAndroid

''' <summary>
''' Los trabajos del menu FrmOpciones de ConexionAndroid y de sus pantallas, con el menu creado y
''' mostrado como lo hace My.Application y cada pantalla abierta con su boton del menu.
''' </summary>
<TestFixture>
Public Class ConexionAndroidTests

    ''' <summary>
    ''' The same message is expected whatever blocks sending: an address outside gmail.com, no Drive
    ''' folder stored, or cancelling the device dialog.
    ''' </summary>
    Private Const NoPuedeEnviar As String = "No puede enviar datos hasta que no sincronice con Google Drive"
    ''' <summary>
    ''' Created and shown in SetUp and disposed in TearDown; every other screen is opened through
    ''' one of its buttons.
    ''' </summary>
    Private Opciones As FrmOpciones
    Private Drive As String

    <SetUp>
    Public Sub Preparar()
        EntornoNuevo()
        Drive = Path.Combine(Carpeta, "drive")
        If Directory.Exists(Drive) Then Directory.Delete(Drive, True)
        ' The Drive folder is recreated empty so file-count assertions see only what the test
        ' wrote.
        Directory.CreateDirectory(Drive)
        Opciones = New FrmOpciones
        ' Shown before any click, as My.Application shows it.
        Opciones.Show()
    End Sub

    <TearDown>
    Public Sub Cerrar()
        ' Disposing here covers tests that never press Salir.
        Opciones.Dispose()
    End Sub

    ' --- 1. Registrar el correo del movil (frmPrincipal, Aceptar)

    <Test>
    Public Sub Sincronizar_GuardaElCorreoDeGmailYaRegistradoPorElMovil()
        ' An old address is stored first; because Guardado joins every row with ';', getting back
        ' exactly the new address shows the old row did not survive.
        Guardar("EmailComandas", "viejo@gmail.com")
        ' Numerico5 = 1 marks the address as already registered by the phone in BDComandas.db;
        ' with 0 the next test gets the install prompt instead.
        Ejecutar("BDComandas.db", "insert into comandas (Email, Numerico5) values ('pepe@gmail.com', 1)")
        Assert.That(Aceptar("pepe@gmail.com"), [Is].EqualTo("Los datos han sido enviados para sincronizar con su dispositivo movil"))
        ' The first entry in Mensajes is the antivirus warning, shown before the confirmation
        ' appears in Label1.
        Assert.That(Mensajes(0), Does.StartWith("Es posible que el antivirus"))
        Assert.That(Guardado("EmailComandas"), [Is].EqualTo("pepe@gmail.com"))
    End Sub

    <Test>
    Public Sub Sincronizar_SinElMovilRegistradoPideInstalarLaAplicacion()
        Ejecutar("BDComandas.db", "insert into comandas (Email, Numerico5) values ('pepe@gmail.com', 0)")
        Assert.That(Aceptar("pepe@gmail.com"), [Is].EqualTo("Descargue la aplicacion movil y ponga el mismo correo que ha puesto aquí"))
        ' Even when the phone has not registered the address, it is still saved.
        Assert.That(Guardado("EmailComandas"), [Is].EqualTo("pepe@gmail.com"))
    End Sub

    ''' <summary>
    ''' Each address is rejected and the stored one left as it was; the third case shows a
    ''' well-formed address outside gmail.com is rejected too.
    ''' </summary>
    <TestCase("a@bc")>
    <TestCase("pepe.gmail.com")>
    <TestCase("pepe@hotmail.com")>
    Public Sub Sincronizar_UnCorreoNoValidoNoSeGuarda(ByVal correo As String)
        Guardar("EmailComandas", "viejo@gmail.com")
        Assert.That(Aceptar(correo), [Is].EqualTo("Formato de email no valido"))
        Assert.That(Guardado("EmailComandas"), [Is].EqualTo("viejo@gmail.com"))
    End Sub

    <Test>
    Public Sub Sincronizar_AlAbrirMuestraElCorreoYLaCarpetaGuardados()
        Guardar("EmailComandas", "pepe@gmail.com")
        Guardar("RutaGD", Drive)
        Dim mostrado As String = ""
        ' The action reads both text boxes while the screen is open, before EnPantalla presses its
        ' Salir.
        EnPantalla(Of frmPrincipal)(AddressOf Opciones.lblAltacomandas.PerformClick, Sub(f) mostrado = f.txtCorreo.Text & " " & f.txtRutaGD.Text)
        Assert.That(mostrado, [Is].EqualTo("pepe@gmail.com " & Drive))
    End Sub

    ' --- 2. Elegir la carpeta de Google Drive (frmPrincipal, Buscar)

    <Test>
    Public Sub Buscar_GuardaLaCarpetaElegida()
        ' A previous folder is saved so the return value shows whether the text box switched to
        ' the chosen one.
        Guardar("RutaGD", "/tmp/vieja")
        Assert.That(Buscar(Drive, True), [Is].EqualTo(Drive))
        Assert.That(Guardado("RutaGD"), [Is].EqualTo(Drive))
    End Sub

    <Test>
    Public Sub Buscar_CancelarNoCambiaNada()
        Guardar("RutaGD", "/tmp/vieja")
        ' Cancel leaves both the shown folder and the stored RutaGD unchanged.
        Assert.That(Buscar(Drive, False), [Is].EqualTo("/tmp/vieja"))
        Assert.That(Guardado("RutaGD"), [Is].EqualTo("/tmp/vieja"))
    End Sub

    ' --- 3. Abrir las paginas de descarga (frmPrincipal, Google Play y Google Drive, y Drive en Google Play)

    <Test>
    Public Sub PaginasDeDescarga_SeEntreganAlAbridorDelSistema()
        Dim registro As String = Path.Combine(Carpeta, "xdg-open.urls")
        ' Each URL handed to the system opener is expected as one line in this file; deleting it
        ' first keeps lines from an earlier run from counting.
        File.Delete(registro)
        Environment.SetEnvironmentVariable("XDG_OPEN_REGISTRO", registro)
        EnPantalla(Of frmPrincipal)(AddressOf Opciones.lblAltacomandas.PerformClick, Sub(f)
                                                                                      f.Button1.PerformClick()
                                                                                      f.Button3.PerformClick()
                                                                                      f.Button4.PerformClick()
                                                                                  End Sub)
        ' Polls every 100 ms for at most 10 s until the file has three lines; EquivalentTo then
        ' ignores the order the pages were opened in.
        Dim limite As Date = Date.Now.AddSeconds(10)
        While (Not File.Exists(registro) OrElse File.ReadAllLines(registro).Length < 3) And Date.Now < limite
            Threading.Thread.Sleep(100)
        End While
        Assert.That(File.ReadAllLines(registro), [Is].EquivalentTo({"https://play.google.com/store/apps/details?id=com.tpv123.hosteleria", "https://www.google.com/drive/download/", "https://play.google.com/store/apps/details?id=com.google.android.apps.docs"}))
    End Sub

    ' --- 4. Enviar los datos del PC a los moviles (menu, Enviar datos)

    <Test>
    Public Sub EnviarDatos_EscribeElGuionDeMigracionDeCadaDispositivo()
        Guardar("EmailComandas", "pepe@gmail.com")
        Guardar("RutaGD", Drive)
        ' exportacion starts at 7 and nrodispositivos at 5; after sending to 2 devices they read 2
        ' and 8.
        Ejecutar("hosteleria.mdb", "insert into relaciones_fijas (indice, daton) values ('exportacion', 7), ('nrodispositivos', 5);" &
                 "insert into Opciones (identificador, nombre, direccion, poblacion, provincia, iva, NumDecimales, moneda, email, telefono) values ('X', 'Bar Pepe', 'Mayor 1', 'Soria', 'Soria', 21, 2, 'EUR', 'bar@pepe.es', '975');" &
                 "insert into configuracionregional (nombre) values ('España');" &
                 "insert into ObsPredefinidas values (1, 'Sin sal', 1);" &
                 "insert into Empleados (Codigo, Nombre, Apellidos) values (1, 'Ana', 'Garcia');" &
                 "insert into salones (codigo, nombre, posicion, recargo, activo) values (1, 'Terraza', 2, 0.5, 1), (2, 'Comedor', 1, 0, 1);" &
                 "insert into mesas (codigo, NumMesa, salon) values (4, 5, 1);" &
                 "insert into seccion (codigo, nombre, orden) values (3, 'Bebidas', 1);" &
                 "insert into Productos (Codigo, nombre, precio, seccion, IVA, Hechoen) values (7, 'Caña', 1.5, 3, 10, 2);" &
                 "insert into Cabecera_Factura_Temp (Numero, Fecha, Hora, Mesa, Camarero, Codigo_Camarero, Zona_Venta, Total) values (20, '15/12/2026', '13:00', 4, 'Ana', 1, 1, 3);" &
                 "insert into Detalle_Factura_Temp (Num_Factura, Codigo, Producto, Precio, Precio_Unit, Unidades, Impuesto, TipoImpuesto) values (20, 7, 'Caña', 3, 1.5, 2, 0.27, 10);" &
                 "insert into DispositivosMoviles values ('ID1', 1000, '15/12/2026', 'pepe@gmail.com', 'M1', 'Movil')")
        ' Answering 2 in the device dialog writes two files, migracion1 and migracion2.
        EnviarDatos(2)
        ' Each file starts with the export number before the increment (7), then deletes every
        ' phone table, then inserts the current data. The employee's name is sent as first name
        ' plus the surname's initial, and the open sale marks its table as occupied. The trailing
        ' empty string makes Join end the shared part with '|' before the per-device line.
        Dim guion As String = String.Join("|", {"7",
            "delete from relacionesFijas where indice='exportacion'", "insert into relacionesfijas (indice, daton) values ('exportacion',7)",
            "Delete from empleados", "Delete from salones", "Delete from Mesas", "Delete from Familias", "Delete from productos",
            "Delete from DispositivosMoviles", "Delete from ObsPredefinidas", "Delete from Configuracion", "Delete from CabeceraPedido",
            "Delete from DetallePedido", "Delete from Menu_Productos", "Delete from RelacionesFijas where indice='VB6'",
            "Delete from RelacionesFijas where indice='dispositivo'", "delete from relacionesfijas where indice='nomprograma'",
            "insert into dispositivosmoviles values('ID1',1000,'15/12/2026')",
            "insert into Configuracion (nombre, direccion, poblacion, provincia, iva, numdecimales, moneda, email, telefono, pais) values('Bar Pepe', 'Mayor 1', 'Soria','Soria', 1, 2,'EUR','bar@pepe.es','975','España')",
            "insert into ObsPredefinidas (cod, descripcion, posicion) values(1,'Sin sal',1)",
            "insert into Empleados values(1,'Ana','','')", "Update opciones set nomempleado = 'Ana G.', codEmp= 1",
            "insert into Salones values(1, 'Terraza', 2,0.5,'#4D01579B')", "insert into Salones values(2, 'Comedor', 1,0,'#3301579B')",
            "insert into Mesas values(4, 5, 1,0,'#4D01579B')",
            "insert into Familias values(3, 'Bebidas', '#F5B7B1','SinImagen.png', 1, 0, 0)",
            "insert into productos values(7,'Caña',1.5,'','SinImagen.png',0,3,10,2)",
            "insert into cabeceraPedido (numero, estado, total, empleado, codEmp, salon, mesa, fecha, hora, terminal) values (20, 0, 3, 'Ana',1,1,4,'15/12/2026','13:00','TER010')",
            "update mesas set ocupada=1 where codigo=4",
            "insert into  DetallePedido (codigo ,numpedido, mesa, salon, empleado, nombre, precio, cantidad, estado, precioUnit, impuesto, tipoimpuesto) values (7,20 , '4', '1', 'Ana','Caña', 3, '2', 0,1.5,0.27,10)",
            "insert into RelacionesFijas (indice, datoa) values ('nomprograma','HOSTELERIA')", ""})
        Assert.That(Directory.GetFiles(Drive).Select(AddressOf Path.GetFileName), [Is].EquivalentTo({"migracion1", "migracion2"}))
        For i = 1 To 2
            ' The files differ only in the final dispositivo line, numbered 1 to the count chosen
            ' in the dialog.
            Assert.That(File.ReadAllText(Path.Combine(Drive, "migracion" & i)), [Is].EqualTo(guion & "insert into RelacionesFijas (indice, daton) values ('dispositivo', " & i & ")|"))
        Next
        ' Guardado joins every row, so "2 8" also shows each index was left with a single row.
        Assert.That(Guardado("nrodispositivos") & " " & Guardado("exportacion"), [Is].EqualTo("2 8"))
        Assert.That(Opciones.Label1.Text, Does.StartWith("Los datos de su pc han sido enviados."))
        Assert.That(Mensajes, [Is].Empty)
    End Sub

    <Test>
    Public Sub EnviarDatos_DejaFueraLoQueNoSeUsaEnElMovil()
        Guardar("EmailComandas", "pepe@gmail.com")
        Guardar("RutaGD", Drive)
        ' Every row here is kept from the phone except the product in the menu section: an
        ' employee on baja, a bar salon and an inactive one with the table in the bar salon, a
        ' section with no products, a product with no section, and open sales at table 0 or zone
        ' 0.
        Ejecutar("hosteleria.mdb", "insert into Empleados (Codigo, Nombre, baja) values (1, 'Baja', 1);" &
                 "insert into salones (codigo, nombre, activo, barra) values (1, 'Barra', 1, 1), (2, 'Inactivo', 0, 0);" &
                 "insert into mesas (codigo, NumMesa, salon, TipoMesa) values (4, 5, 1, 1);" &
                 "insert into seccion (codigo, nombre) values (3, 'Vacia'), (6, 'Menu');" &
                 "update seccion set menu = 1 where codigo = 6;" &
                 "insert into Productos (Codigo, nombre, seccion) values (7, 'Suelto', null), (8, 'DeMenu', 6);" &
                 "insert into Cabecera_Factura_Temp (Numero, Mesa, Zona_Venta) values (20, 0, 1), (21, 4, 0)")
        EnviarDatos(1)
        ' Only insert and update statements are compared, so the fixed delete prelude does not
        ' matter here.
        Dim inserciones = File.ReadAllText(Path.Combine(Drive, "migracion1")).Split("|"c).Where(Function(s) s.StartsWith("insert", StringComparison.OrdinalIgnoreCase) Or s.StartsWith("update", StringComparison.OrdinalIgnoreCase))
        ' DeMenu had no precio, IVA or Hechoen, and those come out as 0 in its insert.
        Assert.That(inserciones, [Is].EqualTo({"insert into relacionesfijas (indice, daton) values ('exportacion',1)",
                                               "insert into productos values(8,'DeMenu',0,'','SinImagen.png',0,6,0,0)",
                                               "insert into RelacionesFijas (indice, datoa) values ('nomprograma','HOSTELERIA')",
                                               "insert into RelacionesFijas (indice, daton) values ('dispositivo', 1)"}))
    End Sub

    <Test>
    Public Sub EnviarDatos_CadaEnvioLlevaSoloSuNumeroYSuGuion()
        Guardar("EmailComandas", "pepe@gmail.com")
        Guardar("RutaGD", Drive)
        EnviarDatos(1)
        EnviarDatos(1)
        Dim guion As String = File.ReadAllText(Path.Combine(Drive, "migracion1"))
        ' The second send rewrites migracion1 instead of adding to it: it starts with export
        ' number 2 (the first wrote 1) and holds the nomprograma insert only once.
        Assert.That(guion, Does.StartWith("2|delete from relacionesFijas"))
        Assert.That(guion.Split("|"c).Count(Function(s) s.Contains("'nomprograma','HOSTELERIA'")), [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub EnviarDesdeLaLista_CadaEnvioGuardaSoloSuGuionSinRomperElUpdate()
        Guardar("RutaGD", Drive)
        Ejecutar("hosteleria.mdb", "insert into DispositivosMoviles values ('ID1', 1000, '15/12/2026', 'pepe@gmail.com', 'M1', 'Movil');" &
                 "insert into ObsPredefinidas values (1, 'Sin sal', 1)")
        ' Expected content of the single migracion file written from the list: only the device and
        ' predefined-notes inserts, each ending in '|'.
        Dim guion As String = "insert into dispositivosmoviles values('ID1',1000,'15/12/2026')|insert into ObsPredefinidas (cod, descripcion, posicion) values(1,'Sin sal',1)|"
        Dim escritos As New List(Of String)
        ' Mono busca las columnas de la rejilla por su nombre exacto ("borrar" no es "Borrar"), asi
        ' que el clic en la lista no llega a exportarTodos: se llama como lo hace el clic.
        EnPantalla(Of frmPrincipal)(AddressOf Opciones.lblAltacomandas.PerformClick, Sub(f)
                                                                                      For i = 1 To 2
                                                                                          ' Called twice and read after each call; both reads
                                                                                          ' must equal the expected script, so the second call
                                                                                          ' does not append to what the first wrote.
                                                                                          f.exportarTodos()
                                                                                          escritos.Add(File.ReadAllText(Path.Combine(Drive, "migracion")))
                                                                                      Next
                                                                                  End Sub)
        Assert.That(escritos, [Is].EqualTo({guion, guion}))
        Assert.That(Mensajes, [Is].Empty)
    End Sub

    <TestCase("pepe@gmail.com", False, True)>
    <TestCase("pepe@hotmail.com", True, True)>
    <TestCase("pepe@gmail.com", True, False)>
    Public Sub EnviarDatos_SinSincronizarOCancelandoNoEscribeNada(ByVal correo As String, ByVal conCarpeta As Boolean, ByVal acepta As Boolean)
        Guardar("EmailComandas", correo)
        If conCarpeta Then Guardar("RutaGD", Drive)
        ' Registered before the click because the dialog blocks; the first two cases accept and
        ' are still refused, the third cancels and gets the same message.
        CuandoSeAbra(Of frmNroDispositivos)(Sub(d) Call If(acepta, d.bt_aceptar, d.bt_cancelar).PerformClick())
        Opciones.Button1.PerformClick()
        Assert.That(Mensajes, [Is].EqualTo({NoPuedeEnviar}))
        Assert.That(Directory.GetFiles(Drive), [Is].Empty)
        ' Neither counter is written when sending is refused.
        Assert.That(Guardado("nrodispositivos") & Guardado("exportacion"), [Is].Empty)
    End Sub

    ' --- 5. Pasar una licencia a otro dispositivo (FrmMantenimiento)

    <Test>
    Public Sub PasarLicencia_IntercambiaLaLicenciaAnualConLaDeOtroDispositivo()
        Guardar("EmailComandas", "pepe@gmail.com")
        ' Licences for the stored address: ids 1, 2 and 3 with different estado, tipolicencia and
        ' expiry, and id 4 under another address.
        Ejecutar("BD2017.db", "insert into Licencias (id, nickFacebook, mensaje, estado, tipolicencia, FechaCaducidad) values " &
                 "('1', 'pepe@gmail.com', 'Movil A', 1, 1, '31/12/2027'), ('2', 'pepe@gmail.com', 'Movil B', 0, 0, '01/01/2027'), " &
                 "('3', 'pepe@gmail.com', 'Movil C', 2, 2, '02/02/2027'), ('4', 'otro@gmail.com', 'Movil D', 1, 1, '03/03/2027')")
        Dim filas As String = ""
        EnPantalla(Of FrmMantenimiento)(AddressOf Opciones.lblMantenimiento.PerformClick, Sub(f)
                                                                                           ' The first grid shows one row and the second two.
                                                                                           filas = f.gridCorreos.Rows.Count & "/" & f.gridCorreos2.Rows.Count
                                                                                           ' Clicking row 0 of each grid selects licences 1 and
                                                                                           ' 2: after Aceptar they have swapped estado,
                                                                                           ' tipolicencia and FechaCaducidad, while 3 and the
                                                                                           ' other address's 4 are unchanged.
                                                                                           ClicEnFila(f.gridCorreos, 0)
                                                                                           ClicEnFila(f.gridCorreos2, 0)
                                                                                           f.bt_aceptar.PerformClick()
                                                                                       End Sub)
        Assert.That(filas, [Is].EqualTo("1/2"))
        Assert.That(Valor("BD2017.db", "select group_concat(id || ' ' || estado || ' ' || tipolicencia || ' ' || FechaCaducidad, '; ') from Licencias"),
                    [Is].EqualTo("1 0 0 01/01/2027; 2 1 1 31/12/2027; 3 2 2 02/02/2027; 4 1 1 03/03/2027"))
    End Sub

    <TestCase(Nothing)>
    <TestCase("pepe@gmail.com")>
    Public Sub PasarLicencia_SinLicenciasAnualesDiceQueNoHayDispositivos(ByVal correo As String)
        ' With Nothing no address is stored at all; in both cases the only licence has estado 0,
        ' so the label shows and the grid is hidden.
        If correo IsNot Nothing Then Guardar("EmailComandas", correo)
        Ejecutar("BD2017.db", "insert into Licencias (id, nickFacebook, estado) values ('2', 'pepe@gmail.com', 0)")
        Dim visibles As String = ""
        EnPantalla(Of FrmMantenimiento)(AddressOf Opciones.lblMantenimiento.PerformClick, Sub(f) visibles = f.lblSinispositivos.Visible & " " & f.gridCorreos.Visible)
        Assert.That(visibles, [Is].EqualTo("True False"))
    End Sub

    ' --- 6. Salir

    <Test>
    Public Sub Salir_CierraCadaPantallaYElMenuTermina()
        ' EnPantalla returns False if the screen was still visible after its own bt_salir.
        Assert.That(EnPantalla(Of frmPrincipal)(AddressOf Opciones.lblAltacomandas.PerformClick, Sub(f) Return))
        Assert.That(EnPantalla(Of FrmMantenimiento)(AddressOf Opciones.lblMantenimiento.PerformClick, Sub(f) Return))
        ' FrmRegistro is opened directly with ShowDialog rather than through a menu button.
        Assert.That(EnPantalla(Of FrmRegistro)(Sub() Call New FrmRegistro().ShowDialog(), Sub(f) Return))
        ' Salir on the menu disposes it; the Dispose in TearDown then finds it already disposed.
        Opciones.bt_salir.PerformClick()
        Assert.That(Opciones.IsDisposed)
    End Sub

    ' --- Ayudas

    Private Sub Guardar(ByVal indice As String, ByVal datoa As String)
        ' Inserts without deleting, so storing the same indice twice leaves two rows, which
        ' Guardado would join with ';'.
        Ejecutar("hosteleria.mdb", "insert into relaciones_fijas (indice, datoa) values ('" & indice & "', '" & datoa & "')")
    End Sub

    ''' <summary>Lo guardado en relaciones_fijas con ese indice (todas sus filas, separadas por ";").</summary>
    Private Function Guardado(ByVal indice As String) As String
        ' coalesce takes datoa, otherwise daton cast to integer, so numeric indices such as
        ' exportacion read "8" rather than a decimal; no rows gives an empty string.
        Return Convert.ToString(Valor("hosteleria.mdb", "select group_concat(coalesce(datoa, cast(daton as int)), ';') from relaciones_fijas where indice = '" & indice & "'"))
    End Function

    ''' <summary>
    ''' Abre la pantalla T con abrir (un boton del menu, que la muestra con ShowDialog); una vez
    ''' abierta le hace accion y pulsa su Salir. Devuelve si Salir la cerro.
    ''' </summary>
    Private Function EnPantalla(Of T As Form)(ByVal abrir As Action, ByVal accion As Action(Of T)) As Boolean
        ' Captures a failure inside the handler with its original stack and rethrows it after
        ' abrir returns, instead of losing it inside ShowDialog.
        Dim fallo As ExceptionDispatchInfo = Nothing
        Dim cerrada As Boolean
        ' Registered before abrir, since abrir blocks in ShowDialog until the screen closes.
        CuandoSeAbra(Of T)(Sub(f)
                               Try
                                   accion(f)
                               Catch ex As Exception
                                   fallo = ExceptionDispatchInfo.Capture(ex)
                               End Try
                               ' Salir is pressed even when accion failed, so the modal screen
                               ' always ends; Find searches nested controls and takes the first
                               ' match.
                               DirectCast(f.Controls.Find("bt_salir", True)(0), Button).PerformClick()
                               cerrada = Not f.Visible
                               ' If Salir left the screen visible, Abort ends ShowDialog anyway
                               ' and the False result reports it.
                               If Not cerrada Then f.DialogResult = DialogResult.Abort
                           End Sub)
        abrir()
        ' Rethrown only after the screen has closed, so a failing action still leaves no dialog
        ' open.
        If fallo IsNot Nothing Then fallo.Throw()
        Return cerrada
    End Function

    ''' <summary>En frmPrincipal, abierta desde el menu, escribe el correo y pulsa Aceptar; devuelve el texto de Label1.</summary>
    Private Function Aceptar(ByVal correo As String) As String
        Dim etiqueta As String = ""
        EnPantalla(Of frmPrincipal)(AddressOf Opciones.lblAltacomandas.PerformClick, Sub(f)
                                                                                      f.txtCorreo.Text = correo
                                                                                      f.bt_aceptar.PerformClick()
                                                                                      etiqueta = f.Label1.Text
                                                                                  End Sub)
        Return etiqueta
    End Function

    ''' <summary>
    ''' En frmPrincipal, abierta desde el menu, pulsa Buscar y en el dialogo elige la carpeta y pulsa OK (o
    ''' Cancel); devuelve la carpeta mostrada.
    ''' </summary>
    Private Function Buscar(ByVal carpeta As String, ByVal acepta As Boolean) As String
        Dim mostrada As String = ""
        EnPantalla(Of frmPrincipal)(AddressOf Opciones.lblAltacomandas.PerformClick, Sub(f)
                                                                                      EnDialogoDeCarpetas(Sub(d)
                                                                                                              ' SelectedPath is set on frmPrincipal's dialog while
                                                                                                              ' its internal form is open, then OK or Cancel
                                                                                                              ' decides whether that folder is kept.
                                                                                                              f.FolderBrowserDialog1.SelectedPath = carpeta
                                                                                                              DirectCast(If(acepta, d.AcceptButton, d.CancelButton), Button).PerformClick()
                                                                                                          End Sub)
                                                                                      ' Button2 opens the folder dialog; the handler above
                                                                                      ' is registered first because the dialog blocks.
                                                                                      f.Button2.PerformClick()
                                                                                      mostrada = f.txtRutaGD.Text
                                                                                  End Sub)
        Return mostrada
    End Function

    ''' <summary>La proxima vez que se abra el dialogo de FolderBrowserDialog (su formulario es interno de Mono), se le hace accion.</summary>
    Private Sub EnDialogoDeCarpetas(ByVal accion As Action(Of Form))
        ' Mono's internal dialog form is found by its nested type name, and Entorno.CuandoSeAbra
        ' is made generic over it by reflection because that type cannot be named in code.
        Dim tipo As Type = GetType(CommonDialog).GetNestedType("DialogForm", BindingFlags.NonPublic)
        GetType(Entorno).GetMethod("CuandoSeAbra").MakeGenericMethod(tipo).Invoke(Nothing, {accion})
    End Sub

    ''' <summary>Pulsa con el raton en la fila: la rejilla lanza CellClick.</summary>
    Private Sub ClicEnFila(ByVal rejilla As DataGridView, ByVal fila As Integer)
        ' OnCellClick is protected, so it is invoked by reflection to raise CellClick for column 0
        ' of the given row.
        GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(rejilla, {New DataGridViewCellEventArgs(0, fila)})
    End Sub

    ''' <summary>Pulsa Enviar datos en el menu y contesta nro en el dialogo de dispositivos.</summary>
    Private Sub EnviarDatos(ByVal nro As Integer)
        CuandoSeAbra(Of frmNroDispositivos)(Sub(d)
                                                ' The count chosen here is the number of migracion
                                                ' files written and the value saved as
                                                ' nrodispositivos.
                                                d.nudDispositivos.Value = nro
                                                d.bt_aceptar.PerformClick()
                                            End Sub)
        ' Button1 is the menu's Enviar datos; the dialog handler was registered just before
        ' because the click blocks until it closes.
        Opciones.Button1.PerformClick()
    End Sub

End Class
