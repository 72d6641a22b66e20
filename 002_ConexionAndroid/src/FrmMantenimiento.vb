''' <summary>
''' Loads the license rows linked to an email address and lets the user swap license state between
''' them before saving. PantallaInicial, run on Load, reads the address through MostrarGrid into
''' correo, which cargarGrid then uses to fill two grids: rows with estado 1 go to gridCorreos as
''' "Anual", all others go to gridCorreos2 as "Gratuita". Clicking a gridCorreos row stores its
''' date, state and license in the aux fields and its index in filaGridCorreos. A later click on a
''' gridCorreos2 row uses them to exchange those three values between the two rows through pasarFila
''' and pasarFila2. bt_aceptar then writes every row of both grids back through GuardarCambios.
''' </summary>
Public Class FrmMantenimiento

    ''' <summary>
    ''' Email read by MostrarGrid; cargarGrid passes it as the query parameter that selects
    ''' licenses.
    ''' </summary>
    Dim correo As String = ""
    ''' <summary>
    ''' Expiry, state and license of the row picked in gridCorreos; pasarFila2 gives them to the row
    ''' moving into gridCorreos.
    ''' </summary>
    Dim auxFecCad As String = ""
    Dim auxEstado As String = ""
    Dim auxLic As String = ""
    ''' <summary>
    ''' Same values for the row picked in gridCorreos2; pasarFila gives them to the row moving into
    ''' gridCorreos2.
    ''' </summary>
    Dim auxFecCad2 As String = ""
    Dim auxEstado2 As String = ""
    Dim auxLic2 As String = ""
    ''' <summary>
    ''' Index of the selected gridCorreos row; -1 means none, which blocks gridCorreos2_CellClick.
    ''' </summary>
    Dim filaGridCorreos As Integer = -1
    Public Sub New()
        ' InitializeComponent must run here, before any designer control is touched.
        Call lanzarPrincipal()
    End Sub

    Public Sub lanzarPrincipal()
        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

    End Sub
    Private Sub bt_salir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_salir.Click
        Me.Close()
    End Sub

    Public Sub PantallaInicial()
        ' With no stored email, neither grid is loaded and only the no-devices label is shown.
        If MostrarGrid() Then
            cargarGrid()
            gridCorreos.ColumnHeadersDefaultCellStyle.BackColor = Color.LightGreen
            gridCorreos2.ColumnHeadersDefaultCellStyle.BackColor = Color.LightGreen
        Else
            Label1.Visible = False
            Label4.Visible = False
            lblSinispositivos.Visible = True
        End If
    End Sub

    Private Function MostrarGrid() As Boolean
        Dim mostrar As Boolean = False
        Dim CadenaSql As String = "select datoa from relaciones_Fijas where indice='EmailComandas'"
        Dim reader As OleDb.OleDbDataReader = bd.ConsultaBD(CadenaSql)
        ' Returns True only when a row exists and its datoa is not null; otherwise correo keeps
        ' its old value.
        If reader.Read Then
            If Not IsDBNull(reader.Item("datoa")) Then
                correo = reader.Item("datoa")
                mostrar = True
            End If
        End If
        reader.Close()
        Return mostrar
    End Function

    Private Sub cargarGrid()
        gridCorreos.Visible = True
        Label1.Visible = True
        ' Removing index 0 until the count reaches zero empties each grid before it is refilled.
        While gridCorreos.Rows.Count > 0
            gridCorreos.Rows.RemoveAt(0)
        End While
        While gridCorreos2.Rows.Count > 0
            gridCorreos2.Rows.RemoveAt(0)
        End While
        Dim id As Integer = 1
        Try
            Dim cnn As OleDb.OleDbConnection = AbrirConexion(1)

            ' Abrir la conexión.
            If cnn.State = ConnectionState.Open Then
                Dim cmd As New OleDb.OleDbCommand
                Dim reader As OleDb.OleDbDataReader
                Dim comandoSql As String = "select * from Licencias where nickFacebook = ? order by id"
                cmd = New OleDb.OleDbCommand(comandoSql, cnn)
                ' The OleDb "?" placeholder is positional, so this single value binds to
                ' nickFacebook.
                cmd.Parameters.AddWithValue("?", correo)
                reader = cmd.ExecuteReader()
                While reader.Read()
                    ' Only estado 1 counts as annual; 0, 2 or any other value sends the row to the
                    ' second grid.
                    If reader.Item("estado") = 1 Then
                        gridCorreos.Rows.Add()
                        Dim u As Integer = gridCorreos.Rows.Count - 1
                        gridCorreos.Rows(u).Cells("idMovil").Value = reader.Item("id")
                        gridCorreos.Rows(u).Cells("fechacad").Value = reader.Item("fechacaducidad")
                        gridCorreos.Rows(u).Cells("email").Value = reader.Item("nickfacebook")
                        ' A null mensaje is shown as an empty string, so the cell never holds
                        ' DBNull.
                        gridCorreos.Rows(u).Cells("dispositivo").Value = IIf(IsDBNull(reader.Item("mensaje")), "", reader.Item("mensaje"))
                        gridCorreos.Rows(u).Cells("estado").Value = reader.Item("estado")
                        gridCorreos.Rows(u).Cells("licencia").Value = "Anual"
                    Else
                        gridCorreos2.Rows.Add()
                        Dim u As Integer = gridCorreos2.Rows.Count - 1
                        gridCorreos2.Rows(u).Cells("idMovil_2").Value = reader.Item("id")
                        gridCorreos2.Rows(u).Cells("fechacad_2").Value = reader.Item("fechacaducidad")
                        gridCorreos2.Rows(u).Cells("email_2").Value = reader.Item("nickfacebook")
                        gridCorreos2.Rows(u).Cells("dispositivo_2").Value = IIf(IsDBNull(reader.Item("mensaje")), "", reader.Item("mensaje"))
                        gridCorreos2.Rows(u).Cells("estado_2").Value = reader.Item("estado")
                        gridCorreos2.Rows(u).Cells("licencia_2").Value = "Gratuita"
                    End If
                    id = id + 1
                End While
                reader.Close()
                cmd.Dispose()
            End If
            cnn.Close()
            ' When no annual row exists, the grid is hidden and the label is centred in
            ' PanelFondo, e.g. a 400-wide panel and 100-wide label give Left = 200 - 50 = 150.
            If gridCorreos.RowCount <= 0 Then
                lblSinispositivos.Visible = True
                gridCorreos.Visible = False
                lblSinispositivos.Left = CInt(PanelFondo.Width / 2 - lblSinispositivos.Width / 2)
                lblSinispositivos.Top = CInt(PanelFondo.Height / 2 - lblSinispositivos.Height / 2)
            End If
        Catch cx As Exception

        End Try
    End Sub

    Private Function obtenerNomDisp(ByVal id As String) As String
        Dim nom As String = ""
        ' Single quotes are doubled so the id stays inside the SQL string literal; no row or a
        ' null name gives "".
        Dim CadenaSql As String = "select nomDispositivo from dispositivosmoviles where idmovil='" & Replace(id, "'", "''") & "'"
        Dim reader As OleDb.OleDbDataReader = bd.ConsultaBD(CadenaSql)
        If reader.Read Then
            nom = IIf(IsDBNull(reader.Item("nomdispositivo")), "", reader.Item("nomdispositivo"))
        End If
        reader.Close()
        Return nom
    End Function

    Private Sub FrmMantenimiento_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PantallaInicial()
    End Sub

    Private Sub tmrIdiomas_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrIdiomas.Tick

    End Sub

    Private Sub gridCorreos_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridCorreos.CellClick
        ' Header clicks have RowIndex -1 and are ignored; a data row click hides gridCorreos and
        ' shows gridCorreos2 so the second row can be picked.
        If e.RowIndex > -1 Then
            Label9.Visible = True
            Label1.Visible = False
            gridCorreos.Visible = False
            gridCorreos2.Visible = True
            auxFecCad = gridCorreos.Rows(e.RowIndex).Cells("fechacad").Value
            auxEstado = gridCorreos.Rows(e.RowIndex).Cells("Estado").Value
            auxLic = gridCorreos.Rows(e.RowIndex).Cells("licencia").Value
            filaGridCorreos = e.RowIndex
        End If
    End Sub

    Private Sub gridCorreos2_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridCorreos2.CellClick
        ' Needs both a data row here and a prior selection in gridCorreos.
        If e.RowIndex > -1 And filaGridCorreos > -1 Then
            auxFecCad2 = gridCorreos2.Rows(e.RowIndex).Cells("fechacad_2").Value
            auxEstado2 = gridCorreos2.Rows(e.RowIndex).Cells("Estado_2").Value
            auxLic2 = gridCorreos2.Rows(e.RowIndex).Cells("licencia_2").Value
            ' Both copies append at the end of the target grids before anything is removed, so
            ' filaGridCorreos and e.RowIndex still point to the original rows when RemoveAt runs.
            pasarFila(gridCorreos, gridCorreos2, filaGridCorreos)
            pasarFila2(gridCorreos2, gridCorreos, e.RowIndex)
            gridCorreos.Rows.RemoveAt(filaGridCorreos)
            gridCorreos2.Rows.RemoveAt(e.RowIndex)
            gridCorreos2.Visible = False
            gridCorreos.Visible = True
            Label9.Visible = False
            Label1.Visible = True
            bt_aceptar.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The moved row keeps its id, email and device but takes the date, state and license of the
    ''' gridCorreos2 row. For example, id 5 with estado 1 "Anual" swapped with id 9 with estado 0
    ''' "Gratuita" lands in gridCorreos2 as id 5, estado 0, "Gratuita", with id 9's date.
    ''' </summary>
    Public Sub pasarFila(ByVal gridOrigen As DataGridView, ByVal gridDestino As DataGridView, ByVal filaOrigen As Integer)
        Dim fila As Integer = -1
        gridDestino.Rows.Add()
        fila = gridDestino.Rows.Count - 1
        gridDestino.Rows(fila).Cells("idMovil_2").Value = gridOrigen.Rows(filaOrigen).Cells("idMovil").Value
        gridDestino.Rows(fila).Cells("fechacad_2").Value = auxFecCad2
        gridDestino.Rows(fila).Cells("email_2").Value = gridOrigen.Rows(filaOrigen).Cells("email").Value
        gridDestino.Rows(fila).Cells("dispositivo_2").Value = gridOrigen.Rows(filaOrigen).Cells("dispositivo").Value
        gridDestino.Rows(fila).Cells("estado_2").Value = auxEstado2
        gridDestino.Rows(fila).Cells("Licencia_2").Value = auxLic2
    End Sub
    ''' <summary>
    ''' Mirror of pasarFila: the gridCorreos2 row keeps its identity fields and takes the values
    ''' stored from the first selection.
    ''' </summary>
    Public Sub pasarFila2(ByVal gridOrigen As DataGridView, ByVal gridDestino As DataGridView, ByVal filaOrigen As Integer)
        Dim fila As Integer = -1
        gridDestino.Rows.Add()
        fila = gridDestino.Rows.Count - 1
        gridDestino.Rows(fila).Cells("idMovil").Value = gridOrigen.Rows(filaOrigen).Cells("idMovil_2").Value
        gridDestino.Rows(fila).Cells("fechacad").Value = auxFecCad
        gridDestino.Rows(fila).Cells("email").Value = gridOrigen.Rows(filaOrigen).Cells("email_2").Value
        gridDestino.Rows(fila).Cells("dispositivo").Value = gridOrigen.Rows(filaOrigen).Cells("dispositivo_2").Value
        gridDestino.Rows(fila).Cells("estado").Value = auxEstado
        gridDestino.Rows(fila).Cells("Licencia").Value = auxLic
    End Sub

    Public Sub GuardarCambios()
        Dim comando As String = ""
        For Each fila As DataGridViewRow In gridCorreos.Rows
            ' The row's estado is written to both tipolicencia and estado; each statement ends
            ' with "|" so they can be split apart later.
            comando = comando + "update licencias set tipolicencia= " & fila.Cells("estado").Value & " , estado = " & fila.Cells("estado").Value & ", FechaCaducidad ='" & fila.Cells("fechacad").Value & "' where id = '" & fila.Cells("idMovil").Value & "'|"
        Next
        For Each fila As DataGridViewRow In gridCorreos2.Rows
            comando = comando + "update licencias set tipolicencia= " & fila.Cells("estado_2").Value & " , estado = " & fila.Cells("estado_2").Value & ", FechaCaducidad ='" & fila.Cells("fechacad_2").Value & "' where id = '" & fila.Cells("idMovil_2").Value & "'|"
        Next
        Try
            Dim CnAndroid As OleDb.OleDbConnection = AbrirConexionAzureAndroid()
            If CnAndroid.State = ConnectionState.Open Then
                ' The trailing "|" leaves an empty last element, which the length check skips.
                Dim vector As String() = comando.Split("|"c)
                For Each cad As String In vector
                    If cad.Length > 0 Then
                        Dim cmd As New OleDb.OleDbCommand
                        cmd = New OleDb.OleDbCommand(cad, CnAndroid)
                        ' Each statement runs on its own; a statement that updates zero rows is
                        ' not reported.
                        If cmd.ExecuteNonQuery() > 0 Then
                        End If
                        cmd.Dispose()
                    End If
                Next
            End If
            CnAndroid.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub bt_aceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_aceptar.Click
        GuardarCambios()
        ' The button is hidden until the next swap in gridCorreos2_CellClick shows it again.
        bt_aceptar.Visible = False
    End Sub
End Class
