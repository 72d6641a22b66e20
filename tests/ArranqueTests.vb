''' <summary>Cada programa arranca su formulario inicial como lo hace My.Application.</summary>
<TestFixture>
Public Class ArranqueTests

    <SetUp>
    Public Sub Preparar()
        ' Each test starts from a fresh environment. In listadostemporal, list1 gives the
        ' processor PROC1 and list2 gives the disk DISCO1, which the forms read when shown.
        EntornoNuevo()
        Ejecutar("Informes.mdb", "insert into listadostemporal (list1, list2) values ('PROC1', 'DISCO1')")
    End Sub

    <Test>
    Public Sub FrmOpciones_LeeLaCarpetaDeDriveYElEquipo()
        Ejecutar("hosteleria.mdb", "insert into relaciones_fijas (indice, datoa) values ('RutaGD', '/tmp/drive')")
        Using f As New ConexionAndroid.FrmOpciones
            f.Show()
            ' rutaGD is private, so it is read through reflection; it must hold the RutaGD value
            ' inserted above.
            Assert.That(GetType(ConexionAndroid.FrmOpciones).GetField("rutaGD", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), [Is].EqualTo("/tmp/drive"))
            Assert.That(ConexionAndroid.Principal.disco_num & ConexionAndroid.Principal.procesador, [Is].EqualTo("DISCO1PROC1"))
            Assert.That(f.obtenerNombreBD(), [Is].EqualTo("HOSTELERIA"))
        End Using
    End Sub

    <Test>
    Public Sub Form1_TomaSuTerminalDeOpcionesPorElDisco()
        ' The first Opciones row belongs to another identificador, so TER005 shows that the form
        ' chose the row for disk DISCO1.
        Ejecutar("hosteleria.mdb", "insert into Opciones (identificador, Terminal) values ('OTRO', 'TER001'), ('DISCO1', 'TER005')")
        Using f As New ComprobarComandas.Form1
            f.Show()
            Assert.That(f.Terminal, [Is].EqualTo("TER005"))
        End Using
    End Sub

End Class
