' Stand-in for the OLE DB provider (Access / SQL Server) over SQLite, for running on Linux under Mono:
' turns the Access SQL that the programs send into SQLite SQL with the same results, and maps the
' declared column types to the .NET types that Access gives.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class OleDbAccessSql

        ' Rewrites, never inside 'string' or "string" literals or [names]:
        '   ?                  -> @p0, @p1...            (parameters bound by position)
        '   #12/15/2026#       -> '15/12/2026'           (the date as ToShortDateString writes it, as the code stores dates)
        '   True / False       -> 1 / 0
        '   SELECT TOP n ...   -> SELECT ... LIMIT n
        '   a & b              -> ifnull(a,'') || ifnull(b,'')   (Access joins Null as "")
        '   a + 'x' + b        -> a || 'x' || b          (a chain of + holding a string literal joins strings)
        Friend Shared Function Traducir(sql As String) As String
            Dim t = Trocear(If(sql, ""))
            Dim antes(t.Count - 1) As String
            Dim despues(t.Count - 1) As String
            Dim limite As String = Nothing
            Dim parametro = 0
            For i = 0 To t.Count - 1
                Dim k = t(i)
                If k = "?" Then
                    t(i) = "@p" & parametro
                    parametro += 1
                ElseIf k.Length > 1 AndAlso k(0) = "#"c Then
                    t(i) = FechaAccess(k.Substring(1, k.Length - 2))
                ElseIf (Igual(k, "true") OrElse Igual(k, "false")) AndAlso Not Igual(Vecino(t, i, -1), ".") Then
                    t(i) = If(Igual(k, "true"), "1", "0")
                ElseIf Igual(k, "top") AndAlso (Igual(Vecino(t, i, -1), "select") OrElse Igual(Vecino(t, i, -1), "distinct")) Then
                    Dim n = Sig(t, i, 1)
                    If n >= 0 AndAlso Char.IsDigit(t(n)(0)) Then
                        limite = t(n)
                        t(i) = ""
                        t(n) = ""
                    End If
                End If
            Next

            Dim envueltos As New HashSet(Of Integer)
            For i = 0 To t.Count - 1
                If t(i) = "&" Then
                    t(i) = "||"
                    For Each lado In {-1, 1}
                        Dim a, b As Integer
                        If Operando(t, i, lado, a, b) AndAlso envueltos.Add(a) Then
                            antes(a) = "ifnull(" & antes(a)
                            despues(b) &= ",'')"
                        End If
                    Next
                End If
            Next

            Dim uniones As New HashSet(Of Integer)
            Dim otra = True
            While otra
                otra = False
                For i = 0 To t.Count - 1
                    Dim a, b, c, d As Integer
                    If t(i) = "+" AndAlso Not uniones.Contains(i) AndAlso Operando(t, i, -1, a, b) AndAlso Operando(t, i, 1, c, d) AndAlso
                       (EsTexto(t, a, b) OrElse EsTexto(t, c, d) OrElse uniones.Contains(Sig(t, a, -1)) OrElse uniones.Contains(Sig(t, d, 1))) Then
                        uniones.Add(i)
                        otra = True
                    End If
                Next
            End While
            For Each i In uniones
                t(i) = "||"
            Next

            Dim texto As New StringBuilder
            For i = 0 To t.Count - 1
                texto.Append(antes(i)).Append(t(i)).Append(despues(i))
            Next
            Dim resultado = texto.ToString().TrimEnd()
            If limite IsNot Nothing Then
                Dim puntoYComa = resultado.EndsWith(";")
                If puntoYComa Then resultado = resultado.Substring(0, resultado.Length - 1)
                resultado &= " LIMIT " & limite & If(puntoYComa, ";", "")
            End If
            Return resultado
        End Function

        ' The .NET type for a declared column type: Mono.Data.Sqlite's, except that the Access "Long" and
        ' AutoNumber names (INTEGER, INT, LONG, COUNTER...) give Int32 as Access does. Nothing: no declared type.
        Friend Shared Function TipoDeclarado(declarado As String, tipoMono As Type) As Type
            Dim nombre = If(declarado, "").ToUpperInvariant()
            If nombre.IndexOf("("c) >= 0 Then nombre = nombre.Substring(0, nombre.IndexOf("("c))
            Select Case nombre.Trim()
                Case "" : Return Nothing
                Case "INTEGER", "INT", "LONG", "COUNTER", "AUTOINCREMENT", "IDENTITY" : Return GetType(Integer)
            End Select
            Return If(tipoMono Is GetType(Object), Nothing, tipoMono)
        End Function

        Private Shared Function FechaAccess(texto As String) As String
            Dim fecha As Date
            If Not Date.TryParse(texto, CultureInfo.InvariantCulture, DateTimeStyles.None, fecha) Then Return "'" & texto & "'"
            Return "'" & fecha.ToShortDateString() & If(fecha.TimeOfDay = TimeSpan.Zero, "", fecha.ToString(" HH:mm:ss", CultureInfo.InvariantCulture)) & "'"
        End Function

        ' The operand next to the operator at i (lado -1: before, 1: after) spans tokens a..b: a literal,
        ' a name (a.b.c), a (group) or a function(call).
        Private Shared Function Operando(t As List(Of String), i As Integer, lado As Integer, ByRef a As Integer, ByRef b As Integer) As Boolean
            Dim j = Sig(t, i, lado)
            If j < 0 Then Return False
            a = j
            b = j
            If lado < 0 Then
                If t(j) = ")" Then
                    a = Pareja(t, j, -1)
                    If a < 0 Then Return False
                    Dim f = Sig(t, a, -1)
                    If f >= 0 AndAlso EsNombre(t(f)) Then a = f
                End If
                While Igual(Vecino(t, a, -1), ".") AndAlso Sig(t, Sig(t, a, -1), -1) >= 0
                    a = Sig(t, Sig(t, a, -1), -1)
                End While
            ElseIf t(j) = "(" Then
                b = Pareja(t, j, 1)
            ElseIf EsNombre(t(j)) Then
                While Igual(Vecino(t, b, 1), ".") AndAlso Sig(t, Sig(t, b, 1), 1) >= 0
                    b = Sig(t, Sig(t, b, 1), 1)
                End While
                If Vecino(t, b, 1) = "(" Then b = Pareja(t, Sig(t, b, 1), 1)
            End If
            Return b >= 0
        End Function

        Private Shared Function Pareja(t As List(Of String), j As Integer, lado As Integer) As Integer
            Dim nivel = 0
            While j >= 0 AndAlso j < t.Count
                If t(j) = "(" Then nivel += lado
                If t(j) = ")" Then nivel -= lado
                If nivel = 0 Then Return j
                j += lado
            End While
            Return -1
        End Function

        ' Index of the next token that is not blank, going lado (-1 / 1) from i; -1 if none.
        Private Shared Function Sig(t As List(Of String), i As Integer, lado As Integer) As Integer
            If i < 0 Then Return -1
            Dim j = i + lado
            While j >= 0 AndAlso j < t.Count AndAlso String.IsNullOrWhiteSpace(t(j))
                j += lado
            End While
            Return If(j >= 0 AndAlso j < t.Count, j, -1)
        End Function

        Private Shared Function Vecino(t As List(Of String), i As Integer, lado As Integer) As String
            Dim j = Sig(t, i, lado)
            Return If(j < 0, "", t(j))
        End Function

        Private Shared Function Igual(a As String, b As String) As Boolean
            Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function EsNombre(k As String) As Boolean
            Return k.Length > 0 AndAlso (Char.IsLetter(k(0)) OrElse k(0) = "_"c OrElse k(0) = "["c)
        End Function

        Private Shared Function EsTexto(t As List(Of String), a As Integer, b As Integer) As Boolean
            Return a = b AndAlso t(a).StartsWith("'")
        End Function

        ' Tokens: blanks, 'literals' and "literals" (doubled quotes inside), [names], #dates#, names and
        ' numbers, two-character operators, and single characters.
        Private Shared Function Trocear(s As String) As List(Of String)
            Dim t As New List(Of String)
            Dim i = 0
            While i < s.Length
                Dim c = s(i)
                Dim j = i + 1
                If Char.IsWhiteSpace(c) Then
                    While j < s.Length AndAlso Char.IsWhiteSpace(s(j))
                        j += 1
                    End While
                ElseIf c = "'"c OrElse c = """"c Then
                    While j < s.Length AndAlso Not (s(j) = c AndAlso Not (j + 1 < s.Length AndAlso s(j + 1) = c))
                        j += If(s(j) = c, 2, 1)
                    End While
                    j = Math.Min(j + 1, s.Length)
                ElseIf c = "["c Then
                    j = s.IndexOf("]"c, i)
                    j = If(j < 0, s.Length, j + 1)
                ElseIf c = "#"c AndAlso s.IndexOf("#"c, j) > 0 Then
                    j = s.IndexOf("#"c, j) + 1
                ElseIf Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "$"c Then
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c OrElse s(j) = "$"c OrElse (Char.IsDigit(c) AndAlso s(j) = "."c))
                        j += 1
                    End While
                ElseIf j < s.Length AndAlso Array.IndexOf({"<>", "<=", ">=", "!=", "||"}, s.Substring(i, 2)) >= 0 Then
                    j += 1
                End If
                t.Add(s.Substring(i, j - i))
                i = j
            End While
            Return t
        End Function
    End Class

End Namespace
