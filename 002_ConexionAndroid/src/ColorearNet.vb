' Reads a colour scheme for the current terminal from an OleDb database and paints a Windows Forms
' form and every nested control with it, while also gathering control captions into a translation
' table. The constructor only stores the connection, the two parts of the terminal identifier and
' the caller name. ColorearFormulario picks a scheme number with ObtenerIndicecol, loads that
' Colores row with CargarColores, colours the form's own controls, and hands each container to
' ColorearHijos, which recurses level by level. Captions seen on the way go into cadenaTextos, and
' CargarCadenaTextos writes the new ones once the walk ends. The Obtener properties parse the same
' stored strings, so they return their fallback colours until CargarColores has filled them.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Public Class ColorearNet
#Region "Variables Privadas"
    ''' <summary>
    ''' Each colour is kept as the text read from Colores in the form "R, G, B" and is split on
    ''' comma plus space before use, so "200, 180, 90" becomes Color.FromArgb(200, 180, 90); a null
    ''' column is stored as "0", which splits into one part and cannot be turned into a colour.
    ''' </summary>
    Dim colorPadre, colorHijo, colorNieto, colorBisNieto, colorTextBox As String
    Dim colorFondoBoton, colorletra, colorZoom1, colorZoom2, colorZoom3, colorZoom4 As String
    Dim Color_Barras, Color_Foco, Color_Resalto, Color_MarcoBoton As String

    ''' <summary>
    ''' Captions gathered during one colouring pass by AddCadena; CargarCadenaTextos reads it
    ''' afterwards, and nothing here clears it.
    ''' </summary>
    Private cadenaTextos As New List(Of String)

    Private _conexion As OleDbConnection
    ''' <summary>
    ''' _disco and _proc are always concatenated into the terminal identifier that selects a row of
    ''' Opciones_terminal.
    ''' </summary>
    Private _disco As String
    Private _proc As String
    ''' <summary>
    ''' The part before the first "-" is used as the dll value in the permission query, and a name
    ''' containing "Productos-Productos." replaces the form name with frm_Principal.
    ''' </summary>
    Private _NombreLlamador As String
    ''' <summary>
    ''' While True, every visited control adds its captions; CargarCadenaTextos sets it to False, so
    ''' later passes on the same instance neither collect nor write captions.
    ''' </summary>
    Private _CargaTextos As Boolean = True

    Private codEmpleado As Long
    ''' <summary>
    ''' Control names whose buttons and date pickers are disabled; it is set at the start of
    ''' ColorearFormulario and also read inside ColorearHijos, so it must be assigned before the
    ''' walk begins.
    ''' </summary>
    Private listaRestricciones As List(Of String)
#End Region

#Region "PropiedadPublica"
    ''' <summary>
    ''' Splits the stored text and passes the three parts to Color.FromArgb, which converts them to
    ''' integers; any failure (field still Nothing, a "0" from a null column, a non-numeric part, a
    ''' value outside 0 to 255) is caught and WhiteSmoke is returned instead. Example: "10, 20, 30"
    ''' gives (10, 20, 30), while "0" raises an index error and gives WhiteSmoke.
    ''' </summary>
    Public ReadOnly Property ObtenerColorPadre As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                ' The declared size has no effect, because Split returns a new array that replaces
                ' this one.
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(colorPadre, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.WhiteSmoke
            End Try
            Return color
        End Get
    End Property

    ''' <summary>
    ''' Same parsing as ObtenerColorPadre with Gray as fallback; colorHijo is the background of
    ''' panels one level inside a top-level container.
    ''' </summary>
    Public ReadOnly Property ObtenercolorHijo As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(colorHijo, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.Gray
            End Try
            Return color
        End Get
    End Property

    ''' <summary>
    ''' Fallback DarkGray; colorNieto colours panels two levels inside a top-level container.
    ''' </summary>
    Public ReadOnly Property ObtenercolorNieto As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(colorNieto, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.DarkGray
            End Try
            Return color
        End Get
    End Property

    ''' <summary>
    ''' Fallback WhiteSmoke; colorBisNieto colours panels three or more levels inside a top-level
    ''' container.
    ''' </summary>
    Public ReadOnly Property ObtenercolorBisNieto As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(colorBisNieto, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.WhiteSmoke
            End Try
            Return color
        End Get
    End Property

    ''' <summary>
    ''' Fallback White; the same value fills text-entry controls and the MonthCalendar background.
    ''' </summary>
    Public ReadOnly Property ObtenercolorTextBox As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(colorTextBox, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.White
            End Try
            Return color
        End Get
    End Property

    ''' <summary>
    ''' Fallback White; used for buttons other than the four zoom buttons.
    ''' </summary>
    Public ReadOnly Property ObtenercolorFondoBoton As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(colorFondoBoton, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.White
            End Try
            Return color
        End Get
    End Property

    ''' <summary>
    ''' Fallback Black; colorletra is applied as the foreground of labels, check boxes, radio
    ''' buttons and track bars, not as their background.
    ''' </summary>
    Public ReadOnly Property Obtenercolorletra As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(colorletra, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.Black
            End Try
            Return color
        End Get
    End Property

    ''' <summary>
    ''' Fallback Gray; colorZoom1 is used by the fr_Zoom1 button and by DataGridView column headers.
    ''' </summary>
    Public ReadOnly Property ObtenercolorZoom1 As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(colorZoom1, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.Gray
            End Try
            Return color
        End Get
    End Property

    ''' <summary>
    ''' Fallback Gray; colorZoom2 is used by fr_Zoom2, grid backgrounds and top-level panels whose
    ''' name contains "linea".
    ''' </summary>
    Public ReadOnly Property ObtenercolorZoom2 As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(colorZoom2, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.Gray
            End Try
            Return color

        End Get
    End Property

    ''' <summary>
    ''' Fallback Gray; colorZoom3 also sets the selected-row colour of grids.
    ''' </summary>
    Public ReadOnly Property ObtenercolorZoom3 As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(colorZoom3, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.Gray
            End Try
            Return color
        End Get
    End Property

    Public ReadOnly Property ObtenercolorZoom4 As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(colorZoom4, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.Gray
            End Try
            Return color
        End Get
    End Property


    ''' <summary>
    ''' Fallback Gray; Color_Barras colours panels whose name contains "fr_separacion" and the
    ''' MonthCalendar title.
    ''' </summary>
    Public ReadOnly Property ObtenerColor_Barras As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(Color_Barras, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.Gray
            End Try
            Return color
        End Get
    End Property

    Public ReadOnly Property ObtenerColor_Foco As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(Color_Foco, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.Yellow
            End Try
            Return color
        End Get
    End Property

    Public ReadOnly Property ObtenerColor_Resalto As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(Color_Resalto, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.Yellow
            End Try
            Return color
        End Get
    End Property


    ''' <summary>
    ''' Fallback Silver; Color_MarcoBoton supplies the FlatAppearance border colour of every
    ''' coloured button.
    ''' </summary>
    Public ReadOnly Property ObtenerColor_MarcoBoton As System.Drawing.Color
        Get
            Dim color As System.Drawing.Color
            Try
                Dim coloresEntrada(3) As String
                coloresEntrada = Split(Color_MarcoBoton, ", ")
                color = Color.FromArgb(coloresEntrada(0), coloresEntrada(1), coloresEntrada(2))
            Catch ex As Exception
                color = Color.Silver
            End Try
            Return color
        End Get
    End Property

    ''' <summary>
    ''' Only stores its arguments and runs no query; the connection must already be open when
    ''' ObtenerIndicecol, CargarColores or the permission check run, because OleDbCommand requires
    ''' an open connection to execute.
    ''' </summary>
    Public Sub New(ByVal Conexion As OleDb.OleDbConnection, ByVal disco As String, ByVal proc As String, ByVal llamador As String)
        _NombreLlamador = llamador
        _conexion = Conexion
        _disco = disco
        _proc = proc
        ' ComprobarCargaTextos returns True, so caption collection starts enabled.
        _CargaTextos = ComprobarCargaTextos()
    End Sub

#End Region


#Region "PublicSUb"
    ''' <summary>
    ''' Chooses a default scheme number from the connection's data source, then replaces it with
    ''' id_color from this terminal's Opciones_terminal row when one exists. Because every check is
    ''' a separate If, the last matching substring wins, and "TPV" matches every TPV name first: a
    ''' data source containing "TPVPELUQUERIA" gets 3 from "TPV" and then 2.
    ''' </summary>
    Public Function ObtenerIndicecol() As Integer
        Dim Sql As String
        Dim comando As New OleDbCommand
        Dim reader As OleDbDataReader = Nothing
        Dim indice As Integer = 1
        If _conexion.DataSource.Contains("TPV") Then
            indice = 3
        End If
        If _conexion.DataSource.Contains("TPVTALLACOLOR") Then
            indice = 1
        End If
        If _conexion.DataSource.Contains("TPVPELUQUERIA") Then
            indice = 2
        End If
        If _conexion.DataSource.Contains("TPVESTETICA") Then
            indice = 4
        End If
        If _conexion.DataSource.Contains("TPVPANADERIA") Then
            indice = 2
        End If
        If _conexion.DataSource.Contains("TPVZAPATERIA") Then
            indice = 3
        End If
        If _conexion.DataSource.Contains("TPVSUPERMERCADOS") Then
            indice = 5
        End If
        If _conexion.DataSource.Contains("TPVCLINICAS") Then
            indice = 3
        End If
        If _conexion.DataSource.Contains("TPVJOYERIA") Then
            indice = 2
        End If
        If _conexion.DataSource.Contains("TPVCANINA") Then
            indice = 1
        End If
        If _conexion.DataSource.Contains("TPVPERFUMERIA") Then
            indice = 3
        End If

        If _conexion.DataSource.Contains("TPVPASTELERIA") Then
            indice = 4
        End If
        If _conexion.DataSource.Contains("POSREST") Then
            indice = 5
        End If
        ' A failed query or a DBNull id_color is swallowed, and the data-source default is
        ' returned unchanged.
        Try
            Sql = "Select id_color from Opciones_terminal where identificador like ?"
            comando = New OleDbCommand(Sql, _conexion)
            ' OleDb binds "?" placeholders by position, so the parameter name given here is not
            ' what matches it.
            comando.Parameters.AddWithValue("identificador", _disco & _proc)
            reader = comando.ExecuteReader

            If reader.Read Then

                indice = reader.GetValue(0)

            End If

        Catch ex As Exception

        End Try

        ' Cleanup sits after the Try so it also runs when the query failed.
        If Not comando Is Nothing Then comando.Dispose()

        If Not reader Is Nothing Then reader.Close()

        Return indice
    End Function

    ''' <summary>
    ''' Loads one Colores row into the colour fields; when no row matches or the query fails, the
    ''' fields keep their previous values, which are Nothing on a fresh instance.
    ''' </summary>
    Private Sub CargarColores(ByVal indiceCol As Integer)
        Dim Sql As String
        Dim comando As New OleDbCommand
        Dim reader As OleDbDataReader = Nothing
        Try

            ' indiceCol is an Integer, so only digits are concatenated into the statement.
            Sql = "SELECT * FROM Colores WHERE id_color = " & indiceCol
            comando = New OleDbCommand(Sql, _conexion)
            reader = comando.ExecuteReader

            If reader.Read Then

                ' A null column becomes the text "0" rather than Nothing, so the properties fall
                ' back and the colouring loops skip it under On Error Resume Next.
                colorPadre = CStr(IIf(IsDBNull(reader("Color_Padre")), 0, reader("Color_Padre")))
                colorHijo = CStr(IIf(IsDBNull(reader("color_Hijo")), 0, reader("color_Hijo")))
                colorNieto = CStr(IIf(IsDBNull(reader("color_Nieto")), 0, reader("color_Nieto")))
                colorBisNieto = CStr(IIf(IsDBNull(reader("color_BisNieto")), 0, reader("color_BisNieto")))
                colorTextBox = CStr(IIf(IsDBNull(reader("color_TextBox")), 0, reader("color_TextBox")))
                colorletra = CStr(IIf(IsDBNull(reader("color_Letra")), 0, reader("color_Letra")))
                colorFondoBoton = CStr(IIf(IsDBNull(reader("color_Boton")), 0, reader("color_Boton")))
                colorZoom1 = CStr(IIf(IsDBNull(reader("color_Zoom1")), 0, reader("color_Zoom1")))
                colorZoom2 = CStr(IIf(IsDBNull(reader("color_Zoom2")), 0, reader("color_Zoom2")))
                colorZoom3 = CStr(IIf(IsDBNull(reader("color_Zoom3")), 0, reader("color_Zoom3")))
                colorZoom4 = CStr(IIf(IsDBNull(reader("color_Zoom4")), 0, reader("color_Zoom4")))
                Color_Barras = CStr(IIf(IsDBNull(reader("Color_Barras")), 0, reader("Color_Barras")))
                Color_Foco = CStr(IIf(IsDBNull(reader("color_foco")), 0, reader("color_foco")))
                Color_Resalto = CStr(IIf(IsDBNull(reader("color_Resalto")), 0, reader("color_Resalto")))
                Color_MarcoBoton = CStr(IIf(IsDBNull(reader("color_Marco_Boton")), 0, reader("color_Marco_Boton")))

            End If
        Catch ex As Exception

        End Try
        If Not comando Is Nothing Then comando.Dispose()

        If Not reader Is Nothing Then reader.Close()
    End Sub

    ''' <summary>
    ''' Returns True (restricted) unless permisosempleados holds a 'modificar' row for this dll and
    ''' form belonging to the employee assigned to this terminal in Opciones_terminal. Example:
    ''' caller "Ventas-Clientes" with form "frmAlta" looks up dll "Ventas" and form "frmAlta";
    ''' caller "Productos-Productos.x" forces form "frm_Principal" and dll "Productos".
    ''' </summary>
    Public Function ObtenerRestriccionModificar(formulario As String) As Boolean
        Dim restriccion As Boolean = True

        Dim llamador As String = _NombreLlamador
        ' Both sides are lowercased, so the match ignores case.
        If LCase(_NombreLlamador).Contains(LCase("Productos-Productos.")) Then
            formulario = "frm_Principal"
        End If
        If _NombreLlamador.Contains("-") Then
            llamador = _NombreLlamador.Split("-")(0)
        End If


        ' Single quotes are doubled so that each value stays inside its SQL string literal.
        Dim strSql As String = "Select boton from permisosempleados where boton like 'modificar' and dll like '" & Replace(llamador, "'", "''") & "' and form like '" & Replace(formulario, "'", "''") & "' and codigo_empleado = (select empleado from opciones_terminal where identificador='" & Replace(_disco & _proc, "'", "''") & "')"

        Dim NewCon As New ConexionNet(_conexion)
        Dim reader As OleDbDataReader = NewCon.ConsultaBD(strSql)

        If reader.Read Then

            restriccion = False
        End If
        reader.Close()

        Return restriccion


    End Function


    ''' <summary>
    ''' Returns a new empty list, so the Contains checks in the colouring loops match nothing and
    ''' buttons end up enabled.
    ''' </summary>
    Private Function obtenerListaRestricciones(formulario As String) As List(Of String)
        Dim listaControles As New List(Of String)

        Return listaControles

    End Function

    ''' <summary>
    ''' Colours each control of the form, recursing into containers, and then writes the collected
    ''' captions. Panels directly on the form take colorPadre, and ColorearHijos starts at level 2
    ''' for what lies inside them. ByRef is not needed for the changes made here, because controls
    ''' are modified through the reference.
    ''' </summary>
    Public Sub ColorearFormulario(ByRef form As Form)

        Dim NombreForm As String = form.Name

        If LCase(_NombreLlamador).Contains(LCase("Productos-Productos.")) Then
            NombreForm = "frm_Principal"
        End If

        listaRestricciones = obtenerListaRestricciones(NombreForm)

        ' The scheme is reloaded from the database on every call, so a change made by
        ' AumentarIndicecol shows on the next call.
        CargarColores(ObtenerIndicecol)

        Dim colorFondo(3) As String

        Dim colorBorde(3) As String

        ' The border colour is parsed once and reused for every button on this level.
        colorBorde = Split(Color_MarcoBoton, ", ") '253, 235, 0
        Dim cc As Control
        ' Only the form's direct controls are visited here; deeper controls are reached through
        ' ColorearHijos.
        For Each cc In form.Controls

            ' Each failing statement in this iteration (a bad colour string, a missing Tag, a
            ' missing file) is skipped and the next statement runs; On Error GoTo 0 at the end of
            ' the iteration turns this off until the next pass re-enables it.
            On Error Resume Next
            ' Controls with these three names are still coloured themselves, but their children
            ' are not visited.
            If cc.Name <> "frMovimiento" And cc.Name <> "frMenuW8" And cc.Name <> "frPieWin8" Then
                ' Children are coloured before this control, so inside ColorearHijos the parent
                ' still has its old BackColor.
                If cc.HasChildren Then
                    ColorearHijos(cc, 2)

                End If
            End If

            ' A "&" anywhere in the Tag opts the control out of colouring but not out of caption
            ' collection. A Nothing Tag raises an error here, and Resume Next then continues
            ' inside the If block, so such controls are still coloured.
            If Not cc.Tag.ToString.Contains("&") Then


                ' This chain only chooses colorFondo; the second chain below decides which
                ' property receives it.
                If TypeOf (cc) Is Panel Or TypeOf (cc) Is GroupBox Then
                    If InStr(LCase(cc.Name), "linea") > 0 Then
                        colorFondo = Split(colorZoom2, ", ")
                    Else
                        If InStr(LCase(cc.Name), "fr_separacion") > 0 Then
                            colorFondo = Split(Color_Barras, ", ")
                        Else
                            colorFondo = Split(colorPadre, ", ")
                        End If

                    End If

                ElseIf (TypeOf (cc) Is TextBox Or TypeOf (cc) Is ListBox Or TypeOf (cc) Is ComboBox _
                    Or TypeOf (cc) Is ProgressBar Or TypeOf (cc) Is MaskedTextBox Or TypeOf (cc) Is NumericUpDown) Then
                    colorFondo = Split(colorTextBox, ", ")
                ElseIf TypeOf (cc) Is Label Or TypeOf (cc) Is CheckBox Or TypeOf (cc) Is RadioButton _
                    Or TypeOf (cc) Is TrackBar Then
                    colorFondo = Split(colorletra, ", ")

                ElseIf TypeOf (cc) Is Button Then

                    If cc.Name = "fr_Zoom1" Then
                        colorFondo = Split(colorZoom1, ", ")
                    ElseIf cc.Name = "fr_Zoom2" Then
                        colorFondo = Split(colorZoom2, ", ")
                    ElseIf cc.Name = "fr_Zoom3" Then
                        colorFondo = Split(colorZoom3, ", ")
                    ElseIf cc.Name = "fr_Zoom4" Then
                        colorFondo = Split(colorZoom4, ", ")
                    Else
                        colorFondo = Split(colorFondoBoton, ", ")
                    End If
                    ' Buttons are re-enabled on every pass, so a restriction removed since the
                    ' last pass takes effect.
                    cc.Enabled = True
                    If listaRestricciones.Contains(cc.Name) Then
                        cc.Enabled = False
                    End If

                Else
                    ' Nothing makes the final Else branch leave BackColor unchanged for types not
                    ' listed.
                    colorFondo = Nothing
                End If

                If TypeOf (cc) Is DateTimePicker Then
                    If listaRestricciones.Contains(cc.Name) Then
                        cc.Enabled = False
                    End If
                End If


                ' A label whose background equals the form's takes the text colour as ForeColor; a
                ' label with its own background gets black text.
                If TypeOf (cc) Is Label Then
                    If cc.BackColor = form.BackColor Then
                        cc.ForeColor = Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))
                    Else
                        cc.ForeColor = Color.Black
                    End If

                ElseIf (TypeOf (cc) Is CheckBox Or TypeOf (cc) Is RadioButton Or TypeOf (cc) Is TrackBar) Then
                    cc.BackColor = System.Drawing.Color.Transparent
                    cc.ForeColor = Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))
                ElseIf TypeOf (cc) Is DataGridView Then
                    Dim C As DataGridView
                    C = cc


                    'CabeccColor
                    colorFondo = Split(colorZoom2, ", ")

                    C.BackgroundColor = Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))

                    colorFondo = Split(colorZoom1, ", ")

                    C.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))

                    'ColorSelacionFila
                    colorFondo = Split(colorZoom3, ", ")

                    C.DefaultCellStyle.SelectionBackColor = Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))
                    C.DefaultCellStyle.SelectionForeColor = Color.Black



                ElseIf TypeOf (cc) Is MonthCalendar Then
                    Dim C As MonthCalendar
                    C = cc

                    colorFondo = Split(colorTextBox, ", ")
                    C.BackColor = System.Drawing.Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))
                    colorFondo = Split(Color_Barras, ", ")
                    C.TitleBackColor = System.Drawing.Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))

                ElseIf TypeOf (cc) Is PictureBox Then
                    cc.BackColor = System.Drawing.Color.Transparent


                Else
                    'Colorear Button
                    If colorFondo IsNot Nothing Then cc.BackColor = Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))
                    If TypeOf (cc) Is Button Then
                        Dim C As Button
                        C = cc
                        C.FlatAppearance.BorderColor = Color.FromArgb(colorBorde(0), colorBorde(1), colorBorde(2))

                    ElseIf TypeOf (cc) Is PictureBox Then
                        cc.BackColor = System.Drawing.Color.Transparent
                    End If

                End If

                ' The flag image is cleared first, so when the stored file name is missing from
                ' fotos\banderas under the application folder the picture stays empty.
                If TypeOf (cc) Is PictureBox Then
                    If cc.Name = "Bandera" Then
                        Dim Bandera As PictureBox = cc
                        Dim NewCon As New ConexionNet(_conexion)
                        Bandera.Image = Nothing
                        Dim reader As OleDbDataReader = NewCon.ConsultaBD("Select bandera from configuracionregional")
                        If reader.Read Then

                            If IO.File.Exists(Application.StartupPath & "\fotos\banderas\" & reader("Bandera")) Then
                                Bandera.Load(Application.StartupPath & "\fotos\banderas\" & reader("Bandera"))
                            End If

                        End If
                        reader.Close()
                    End If
                End If

            End If

            ' Captions are collected after colouring, also for controls opted out with "&".
            If _CargaTextos Then
                Me.AddCadenaTextos(cc)
            End If
            On Error GoTo 0
        Next

        ' Runs once after the whole tree is walked, since ColorearHijos only adds to cadenaTextos.
        If _CargaTextos Then
            Me.CargarCadenaTextos()
        End If

    End Sub

    ''' <summary>
    ''' Colours the children of one container using the nesting level to choose the panel colour:
    ''' level 2 is colorHijo, 3 colorNieto, 4 and deeper colorBisNieto. It mirrors the top-level
    ''' loop, except that the "linea" rule is absent and the label comparison uses the parent
    ''' container instead of the form.
    ''' </summary>
    Private Sub ColorearHijos(ByRef form As Control, ByVal Nivel As Integer)

        Dim colorFondo(3) As String
        Dim colorBorde(3) As String

        colorBorde = Split(Color_MarcoBoton, ", ")
        Dim scolor As String

        Select Case Nivel
            Case 1
                scolor = colorPadre
            Case 2
                scolor = colorHijo
            Case 3
                scolor = colorNieto
            Case 4
                scolor = colorBisNieto
            Case Else
                scolor = colorBisNieto
        End Select

        Dim c As Control
        For Each c In form.Controls




            On Error Resume Next
            If c.Name <> "frMovimiento" And c.Name <> "frMenuW8" And c.Name <> "frPieWin8" Then
                If c.HasChildren Then

                    ' Each nesting step adds one level, so a panel three containers deep below the
                    ' form is coloured with colorBisNieto.
                    ColorearHijos(c, Nivel + 1)
                End If
            End If

            If Not c.Tag.ToString.Contains("&") Then

                If TypeOf (c) Is Panel Or TypeOf (c) Is GroupBox Then
                    If InStr(LCase(c.Name), "fr_separacion") > 0 Then
                        colorFondo = Split(Color_Barras, ", ")
                    Else
                        colorFondo = Split(scolor, ", ")
                    End If

                ElseIf (TypeOf (c) Is TextBox Or TypeOf (c) Is ListBox Or TypeOf (c) Is ComboBox _
                    Or TypeOf (c) Is ProgressBar Or TypeOf (c) Is MaskedTextBox Or TypeOf (c) Is NumericUpDown) Then
                    colorFondo = Split(colorTextBox, ", ")
                ElseIf TypeOf (c) Is Label Or TypeOf (c) Is CheckBox Or TypeOf (c) Is RadioButton _
                    Or TypeOf (c) Is TrackBar Then
                    colorFondo = Split(colorletra, ", ")

                ElseIf TypeOf (c) Is Button Then


                    If c.Name = "fr_Zoom1" Then
                        colorFondo = Split(colorZoom1, ", ")
                    ElseIf c.Name = "fr_Zoom2" Then
                        colorFondo = Split(colorZoom2, ", ")
                    ElseIf c.Name = "fr_Zoom3" Then
                        colorFondo = Split(colorZoom3, ", ")
                    ElseIf c.Name = "fr_Zoom4" Then
                        colorFondo = Split(colorZoom4, ", ")
                    Else
                        colorFondo = Split(colorFondoBoton, ", ")
                    End If

                    c.Enabled = True
                    If listaRestricciones.Contains(c.Name) Then
                        c.Enabled = False
                    End If
                Else
                    colorFondo = Nothing
                End If

                If TypeOf (c) Is DateTimePicker Then
                    If listaRestricciones.Contains(c.Name) Then
                        c.Enabled = False
                    End If
                End If
                If TypeOf (c) Is Label Then
                    ' The parent is coloured only after this call returns, so this compares
                    ' against the parent's background as it was before this pass.
                    If c.BackColor = form.BackColor Then
                        c.ForeColor = Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))
                    Else
                        c.ForeColor = Color.Black
                    End If

                ElseIf (TypeOf (c) Is CheckBox Or TypeOf (c) Is RadioButton Or TypeOf (c) Is TrackBar) Then
                    c.BackColor = System.Drawing.Color.Transparent
                    c.ForeColor = Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))
                ElseIf TypeOf (c) Is DataGridView Then
                    Dim dgv As DataGridView
                    dgv = c


                    'CabeccColor
                    colorFondo = Split(colorZoom2, ", ")

                    dgv.BackgroundColor = Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))

                    colorFondo = Split(colorZoom1, ", ")

                    dgv.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))

                    'ColorSelacionFila
                    colorFondo = Split(colorZoom3, ", ")

                    dgv.DefaultCellStyle.SelectionBackColor = Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))
                    dgv.DefaultCellStyle.SelectionForeColor = Color.Black


                ElseIf TypeOf (c) Is MonthCalendar Then
                    Dim calendario As MonthCalendar
                    calendario = c

                    colorFondo = Split(colorTextBox, ", ")
                    calendario.BackColor = System.Drawing.Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))
                    colorFondo = Split(Color_Barras, ", ")
                    calendario.TitleBackColor = System.Drawing.Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))

                ElseIf TypeOf (c) Is PictureBox Then
                    c.BackColor = System.Drawing.Color.Transparent


                Else
                    'Colorear Button
                    If colorFondo IsNot Nothing Then c.BackColor = Color.FromArgb(colorFondo(0), colorFondo(1), colorFondo(2))
                    If TypeOf (c) Is Button Then
                        Dim boton As Button
                        boton = c
                        boton.FlatAppearance.BorderColor = Color.FromArgb(colorBorde(0), colorBorde(1), colorBorde(2))
                    End If

                End If

                If TypeOf (c) Is PictureBox Then
                    If c.Name = "Bandera" Then
                        Dim Bandera As PictureBox = c
                        Dim NewCon As New ConexionNet(_conexion)
                        Bandera.Image = Nothing
                        Dim reader As OleDbDataReader = NewCon.ConsultaBD("Select bandera from configuracionregional")
                        If reader.Read Then

                            If IO.File.Exists(Application.StartupPath & "\fotos\banderas\" & reader("Bandera")) Then
                                Bandera.Load(Application.StartupPath & "\fotos\banderas\" & reader("Bandera"))
                            End If

                        End If
                        reader.Close()
                    End If
                End If

            End If


            If _CargaTextos Then
                Me.AddCadenaTextos(c)
            End If
            On Error GoTo 0

        Next
    End Sub

    ''' <summary>
    ''' Moves this terminal to the next colour scheme, wrapping after the highest id_color in
    ''' Colores; it only updates Opciones_terminal, and the form changes when ColorearFormulario
    ''' runs again. Example: current 3 with maximum 5 stores 4; current 5 resets to 0 and stores 1.
    ''' </summary>
    Public Sub AumentarIndicecol()
        Dim Sql As String
        Dim comando As New OleDbCommand
        Dim reader As OleDbDataReader = Nothing
        ' With no readable maximum, total stays 1, so any current index of 1 or more wraps and 1
        ' is stored.
        Dim total As Integer = 1
        Dim actual As Integer
        actual = ObtenerIndicecol()

        Try

            Sql = "Select max(Id_color) as maximo from colores"
            comando = New OleDbCommand(Sql, _conexion)
            reader = comando.ExecuteReader

            If reader.Read Then
                total = reader.GetValue(0)
            End If

            If actual >= total Then
                actual = 0
            End If

            ' The new index is an Integer concatenated as digits, while the identifier is passed
            ' as a positional parameter.
            Sql = "update Opciones_terminal set id_color = " & actual + 1 & " where identificador like ?"
            comando = New OleDbCommand(Sql, _conexion)
            comando.Parameters.AddWithValue("identificador", _disco & _proc)
            comando.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        If Not comando Is Nothing Then comando.Dispose()

        If Not reader Is Nothing Then reader.Close()

    End Sub
#End Region

#Region "Funciones Privadas"
    ''' <summary>
    ''' Controls with these names add no caption; grids contribute their non-empty column headers
    ''' instead of their own Text.
    ''' </summary>
    Private Sub AddCadenaTextos(ByVal ctl As Control)
        If ctl.Name = "ct_Peluqueria" Or ctl.Name = "ct_Estetica" Or ctl.Name = "ct_Drogueria" Or
            ctl.Name = "ct_Spa" Or ctl.Name = "ct_Clinicas" Or ctl.Name = "ct_supermercado" Or
            ctl.Name = "ct_Panaderia" Or ctl.Name = "ct_zapateria" Or ctl.Name = "ct_tpvTallaColor" Or ctl.Name = "ct_tpvPeluqueria" Or ctl.Name = "ct_textil" Then

        Else
            If TypeOf (ctl) Is DataGridView Then
                Dim dg As New DataGridView
                Dim col As DataGridViewColumn

                dg = ctl
                For Each col In dg.Columns
                    If col.HeaderText.Length > 0 Then
                        Me.AddCadena(col.HeaderText)
                    End If
                Next
            Else
                If ctl.Text.Length > 0 Then
                    Me.AddCadena(ctl.Text)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps texts longer than one character that contain at least one letter a to z after
    ''' lowercasing; "12" and "%" are dropped and "Total" is kept. Letters outside a to z, such as
    ''' "ñ", do not count, and duplicates are kept here because the database lookup later filters
    ''' them.
    ''' </summary>
    Private Sub AddCadena(ByVal texto As String)

        If texto.Length > 1 Then

            Dim reg As New Regex("[a-z]")

            Dim coincidencias As MatchCollection

            coincidencias = reg.Matches(LCase(texto))
            If coincidencias.Count > 0 Then
                cadenaTextos.Add(texto)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Inserts each collected caption missing from traducciones, numbering new rows from the
    ''' current maximum identifier plus one, or from 1 when the table is empty. Example: maximum 40
    ''' and new captions "Cliente" and "Total" give rows 41 and 42. A duplicate in the list is found
    ''' by the lookup after its first insert, so it is written only once.
    ''' </summary>
    Private Sub CargarCadenaTextos()
        ' A failing lookup or insert skips that statement and processing continues with the
        ' following statements and captions.
        On Error Resume Next
        Dim identificador As Long = 1
        Dim NewCon As New ConexionNet(_conexion)

        Dim reader As OleDbDataReader = NewCon.ConsultaBD("Select max(identificador) as maximo from traducciones")

        If reader.Read Then
            identificador = IIf(IsDBNull(reader("maximo")), 0, reader("maximo")) + 1
        End If

        reader.Close()

        For Each cadena As String In cadenaTextos

            If cadena.Length > 1 Then
                ' Truncation happens before line breaks are replaced, so the stored text is at
                ' most 255 characters.
                If cadena.Length > 255 Then
                    cadena = cadena.Substring(0, 255)
                End If

                If cadena.Contains(vbCrLf) Then
                    cadena = cadena.Replace(vbCrLf, " ")
                End If

                ' The lookup uses the already trimmed and joined text, so it matches exactly what
                ' would be inserted.
                reader = NewCon.ConsultaBD("Select * from traducciones where caption = '" & Replace(cadena, "'", "''") & "'")

                If Not reader.Read Then
                    reader.Close()
                    NewCon.GrabacionBD("Insert into traducciones (identificador,caption) values (" & identificador & ",'" & Replace(cadena, "'", "''") & "')")
                    identificador = identificador + 1
                Else
                    reader.Close()
                End If
            End If
        Next

        ' Set even when some inserts failed, so this instance does not collect or write captions
        ' again.
        _CargaTextos = False

        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Returns True, which keeps caption collection enabled for every new instance.
    ''' </summary>
    Private Function ComprobarCargaTextos() As Boolean
        Dim resultado As Boolean = True
        Return resultado
    End Function

#End Region

End Class
