' Holds module-wide state and helpers that open SQL Server connections through OLE DB and run
' single non-query statements. AbrirConexion picks one of two connection strings by program code,
' while AbrirConexionAzureAndroid always uses the second. Both return Nothing when opening fails.
' Each Ejecutar function opens its own connection per call, runs the statement, and reports True
' only when at least one row was affected.
Imports ClasesNet
Module Principal

    Public con As OleDb.OleDbConnection
    Public bd As ConexionNet
    Public disco_num As String
    Public procesador As String


    ''' <summary>
    ''' Any code other than 1, including the default -1, selects the first connection string.
    ''' </summary>
    Function AbrirConexion(Optional codPrograma As Integer = -1) As OleDb.OleDbConnection
        Dim nueva_conexion As OleDb.OleDbConnection = Nothing
        Dim nombre_conexion As String
        nombre_conexion = "Provider=SQLOLEDB;Server=tcp:sqlserver-a.example,1433;Database=BDComandas;User ID=YOUR_USER_ID;Password=YOUR_PASSWORD;Trusted_Connection=False;Encrypt=True;Connection Timeout=30;"
        If codPrograma = 1 Then nombre_conexion = "Provider=SQLOLEDB;Server=tcp:sqlserver-b.example,1433;Database=BD2017;User ID=YOUR_USER_ID_2;Password=YOUR_PASSWORD_2;Trusted_Connection=False;Encrypt=True;Connection Timeout=30;"
        Try
            nueva_conexion = New OleDb.OleDbConnection(nombre_conexion)
            nueva_conexion.Open()
        Catch ex As Exception
            nueva_conexion = Nothing
        End Try
        Return nueva_conexion
    End Function

    Function AbrirConexionAzureAndroid() As OleDb.OleDbConnection
        Dim nueva_conexion As OleDb.OleDbConnection = Nothing
        Dim nombre_conexion As String
        nombre_conexion = "Provider=SQLOLEDB;Server=tcp:sqlserver-b.example,1433;Database=BD2017;User ID=YOUR_USER_ID_2;Password=YOUR_PASSWORD_2;Trusted_Connection=False;Encrypt=True;Connection Timeout=30;"

        Try
            nueva_conexion = New OleDb.OleDbConnection(nombre_conexion)
            nueva_conexion.Open()
        Catch ex As Exception
            nueva_conexion = Nothing
        End Try
        Return nueva_conexion
    End Function

    Public Function EjecutarConsulta(ByVal consulta As String) As Boolean
        Dim resuelto As Boolean
        ' This local con hides the module-level con, which this function leaves untouched.
        Dim con As OleDb.OleDbConnection = Nothing
        Try
            con = AbrirConexion()
            ' If AbrirConexion returned Nothing, this line throws, the Catch shows the exception
            ' text, and the function returns False.
            If con.State = ConnectionState.Open Then
                Dim cmd As New OleDb.OleDbCommand
                Dim consSql As String = ""
                consSql = consulta
                cmd = New OleDb.OleDbCommand(consSql, con)
                ' A statement that runs but affects zero rows, such as an UPDATE matching nothing,
                ' also yields False.
                If cmd.ExecuteNonQuery > 0 Then
                    resuelto = True
                End If
                cmd.Dispose()
            End If
            con.Close()
        Catch ex As Exception
            If con IsNot Nothing Then con.Close()
            MsgBox(ex.ToString)
        End Try
        Return resuelto
    End Function

    Public Function EjecutarConsultaLicencias(ByVal consulta As String) As Boolean
        Dim resuelto As Boolean
        ' Unlike EjecutarConsulta, errors here are swallowed without any message, leaving the
        ' result False.
        Try
            Dim con As OleDb.OleDbConnection = AbrirConexionAzureAndroid()
            If con.State = ConnectionState.Open Then
                Dim cmd As New OleDb.OleDbCommand
                Dim consSql As String = ""
                consSql = consulta
                cmd = New OleDb.OleDbCommand(consSql, con)
                If cmd.ExecuteNonQuery > 0 Then
                    resuelto = True
                End If
                cmd.Dispose()
            End If
            con.Close()
        Catch ex As Exception
        End Try
        Return resuelto
    End Function
End Module
