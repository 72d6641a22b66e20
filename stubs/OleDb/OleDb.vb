' Stand-in for the OLE DB provider (Access / SQL Server) over SQLite, for running on Linux under Mono.
' Mono's System.Data.OleDb throws NotImplementedException; these classes keep the names and the members
' that the programs call, and hand the work on to SQLite through Mono.Data.Sqlite:
'   Provider=Microsoft.ACE.OLEDB.12.0;Data Source=F   opens the SQLite file F ("\" read as "/"), which must exist.
'   Provider=SQLOLEDB;Server=...;Database=D           opens the SQLite file D.db in the program's folder, which
'                                                     must exist; the server is never contacted.
' SQL errors come out as OleDbException. A reader takes all its rows when the command runs, so a reader left
' open holds no lock on the file and other commands (writes to the same table too) can run meanwhile.
Imports System.Collections.Generic
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbException
        Inherits Global.System.Data.Common.DbException

        Friend Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class OleDbConnection
        Implements IDisposable

        Private ReadOnly _cadena As String
        Private ReadOnly _origen As String
        Private ReadOnly _fichero As String
        Friend Sqlite As SqliteConnection

        Public Sub New(connectionString As String)
            _cadena = connectionString
            Dim claves As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each parte In If(connectionString, "").Split(";"c)
                Dim igual = parte.IndexOf("="c)
                If igual > 0 Then claves(parte.Substring(0, igual).Trim()) = parte.Substring(igual + 1).Trim()
            Next
            Dim proveedor As String = Nothing
            claves.TryGetValue("Provider", proveedor)
            If If(proveedor, "").ToUpperInvariant().Contains("SQLOLEDB") Then
                Dim baseDatos As String = Nothing
                claves.TryGetValue("Server", _origen)
                claves.TryGetValue("Database", baseDatos)
                _fichero = Global.System.IO.Path.Combine(Global.System.Windows.Forms.Application.StartupPath, baseDatos & ".db")
            Else
                claves.TryGetValue("Data Source", _fichero)
                _fichero = If(_fichero, "").Replace("\"c, "/"c)
                _origen = _fichero
            End If
        End Sub

        Public ReadOnly Property ConnectionString As String
            Get
                Return _cadena
            End Get
        End Property

        ' Access: the database file (with "/"). SQL Server: the server named in the connection string.
        Public ReadOnly Property DataSource As String
            Get
                Return _origen
            End Get
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Sqlite Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Public Sub Open()
            If Sqlite IsNot Nothing Then Return
            If Not Global.System.IO.File.Exists(_fichero) Then
                Throw New OleDbException("Could not find file '" & _fichero & "'.", Nothing)
            End If
            Dim conexion As New SqliteConnection("Data Source=" & _fichero)
            Try
                conexion.Open()
                Using orden = conexion.CreateCommand()
                    ' Other connections (this program's or the other one's) may be writing the same file.
                    orden.CommandText = "PRAGMA busy_timeout = 10000"
                    orden.ExecuteNonQuery()
                End Using
            Catch ex As SqliteException
                conexion.Dispose()
                Throw New OleDbException(ex.Message, ex)
            End Try
            Sqlite = conexion
        End Sub

        Public Sub Close()
            If Sqlite Is Nothing Then Return
            Sqlite.Dispose()
            Sqlite = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Valores As New List(Of Object)

        ' OLE DB binds the "?" placeholders by position: the name given here is not used.
        Public Sub AddWithValue(parameterName As String, value As Object)
            ' AddWithValue is a Sub in this stub and returns nothing, while the public
            ' OleDbParameterCollection.AddWithValue returns the OleDbParameter it adds.
            Valores.Add(value)
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Private ReadOnly _texto As String
        Private ReadOnly _conexion As OleDbConnection
        Private ReadOnly _parametros As New OleDbParameterCollection

        ''' <summary>
        ''' The stub has no CommandText or Connection property to set afterwards, so a command built
        ''' with this constructor always throws InvalidOperationException when run; the public
        ''' OleDbCommand lets both be set later.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            _texto = cmdText
            _conexion = connection
        End Sub

        Public ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _parametros
            End Get
        End Property

        Public Function ExecuteReader() As OleDbDataReader
            Using orden = Preparar()
                Try
                    Using lector = orden.ExecuteReader()
                        Return New OleDbDataReader(lector)
                    End Using
                Catch ex As SqliteException
                    Throw New OleDbException(ex.Message, ex)
                End Try
            End Using
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using orden = Preparar()
                Try
                    Return orden.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw New OleDbException(ex.Message, ex)
                End Try
            End Using
        End Function

        ''' <summary>
        ''' Dispose does nothing here, whereas the public OleDbCommand releases the command; each
        ''' Execute method disposes its own SqliteCommand.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Function Preparar() As SqliteCommand
            If _conexion Is Nothing OrElse _conexion.Sqlite Is Nothing Then
                Throw New InvalidOperationException("ExecuteReader / ExecuteNonQuery: the connection is not open.")
            End If
            Dim orden = _conexion.Sqlite.CreateCommand()
            orden.CommandText = OleDbAccessSql.Traducir(_texto)
            For i = 0 To _parametros.Valores.Count - 1
                Dim parametro = orden.CreateParameter()
                parametro.ParameterName = "@p" & i
                parametro.Value = If(_parametros.Valores(i), DBNull.Value)
                orden.Parameters.Add(parametro)
            Next
            Return orden
        End Function
    End Class

    ''' <summary>
    ''' Unlike the public OleDbDataReader, this reader does not implement IDisposable, so it cannot
    ''' go in a Using block, and Close only sets a flag.
    ''' </summary>
    Public Class OleDbDataReader
        Friend ReadOnly Nombres As String()
        Friend ReadOnly Tipos As Type()
        Friend ReadOnly Filas As New List(Of Object())
        Private _fila As Integer = -1
        Private _cerrado As Boolean

        ' Reads every row now, each value as the .NET type of the column's declared type.
        Friend Sub New(lector As SqliteDataReader)
            Dim n = lector.FieldCount
            ReDim Nombres(n - 1)
            ReDim Tipos(n - 1)
            For i = 0 To n - 1
                Nombres(i) = lector.GetName(i)
                Tipos(i) = OleDbAccessSql.TipoDeclarado(lector.GetDataTypeName(i), lector.GetFieldType(i))
            Next
            While lector.Read()
                Dim fila(n - 1) As Object
                For i = 0 To n - 1
                    fila(i) = LeerValor(lector, i)
                Next
                Filas.Add(fila)
            End While
            For i = 0 To n - 1
                If Tipos(i) Is Nothing Then Tipos(i) = TipoDeValores(i)
                For Each fila In Filas
                    fila(i) = Convertir(fila(i), Tipos(i))
                Next
            Next
        End Sub

        Public ReadOnly Property FieldCount As Integer
            Get
                Return Nombres.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                For i = 0 To Nombres.Length - 1
                    If String.Equals(Nombres(i), name, StringComparison.OrdinalIgnoreCase) Then Return GetValue(i)
                Next
                Throw New IndexOutOfRangeException(name)
            End Get
        End Property

        Public Function Read() As Boolean
            If _cerrado Then Throw New InvalidOperationException("Invalid attempt to call Read when reader is closed.")
            If _fila < Filas.Count Then _fila += 1
            Return _fila < Filas.Count
        End Function

        Public Function GetValue(ordinal As Integer) As Object
            If _cerrado OrElse _fila < 0 OrElse _fila >= Filas.Count Then
                Throw New InvalidOperationException("No data exists for the row/column.")
            End If
            Return Filas(_fila)(ordinal)
        End Function

        Public Sub Close()
            _cerrado = True
        End Sub

        Private Shared Function LeerValor(lector As SqliteDataReader, i As Integer) As Object
            Try
                Return lector.GetValue(i)
            Catch ex As FormatException
                ' A date column holding text that is not ISO, e.g. "15/12/2026" as ToShortDateString writes it:
                ' read it as Access would have stored it, in the program's culture.
                Dim texto = lector.GetString(i)
                Dim fecha As Date
                If Date.TryParse(texto, CultureInfo.CurrentCulture, DateTimeStyles.None, fecha) OrElse
                   Date.TryParse(texto, CultureInfo.InvariantCulture, DateTimeStyles.None, fecha) Then Return fecha
                Return texto
            End Try
        End Function

        ' A column with no declared type (count(*), sum(...), a || b...) takes the type of its values.
        Private Function TipoDeValores(i As Integer) As Type
            Dim tipo As Type = Nothing
            For Each fila In Filas
                Dim valor = fila(i)
                If TypeOf valor Is Long Then
                    Dim largo = CLng(valor) < Integer.MinValue OrElse CLng(valor) > Integer.MaxValue
                    If tipo Is Nothing OrElse (tipo Is GetType(Integer) AndAlso largo) Then tipo = If(largo, GetType(Long), GetType(Integer))
                ElseIf Not TypeOf valor Is DBNull Then
                    If tipo Is Nothing OrElse tipo Is GetType(Integer) OrElse tipo Is GetType(Long) OrElse TypeOf valor Is String Then tipo = valor.GetType()
                End If
            Next
            Return If(tipo, GetType(Object))
        End Function

        Private Shared Function Convertir(valor As Object, tipo As Type) As Object
            If TypeOf valor Is DBNull OrElse tipo.IsInstanceOfType(valor) Then Return valor
            Try
                Return Convert.ChangeType(valor, tipo, CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return valor
            End Try
        End Function
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly _orden As OleDbCommand

        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            _orden = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        ' A new table gets the reader's columns, typed by their declared types even when no row comes back.
        Public Function Fill(dataTable As DataTable) As Integer
            Dim lector = _orden.ExecuteReader()
            ' Columns are added only to a table that has none. If the table already has columns,
            ' values go in by position, and a value not of its column's type becomes DBNull. The
            ' public adapter instead matches columns by name and adds any missing ones.
            If dataTable.Columns.Count = 0 Then
                For i = 0 To lector.FieldCount - 1
                    Dim nombre = lector.Nombres(i)
                    Dim n = 1
                    While dataTable.Columns.Contains(nombre)
                        nombre = lector.Nombres(i) & n
                        n += 1
                    End While
                    dataTable.Columns.Add(nombre, lector.Tipos(i))
                Next
            End If
            For Each fila In lector.Filas
                Dim valores = CType(fila.Clone(), Object())
                For i = 0 To Math.Min(valores.Length, dataTable.Columns.Count) - 1
                    If Not TypeOf valores(i) Is DBNull AndAlso Not dataTable.Columns(i).DataType.IsInstanceOfType(valores(i)) Then valores(i) = DBNull.Value
                Next
                dataTable.Rows.Add(valores)
            Next
            Return lector.Filas.Count
        End Function

        Public Function Fill(dataSet As DataSet, srcTable As String) As Integer
            If Not dataSet.Tables.Contains(srcTable) Then dataSet.Tables.Add(srcTable)
            Return Fill(dataSet.Tables(srcTable))
        End Function
    End Class

End Namespace
