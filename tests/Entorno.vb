Imports Mono.Data.Sqlite
Imports System.Text.RegularExpressions

''' <summary>
''' Lo que comparten las pruebas: las bases de datos de los programas, hechas con los esquemas, en
''' la carpeta del programa (Application.StartupPath, la de las pruebas); los MsgBox y dialogos que
''' abre el codigo; y lo que se imprime en las colas cups-pdf.
''' </summary>
Public Module Entorno

    Public ReadOnly Carpeta As String = Application.StartupPath
    Public ReadOnly CarpetaPdf As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")

    ''' <summary>Texto de cada MsgBox mostrado desde EntornoNuevo; cada uno se cierra al abrirse.</summary>
    Public ReadOnly Mensajes As New List(Of String)
    Private ReadOnly Esperas As New List(Of KeyValuePair(Of Type, Action(Of Form)))
    Private WithEvents Vigilante As Timer

    ''' <summary>
    ''' Vuelve a crear vacias hosteleria.mdb, Informes.mdb, BDComandas.db y BD2017.db, y empieza a
    ''' vigilar los MsgBox y dialogos (en el hilo de la prueba, que es el del bucle de mensajes).
    ''' </summary>
    Public Sub EntornoNuevo()
        For Each par As String In {"hosteleria.mdb:hosteleria", "Informes.mdb:Informes", "BDComandas.db:BDComandas", "BD2017.db:BD2017"}
            Dim archivo As String = Path.Combine(Carpeta, par.Split(":"c)(0))
            File.Delete(archivo)
            Ejecutar(archivo, File.ReadAllText(Path.Combine(Carpeta, "esquemas", par.Split(":"c)(1) & ".sql")))
        Next
        Mensajes.Clear()
        Esperas.Clear()
        If Vigilante IsNot Nothing Then Vigilante.Dispose()
        Vigilante = New Timer With {.Interval = 100, .Enabled = True}
    End Sub

    Public Sub Ejecutar(ByVal archivo As String, ByVal sql As String)
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(Carpeta, archivo))
            cn.Open()
            Using cmd As New SqliteCommand(sql, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Primera columna de la primera fila, o Nothing.</summary>
    Public Function Valor(ByVal archivo As String, ByVal sql As String) As Object
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(Carpeta, archivo))
            cn.Open()
            Using cmd As New SqliteCommand(sql, cn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>La proxima vez que se abra un formulario de tipo T (un dialogo), se le hace accion.</summary>
    Public Sub CuandoSeAbra(Of T As Form)(ByVal accion As Action(Of T))
        Esperas.Add(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) accion(DirectCast(f, T))))
    End Sub

    Private Sub Vigilante_Tick(sender As Object, e As EventArgs) Handles Vigilante.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().FullName = "System.Windows.Forms.MessageBox+MessageBoxForm" Then
                Mensajes.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                f.Close()
            ElseIf f.Visible Then
                Dim espera = Esperas.FirstOrDefault(Function(p) p.Key Is f.GetType())
                If espera.Key IsNot Nothing Then
                    Esperas.Remove(espera)
                    ' Fuera de este Tick, para que se cierren los MsgBox que abra la accion.
                    f.BeginInvoke(New MethodInvoker(Sub() espera.Value.Invoke(f)))
                End If
            End If
        Next
    End Sub

        ''' <summary>
    ''' Hace accion y devuelve, por cola, el texto de los PDF que imprimio en ella (en el orden de
    ''' los trabajos), cuando CUPS ha terminado con todos.
    ''' </summary>
    Public Function Impreso(ByVal accion As Action) As Dictionary(Of String, String)
        Dim antes As New HashSet(Of String)(PdfsImpresos())
        accion()
        Dim limite As Date = Date.Now.AddSeconds(60)
        While Comando("lpstat", "-o").Length > 0 And Date.Now < limite
            Threading.Thread.Sleep(100)
        End While
        Dim textos As New Dictionary(Of String, String)
        For Each pdf In PdfsImpresos().Where(Function(p) Not antes.Contains(p)).OrderBy(Function(p) CInt(Regex.Match(p, "job_(\d+)").Groups(1).Value))
            Dim cola As String = Path.GetFileName(Path.GetDirectoryName(pdf))
            textos(cola) = If(textos.ContainsKey(cola), textos(cola), "") & Comando("pdftotext", "-layout """ & pdf & """ -")
        Next
        Return textos
    End Function

    Private Function PdfsImpresos() As String()
        Return If(Directory.Exists(CarpetaPdf), Directory.GetFiles(CarpetaPdf, "*.pdf", SearchOption.AllDirectories), New String() {})
    End Function

    Public Function Comando(ByVal programa As String, ByVal argumentos As String) As String
        ' Los programas llevan su propio System.Diagnostics.Process (stubs/Shell): el de System se
        ' toma por reflexion para no nombrar el tipo.
        Dim info As New ProcessStartInfo(programa, argumentos) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim p As Object = GetType(ProcessStartInfo).Assembly.GetType("System.Diagnostics.Process").GetMethod("Start", {GetType(ProcessStartInfo)}).Invoke(Nothing, {info})
        Dim salida As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return salida
    End Function

End Module
