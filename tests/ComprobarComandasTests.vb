Imports System.Reflection

''' <summary>
''' Los tres trabajos del temporizador de ComprobarComandas (Form1.Timer1_Tick): incorporar las
''' comandas que deja el movil en la carpeta de Drive, imprimir los envios a barra y cocina y los
''' pretickets.
''' </summary>
<TestFixture>
Public Class ComprobarComandasTests

    ''' <summary>
    ''' Folder that Preparar stores under RutaGD, so the timer looks for comanda files here; every
    ''' test starts with it empty.
    ''' </summary>
    Private ReadOnly Drive As String = Path.Combine(Carpeta, "drive")

    ''' <summary>
    ''' El terminal TER001 de este disco con sus impresoras de barra, cocina y tickets (y otro
    ''' terminal que imprime todo en Caja), la carta, el salon y sus mesas.
    ''' </summary>
    <SetUp>
    Public Sub Preparar()
        EntornoNuevo()
        ' Deleting and recreating the folder keeps files left by an earlier test, such as an
        ' error_ copy, out of this test's directory assertions.
        If Directory.Exists(Drive) Then Directory.Delete(Drive, True)
        Directory.CreateDirectory(Drive)
        Ejecutar("Informes.mdb", "insert into listadostemporal (list1, list2) values ('PROC1', 'DISCO1')")
        ' num_factura 40 makes the first imported sale number 41, as the import test expects.
        ' TER002 routes both its bar and kitchen sends to printer 3 (Caja), so a send routed by
        ' the wrong terminal would appear under Caja, which the send test rules out.
        ' DisTicketUtilizado = NUEVO is what the preticket test needs; the last test deletes it.
        Ejecutar("hosteleria.mdb", "insert into relaciones_fijas (indice, datoa) values ('RutaGD', '" & Drive & "'), ('DisTicketUtilizado', 'NUEVO');" &
            "insert into valores_fijos (num_factura) values (40);" &
            "insert into Opciones (identificador, Terminal, nombre, NumDecimales) values ('DISCO1', 'TER001', 'Bar Pepe', 2);" &
            "insert into impresoras (codigo, impresora, numcaracteres) values (1, 'Barra', 40), (2, 'Cocina', 40), (3, 'Caja', 40);" &
            "insert into terminalimpresora values ('TER001', 'B', 1), ('TER001', 'C', 2), ('TER001', 'T', 3), ('TER002', 'B', 3), ('TER002', 'C', 3);" &
            "insert into confticket (nomEmpresa, Empleado, nomTicket, cuota, totalFinal, Entrega, cambio, nomImpuesto, base, formapago, gracias, impuestosincluidos, comentarioFinal, unidades, descripcion, PUnitario, total) " &
            "values ('Pepe', 'Le atendio: ', 'Ticket:', 'Cuota', 'TOTAL', 'Entrega', 'Cambio', 'IVA', 'Base', 'Pago: ', 'Gracias', 'IVA incluido', '', 'Ud', 'Producto', 'PU', 'Importe');" &
            "insert into Empleados (Codigo, Nombre, Apellidos) values (1, 'Juan', 'Perez');" &
            "insert into salones (codigo, nombre) values (1, 'Terraza');" &
            "insert into mesas (codigo, NumMesa, salon) values (5, 5, 1), (7, 7, 1);" &
            "insert into Productos (Codigo, nombre, precio, Hechoen) values (101, 'Cerveza', 2.5, 1), (201, 'Paella', 12, 2), (202, 'Ensalada', 8, 2)")
    End Sub

    ''' <summary>La venta 41 abierta en la mesa 5, ya enviada: 2 Cerveza y 1 Paella servidas.</summary>
    Private Sub VentaAbierta()
        ' num_factura is raised to 41 to match the open sale, so a new comanda for table 5 lands
        ' in sale 41 (numpedido 41 in the send test). Servido equals Unidades on both lines, so
        ' nothing of this sale is pending yet.
        Ejecutar("hosteleria.mdb", "update valores_fijos set num_factura = 41;" &
            "insert into Cabecera_Factura_Temp (Numero, Fecha, Mesa, Camarero, Codigo_Camarero, Zona_Venta, Total, ImpuestoIncluido, Android, EnviadoCocina) values (41, '01/12/2026', 5, 'Juan', 1, 1, 17, 1, 1, 1);" &
            "insert into Detalle_Factura_Temp (Num_Factura, Codigo, Producto, Precio, Precio_Unit, Unidades, Servido) values (41, 101, 'Cerveza', 5, 2.5, 2, 2), (41, 201, 'Paella', 12, 12, 1, 1)")
    End Sub

    ''' <summary>Un fichero comanda* como lo deja el movil: sentencias SQL separadas por |, en UTF-8.</summary>
    Private Sub Comanda(nombre As String, ParamArray sentencias As String())
        ' Statements are joined with '|' and no trailing separator; with no statements the file is
        ' written empty, which the test for a comanda without statements uses.
        File.WriteAllText(Path.Combine(Drive, nombre), String.Join("|", sentencias), Text.Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Numero is always 1 here; the import test shows the sale takes its number from valores_fijos
    ''' (41) instead.
    ''' </summary>
    Private Shared Function Cabecera(mesa As Integer, total As String) As String
        Return "insert into Cabecera_Factura_Temp_Android (Numero, Mesa, Camarero, Codigo_Camarero, Zona_Venta, Total, ImpuestoIncluido) values (1, " & mesa & ", 'Juan', 1, 1, " & total & ", 1)"
    End Function

    ''' <summary>
    ''' Precio goes as the expression unidades * precioUnit and the database computes it: 2 * 2.5
    ''' gives 5.0 and 2 * 8 gives 16.0, as the import test expects. The product name is placed
    ''' between single quotes as given, so a name containing an apostrophe closes the literal early
    ''' and that statement fails, which the error_ test relies on.
    ''' </summary>
    Private Shared Function Linea(mesa As Integer, codigo As Integer, producto As String, unidades As Integer, precioUnit As String) As String
        Return "insert into Detalle_Factura_Temp_Android (Mesa, Codigo, Producto, Precio, Precio_Unit, Unidades, TipoImpuesto, NombreCamarero, codcamarero, Android) values (" &
            mesa & ", " & codigo & ", '" & producto & "', " & unidades & " * " & precioUnit & ", " & precioUnit & ", " & unidades & ", 10, 'Juan', 1, 1)"
    End Function

    ''' <summary>Form1 como lo arranca el programa, y una vuelta de su temporizador; devuelve lo impreso por cola.</summary>
    Private Function Tic() As Dictionary(Of String, String)
        ' Using disposes the form after the tick, so every call works on a freshly created and
        ' shown Form1.
        Using f As New ComprobarComandas.Form1
            f.Show()
            ' Timer1_Tick is private, so it is invoked by reflection with the form itself as
            ' sender; Impreso gathers what each printer received during the call, keyed by printer
            ' name (Barra, Cocina, Caja).
            Return Impreso(Sub() GetType(ComprobarComandas.Form1).GetMethod("Timer1_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f, EventArgs.Empty}))
        End Using
    End Function

    Private Shared Function Dato(sql As String) As String
        ' Convert.ToString gives an empty string for Nothing or DBNull, so Is.Empty also covers a
        ' null column.
        Return Convert.ToString(Valor("hosteleria.mdb", sql))
    End Function

    <Test>
    Public Sub Tic_ImportaLaComandaComoVentaNuevaYBorraElFichero()
        ' The lines add up to 5 + 12 + 16 = 33 while the header says 31; the assertion expects
        ' 31.0, so the sale total is taken from the header as sent, not recomputed.
        Comanda("comanda1.txt", Cabecera(5, "31"), Linea(5, 101, "Cerveza", 2, "2.5"), Linea(5, 201, "Paella", 1, "12"), Linea(5, 202, "Ensalada", 2, "8"))
        Tic()
        Assert.That(Dato("select group_concat(Numero || ' ' || Mesa || ' ' || Camarero || ' ' || Codigo_Camarero || ' ' || Total || ' ' || Android || ' ' || Terminal) from Cabecera_Factura_Temp"), [Is].EqualTo("41 5 Juan 1 31.0 1 TER001"))
        Assert.That(Dato("select group_concat(Codigo || ' ' || Unidades || ' ' || Precio, ', ') from Detalle_Factura_Temp where Num_Factura = 41"), [Is].EqualTo("101 2.0 5.0, 201 1.0 12.0, 202 2.0 16.0"))
        Assert.That(Dato("select num_factura from valores_fijos"), [Is].EqualTo("41"))
        ' After the import both staging tables are left empty and the file is deleted, with no
        ' message shown.
        Assert.That(Dato("select (select count(*) from Cabecera_Factura_Temp_Android) + (select count(*) from Detalle_Factura_Temp_Android)"), [Is].EqualTo("0"))
        Assert.That(Directory.GetFiles(Drive), [Is].Empty)
        Assert.That(Mensajes, [Is].Empty)
    End Sub

    ''' <summary>Lo que si se grabo se incorpora, y la comanda queda como error_ en vez de borrarse.</summary>
    <Test>
    Public Sub Tic_GuardaComoErrorLaComandaConUnaSentenciaQueNoSeGraba()
        ' The apostrophe in the second product name makes that insert fail after the header and
        ' the first line have already been recorded.
        Comanda("comanda5.txt", Cabecera(5, "31"), Linea(5, 101, "Cerveza", 2, "2.5"), Linea(5, 202, "Ensalada de l'huerta", 2, "8"))
        Tic()
        ' Only Cerveza arrives: what was recorded before the failing statement is kept and
        ' incorporated, and the file is renamed with the error_ prefix.
        Assert.That(Dato("select group_concat(Codigo) from Detalle_Factura_Temp"), [Is].EqualTo("101"))
        Assert.That(Directory.GetFiles(Drive).Select(Function(f) Path.GetFileName(f)), [Is].EqualTo({"error_comanda5.txt"}))
    End Sub

    ''' <summary>Un fichero que el movil aun tiene abierto no se borra: se incorpora en la siguiente vuelta.</summary>
    <Test>
    Public Sub Tic_DejaParaLaSiguienteVueltaLaComandaQueNoPuedeLeer()
        Comanda("comanda1.txt", Cabecera(5, "31"), Linea(5, 101, "Cerveza", 2, "2.5"))
        ' FileShare.None keeps the file locked for the whole first tick, so reading it fails with
        ' a message starting "No se pudo ejecutar" and the file stays for the next tick.
        Using bloqueo As New FileStream(Path.Combine(Drive, "comanda1.txt"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Tic()
        End Using
        Assert.That(Mensajes, Has.Some.StartsWith("No se pudo ejecutar"))
        Assert.That(Directory.GetFiles(Drive).Select(Function(f) Path.GetFileName(f)), [Is].EqualTo({"comanda1.txt"}))
        ' Once the lock is released, the same file is imported on this tick and deleted.
        Tic()
        Assert.That(Dato("select count(*) from Cabecera_Factura_Temp"), [Is].EqualTo("1"))
        Assert.That(Directory.GetFiles(Drive), [Is].Empty)
    End Sub

    <Test>
    Public Sub Tic_ImprimeEnBarraYCocinaDeEsteTerminalLasUnidadesSinServir()
        ' Sale 41 already has 2 Cerveza and 1 Paella served. The comanda brings 3 Cerveza and 2
        ' Ensalada, so only 3 - 2 = 1 Cerveza goes to Barra and 2 Ensalada to Cocina; Paella is
        ' absent from the comanda, is not printed and stays on the sale.
        VentaAbierta()
        ' El movil manda la cabecera sin impuesto, con la nota de barra [entre corchetes] y la de
        ' cocina, una Cerveza mas en su linea y una Ensalada nueva.
        Comanda("comanda2.txt", "insert into Cabecera_Factura_Temp_Android (Mesa, Camarero, Codigo_Camarero, Zona_Venta, Total, Observaciones) values (5, 'Juan', 1, 1, 35.5, '[sin hielo]poco hecho')", Linea(5, 101, "Cerveza", 3, "2.5"), Linea(5, 202, "Ensalada", 2, "8"))
        Dim impreso = Tic()
        ' Each printer gets its own send number (1 Barra, 2 Cocina), and the table shows as "Mesa
        ' 5 -> Terraza".
        Assert.That(impreso("Barra"), Does.Contain("Envio-1- Barra").And.Contain("Nro. Pedido:41").And.Contain("Empleado:Juan").And.Contain("Mesa:Mesa 5 -> Terraza").And.Match("\n1 Cerveza").And.Not.Contain("Paella"))
        Assert.That(impreso("Cocina"), Does.Contain("Envio-2- Cocina").And.Match("\n2 Ensalada").And.Not.Contain("Paella").And.Not.Contain("Cerveza"))
        ' Text in square brackets goes only to Barra and the rest of Observaciones only to Cocina.
        Assert.That(impreso("Barra"), Does.Contain("sin hielo").And.Not.Contain("poco hecho"))
        Assert.That(impreso("Cocina"), Does.Contain("poco hecho").And.Not.Contain("sin hielo"))
        ' Observaciones does not remain on the sale once it has been printed.
        Assert.That(Dato("select Observaciones from Cabecera_Factura_Temp"), [Is].Empty)
        Assert.That(impreso.ContainsKey("Caja"), [Is].False)
        ' Servido is raised to Unidades on every line so these units are not sent again; Impuesto
        ' ends as 0.0 for a header sent without ImpuestoIncluido.
        Assert.That(Dato("select group_concat(Codigo || ' ' || Unidades || ' ' || Servido, ', ') from Detalle_Factura_Temp where Num_Factura = 41"), [Is].EqualTo("101 3.0 3.0, 201 1.0 1.0, 202 2.0 2.0"))
        Assert.That(Dato("select group_concat(Numero || ' ' || Total || ' ' || Impuesto || ' ' || EnviadoCocina) from Cabecera_Factura_Temp"), [Is].EqualTo("41 35.5 0.0 1"))
        Assert.That(Dato("select group_concat(idEnvio || ' ' || numpedido || ' ' || zona || ' ' || mesa || ' ' || empleado, ', ') from cabecera_envios_cocina"), [Is].EqualTo("1 41 Barra 5 Juan, 2 41 Cocina 5 Juan"))
        Assert.That(Dato("select group_concat(idEnvio || ' ' || producto || ' ' || cantidad, ', ') from detalle_envios_cocina"), [Is].EqualTo("1 Cerveza 1, 2 Ensalada 2"))
        ' The table row's nombre ends up holding the waiter's name.
        Assert.That(Dato("select nombre from mesas where codigo = 5"), [Is].EqualTo("Juan"))
    End Sub

    <Test>
    Public Sub Tic_BorraLaComandaSinSentenciasSinTocarLasVentasYNoLeeOtrosFicheros()
        VentaAbierta()
        ' Una venta del movil pendiente de enviar a barra y cocina, que solo una comanda con sentencias imprime.
        Ejecutar("hosteleria.mdb", "update Cabecera_Factura_Temp set EnviadoCocina = 0; update Detalle_Factura_Temp set Servido = 0")
        Comanda("comanda4.txt")
        ' pedido.txt does not start with "comanda", so it is neither read nor deleted, and nothing
        ' reaches the staging table.
        Comanda("pedido.txt", Cabecera(7, "2.5"))
        Dim impreso = Tic()
        Assert.That(impreso.Keys, Has.No.Member("Barra").And.No.Member("Cocina"))
        Assert.That(Directory.GetFiles(Drive).Select(Function(f) Path.GetFileName(f)), [Is].EqualTo({"pedido.txt"}))
        Assert.That(Dato("select count(*) from Cabecera_Factura_Temp_Android"), [Is].EqualTo("0"))
        Assert.That(Dato("select group_concat(Numero || ' ' || EnviadoCocina) from Cabecera_Factura_Temp"), [Is].EqualTo("41 0"))
    End Sub

    <Test>
    Public Sub Tic_ImprimeElPreticketDeLaMesaEnLaImpresoraDeTickets()
        VentaAbierta()
        ' A row in cierre_pedidos_android with num_pedido 5 asks for the preticket of table 5; it
        ' prints on TER001's T printer (Caja) and the row is removed.
        Comanda("comanda3.txt", "insert into cierre_pedidos_android (num_pedido) values (5)")
        Dim impreso = Tic()
        Assert.That(impreso("Caja"), Does.Contain("Venta:41 01/12/26").And.Contain("Le atendio: Juan Perez").And.Contain("Terraza - Mesa 5"))
        ' Amounts print with two decimals (NumDecimales 2) and a comma separator: 2 x 2.5 = 5,00
        ' for Cerveza, 12,00 for Paella and a total of 17,00.
        Assert.That(impreso("Caja"), Does.Match("2 +Cerveza +5,00").And.Match("1 +Paella +12,00").And.Match("TOTAL +17,00"))
        Assert.That(impreso.ContainsKey("Barra") Or impreso.ContainsKey("Cocina"), [Is].False)
        Assert.That(Dato("select count(*) from cierre_pedidos_android"), [Is].EqualTo("0"))
    End Sub

    <Test>
    Public Sub Tic_SinElDisenoNuevoDeTicketNoImprimeElPreticketYBorraElCierre()
        VentaAbierta()
        ' Without DisTicketUtilizado nothing reaches Caja, yet the closing row is still deleted.
        Ejecutar("hosteleria.mdb", "delete from relaciones_fijas where indice = 'DisTicketUtilizado'")
        Comanda("comanda3.txt", "insert into cierre_pedidos_android (num_pedido) values (5)")
        Assert.That(Tic().Keys, Has.No.Member("Caja"))
        Assert.That(Dato("select count(*) from cierre_pedidos_android"), [Is].EqualTo("0"))
    End Sub

End Class
