' Scales a form and its controls from an old size to a new one, and stores the resulting size per
' terminal in Opciones_terminal. CambiarTamaño derives width and height ratios and resizes the
' form. It then moves and resizes each control, recursing through CambiarTamañoHijos and rescaling
' fonts with cambiarTamañoFuentes. The terminal key joins the disk and processor strings given to
' the constructor, and both GrabarNuevaResolucion and ObtenerDimensiones use it. ReducirResolucion
' switches between the minimum size and the working area, and AbrirAyuda opens a help video or a
' local help file depending on a connectivity check.
Imports System.Windows.Forms
Public Class RedimensionarNet
    ''' <summary>
    ''' This connection serves the Opciones_terminal reads and writes, and must already be open,
    ''' since the commands never open it.
    ''' </summary>
    Dim _conexion As OleDb.OleDbConnection
    Dim _disco As String
    Dim _proc As String

    Public Sub New(ByVal Conexion As OleDb.OleDbConnection, disco As String, proc As String)
        _conexion = Conexion
        _disco = disco
        _proc = proc
    End Sub

    Public Sub CambiarTamaño(form As Form, anchoAnt As Double, altoAnt As Double, anchoNuevo As Double, altoNuevo As Double, Optional ByVal grabarNuevoTamaño As Boolean = True)
        Dim Ctl As Control
        Dim Controles As Control.ControlCollection = form.Controls()

        Dim proporcionAncho As Double
        Dim proporcionAlto As Double
        Dim proporcionFuente As Double

        ' A zero old dimension would divide by zero, so that axis keeps ratio 1. For example,
        ' going from 800x600 to 1024x768 gives 1.28 on both axes.
        If anchoAnt = 0.0 Then proporcionAncho = 1 Else proporcionAncho = anchoNuevo / anchoAnt
        If altoAnt = 0.0 Then proporcionAlto = 1 Else proporcionAlto = altoNuevo / altoAnt

        form.Width = form.Width * proporcionAncho
        form.Height = form.Height * proporcionAlto

        For Each Ctl In Controles
            ' The font ratio is the mean of both axis ratios, capped at 1 so text can shrink but
            ' never grow. Ratios of 1.28 and 1.28 give 1, while 0.8 and 0.6 give 0.7.
            proporcionFuente = (proporcionAlto + proporcionAncho) / 2
            If proporcionFuente > 1 Then proporcionFuente = 1
            On Error Resume Next
            ' A '#' anywhere in the Tag exempts the control, and at this top level its whole
            ' subtree, from resizing.
            If Not IsNothing(Ctl.Tag) AndAlso Ctl.Tag.ToString.Contains("#") Then
                'dejo el componente sin cambiar tamaño ni forma
            Else
                If Ctl.HasChildren Then 'si tiene hijos entra
                    ' Children of these two control types are not visited, although the control
                    ' itself is still resized below.
                    If Ctl.GetType().ToString = "PanelTactil2017.PanelTactil" Then
                        'no hace nada
                    Else
                        If Ctl.GetType().ToString = "MarcoGarravio.MarcoGarravio" Then
                            'no hace nada
                        Else
                            CambiarTamañoHijos(Ctl, proporcionAncho, proporcionAlto, proporcionFuente)
                        End If
                    End If
                End If

                ' Assigning the Double product to an Integer property rounds it, so a Left of 15
                ' at ratio 1.28 becomes 19.
                Ctl.Width = Ctl.Width * proporcionAncho 'para cambiar el tamaño horizontal
                Ctl.Height = Ctl.Height * proporcionAlto 'para cambiar el tamaño vertical
                Ctl.Left = Ctl.Left * proporcionAncho 'para cambiar de posicion
                Ctl.Top = Ctl.Top * proporcionAlto 'para cambiar de posicion

                cambiarTamañoFuentes(Ctl, proporcionFuente)
            End If
            On Error GoTo 0
        Next

        ' Pass False to resize without overwriting the stored size for this terminal.
        If grabarNuevoTamaño Then
            GrabarNuevaResolucion(form.Width, form.Height)
        End If

    End Sub
    Public Sub CambiarTamañoHijos(form As Control, proporcionAncho As Double, proporcionAlto As Double, proporcionFuente As Double)
        Dim Ctl As Control
        Dim Controles As Control.ControlCollection = form.Controls()
        For Each Ctl In Controles
            On Error Resume Next
            ' Here children are handled before the Tag check. A '#' on a nested control therefore
            ' keeps only that control fixed, while its descendants still scale.
            If Ctl.HasChildren Then 'si tiene hijos entra
                If Ctl.GetType().ToString = "PanelTactil2017.PanelTactil" Then
                    'no hace nada
                Else
                    If Ctl.GetType().ToString = "MarcoGarravio.MarcoGarravio" Then
                        'no hace nada
                    Else
                        CambiarTamañoHijos(Ctl, proporcionAncho, proporcionAlto, proporcionFuente) 'para que mire si estos componentes tienen hijos
                    End If
                End If
            End If
            If Not IsNothing(Ctl.Tag) AndAlso Ctl.Tag.ToString.Contains("#") Then
                'dejo el componente sin cambiar tamaño ni forma
            Else
                Ctl.Width = Ctl.Width * proporcionAncho 'para cambiar el tamaño horizontal
                Ctl.Height = Ctl.Height * proporcionAlto 'para cambiar el tamaño vertical
                Ctl.Left = Ctl.Left * proporcionAncho 'para cambiar de posicion
                Ctl.Top = Ctl.Top * proporcionAlto 'para cambiar de posicion

                cambiarTamañoFuentes(Ctl, proporcionFuente) 'para redimensionar la letra
            End If
            On Error GoTo 0
        Next
    End Sub
    Private Sub cambiarTamañoFuentes(ctl As Control, proporcionAncho As Double)
        If ctl.GetType().ToString = "PanelTactil2017.PanelTactil" Then
            Return
        End If

        If TypeOf ctl Is System.Windows.Forms.Panel Then
            Return
        End If
        ' Labels, check boxes, buttons and radio buttons keep their font style. The grid, calendar
        ' and fallback branches build fonts from name and size only, which gives a regular style.
        If TypeOf ctl Is Label Then
            Dim lb As Label = DirectCast(ctl, Label)
            Dim fontType As String = lb.Font.Name
            Dim fontSize As Single = lb.Font.Size * proporcionAncho
            Dim fontStyle As FontStyle = lb.Font.Style
            lb.Font = New System.Drawing.Font(fontType, fontSize, fontStyle)
        ElseIf TypeOf ctl Is CheckBox Then
            Dim chk As CheckBox = DirectCast(ctl, CheckBox)
            Dim fontType As String = chk.Font.Name
            Dim fontSize As Single = chk.Font.Size * proporcionAncho
            Dim fontStyle As FontStyle = chk.Font.Style
            chk.Font = New System.Drawing.Font(fontType, fontSize, fontStyle)
        ElseIf TypeOf ctl Is Button Then
            Dim btn As Button = DirectCast(ctl, Button)
            Dim fontType As String = btn.Font.Name
            Dim fontSize As Single = btn.Font.Size * proporcionAncho
            Dim fontStyle As FontStyle = btn.Font.Style
            btn.Font = New System.Drawing.Font(fontType, fontSize, fontStyle)
        ElseIf TypeOf ctl Is RadioButton Then
            Dim rdb As RadioButton = DirectCast(ctl, RadioButton)
            Dim fontType As String = rdb.Font.Name
            Dim fontSize As Single = rdb.Font.Size * proporcionAncho
            Dim fontStyle As FontStyle = rdb.Font.Style
            rdb.Font = New System.Drawing.Font(fontType, fontSize, fontStyle)
        ElseIf TypeOf ctl Is DataGridView Then
            ' A grid scales its header font and its cell font separately, each from its own
            ' current size.
            Dim dbg As DataGridView = DirectCast(ctl, DataGridView)
            Dim fontType1 As String = dbg.ColumnHeadersDefaultCellStyle.Font.Name
            Dim fontType2 As String = dbg.DefaultCellStyle.Font.Name
            Dim fontSize1 As Single = dbg.ColumnHeadersDefaultCellStyle.Font.Size
            Dim fontSize2 As Single = dbg.DefaultCellStyle.Font.Size
            dbg.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font(fontType1, fontSize1 * proporcionAncho)
            dbg.DefaultCellStyle.Font = New System.Drawing.Font(fontType2, fontSize2 * proporcionAncho)
        ElseIf TypeOf ctl Is MonthCalendar Then
            Dim cal As MonthCalendar = DirectCast(ctl, MonthCalendar)
            Dim fontType As String = cal.Font.Name
            Dim fontSize As Single = cal.Font.Size
            cal.Font = New System.Drawing.Font(fontType, fontSize * proporcionAncho)
        Else
            Dim fontType As String = ctl.Font.Name
            Dim fontSize As Single = ctl.Font.Size
            ctl.Font = New System.Drawing.Font(fontType, fontSize * proporcionAncho)
        End If
    End Sub
    Private Sub GrabarNuevaResolucion(ancho As Integer, alto As Integer)
        Dim Command As New OleDb.OleDbCommand
        Dim Sql As String
        Try
            ' Width and height are written into the SQL text as integers, and only the terminal
            ' key goes through the parameter. Failures are ignored, so an unsaved size is never
            ' reported.
            Sql = "update Opciones_terminal set aumento_x = " & ancho & ", aumento_y = " & alto & " where identificador like ?"
            Command = New OleDb.OleDbCommand(Sql, _conexion)
            Command.Parameters.AddWithValue("@identificador", _disco & _proc)
            Command.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        If Command IsNot Nothing Then Command.Dispose()
    End Sub
    Public Sub ObtenerDimensiones(ByRef ancho As Integer, ByRef alto As Integer)
        Dim Command As New OleDb.OleDbCommand
        Dim Sql As String
        Dim Rs As OleDb.OleDbDataReader = Nothing
        Try
            Sql = "Select aumento_x,aumento_y from Opciones_terminal where identificador like ?"
            Command = New OleDb.OleDbCommand(Sql, _conexion)
            Command.Parameters.AddWithValue("@identificador", _disco & _proc)
            Rs = Command.ExecuteReader()
            ' When no row matches, ancho and alto keep the values the caller passed in. A null
            ' column falls back to the primary screen's working area on that axis.
            If Rs.Read() Then
                ancho = IIf(IsDBNull(Rs.Item("aumento_x")), Screen.PrimaryScreen.WorkingArea.Width, Rs.Item("aumento_x"))
                alto = IIf(IsDBNull(Rs.Item("aumento_y")), Screen.PrimaryScreen.WorkingArea.Height, Rs.Item("aumento_y"))
            End If
        Catch ex As Exception
        End Try
        If Command IsNot Nothing Then Command.Dispose()
        If Rs IsNot Nothing Then Rs.Close()
    End Sub
    ''' <summary>
    ''' If the form is at its minimum width or height, it is grown to the working area. Otherwise
    ''' it keeps its size, raised to the minimum size where it is smaller.
    ''' </summary>
    Public Sub ReducirResolucion(form As Control)
        Dim tam_x As Integer = form.Width
        Dim tam_y As Integer = form.Height
        Dim ancho As Integer = tam_x
        Dim alto As Integer = tam_y
        ' The current size is passed as the old size, so the ratios are target over current. A
        ' 400x300 form at its minimum, growing to a 1600x900 working area, scales by 4 and 3 while
        ' fonts stay at ratio 1. The new size is also saved, because CambiarTamaño records it by
        ' default.
        If tam_x = form.MinimumSize.Width Or tam_y = form.MinimumSize.Height Then
            ancho = Screen.PrimaryScreen.WorkingArea.Width
            alto = Screen.PrimaryScreen.WorkingArea.Height
        Else
            If ancho < form.MinimumSize.Width Then ancho = form.MinimumSize.Width
            If alto < form.MinimumSize.Height Then alto = form.MinimumSize.Height
        End If
        CambiarTamaño(form, tam_x, tam_y, ancho, alto)
    End Sub

    Public Sub AbrirAyuda(urlVideo As String, AyudaHtml As String)
        ' The video address is used only when the connectivity check succeeds. Otherwise the local
        ' HTML file is tried, and a message is shown when neither can be used.
        If urlVideo.Length > 0 AndAlso ExisteConexionInternet() Then
            Process.Start(urlVideo)
        Else
            If AyudaHtml.Length > 0 AndAlso IO.File.Exists(AyudaHtml) Then
                Process.Start(AyudaHtml)
            Else
                MsgBox("Archivo de ayuda no encontrado", MsgBoxStyle.Information, "Ayuda")
            End If
        End If
    End Sub
    Public Function ExisteConexionInternet() As Boolean
        Dim resultado As Boolean
        ' Intentamos acceder a google.com...
        Dim dir As Uri = New Uri("http://www.google.com/")
        ' Any exception while getting a response counts as no connection. The call blocks the
        ' calling thread until the request completes or fails.
        Dim ping As System.Net.WebRequest = System.Net.WebRequest.Create(dir)
        Try
            Dim objResp As System.Net.WebResponse = ping.GetResponse()
            objResp.Close()
            ping = Nothing
            resultado = True
        Catch ex As Exception
            ping = Nothing
            resultado = False
        End Try
        Return resultado
    End Function

End Class
