Public Class RedimensionarNet
    Private _conexion As OleDb.OleDbConnection
    Private _disco As String
    Private _proc As String
    Public Sub New(ByVal Conexion As OleDb.OleDbConnection, ByVal disco As String, ByVal proc As String)
        _conexion = Conexion
        _disco = disco
        _proc = proc
    End Sub
    Public Sub CambiarTamaño(ByVal form As Form, ByVal anchoAnt As Double, ByVal altoAnt As Double, ByVal anchoNuevo As Double, ByVal altoNuevo As Double, Optional ByVal grabarNuevoTamaño As Boolean = True)
        Dim c As Control
        ' A zero previous size leaves that axis unscaled (ratio 1). For example, 1400 wide shrunk
        ' to 1024 gives 1024 / 1400 ≈ 0.731.
        Dim proporcionAncho As Double = IIf(anchoAnt = 0, 1, CDbl(anchoNuevo) / CDbl(anchoAnt))
        Dim proporcionAlto As Double = IIf(altoAnt = 0, 1, CDbl(altoNuevo) / CDbl(altoAnt))
        form.Width = form.Width * proporcionAncho
        form.Height = form.Height * proporcionAlto
        'Para mejorar la estética en posible cambio de resolucion, al cambiar las dimensiones de un control, se aplica una proposcion a la fuente del control
        'aunque no es perfecta, porque la escala hay que calcularla teniendo en cuenta otros parametros del tamaño y posicion, no solo el alto y/o ancho
        'asi como las fuentes solo las cambiamos en label y checkBox por si nos se ve el texto correctamente al cambiar de resolucion
        For Each c In form.Controls
            'Calculamos el criterio para cambiar la fuente de los controles, en este caso la media de la variacion del alto y ancho
            Dim proporcionFuente As Double = (proporcionAlto + proporcionAncho) / 2
            ' Fonts are only ever shrunk. Averages of 0.73 and 0.69 give 0.71, while 1.2 and 1.1
            ' give 1.15, which is capped to 1.
            If proporcionFuente > 1 Then proporcionFuente = 1
            On Error Resume Next
            'Aquí no se hace nada porque se calcularan los datos teniendo en cuenta el padre con todos sus componentes.
            If Not IsNothing(c.Tag) AndAlso c.Tag.ToString.Contains("#") Then
                'son los padres que tienen hijos, se calculan y posicionan dentro de los padres.
            Else
                ' Children of these two container types keep their own size and position; only the
                ' container itself is scaled.
                If c.HasChildren Then
                    If c.GetType.ToString = "PanelTactil2017.PanelTactil" Then
                    Else
                        If c.GetType.ToString = "MarcoGarravio.MarcoGarravio" Then
                        Else
                            CambiarTamañoHijos(c, proporcionAncho, proporcionAlto, proporcionFuente)
                        End If
                    End If
                End If
                ' Each result is rounded back to whole pixels, so repeated passes accumulate
                ' rounding.
                c.Width = c.Width * proporcionAncho
                c.Height = c.Height * proporcionAlto
                c.Left = c.Left * proporcionAncho
                c.Top = c.Top * proporcionAlto
                cambiarTamañoFuentes(c, proporcionFuente)
            End If
            On Error GoTo 0
        Next
        If grabarNuevoTamaño Then
            ' This stores the scaled form size in pixels, not the screen size.
            GrabarNuevaResolucion(form.Width, form.Height)
            'grabamos la resolucion en la tabla de opciones Terminal
        End If
    End Sub
    Public Sub CambiarTamañoHijos(ByVal form As Control, ByVal proporcionAncho As Double, ByVal proporcionAlto As Double, ByVal proporcionFuente As Double)
        Dim c As Control
        For Each c In form.Controls
            On Error Resume Next
            ' Children are scaled before the tag check. A control whose tag contains "#" still has
            ' its children scaled here, whereas at the form's top level its children are skipped
            ' too.
            If c.HasChildren Then 'es contenedor
                If c.GetType.ToString = "PanelTactil2017.PanelTactil" Then
                Else
                    If c.GetType.ToString = "MarcoGarravio.MarcoGarravio" Then
                    Else
                        CambiarTamañoHijos(c, proporcionAncho, proporcionAlto, proporcionFuente)
                    End If
                End If
            End If
            If Not IsNothing(c.Tag) AndAlso c.Tag.ToString.Contains("#") Then
                'son los padres que tienen hijos, y se calculan y posicionan fuera de la ultima extension y del for.
            Else
                c.Width = c.Width * proporcionAncho
                c.Height = c.Height * proporcionAlto
                c.Left = c.Left * proporcionAncho
                c.Top = c.Top * proporcionAlto
                cambiarTamañoFuentes(c, proporcionFuente)
            End If
            On Error GoTo 0
        Next
    End Sub
    ''' <summary>
    ''' Callers pass the averaged font ratio here.
    ''' </summary>
    Private Sub cambiarTamañoFuentes(ByVal ctl As Control, ByVal proporcionAncho As Double)
        ' This control type and plain panels keep their fonts unchanged.
        If ctl.GetType.ToString = "PanelTactil2017.PanelTactil" Then
            '       Solo rediemnsionaremos las fuentes para en caso de reduccion.
        ElseIf TypeOf ctl Is Panel Then
            Exit Sub
        ElseIf TypeOf ctl Is Label Then
            Dim control As Label = ctl
            Dim Fuente As String = control.Font.Name
            Dim tam As Single = control.Font.Size * proporcionAncho
            Dim st As FontStyle = control.Font.Style
            control.Font = New Font(Fuente, tam, st)
        ElseIf TypeOf ctl Is CheckBox Then
            Dim control As CheckBox = ctl
            Dim Fuente As String = control.Font.Name
            Dim tam As Single = control.Font.Size * proporcionAncho
            Dim st As FontStyle = control.Font.Style
            control.Font = New Font(Fuente, tam, st)
        ElseIf TypeOf ctl Is Button Then
            Dim control As Button = ctl
            Dim Fuente As String = control.Font.Name
            Dim tam As Single = control.Font.Size * proporcionAncho
            Dim st As FontStyle = control.Font.Style
            control.Font = New Font(Fuente, tam, st)
        ElseIf TypeOf ctl Is RadioButton Then
            Dim control As RadioButton = ctl
            Dim Fuente As String = control.Font.Name
            Dim tam As Single = control.Font.Size * proporcionAncho
            Dim st As FontStyle = control.Font.Style
            control.Font = New Font(Fuente, tam, st)
        ElseIf TypeOf ctl Is DataGridView Then
            Dim control As DataGridView = ctl
            Dim Fuente As String = control.ColumnHeadersDefaultCellStyle.Font.Name
            Dim Fuente1 As String = control.DefaultCellStyle.Font.Name
            Dim tam As Single = control.ColumnHeadersDefaultCellStyle.Font.Size
            Dim tam1 As Single = control.DefaultCellStyle.Font.Size
            control.ColumnHeadersDefaultCellStyle.Font = New Font(Fuente, tam * proporcionAncho)
            control.DefaultCellStyle.Font = New Font(Fuente1, tam1 * proporcionAncho)
        ElseIf TypeOf ctl Is MonthCalendar Then
            Dim control As MonthCalendar = ctl
            Dim Fuente As String = control.Font.Name
            Dim tam As Single = control.Font.Size
            control.Font = New Font(Fuente, tam * proporcionAncho)
        Else
            ' Any other control type has its font rebuilt from name and size only.
            Dim Fuente As String = ctl.Font.Name
            Dim tam As Single = ctl.Font.Size
            ctl.Font = New Font(Fuente, tam * proporcionAncho)
        End If
    End Sub
    ''' <summary>
    ''' The identifier is matched with LIKE, so every row it matches gets updated. Errors are
    ''' swallowed and nothing is written.
    ''' </summary>
    Private Sub GrabarNuevaResolucion(ByVal ancho As Integer, ByVal alto As Integer)
        Dim cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Try
            Dim sql As String = "update Opciones_terminal set aumento_x = " & ancho & ", aumento_y = " & alto & " where identificador like ?"
            cmd = New OleDb.OleDbCommand(sql, _conexion)
            cmd.Parameters.AddWithValue("identificador", _disco & _proc)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        If cmd IsNot Nothing Then cmd.Dispose()
    End Sub
    ''' <summary>
    ''' If there is no matching row or an error occurs, ancho and alto keep the values passed in. A
    ''' NULL column falls back to the primary screen's working area.
    ''' </summary>
    Public Sub ObtenerDimensiones(ByRef ancho As Integer, ByRef alto As Integer)
        Dim cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim dr As OleDb.OleDbDataReader = Nothing
        Try
            Dim sql As String = "Select aumento_x,aumento_y from Opciones_terminal where identificador like ?"
            cmd = New OleDb.OleDbCommand(sql, _conexion)
            cmd.Parameters.AddWithValue("identificador", _disco & _proc)
            dr = cmd.ExecuteReader
            If dr.Read Then
                ancho = IIf(IsDBNull(dr("aumento_x")), System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width, dr("aumento_x"))
                alto = IIf(IsDBNull(dr("aumento_y")), System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height, dr("aumento_y"))
            End If
        Catch ex As Exception
        End Try
        If cmd IsNot Nothing Then cmd.Dispose()
        If dr IsNot Nothing Then dr.Close()
    End Sub
    Public Sub ReducirResolucion(ByVal form As Control)
        'SI LA RESOLUCION DE PANTALLA DONDE SE EJECUTA ES INFERIOR A 1400x1050
        'Entonces reducimos el formulario. Incluidos los componentes, tamaño y fuentes.
        Dim anchoAnt As Integer = form.Width
        Dim altoAnt As Integer = form.Height
        Dim anchoNue As Integer = anchoAnt
        Dim altoNue As Integer = altoAnt
        ' A form still at its MinimumSize is taken as its design size and is scaled to the working
        ' area. For example, a minimum of 1400x1050 with a working area of 1366x728 gives ratios
        ' of about 0.976 and 0.693. Any other form keeps its size, raised to the minimum where it
        ' is smaller.
        If anchoAnt = form.MinimumSize.Width Or altoAnt = form.MinimumSize.Height Then 'es el tamaño original, pasado por parámetro. 
            anchoNue = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width 'para forzar a que calcule las dimensiones
            altoNue = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height
        Else
            If anchoNue < form.MinimumSize.Width Then anchoNue = form.MinimumSize.Width
            If altoNue < form.MinimumSize.Height Then altoNue = form.MinimumSize.Height
        End If
        'redimensionamos el formulario
        CambiarTamaño(form, anchoAnt, altoAnt, anchoNue, altoNue, True)
    End Sub
    ''' <summary>
    ''' The video opens only when a URL is given and the connectivity check succeeds. Otherwise the
    ''' local page opens if the file exists, and if neither applies nothing happens.
    ''' </summary>
    Public Sub AbrirAyuda(ByVal urlVideo As String, ByVal AyudaHtml As String)
        If urlVideo.Length > 0 AndAlso ExisteConexionInternet() Then
            Process.Start(urlVideo)
        ElseIf AyudaHtml.Length > 0 AndAlso System.IO.File.Exists(AyudaHtml) Then
            Process.Start(AyudaHtml)
        End If
    End Sub
    Public Function ExisteConexionInternet() As Boolean
        Dim myRequest As System.Net.WebRequest
        'Generamos una petición director a la URL deseada.  
        myRequest = System.Net.WebRequest.Create(New Uri("http://www.google.com/"))
        Try
            'Intentamos obtener una respuesta (sea cual sea).
            Dim wr As System.Net.WebResponse = myRequest.GetResponse()
            'Simplemente en caso de que consiguiese obtener una respuesta, cerramos y liberamos. 
            wr.Close()
            myRequest = Nothing
            'Entonces hay conexión.
            Return True
        Catch
            'Ha saltado un error, por lo tanto no hay conexión, o hay algún error con la URL. 
            myRequest = Nothing
            'No hay conexión. 
            Return False
        End Try
    End Function


End Class
