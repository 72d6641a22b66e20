' Reads printing settings from the database. Most functions run one query through bd.ConsultaBD,
' read only the first row, fall back to a fixed default when no row or a null column comes back,
' and close the reader before returning. Most settings come from relaciones_fijas rows keyed by
' indice; the salon surcharge comes from salones and the country from opciones.
' ObtenerConceptoPropina also hands back a percentage and a calculation basis through its ByRef
' arguments.
Partial Public Class Imprimir
    Public Function PonerLineaPropina() As Boolean
        PonerLineaPropina = False
        Dim sentencia As String
        Dim myreader As OleDb.OleDbDataReader
        ' The result is True only when a row exists with datoa exactly 'SI'; any other value or no
        ' row gives False.
        sentencia = "select datoa,indice from relaciones_fijas where indice ='LineaPropinas' and datoa='SI'"
        myreader = bd.ConsultaBD(sentencia)
        If myreader.Read() Then
            PonerLineaPropina = True
        End If
        myreader.Close()

    End Function
    Public Function ObtenerRecargoSalon(ByVal codigo As Long) As Double
        ObtenerRecargoSalon = 0
        ' Codes of zero or below skip the query and return 0.
        If codigo > 0 Then
            Dim sentencia As String
            Dim myreader As OleDb.OleDbDataReader
            sentencia = "select recargo from salones where codigo=" & codigo
            myreader = bd.ConsultaBD(sentencia)
            If myreader.Read() Then
                ' An unknown salon and a null recargo both give 0.
                ObtenerRecargoSalon = IIf(IsDBNull(myreader("recargo")), 0, myreader("recargo"))
            End If
            myreader.Close()
        End If
    End Function
    Public Function ObtenerConceptoPropina(ByRef importe As Double, ByRef CalculoSobre As String) As String
        Dim sentencia As String
        Dim myreader As OleDb.OleDbDataReader
        sentencia = "Select * from relaciones_fijas where indice = 'UtilizaConceptoPropina'"
        ObtenerConceptoPropina = ""
        ' With no config row the caller gets an empty label, importe 0 and basis "TOTAL", but a
        ' found row with null otros gives "BASE" instead.
        CalculoSobre = "TOTAL"
        importe = 0
        myreader = bd.ConsultaBD(sentencia)
        If myreader.Read Then
            ObtenerConceptoPropina = IIf(IsDBNull(myreader("datoa")), "", myreader("datoa"))
            If Len(ObtenerConceptoPropina) = 0 Then ObtenerConceptoPropina = "Propina"
            importe = IIf(IsDBNull(myreader("daton")), 0, myreader("daton"))
            CalculoSobre = IIf(IsDBNull(myreader("otros")), "BASE", myreader("otros"))
            ' The percentage is appended to the label, e.g. null datoa and daton 10 give "Propina
            ' 10%".
            ObtenerConceptoPropina = ObtenerConceptoPropina & " " & importe & "%"
        End If
        myreader.Close()
    End Function
    Private Function AddTextoOnOffNuevo(ByVal texto As String) As String
        'devolvemos el nuevo texto
        Dim salida As String = ""
        If IsDBNull(texto) Then texto = ""
        'quitamos el SIN GLUTEN
        If texto.Contains("#C") Then texto = texto.Replace("#C", "")

        ' Every "#C" occurrence is removed, so "Pan#C" comes back as "Pan".
        If texto.Length > 0 Then salida = texto

        Return salida
    End Function

    Private Function esEcuador() As Boolean
        Dim sentencia As String
        Dim myreader As OleDb.OleDbDataReader
        esEcuador = False
        sentencia = "select pais from opciones"
        myreader = bd.ConsultaBD(sentencia)
        If myreader.Read Then
            If Not IsDBNull(myreader("pais")) Then
                ' Only the first opciones row is checked, and the match must be exact, so
                ' "ecuador" gives False.
                If myreader("pais") = "Ecuador" Then esEcuador = True
            End If
        End If
        myreader.Close()
    End Function

    Private Function obtenerTipoLetra() As String
        ' Any row with a non-null datoA replaces the "Courier New" default.
        obtenerTipoLetra = "Courier New"
        Dim sentencia As String
        Dim myreader As OleDb.OleDbDataReader
        sentencia = "select datoA from relaciones_Fijas where indice='TipoLetra'"
        myreader = bd.ConsultaBD(sentencia)
        If myreader.Read Then
            If Not IsDBNull(myreader("datoA")) Then obtenerTipoLetra = myreader("datoA")
        End If
        myreader.Close()
    End Function
    Private Function obtenerTamLetraTitulo() As String
        ' The size is kept as text, so callers receive "78" rather than a number when no setting
        ' exists.
        obtenerTamLetraTitulo = "78"
        Dim sentencia As String
        Dim myreader As OleDb.OleDbDataReader
        sentencia = "select datoA from relaciones_Fijas where indice='TamLetraTitulo'"
        myreader = bd.ConsultaBD(sentencia)
        If myreader.Read Then
            If Not IsDBNull(myreader("datoA")) Then obtenerTamLetraTitulo = myreader("datoA")
        End If
        myreader.Close()
    End Function
    Private Function obtenerTamLetraCuerpo() As String
        ' Same lookup as the title size, keyed by 'TamLetraCuerpo', with its own "78" default.
        obtenerTamLetraCuerpo = "78"
        Dim sentencia As String
        Dim myreader As OleDb.OleDbDataReader
        sentencia = "select datoA from relaciones_Fijas where indice='TamLetraCuerpo'"
        myreader = bd.ConsultaBD(sentencia)
        If myreader.Read Then
            If Not IsDBNull(myreader("datoA")) Then obtenerTamLetraCuerpo = myreader("datoA")
        End If
        myreader.Close()
    End Function
End Class
