Imports System.Drawing
Imports System.Text.RegularExpressions
Imports ComprobarComandas

''' <summary>
''' Las llamadas de impresion de Imprimir (001) sobre un Imprimir hecho como lo hace Form1, con un
''' documento de cada clase en hosteleria. Colas (las hace test.sh): Mostrador (disenos de texto, por winspool),
''' Oficina (diseno dibujado NUEVO) y Almacen (cocina e imagenes).
''' </summary>
<TestFixture>
Public Class ImprimirTests

    ''' <summary>
    ''' Opened in Preparar after the seed rows are in and closed in Cerrar, so each test works on
    ''' its own connection to the hosteleria.mdb that EntornoNuevo has just rebuilt.
    ''' </summary>
    Private bd As ConexionNet

    <SetUp>
    Public Sub Preparar()
        ' EntornoNuevo deletes and recreates the four databases from the esquemas scripts and
        ' restarts the MsgBox and dialog watcher, so every test starts with empty tables, no
        ' captured messages and no pending dialog actions.
        EntornoNuevo()
        ' One document of each kind, all for client 5 (Luis Gil) and employee 3 (Ana Lopez): venta
        ' 8 totals 12 + 8 = 20, abono 7 totals 2 × 1.5 + 9.1 = 12.10, albaran 9 totals 2 × 15 = 30
        ' and boleta 10 totals 5. These are the totals the assertions look for.
        Ejecutar("hosteleria.mdb",
            "insert into Opciones (identificador, nombre, direccion, poblacion, provincia, cif, telefono, nomImpuesto, idfiscal) values ('DISCO1', 'Bar Pepe', 'Calle Mayor 1', 'Soria', 'Soria', 'B12345678', '975000000', 'IVA', 'NIF');" &
            "insert into Empleados (Codigo, Nombre, Apellidos) values (3, 'Ana', 'Lopez');" &
            "insert into Clientes (Codigo, Nombre, Apellidos, CIF, Direccion_Fact) values (5, 'Luis', 'Gil', '12345678Z', 'Plaza 2');" &
            "insert into FormaPago (Codigo, Nombre) values (1, 'Efectivo');" &
            "insert into confticket (nomEmpresa, nomTicket, Empleado, mostrarPunit, cuota, totalFinal, Entrega, cambio, nomImpuesto, base, formapago, gracias, impuestosincluidos, comentarioFinal, unidades, descripcion, PUnitario, total) values ('Bar Pepe', 'Ticket:', 'Empleado: ', -1, 'Cuota', 'TOTAL', 'Entrega', 'Cambio', 'IVA', 'Base', 'Pago: ', 'Gracias', 'IVA incluido', 'Hasta pronto', 'Ud', 'Descripcion', 'P.U.', 'Total');" &
            "insert into Cabecera_Factura (Numero, Fecha, Cliente, Codigo_Camarero, Empleado, Total, Impuesto, ImpuestoIncluido, Pago) values (8, '2026-11-20', 5, 3, 3, 20, 3.47, 1, 1);" &
            "insert into Detalle_Factura (Num_Factura, Precio, Precio_Unit, Unidades, Producto, precioUnitario, cantidad, descripcion, tipoitem, Impuesto, TipoImpuesto, num_arreglo, tipo_venta) values (8, 12, 12, 1, 'Pantalon', 12, 1, 'Pantalon', 'P', 2.08, 21, 4, 'P'), (8, 8, 8, 1, 'Bajo', 8, 1, 'Bajo', 'S', 1.39, 21, 4, 'S');" &
            "insert into Cabecera_Abono (Numero, Fecha, Cliente, Codigo_Camarero, Empleado, Total, Impuesto, ImpuestoIncluido) values (7, '2026-11-20', 5, 3, 3, 12.10, 2.10, 1);" &
            "insert into Detalle_Abono (Num_Abono, Precio, Precio_Unit, Unidades, Producto, precioUnitario, cantidad, descripcion, tipoitem, Impuesto, TipoImpuesto) values (7, 3, 1.5, 2, 'Cafe', 1.5, 2, 'Cafe', 'P', 0.52, 21), (7, 9.1, 9.1, 1, 'Tostada', 9.1, 1, 'Tostada', 'P', 1.58, 21);" &
            "insert into Cabecera_Albaran (Numero, Fecha, Cliente, Codigo_Camarero, Empleado, Total, Impuesto, ImpuestoIncluido) values (9, '2026-11-20', 5, 3, 3, 30, 5.21, 1);" &
            "insert into Detalle_Albaran (Num_Factura, Precio, Precio_Unit, Unidades, Producto, precioUnitario, cantidad, descripcion, tipoitem, Impuesto, TipoImpuesto) values (9, 30, 15, 2, 'Caja vino', 15, 2, 'Caja vino', 'P', 5.21, 21);" &
            "insert into Cabecera_Boleta (Numero, Fecha, Cliente, Codigo_Camarero, Empleado, Total, Impuesto, ImpuestoIncluido) values (10, '2026-11-20', 5, 3, 3, 5, 0.87, 1);" &
            "insert into Detalle_Boleta (Num_Factura, Precio, Precio_Unit, Unidades, Producto, precioUnitario, cantidad, descripcion, tipoitem, Impuesto, TipoImpuesto) values (10, 5, 5, 1, 'Bocadillo', 5, 1, 'Bocadillo', 'P', 0.87, 21);")
        bd = ConexionNet.AbrirConexion()
    End Sub

    <TearDown>
    Public Sub Cerrar()
        ' Closes the connection that ConexionNet keeps in its _conexion field, the one opened by
        ' AbrirConexion in Preparar.
        bd._conexion.Close()
    End Sub

    ''' <summary>Como Form1: New Imprimir(bd, Idterminal, numDecimales).</summary>
    Private Function NuevoImprimir() As Imprimir
        ' Terminal "DISCO1PROC1" and 2 decimals, which gives the two-digit amounts such as 20,00
        ' that the assertions expect.
        Return New Imprimir(bd, "DISCO1PROC1", 2)
    End Function

    ''' <summary>Texto impreso en la cola por accion ("" si nada); cada pagina acaba en un salto de pagina.</summary>
    Private Function Imprime(ByVal cola As String, ByVal accion As Action) As String
        ' Impreso runs the action and waits up to 60 seconds until lpstat -o lists no jobs. It
        ' then reads each new PDF with pdftotext in job-number order and groups the text by queue
        ' folder. Only this queue's text is kept, so anything printed to other queues is ignored.
        Dim textos = Impreso(accion)
        ' When the action sent nothing to this queue the result is "", which is what the Is.Empty
        ' assertions rely on.
        Return If(textos.ContainsKey(cola), textos(cola), "")
    End Function

    ''' <summary>
    ''' Selects the drawn NUEVO design through relaciones_fijas. Every test that uses it calls it
    ''' before building the Imprimir.
    ''' </summary>
    Private Sub DisenoNuevo()
        Ejecutar("hosteleria.mdb", "insert into relaciones_fijas (indice, datoa) values ('DisTicketUtilizado', 'NUEVO')")
    End Sub

    <Test>
    Public Sub DocumentosDeVenta_DisenoDeTexto_ImprimenAbonoBoletaYAlbaran()
        ' For an abono the text design prints quantities and the total with a minus sign (-2 Cafe,
        ' -12,10). The NIF label and number come from Opciones.idfiscal and Opciones.cif.
        Dim im = NuevoImprimir()
        ' Diseno predefinido de datosimpresion, hecho al crear el Imprimir con los datos de Opciones.
        Assert.That(Imprime("Mostrador", Sub() im.ImprimirAbono("Mostrador", 40, 7, "", "", "", "", True)),
                    Does.Contain("Bar Pepe").And.Contain("NIF : B12345678").And.Contain("Abono: 7").And.Contain("Cliente:Luis").And.Contain("-2 Cafe").And.Contain("-1 Tostada").And.Match("Total: +-12,10"))
        ' Boleta 10 has one Bocadillo at 5, so the unit price and the line total are both 5,00.
        ' The " +" in the pattern absorbs the column padding between them.
        Assert.That(Imprime("Mostrador", Sub() im.ImprimirBoleta("Mostrador", 40, 10, "", "", "", "")),
                    Does.Contain("Boleta: 10").And.Match("1 Bocadillo +5,00 +5,00").And.Match("Total: +5,00"))
        ' For albaran 9 the line shows 15,00 unit and 2 × 15 = 30,00 total, and the text ends with
        ' a signature area.
        Assert.That(Imprime("Mostrador", Sub() im.ImprimirAlbaran("Mostrador", 40, 9, "", "")),
                    Does.Contain("Albaran:9").And.Match("2 Caja vino +15,00 +30,00").And.Contain("Firma"))
    End Sub

    <Test>
    Public Sub DocumentosDeVenta_DisenoNuevo_ImprimenVentaAbonoAlbaranYBoleta()
        ' Without this row ImprimirTicket prints nothing (see
        ' ImprimirTicket_SinDisenoNuevo_NoImprimeNada), so all the Oficina assertions below depend
        ' on it.
        DisenoNuevo()
        ' Con el total en letras, en la moneda de Opciones.
        Ejecutar("hosteleria.mdb", "update confticket set mostrarTotalLetras = -1; update Opciones set Moneda = 'euros'")
        Dim im = NuevoImprimir()
        ' Fecha '2026-11-20' is printed as 20/11/26, and the employee is Nombre plus Apellidos. A
        ' total of 20 with Moneda 'euros' is spelled out as "veinte euros".
        Assert.That(Imprime("Oficina", Sub() im.ImprimirTicket("Oficina", 40, 8, "", "", "", "")),
                    Does.Contain("Ticket:8 20/11/26").And.Contain("Empleado: Ana Lopez").And.Contain("1 Bajo").And.Match("TOTAL +20,00").And.Contain("veinte euros"))
        ' The extra False, True arguments make ImprimirTicket print abono 7 instead of a venta.
        ' Unlike the text design, "TOTAL +12,10" only matches when no minus sign comes before the
        ' amount.
        Assert.That(Imprime("Oficina", Sub() im.ImprimirTicket("Oficina", 40, 7, "", "", "", "", False, True)),
                    Does.Contain("Abono:7").And.Contain("2 Cafe").And.Contain("1 Tostada").And.Match("TOTAL +12,10"))
        ' The third flag selects albaran 9 from the same entry point.
        Assert.That(Imprime("Oficina", Sub() im.ImprimirTicket("Oficina", 40, 9, "", "", "", "", False, False, True)),
                    Does.Contain("Albaran:9").And.Contain("2 Caja vino"))
        ' Sin logo (LogoTicket) configurado.
        Assert.That(Imprime("Oficina", Sub() im.ImprimirBoleta("Oficina", 40, 10, "", "", "", "")),
                    Does.Contain("Boleta:10").And.Contain("1 Bocadillo"))
        ' After "Firma" comes a rule of 37 dashes, which is 40 minus the 3 characters the NUEVO
        ' design reserves, then the date and time on one line.
        Assert.That(Imprime("Oficina", Sub() im.ImprimirAlbaran("Oficina", 40, 9, "", "")),
                    Does.Contain("Albaran:9").And.Match("TOTAL +30,00").And.Match("Firma\n-{37}\n\d\d/\d\d/\d{4} +\d\d:\d\d"))
    End Sub

    <Test>
    Public Sub OtrosResguardos_ImprimenSusDatos()
        ' Gift card 11 is worth 50 and expires 31/12/2027. Appointment 12 points to client 5,
        ' employee 3 and service 2, as the ImprimirCita assertion shows. The intervalo text is
        ' printed at the end of the appointment.
        Ejecutar("hosteleria.mdb",
            "insert into arreglos_productos values (4, 'Acortar 3 cm');" &
            "insert into tarjetas_regalo values (11, 50, '31/12/2027');" &
            "insert into Servicios values (2, 'Corte de pelo');" &
            "insert into Agenda values (12, '20/12/2026', '10:30', 5, 3, 2);" &
            "insert into intervalo values ('Rogamos puntualidad');")
        Dim im = NuevoImprimir()
        ' Una linea de la tienda (0 a 4) vacia en la base de datos no impide ningun resguardo.
        Ejecutar("hosteleria.mdb", "update DatosImpresion set Contenido = null where NumLinea = 2")
        ' The venta's own lines and total 20,00 are printed next to the payment amounts passed as
        ' strings.
        Assert.That(Imprime("Mostrador", Sub() im.ImprimirTicketCobroDeuda("Mostrador", 40, 8, "50", "30", "10", "10", "", "")),
                    Does.Contain("1 Pantalon").And.Match("Total: +20,00").And.Contain("Pagado hoy:10").And.Contain("pendiente por pagar:10"))
        ' Only the lines passed in are printed, without prices. Not.Contain("12,00") checks that
        ' the Pantalon price stays hidden.
        Assert.That(Imprime("Mostrador", Sub() im.ImprimirTicketRegalo("Mostrador", 40, 8, New List(Of String) From {"1 Pantalon"}, "", "", False)),
                    Does.Contain("**** Ticket Regalo ****").And.Contain("Factura:8").And.Contain("1 Pantalon").And.Not.Contain("12,00"))
        ' Voucher 13 for 5,00, valid until 31/01/2027. The amount sits between asterisks, with
        ' padding matched by " +".
        Assert.That(Imprime("Mostrador", Sub() im.ImprimirValeDescuento("Mostrador", 40, 13, "5,00", "31/01/2027", "20", "", "")),
                    Does.Contain("VALE DESCUENTO").And.Match("\* +5,00 +\*").And.Contain("Codigo: 13").And.Contain("al 31/01/2027."))
        ' The amount and expiry come from tarjetas_regalo row 11: 50 becomes 50,00, and the date
        ' is printed as stored.
        Assert.That(Imprime("Mostrador", Sub() im.ImprimirTarjetaRegalo("Mostrador", 40, 11, "", "")),
                    Does.Contain("TARJETA REGALO").And.Contain("50,00").And.Contain("Codigo: 11").And.Contain("al 31/12/2027."))
        ' Pantalon and Bajo are venta 8's P and S lines. "Acortar 3 cm" is arreglos_productos row
        ' 4, the num_arreglo of both lines.
        Assert.That(Imprime("Mostrador", Sub() im.imprimirResguardoArreglo("Mostrador", 40, 8, New Date(2026, 12, 20), "Luis Gil", "600111222", 4, "", "")),
                    Does.Contain("Nota de Recogida").And.Contain("Fecha Recogida: 20/12/2026").And.Contain("Prenda: Pantalon").And.Contain("Arreglo: Bajo").And.Contain("Bajo -> Acortar 3 cm"))
        ' Same venta and arreglo as the pickup note, with the customer's phone number added.
        Assert.That(Imprime("Mostrador", Sub() im.ImprimirTrabajoTaller(1, "Mostrador", 40, 8, New Date(2026, 12, 20), "Luis Gil", "600111222", "Costura", 4, "", "")),
                    Does.Contain("Nota de Trabajo").And.Contain("Telefono: 600111222").And.Contain("Bajo -> Acortar 3 cm"))
        ' Client 5, employee 3 and service 2 are resolved by name from appointment 12, and the
        ' intervalo text follows.
        Assert.That(Imprime("Mostrador", Sub() im.ImprimirCita("Mostrador", 40, 12, "", "")),
                    Does.Contain("Cliente: Luis Gil").And.Contain("Fecha de cita: 20/12/2026").And.Contain("Hora de cita: 10:30").And.Contain("atendido por: Ana Lopez").And.Contain("Corte de pelo").And.Contain("Rogamos puntualidad"))
    End Sub

    <Test>
    Public Sub ReimpresionEnvioCocina_ReimprimeLasLineasDeEseEnvio()
        ' Both products have Hechoen 2, the zone passed to the sends below. Mesa 4 maps to NumMesa
        ' 14, so the header reads Mesa:14.
        Ejecutar("hosteleria.mdb", "insert into Productos (Codigo, Hechoen) values (1, 2), (2, 2);" &
            "insert into Cabecera_Factura_Temp (Numero, Mesa) values (20, 4);" & "insert into mesas (codigo, NumMesa) values (4, 14);" &
            "insert into Detalle_Factura_Temp (Num_Factura, Codigo, Producto, Unidades) values (20, 1, 'Cafe', 2);")
        Dim im = NuevoImprimir()
        ' The first send, with only Cafe, becomes envio 1. It is printed only to advance state, so
        ' its text is not checked.
        Imprime("Almacen", Sub() im.imprimirEnvioCocina(40, 20, 2, "Almacen", 2, "Cocina", 4, "4", "Salon", "Ana"))
        Ejecutar("hosteleria.mdb", "insert into Detalle_Factura_Temp (Num_Factura, Codigo, Producto, Unidades) values (20, 2, 'Tostada', 1)")
        ' The second send, made after Tostada was added, is a separate envio.
        Imprime("Almacen", Sub() im.imprimirEnvioCocina(40, 20, 2, "Almacen", 2, "Cocina", 4, "4", "Salon", "Ana"))

        ' Reprinting envio 1 brings back only what that send held: Cafe, but not the Tostada added
        ' for the second send.
        Assert.That(Imprime("Almacen", Sub() im.ReimpresionEnvioCocina(40, 20, 2, "Almacen", 1, 2, "Cocina", "Salon")),
                    Does.Contain("Reimpresion").And.Contain("Envio-1- Cocina").And.Contain("Empleado:Ana").And.Contain("Mesa:14 -> Salon").And.Contain("2 Cafe").And.Not.Contain("Tostada"))
        ' La reimpresion del envio dibujado lleva todas las unidades de la zona y no anota otro envio.
        Assert.That(Imprime("Almacen", Sub() im.imprimirEnvioCocina(40, 20, 2, "Almacen", 2, "Cocina", 4, "4", "Salon", "Ana", True, 1)),
                    Does.Contain("Reimpresion").And.Contain("Envio-1- Cocina").And.Contain("2 Cafe").And.Contain("1 Tostada"))
        ' Two rows, one per real send; neither reprint recorded an envio.
        Assert.That(Valor("hosteleria.mdb", "select count(*) from cabecera_envios_cocina"), [Is].EqualTo(2))
    End Sub

    ''' <summary>
    ''' La barra imprime de la nota de la venta lo que va entre [ y ], donde esten, y deja en la
    ''' venta para la cocina lo que sigue al ultimo ]; sin corchetes no imprime nota y la deja entera.
    ''' </summary>
    <TestCase("alergia frutos secos", "", "alergia frutos secos")>
    <TestCase("mesa [sin hielo]poco hecho", "sin hielo", "poco hecho")>
    Public Sub EnvioABarra_ImprimeSuParteDeLaNota(ByVal nota As String, ByVal impresa As String, ByVal queda As String)
        ' Hechoen 1 routes Agua to the zone passed as 1 below (Barra). The bracketed note is
        ' stored in Observaciones of order 20.
        Ejecutar("hosteleria.mdb", "insert into Productos (Codigo, Hechoen) values (1, 1);" &
            "insert into Cabecera_Factura_Temp (Numero, Mesa, Android, Observaciones) values (20, 4, 1, '" & nota & "');" &
            "insert into Detalle_Factura_Temp (Num_Factura, Codigo, Producto, Unidades) values (20, 1, 'Agua', 1);")
        Dim texto = Imprime("Almacen", Sub() NuevoImprimir().imprimirEnvioCocina(40, 20, 2, "Almacen", 1, "Barra", 4, "4", "Salon", "Ana"))
        Assert.That(texto, Does.Contain("1 Agua").And.Contain("Observaciones *****"))
        ' 19 is the length of "Observaciones *****", so this is the text printed after the header.
        ' For "mesa [sin hielo]poco hecho" it is "sin hielo".
        Assert.That(texto.Substring(texto.IndexOf("Observaciones *****") + 19).Trim(), [Is].EqualTo(impresa))
        ' The stored note is rewritten as well. In the same case, "poco hecho" is what follows the
        ' last ], while a note without brackets stays whole.
        Assert.That(Valor("hosteleria.mdb", "select Observaciones from Cabecera_Factura_Temp"), [Is].EqualTo(queda))
    End Sub

    <Test>
    Public Sub PruebaDeImpresora_ImprimeLaReglaYCorta()
        Dim im = NuevoImprimir()
        ' pdftotext ends each page with a form feed (ChrW 12). Splitting on it gives the test page
        ' in element 0 and the cut job in element 1.
        Dim paginas = Imprime("Mostrador", Sub() im.ImprimirCaracteresImpresora("Mostrador", "29|86|66|0|0", "USB")).Split(ChrW(12))
        ' GS V B NUL NUL: la "V" y la "B" se leen en el PDF.
        Assert.That(paginas(0), Does.Contain("888888888-888888888-888888888-888888888-888888888-888888888-888888888-").And.Contain("su impresora"))
        ' Only the printable bytes of the cut sequence reach the PDF.
        Assert.That(paginas(1).Trim(), [Is].EqualTo("VB"))
        ' Sin puerto no corta.
        Assert.That(Imprime("Mostrador", Sub() im.ImprimirCaracteresImpresora("Mostrador", "29|86|66|0|0", "")), Does.Not.Contain("VB"))
        ' CortarTicket cuts even with an empty port, unlike ImprimirCaracteresImpresora.
        Assert.That(Imprime("Mostrador", Sub() im.CortarTicket("Mostrador", "29|86|66|0|0", "")).Trim(), [Is].EqualTo("VB"))
        ' The shorter sequence 29|86|65 is read in the PDF as "VA".
        Assert.That(Imprime("Mostrador", Sub() im.CortarTicket("Mostrador", "29|86|65", "")).Trim(), [Is].EqualTo("VA"))
    End Sub

    <Test>
    Public Sub Imagenes_SeImprimenConSuTexto()
        ' A solid 60×40 bitmap, so each job should contain exactly one image for pdfimages to
        ' count.
        Dim logo As New Bitmap(60, 40)
        Graphics.FromImage(logo).Clear(Color.Black)
        Dim im = NuevoImprimir()
        Assert.That(Imprime("Almacen", Sub() im.ImprimirTexto_Imagen("Almacen", logo, 0, "Texto bajo el logo")), Does.Contain("Texto bajo el logo"))
        ' The text and the logo go out in a single job with one image.
        Assert.That(ImagenesDelUltimoPdf("Almacen"), [Is].EqualTo(1))
        Imprime("Almacen", Sub() im.ImprimirImagen("Almacen", logo))
        ' ImprimirImagen alone also yields one image in the queue's latest job.
        Assert.That(ImagenesDelUltimoPdf("Almacen"), [Is].EqualTo(1))
    End Sub

    ''' <summary>Imagenes que lista pdfimages en el PDF del ultimo trabajo de la cola.</summary>
    Private Function ImagenesDelUltimoPdf(ByVal cola As String) As Integer
        ' Orders the files by their job_ number as an integer, so job_10 sorts after job_9, the
        ' same order Impreso uses. Expects the queue's folder to exist under ~/PDF.
        Dim pdf = Directory.GetFiles(Path.Combine(CarpetaPdf, cola), "*.pdf").OrderBy(Function(p) CInt(Regex.Match(p, "job_(\d+)").Groups(1).Value)).Last()
        ' pdfimages -list prints two header lines and then one line per image. For example, four
        ' non-empty lines means 2 images.
        Return Comando("pdfimages", "-list """ & pdf & """").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length - 2
    End Function

    ' --- Reglas en que se apoyan ---

    <Test>
    Public Sub ImprimirTicket_SinDisenoNuevo_NoImprimeNada()
        Dim im = NuevoImprimir()
        ' With no DisTicketUtilizado row, nothing reaches the queue, so Imprime returns "".
        Assert.That(Imprime("Oficina", Sub() im.ImprimirTicket("Oficina", 40, 8, "", "", "", "")), [Is].Empty)
    End Sub

    <Test>
    Public Sub DisenoPredefinido_NoSustituyeElQueYaHay()
        Ejecutar("hosteleria.mdb", "insert into DatosImpresion (NumLinea, Contenido) values (0, 'Tienda Propia'), (5, '<Nro Venta> <Fecha>')")
        Dim im = NuevoImprimir()
        Assert.That(Imprime("Mostrador", Sub() im.ImprimirAbono("Mostrador", 40, 7, "", "", "", "", True)),
                    Does.Contain("Tienda Propia").And.Not.Contain("Bar Pepe"))
        ' Una linea que empieza por la etiqueta del numero lleva delante el nombre del albaran.
        Assert.That(Imprime("Mostrador", Sub() im.ImprimirAlbaran("Mostrador", 40, 9, "", "")), Does.Contain("Albaran:9"))
    End Sub

    <Test>
    Public Sub DisenoNuevo_EmpleadoSinApellidosSeNombra()
        DisenoNuevo()
        ' With Apellidos null the employee is printed by first name alone, and the total is still
        ' printed.
        Ejecutar("hosteleria.mdb", "update Empleados set Apellidos = null")
        Assert.That(Imprime("Oficina", Sub() NuevoImprimir().ImprimirTicket("Oficina", 40, 8, "", "", "", "")), Does.Contain("Empleado: Ana").And.Match("TOTAL +20,00"))
    End Sub

    ''' <summary>Al final del diseno de texto va el codigo de barras (si ImprimirCodBarrasFinalTicket es SI) o el corte.</summary>
    <TestCase("NO", "VB")>
    <TestCase("SI", "")>
    Public Sub FinalDelTicket_CodigoDeBarrasOCorte(ByVal codBarras As String, ByVal ultimaPagina As String)
        ' The flag is read by ImprimirAbono, the last step of the text design.
        Ejecutar("hosteleria.mdb", "insert into relaciones_fijas (indice, datoa) values ('ImprimirCodBarrasFinalTicket', '" & codBarras & "')")
        Dim im = NuevoImprimir()
        ' The cut sequence is the sixth argument. The text page and the final page each end in a
        ' form feed, so splitting two pages gives three pieces, the last one empty.
        Dim paginas = Imprime("Mostrador", Sub() im.ImprimirAbono("Mostrador", 40, 7, "", "", "29|86|66|0|0", "", True)).Split(ChrW(12))
        ' Dos trabajos: el texto y, despues, el corte o el codigo de barras (dibujado con la fuente
        ' c39hrp24dhtt.ttf, que libgdiplus no pinta al imprimir: su pagina sale en blanco).
        Assert.That(paginas.Length, [Is].EqualTo(3))
        Assert.That(paginas(0), Does.Match("Total: +-12,10"))
        ' With NO, the cut prints "VB". With SI, the barcode page comes out blank, so it trims to
        ' "".
        Assert.That(paginas(1).Trim(), [Is].EqualTo(ultimaPagina))
    End Sub

    ''' <summary>
    ''' Diseno de texto a 33 caracteres: una descripcion que no cabe se corta con "..." justo antes
    ''' de los importes (12 caracteres con precio unitario, 13 sin el); MostrarPUnitarioTicket = NO
    ''' quita la columna del precio unitario.
    ''' </summary>
    <TestCase("SI", "-1 Tostada con tom...9,10", True)>
    <TestCase("NO", "-1 Tostada con to... ", False)>
    Public Sub DisenoDeTexto_AnchoDeLinea(ByVal mostrarPUnitario As String, ByVal lineaCortada As String, ByVal conPrecioUnitario As Boolean)
        ' A description too long for 33 characters, plus the flag that keeps or drops the
        ' unit-price column.
        Ejecutar("hosteleria.mdb", "update Detalle_Abono set descripcion = 'Tostada con tomate y jamon' where descripcion = 'Tostada';" &
            "insert into relaciones_fijas (indice, datoa) values ('MostrarPUnitarioTicket', '" & mostrarPUnitario & "')")
        Dim im = NuevoImprimir()
        ' With the unit price the description gets 33 − 12 = 21 characters ("-1 Tostada con
        ' tom..."). Without it, it gets 33 − 13 = 20, followed by a space.
        Dim texto = Imprime("Mostrador", Sub() im.ImprimirAbono("Mostrador", 33, 7, "", "", "", "", True))
        ' A separator of exactly 33 dashes on its own line shows that the full width passed in is
        ' used.
        Assert.That(texto, Does.Contain(vbLf & New String("-"c, 33) & vbLf).And.Contain(vbLf & lineaCortada))
        ' The "P. Unit" header appears only when the column is kept.
        Assert.That(texto.Contains("P. Unit"), [Is].EqualTo(conPrecioUnitario))
    End Sub

    ''' <summary>
    ''' Diseno NUEVO: el ancho util es numCaracteres menos 3 (menos 1 con Consolas), y el precio
    ''' unitario (confticket.mostrarPunit) solo sale si quedan al menos 32.
    ''' </summary>
    <TestCase(35, "Courier New", 32, True)>
    <TestCase(34, "Courier New", 31, False)>
    <TestCase(33, "Consolas", 32, True)>
    Public Sub DisenoNuevo_PrecioUnitarioConAnchoUtilDe32(ByVal numCaracteres As Integer, ByVal letra As String, ByVal anchoUtil As Integer, ByVal conPrecioUnitario As Boolean)
        DisenoNuevo()
        Ejecutar("hosteleria.mdb", "insert into relaciones_fijas (indice, datoa) values ('TipoLetra', '" & letra & "')")
        Dim im = NuevoImprimir()
        ' 35 characters in Courier New leave 32, so P.U. is shown. 34 leave 31, so it is not.
        ' Consolas at 33 leaves 32 and shows it.
        Dim texto = Imprime("Oficina", Sub() im.ImprimirTicket("Oficina", numCaracteres, 8, "", "", "", ""))
        Assert.That(texto.Contains("P.U."), [Is].EqualTo(conPrecioUnitario))
        ' Matches a run of exactly anchoUtil dashes, not part of a longer run, which is the
        ' separator drawn at the usable width.
        Assert.That(texto, Does.Match("(^|[^-])-{" & anchoUtil & "}($|[^-])"))
    End Sub

    ''' <summary>
    ''' The decimals are read as whole hundredths: .5 is "cincuenta" and .05 is "cinco". The words
    ''' end with a space before the currency, so "21.5" with "euros" has two spaces before "euros".
    ''' </summary>
    <TestCase("21.5", "euros", "veintiuno con cincuenta  euros")>
    <TestCase("116", "", "ciento dieciseis ")>
    <TestCase("11001", "", "once mil uno ")>
    <TestCase("20001.05", "", "veinte mil uno con cinco ")>
    <TestCase("1100000", "", "un millón cien mil ")>
    <TestCase("2000500", "", "dos millones quinientos ")>
    <TestCase("-100", "", "menos cien ")>
    Public Sub EnLetras_DiceElImporteEnPalabras(ByVal numero As String, ByVal moneda As String, ByVal palabras As String)
        ' EnLetras is called directly on a fresh Imprimir. It prints nothing, so no queue is
        ' involved.
        Assert.That(NuevoImprimir().EnLetras(numero, moneda), [Is].EqualTo(palabras))
    End Sub

End Class
