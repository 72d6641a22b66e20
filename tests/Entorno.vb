Imports Mono.Data.Sqlite

''' <summary>
''' Datos de prueba: las bases de datos de los programas, hechas con los esquemas, en la carpeta
''' del programa (Application.StartupPath, la de las pruebas).
''' </summary>
Public Module Entorno

    Public ReadOnly Carpeta As String = Application.StartupPath

    ''' <summary>Vuelve a crear vacias hosteleria.mdb, Informes.mdb, BDComandas.db y BD2017.db.</summary>
    Public Sub BasesNuevas()
        For Each par As String In {"hosteleria.mdb:hosteleria", "Informes.mdb:Informes", "BDComandas.db:BDComandas", "BD2017.db:BD2017"}
            Dim archivo As String = Path.Combine(Carpeta, par.Split(":"c)(0))
            File.Delete(archivo)
            Ejecutar(archivo, File.ReadAllText(Path.Combine(Carpeta, "esquemas", par.Split(":"c)(1) & ".sql")))
        Next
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

End Module
