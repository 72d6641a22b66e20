Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.IO
Imports System.Text.RegularExpressions
''' <summary>
''' Wraps one open OleDb connection and turns pipe-separated "field=value" strings into INSERT and
''' UPDATE statements, and builds DELETE statements from a table name and condition. It runs them on
''' that connection and, when Migracion is set and the write returns a non-negative count, appends
''' the statement to a .sql file beside the assembly. Updates can first record an audit row in
''' Incidencias.
''' </summary>
Public Class ConexionNet
    ''' <summary>
    ''' Connection used by every query, adapter and reader in the class; it is set once by the
    ''' constructor and is expected to be open already.
    ''' </summary>
    Public Property _conexion() As OleDbConnection

    ''' <summary>
    ''' Captured once from the current thread culture at construction; the Double branches of the
    ''' value builders use it to rewrite numbers into dot-decimal form.
    ''' </summary>
    Dim separadorDecimal As String
    ''' <summary>
    ''' When true, ConsultaBD, ConsultaBD_DataTable and GrabacionBD rewrite Access-style syntax
    ''' before executing.
    ''' </summary>
    Dim bdAzure As Boolean = False

    Public Sub New(Conexion As OleDbConnection)
        _conexion = Conexion
        separadorDecimal = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator

        ' The test is case-insensitive through LCase, so "Server=" or "tcp:" anywhere in the
        ' string sets the flag. The Access strings built by the two factory methods contain
        ' neither, so those connections keep the flag false.
        If LCase(Conexion.ConnectionString).Contains("tcp:") Or LCase(Conexion.ConnectionString).Contains("server") Then
            bdAzure = True
        End If
       
    End Sub

    ' Devuelve Nothing en caso de no ser posible abrir la conexion
    Public Shared Function AbrirConexion() As ConexionNet
        ' The name is fixed, so the length check always passes and the file opened is
        ' StartupPath\hosteleria.mdb.
        Dim tipoPrograma As String = "hosteleria"
        Dim cadenaConexion As String = ""
        If tipoPrograma.Length > 0 Then
            cadenaConexion = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Application.StartupPath & "\" & tipoPrograma & ".mdb;Jet OLEDB:Database Password=<DB_PASSWORD>;"
            Dim conexion As OleDbConnection = New OleDbConnection(cadenaConexion)
            Try
                conexion.Open()
                Return New ConexionNet(conexion)
            Catch ex As Exception
                ' The same message is shown for any failure to open, and the function then falls
                ' through to return Nothing.
                MsgBox("Tiene que instalar el framework 4.0")
            End Try
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Opens StartupPath\&lt;tipoPrograma&gt;.ACCDB with no password. An empty name returns Nothing
    ''' without any message, and an open failure shows the exception text and returns Nothing. A
    ''' Nothing argument throws at the Length check.
    ''' </summary>
    Public Shared Function AbrirConexionXTipoPrograma(ByVal tipoPrograma As String) As ConexionNet
        Dim cadenaConexion As String = ""
        If tipoPrograma.Length > 0 Then
            cadenaConexion = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Application.StartupPath & "\" & tipoPrograma & ".ACCDB;"
            Dim conexion As OleDbConnection = New OleDbConnection(cadenaConexion)
            Try
                conexion.Open()
                Return New ConexionNet(conexion)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Returns a reader bound to the shared connection, or Nothing if execution fails. An
    ''' OleDbException is swallowed silently, while other exceptions show a message box. The caller
    ''' must close the reader, as HayCambiosEnCampos does, before the connection can run another
    ''' command.
    ''' </summary>
    Function ConsultaBD(consulta As String) As OleDbDataReader
        Dim oleDbComm As OleDbCommand
        Dim oleDbRead As OleDbDataReader
        oleDbRead = Nothing

        ' Converts Access syntax for a server database: # date delimiters become quotes, &
        ' concatenation becomes +, and the words false/true become 0/1. The regex has no word
        ' boundaries, so the words are replaced anywhere, including inside literals or names (e.g.
        ' "IsTrueX" becomes "Is1X").
        If bdAzure Then
            consulta = consulta.Replace("#", "'")
            consulta = consulta.Replace("&", "+")
            consulta = Regex.Replace(consulta, "false", "0", RegexOptions.IgnoreCase)
            consulta = Regex.Replace(consulta, "true", "1", RegexOptions.IgnoreCase)
        End If

        ' Creating a command before the Try gives the Dispose check below an object even when the
        ' constructor inside the Try throws.
        oleDbComm = New OleDbCommand

        Try
            oleDbComm = New OleDbCommand(consulta, _conexion)
            oleDbRead = oleDbComm.ExecuteReader
        Catch ex As OleDbException
        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try
        ' The command is disposed on both the success and the failure path; the reader is returned
        ' to the caller unchanged.
        If Not (oleDbComm Is Nothing) Then
            oleDbComm.Dispose()
        End If

        Return oleDbRead

    End Function

    ''' <summary>
    ''' Fills a disconnected DataTable with the same syntax rewrites as ConsultaBD. Every exception
    ''' is swallowed without a message, so a failed query yields an empty or partly filled table
    ''' instead of an error.
    ''' </summary>
    Function ConsultaBD_DataTable(consulta As String) As DataTable
        Dim ds As DataTable = Nothing
        If bdAzure Then
            consulta = consulta.Replace("#", "'")
            consulta = consulta.Replace("&", "+")
            consulta = Regex.Replace(consulta, "false", "0", RegexOptions.IgnoreCase)
            consulta = Regex.Replace(consulta, "true", "1", RegexOptions.IgnoreCase)
        End If

        Try
            Dim da As OleDbDataAdapter = New OleDbDataAdapter(consulta, _conexion)
            ds = New DataTable
            da.Fill(ds)
        Catch ex As OleDbException
        Catch ex As Exception
        End Try

        Return ds

    End Function
    ''' <summary>
    ''' Returns the row count from ExecuteNonQuery, or -1 on any exception. Insert, Update and
    ''' Delete treat any value of 0 or more as success, so a statement that affects no rows still
    ''' counts as done for migration logging.
    ''' </summary>
    Function GrabacionBD(consulta As String) As Integer


        Dim oleDbComm As OleDbCommand
        Dim resultado As Integer = -1

        oleDbComm = New OleDbCommand

        If bdAzure Then
            consulta = consulta.Replace("#", "'")
            consulta = consulta.Replace("&", "+")
            consulta = Regex.Replace(consulta, "false", "0", RegexOptions.IgnoreCase)
            consulta = Regex.Replace(consulta, "true", "1", RegexOptions.IgnoreCase)
        End If

        Try
            oleDbComm = New OleDbCommand(consulta, _conexion)

            resultado = oleDbComm.ExecuteNonQuery

        Catch ex As OleDbException
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        If Not (oleDbComm Is Nothing) Then
            oleDbComm.Dispose()
        End If

        Return resultado
    End Function
    ''' <summary>
    ''' Expects "Campo1=valor1|Campo2=valor2|" with a trailing pipe. Both loops stop at UBound-1, so
    ''' the last split element is never read. Example: "Nombre=Ana|Edad=30|" splits into three
    ''' pieces with UBound 2, and only indexes 0 and 1 are used.
    ''' </summary>
    Sub Insert_BD_Local(Tabla As String, Campos_Valores As String, tienda As String, Migracion As Boolean, Optional condicion As String = "")
        ' Los campos Campos_Valores son Campo1=valor1|Campo2=Valor2..
        Dim orden As Integer
        Dim vCampos_Valores As String() = Split(Campos_Valores, "|")
        Dim vCampos() As String
        Dim vValores() As String
        Dim lineaCampos As String = "("
        Dim lineaValores As String
        Dim Consulta As String

        ' A piece without "=" came from a pipe inside the previous value, so it is glued back onto
        ' that piece without the pipe and then blanked. Example: "Nota=a|b|Edad=3|" becomes
        ' "Nota=ab", "", "Edad=3". The first piece must contain "=", otherwise index -1 is
        ' touched.
        For orden = 0 To UBound(vCampos_Valores) - 1
            If InStr(vCampos_Valores(orden), "=") = 0 Then
                vCampos_Valores(orden - 1) = vCampos_Valores(orden - 1) & vCampos_Valores(orden)
                vCampos_Valores(orden) = ""
            End If
        Next

        ' Slots left blank by the merge stay Nothing in vCampos. VB compares Nothing equal to "",
        ' so the value builder skips them.
        ReDim vCampos(UBound(vCampos_Valores))
        ReDim vValores(UBound(vCampos_Valores))

        For orden = 0 To UBound(vCampos_Valores) - 1
            If vCampos_Valores(orden) <> "" Then
                ' Only the first two parts of the split on "=" are used, so a value containing "="
                ' is cut at the second one: "Obs=a=b" yields "a".
                vCampos(orden) = Split(vCampos_Valores(orden), "=")(0)
                vValores(orden) = Replace(Split(vCampos_Valores(orden), "=")(1), "|", " ")

                ' The piece at index UBound-1 closes the field list and, when tienda is given,
                ' adds the tienda column. Example with two fields: "(Nombre, " then "(Nombre,
                ' Edad, tienda) ".
                If orden < UBound(vCampos_Valores) - 1 Then
                    lineaCampos = lineaCampos & vCampos(orden) & ", "
                Else
                    If tienda.Length > 0 Then
                        lineaCampos = lineaCampos & vCampos(orden) & ", " & "tienda) "
                    Else
                        lineaCampos = lineaCampos & vCampos(orden) & ")"
                    End If
                End If
            End If

        Next

        ' Quoting of each value depends on the table's column types, looked up inside
        ' ConstructorCadenaValores.
        lineaValores = ConstructorCadenaValores(Tabla, vCampos, vValores)

        If lineaValores.Length > 0 Then
            If tienda.Length > 0 Then
                ' Drops the closing parenthesis so the tienda literal lands inside the list in the
                ' same position as the tienda column. Example: "('Ana', 30)" becomes "('Ana', 30,
                ' 'T1')".
                lineaValores = Mid(lineaValores, 1, Len(lineaValores) - 1)
                lineaValores = lineaValores & ", '" & tienda & "')"
            End If
            Consulta = "Insert into " & Tabla & " " & lineaCampos & " values " & lineaValores

            ' GrabacionBD is the first operand, so the write always runs. The statement is logged
            ' for migration only when Migracion is true and the write returned 0 or more.
            If GrabacionBD(Consulta) >= 0 And Migracion Then
                GenerarLineaSql(Consulta, tienda)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Parses Campos_Valores exactly like Insert_BD_Local and issues "Update Tabla set a=1, b='x'[,
    ''' tienda='..'][ where condicion]". The optional incidence parameters are passed through to
    ''' GenerarIncidencia.
    ''' </summary>
    Sub Update_BD_Local(Tabla As String, Campos_Valores As String, tienda As String, Migracion As Boolean, Optional condicion As String = "", Optional GeneraIncidencia As Boolean = False, _
    Optional CodIncidencia As String = "", Optional DetalleModificacion As String = "", Optional textolibreincidencia As String = "", Optional codEmpleado_autor As Long = -1)
        Dim orden As Integer
        Dim vCampos_Valores As String() = Split(Campos_Valores, "|")
        Dim vCampos() As String
        Dim vValores() As String
        Dim Consulta As String
        Dim lineaCampos As String = "("

        For orden = 0 To UBound(vCampos_Valores) - 1
            If InStr(vCampos_Valores(orden), "=") = 0 Then
                vCampos_Valores(orden - 1) = vCampos_Valores(orden - 1) & vCampos_Valores(orden)
                vCampos_Valores(orden) = ""
            End If
        Next

        ReDim vCampos(UBound(vCampos_Valores))
        ReDim vValores(UBound(vCampos_Valores))

        For orden = 0 To UBound(vCampos_Valores) - 1
            If vCampos_Valores(orden) <> "" Then
                vCampos(orden) = Split(vCampos_Valores(orden), "=")(0)
                vValores(orden) = Replace(Split(vCampos_Valores(orden), "=")(1), "|", " ")

                If orden < UBound(vCampos_Valores) - 1 Then
                    lineaCampos = lineaCampos & vCampos(orden) & ", "
                Else
                    lineaCampos = lineaCampos & vCampos(orden) & ") "
                End If

            End If

        Next

        Dim lineaValores As String

        ' Yields the SET list of name=value pairs. GenerarIncidencia also reads this list to find
        ' the new values of the watched fields.
        lineaValores = ConstructorCadenaValoresUpdate(Tabla, vCampos, vValores)

        If tienda.Length > 0 Then
            lineaValores = lineaValores & ", tienda='" & tienda & "'"
        End If

        ' An empty condition produces an UPDATE with no WHERE clause, which touches every row of
        ' the table.
        If condicion = "" Then
            Consulta = "Update " & Tabla & " set " & lineaValores
        Else
            Consulta = "Update " & Tabla & " set " & lineaValores & " where " & condicion
        End If

        ' Must run before GrabacionBD. GenerarIncidencia reads the current row and compares it
        ' with the new values; after the update both would match and no incidence would be
        ' written.
        If GeneraIncidencia Then
            GenerarIncidencia(Tabla, condicion, lineaValores, DetalleModificacion, CodIncidencia, codEmpleado_autor, textolibreincidencia)
        End If

        If GrabacionBD(Consulta) >= 0 And Migracion Then
            GenerarLineaSql(Consulta, tienda)
        End If

    End Sub

    ''' <summary>
    ''' An empty condition deletes every row. Here tienda only selects which .sql file receives the
    ''' migration line.
    ''' </summary>
    Sub Delete_BD_Local(Tabla As String, tienda As String, Migracion As Boolean, Optional condicion As String = "")
        Dim Consulta As String

        If condicion = "" Then
            Consulta = "Delete from " & Tabla
        Else
            Consulta = "Delete from " & Tabla & " where " & condicion
        End If

        If GrabacionBD(Consulta) >= 0 And Migracion Then
            GenerarLineaSql(Consulta, tienda)
        End If

    End Sub

    ''' <summary>
    ''' Reads one row with "Select top 1 *" only to get the table's column schema, then renders each
    ''' value according to its column type. A field name the table lacks gives a missing column, so
    ''' reading DataType throws. This method does not catch that, and the exception reaches the
    ''' caller before anything is written.
    ''' </summary>
    Private Function ConstructorCadenaValores(Tabla As String, campos() As String, valores() As String) As String
        Dim lineaValores, valoresTmp As String
        Dim i As Integer
        Dim dsTmp As New DataSet
        Dim adaptadorTmp As OleDbDataAdapter

        lineaValores = ""
        valoresTmp = ""

        adaptadorTmp = New OleDbDataAdapter("Select top 1 * from " & Tabla, _conexion)
        dsTmp.Reset()
        adaptadorTmp.Fill(dsTmp, "tabla")

        ' Stops at UBound-1, matching the parse loops, so the unused last slot is excluded.
        For i = 0 To UBound(campos) - 1
            If campos(i) <> "" Then
                If valores(i) Is Nothing Then
                Else
                    ' Single quotes become an acute accent so they cannot end the literal:
                    ' "O'Neil" is stored as "O´Neil".
                    If valores(i).Contains("'") Then
                        valores(i) = valores(i).Replace("'", "´")
                    End If
                End If

                ' Integer types are emitted bare, Double is normalised, and Boolean turns an empty
                ' value into 0. DateTime, Byte, String and any other type are wrapped in single
                ' quotes.
                Select Case dsTmp.Tables("tabla").Columns(campos(i)).DataType.ToString
                    Case "System.Int32"
                        valoresTmp = valoresTmp & valores(i) & ", "
                    Case "System.Int16"
                        valoresTmp = valoresTmp & valores(i) & ", "
                    Case "System.Int64"
                        valoresTmp = valoresTmp & valores(i) & ", "
                    Case "System.Integer"
                        valoresTmp = valoresTmp & valores(i) & ", "
                    Case "System.Double"
                        Dim dato As String = valores(i)
                        ' With a comma culture, "1.234,5" loses the thousands dots to become
                        ' "1234,5", then its comma becomes a dot, giving "1234.5". With a dot
                        ' culture, "1,234.5" loses the commas, giving "1234.5".
                        If separadorDecimal = "," Then
                            dato = dato.Replace(".", "")
                            dato = dato.Replace(",", ".")
                        Else
                            dato = dato.Replace(",", "")
                        End If
                        valoresTmp = valoresTmp & dato & ", "
                    Case "System.Boolean" 'Si alguno de los campos es boolean en la base de datos el valor en la CADENA tiene que ser un 1 o un 0 
                        ' A non-empty value is inserted verbatim, so the caller must pass
                        ' something the database accepts as a boolean, such as 1 or 0.
                        valoresTmp = valoresTmp & IIf(valores(i).Length = 0, 0, valores(i)) & ", "
                    Case "System.DateTime"
                        valoresTmp = valoresTmp & "'" & valores(i) & "', "
                    Case "System.Byte" 'Si se pasa una fecha null hay que ponerlo bien. Device lo pasa mal
                        valoresTmp = valoresTmp & "'" & valores(i) & "', "
                    Case "System.String"
                        valoresTmp = valoresTmp & "'" & valores(i) & "', "
                    Case Else
                        valoresTmp = valoresTmp & "'" & valores(i) & "', " 'No se esta identificando como String, está con los signos de interrogación
                End Select
            End If
        Next

        ' Removes the trailing ", ". At least one field must have been added, because with an
        ' empty string the length passed to Mid would be -2.
        valoresTmp = Mid(valoresTmp, 1, Len(valoresTmp) - 2)
        valoresTmp = "(" & valoresTmp & ")"
        lineaValores = valoresTmp

        Return lineaValores
    End Function

    ''' <summary>
    ''' Uses the same type mapping as ConstructorCadenaValores, but emits "campo=valor" pairs
    ''' without surrounding parentheses for use after SET.
    ''' </summary>
    Private Function ConstructorCadenaValoresUpdate(Tabla As String, campos() As String, valores() As String) As String
        Dim i As Integer
        Dim dsTmp As New DataSet
        Dim adaptadorTmp As OleDbDataAdapter
        Dim lineaValores As String
        Dim valoresTmp As String


        lineaValores = ""
        valoresTmp = ""

        adaptadorTmp = New OleDbDataAdapter("Select top 1 * from " & Tabla, _conexion)
        dsTmp.Reset()
        adaptadorTmp.Fill(dsTmp, "tabla")

        For i = 0 To UBound(campos) - 1
            If campos(i) <> "" Then
                If valores(i) Is Nothing Then
                Else
                    If valores(i).Contains("'") Then
                        valores(i) = valores(i).Replace("'", "´")
                    End If
                End If

                Select Case dsTmp.Tables("tabla").Columns(campos(i)).DataType.ToString
                    Case "System.Int32"
                        valoresTmp = valoresTmp & campos(i) & "=" & valores(i) & ", "
                    Case "System.Int16"
                        valoresTmp = valoresTmp & campos(i) & "=" & valores(i) & ", "
                    Case "System.Int64"
                        valoresTmp = valoresTmp & campos(i) & "=" & valores(i) & ", "
                    Case "System.Integer"
                        valoresTmp = valoresTmp & campos(i) & "=" & valores(i) & ", "
                    Case "System.Double"
                        Dim dato As String = valores(i)
                        If separadorDecimal = "," Then
                            dato = dato.Replace(".", "")
                            dato = dato.Replace(",", ".")
                        Else
                            dato = dato.Replace(",", "")
                        End If
                        valoresTmp = valoresTmp & campos(i) & "=" & dato & ", "
                    Case "System.Boolean" 'Si alguno de los campos es boolean en la base de datos el valor en la CADENA tiene que ser un 1 o un 0 
                        valoresTmp = valoresTmp & campos(i) & "=" & IIf(valores(i).Length = 0, 0, valores(i)) & ", "
                    Case "System.DateTime"
                        valoresTmp = valoresTmp & campos(i) & "='" & valores(i) & "', "
                    Case "System.Byte" 'Si se pasa una fecha null hay que ponerlo bien. Device lo pasa mal
                        valoresTmp = valoresTmp & campos(i) & "='" & valores(i) & "', "
                    Case "System.String"
                        valoresTmp = valoresTmp & campos(i) & "='" & valores(i) & "', "
                    Case Else
                        valoresTmp = valoresTmp & campos(i) & "='" & valores(i) & "', " 'No se esta identificando como String, está con los signos de interrogación
                End Select
            End If
        Next


        ' Removes the trailing ", "; the same rule applies that at least one field must have been
        ' added.
        valoresTmp = Mid(valoresTmp, 1, Len(valoresTmp) - 2)
        lineaValores = valoresTmp

        Return lineaValores
    End Function
    ''' <summary>
    ''' Writes an audit row to Incidencias, with date and time as short strings in the current
    ''' culture. With an empty DetalleModificacion, the row is always written with blank Dato
    ''' columns. Otherwise DetalleModificacion must hold "campo1|campo2|campo3", with at least two
    ''' pipes or index 2 throws. Empty second or third names are allowed: "Precio||" watches only
    ''' Precio.
    ''' </summary>
    Sub GenerarIncidencia(Tabla As String, condicion As String, cadenaValores As String, DetalleModificacion As String, codigoIncidencia As String, codEmpleado_Autor As Long, Optional textolibreincidencia As String = "")
        Dim cadena As String = ""
        Dim ValorNuevo1 As String = ""
        Dim ValorAnterior1 As String = ""
        Dim ValorNuevo2 As String = ""
        Dim ValorAnterior2 As String = ""
        Dim ValorNuevo3 As String = ""
        Dim ValorAnterior3 As String = ""

        '' 1º verificar que existe el registro
        ' Si existe el registro momento verificar que hay cambios 
        ' anotar en incidencias y actualizar
        ' Si no hay cambios sigo
        ' Si no existe el registro crear incidencia y seguir
        Dim DetalleModificacion1 As String = ""
        Dim DetalleModificacion2 As String = ""
        Dim DetalleModificacion3 As String = ""

        cadena = ""

        If DetalleModificacion = "" Then ' Esto es que he venido de una borradura
            ' Quotes in the condition and free text are doubled so they stay inside their
            ' literals. codigoIncidencia and codEmpleado_Autor are concatenated unquoted, so
            ' codigoIncidencia must already be valid numeric SQL text.
            cadena = "Insert into Incidencias (Fecha,Hora,Cod_Incidencia,Tabla,CodTabla,Dato1,Dato1_Anterior,Dato1_Nuevo,Dato2,Dato2_Anterior,Dato2_Nuevo,Dato3,Dato3_Anterior,Dato3_Nuevo,TextoLibreIncidencia, codEmpleado_Autor) values ('" _
                    & System.DateTime.Now.ToShortDateString & "', '" & System.DateTime.Now.ToShortTimeString & "', " & codigoIncidencia & ", '" & Tabla & "', '" & Replace(condicion, "'", "''") & "', '','','', '','','', '','','','" & Replace(textolibreincidencia, "'", "''") & "'," & codEmpleado_Autor & ")"
            ' The result is not checked. The statement goes through GrabacionBD, so the server
            ' syntax rewrites apply to it too.
            GrabacionBD(cadena)
        Else
            DetalleModificacion1 = Split(DetalleModificacion, "|")(0)
            DetalleModificacion2 = Split(DetalleModificacion, "|")(1)
            DetalleModificacion3 = Split(DetalleModificacion, "|")(2)

            '' 1º verificar que existe el registro
            ' Si hay cambios anotar en incidencias y actualizar
            If HayCambiosEnCampos(Tabla, condicion, cadenaValores, DetalleModificacion1, ValorAnterior1, ValorNuevo1, DetalleModificacion2, ValorAnterior2, ValorNuevo2, DetalleModificacion3, ValorAnterior3, ValorNuevo3) Then
                cadena = "Insert into Incidencias (Fecha,Hora,Cod_Incidencia,Tabla,CodTabla,Dato1,Dato1_Anterior,Dato1_Nuevo,Dato2,Dato2_Anterior,Dato2_Nuevo,Dato3,Dato3_Anterior,Dato3_Nuevo,TextoLibreIncidencia, codEmpleado_Autor) " & _
                "values ('" _
                    & System.DateTime.Now.ToShortDateString & "', '" & System.DateTime.Now.ToShortTimeString & "', " & codigoIncidencia & ", '" & Tabla & "', '" & Replace(condicion, "'", "''") & "', '" & DetalleModificacion1 & "','" & ValorAnterior1 & "','" & ValorNuevo1 & "', '" & DetalleModificacion2 & "','" & ValorAnterior2 & "','" & ValorNuevo2 & "', '" & DetalleModificacion3 & "','" & ValorAnterior3 & "','" & ValorNuevo3 & "','" & Replace(textolibreincidencia, "'", "''") & "'," & codEmpleado_Autor & ")"

                GrabacionBD(cadena)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Selects the up to three watched columns from the rows matching condicion and compares the
    ''' first row with the new values taken from cadenaValores. It fills the ByRef old and new
    ''' values for each field that differs and returns True if any differ. A missing row or a failed
    ''' query returns False with the outputs untouched.
    ''' </summary>
    Private Function HayCambiosEnCampos(Tabla As String, condicion As String, cadenaValores As String, DetalleModificacion1 As String, ByRef ValorAnterior1 As String, ByRef ValorNuevo1 As String, DetalleModificacion2 As String, ByRef ValorAnterior2 As String, ByRef ValorNuevo2 As String, DetalleModificacion3 As String, ByRef ValorAnterior3 As String, ByRef ValorNuevo3 As String) As Boolean
        ' Hay cambios
        Dim valorCampo As String
        Dim cadena As String = "Select " & DetalleModificacion1
        Dim dr As OleDbDataReader
        Dim cambio As Boolean = False

        If DetalleModificacion2 <> "" Then
            cadena = cadena & ", " & DetalleModificacion2
        End If

        If DetalleModificacion3 <> "" Then
            cadena = cadena & ", " & DetalleModificacion3
        End If

        ' VERIFICAR SI EXISTE EL REGISTRO (SI !)
        '   lo actualizo (no hay en incidencia) (ya se está actualizando porque uno de los datos es la fecha) (no es mi caso)
        '   seguir
        ' SI NO EXISTE CREAR EL REGISTRO DE INCIDENCIA Y EL REGISTRO NUEVO
        '   crear incidencia
        '   seguir

        cadena = cadena & " from " & Tabla & " where " & condicion
        dr = ConsultaBD(cadena)

        If dr IsNot Nothing AndAlso dr.Read Then ' Existe 
            'VERIFICAR SI HAY CAMBIOS
            ' Si (diferentes)
            '     Anota la incidencia 
            '         (actualizo)
            '     Seguir
            ' No (iguales)
            '     seguir
            valorCampo = Valor(cadenaValores, DetalleModificacion1)

            On Error Resume Next
            Err.Clear()
            ' First compares the numeric form: Str$ always uses a dot and a leading space, which
            ' Trim removes. Example: a Double 12.5 gives " 12.5", then "12.5", which equals the
            ' Valor result "12.5" from the normalised Double, so there is no change. Both sides
            ' are upper-case, so text comparison ignores case.
            If Trim(UCase$(Str$(dr(0)))) = Trim(valorCampo) Then
            Else
                ValorAnterior1 = UCase$(Str$(dr(0)))
                ValorNuevo1 = valorCampo
                cambio = True
            End If

            ' Str$ raises an error for non-numeric values such as text, which sets Err.Number.
            ' This block then repeats the comparison using the raw upper-cased column value.
            If Err.Number <> 0 Then
                If Trim(UCase$(dr(0))) = Trim(valorCampo) Then
                Else
                    ValorAnterior1 = UCase$(dr(0))
                    ValorNuevo1 = valorCampo
                    cambio = True
                End If
            End If

            On Error GoTo 0

            ' The second and third watched fields are compared only when their names were given,
            ' and they use the same two-step numeric-then-raw comparison.
            If DetalleModificacion2 <> "" Then
                valorCampo = Valor(cadenaValores, DetalleModificacion2)

                On Error Resume Next
                Err.Clear()
                If Trim(UCase$(Str$(dr(1)))) = Trim(valorCampo) Then
                Else
                    ValorAnterior2 = UCase$(Str$(dr(1)))
                    ValorNuevo2 = valorCampo
                    cambio = True
                End If

                If Err.Number <> 0 Then
                    If Trim(UCase$(dr(1))) = Trim(valorCampo) Then
                    Else
                        ValorAnterior2 = UCase$(dr(1))
                        ValorNuevo2 = valorCampo
                        cambio = True
                    End If
                End If

                On Error GoTo 0
            End If

            If DetalleModificacion3 <> "" Then
                valorCampo = Valor(cadenaValores, DetalleModificacion3)

                On Error Resume Next
                Err.Clear()
                If Trim(UCase$(Str$(dr(2)))) = Trim(valorCampo) Then
                Else
                    ValorAnterior3 = UCase$(Str$(dr(2)))
                    ValorNuevo3 = valorCampo
                    cambio = True
                End If

                If Err.Number <> 0 Then
                    If Trim(UCase$(dr(2))) = Trim(Valor(cadenaValores, DetalleModificacion3)) Then
                    Else
                        ValorAnterior3 = UCase$(dr(2))
                        ValorNuevo3 = valorCampo
                        cambio = True
                    End If
                End If

                On Error GoTo 0
            End If
        Else
            ' Como el registro no existe (o no se ha podido leer), no genero incidencia
        End If
        ' Closing the reader frees the shared connection, so GenerarIncidencia can run its INSERT
        ' through GrabacionBD right after this returns.
        If dr IsNot Nothing Then dr.Close()

        ' Old values are read from the database and may contain quotes, so they are doubled for
        ' the Incidencias literal. New values come from the SET list, where the builders already
        ' replaced quotes with ´.
        ValorAnterior1 = Replace(ValorAnterior1, "'", "''")
        ValorAnterior2 = Replace(ValorAnterior2, "'", "''")
        ValorAnterior3 = Replace(ValorAnterior3, "'", "''")

        Return cambio
    End Function

    ''' <summary>
    ''' Splits the SET list on commas, finds the pair whose trimmed, upper-cased name equals the
    ''' upper-cased field, and returns its trimmed, upper-cased value with one leading and one
    ''' trailing quote removed. Example: "Precio=12.5, Nombre='Ana'" with "nombre" returns "ANA". A
    ''' text value containing a comma is cut at that comma, and a field that is not found returns
    ''' "".
    ''' </summary>
    Private Function Valor(cadenaValores As String, DetalleModificacion As String) As String
        Dim vCadena() As String
        Dim indice As Integer
        Dim salir As Boolean = False
        Dim resultado As String = ""

        vCadena = Split(cadenaValores, ",")

        indice = 0

        ' A list with a single pair skips the loop and checks index 0 directly, with the same
        ' extraction rules.
        If UBound(vCadena) > 0 Then
            Do While indice <= UBound(vCadena) And Not salir
                If Trim(UCase$(Split(vCadena(indice), "=")(0))) = UCase$(DetalleModificacion) Then
                    resultado = UCase$(Split(vCadena(indice), "=")(1))
                    resultado = Trim(resultado)
                    If Left(resultado, 1) = "'" Then
                        resultado = Mid(resultado, 2)
                    End If

                    If Right(resultado, 1) = "'" Then
                        resultado = Mid(resultado, 1, Len(resultado) - 1)
                    End If

                    salir = True
                Else
                    indice = indice + 1
                End If
            Loop

        Else
            If Trim(UCase$(Split(vCadena(indice), "=")(0))) = UCase$(DetalleModificacion) Then
                resultado = UCase$(Split(vCadena(indice), "=")(1))
                resultado = Trim(resultado)
                If Left(resultado, 1) = "'" Then
                    resultado = Mid(resultado, 2)
                End If
                If Right(resultado, 1) = "'" Then
                    resultado = Mid(resultado, 1, Len(resultado) - 1)
                End If
            End If
        End If

        Return resultado
    End Function

    ''' <summary>
    ''' Removes CRLF so each statement takes one line, then appends it to the first file that Dir
    ''' returns in the assembly directory. The pattern is "s_servidor*.sql" when tienda is
    ''' "Servidor", otherwise "t_*.sql". If no file matches, Dir returns "" and the path becomes the
    ''' directory itself, so opening the writer throws after the database write has already been
    ''' done.
    ''' </summary>
    Private Sub GenerarLineaSql(cadena As String, tienda As String)
        Dim directorio As String
        Dim fichero As String

        Dim ficheroTmp As String

        cadena = Replace(cadena, vbCrLf, "")

        directorio = AppPath()

        ficheroTmp = directorio


        If tienda = "Servidor" Then
            fichero = Dir(ficheroTmp + "\s_servidor*.sql", FileAttribute.Normal)
        Else
            fichero = Dir(ficheroTmp + "\t_*.sql", FileAttribute.Normal)
        End If
        Dim sw As StreamWriter
        sw = New StreamWriter(Path.Combine(ficheroTmp, fichero), True)
        sw.WriteLine(cadena)
        sw.Close()

    End Sub

    ''' <summary>
    ''' Takes the file name of the connection's DataSource up to its first dot and upper-cases it:
    ''' "C:\App\hosteleria.mdb" gives "HOSTELERIA".
    ''' </summary>
    Public Function obtenerNombreBD() As String
        Dim cadena As String = ""

        cadena = Split(Path.GetFileName(_conexion.DataSource), ".")(0)
        Return UCase(cadena)
    End Function
    ''' <summary>
    ''' Returns the directory of the assembly that called this method. Here that is the assembly
    ''' holding this class, so the .sql files sit beside this library, which may differ from
    ''' StartupPath where the database files are opened. With backSlash set, a trailing "\" is
    ''' appended; GenerarLineaSql leaves it off and supplies its own separator.
    ''' </summary>
    Private Function AppPath(Optional ByVal backSlash As Boolean = False) As String

        Dim path = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetCallingAssembly.Location)

        If backSlash Then
            path += "\"
        End If

        Return path
    End Function
End Class
