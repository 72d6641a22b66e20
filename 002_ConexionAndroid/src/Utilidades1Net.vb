Imports System.Data.OleDb

Public Class Utilidades1Net
    ''' <summary>
    ''' Database connection for every query and update in this class: reads go through ConsultaBD,
    ''' single SQL updates through GrabacionBD, and pipe-separated column lists through
    ''' Update_BD_Local.
    ''' </summary>
    Private bd As ConexionNet

    ''' <summary>
    ''' Together with proc, this identifies the terminal's row. Most queries encode it with TRAD
    ''' before matching the _11 column. ObtenerEmpeceComo and ComprobarItems instead concatenate it
    ''' raw with proc.
    ''' </summary>
    Public Property disco_num As String = ""
    Public Property proc As String = ""
    Public Property procAzure As String = ""
    Public Property cod_tipo_programa As Integer = -1
    Public Property tipo_programa As String = ""
    Public Property EstadoAz As Integer = 0
    Public Property TipoLicAz As Integer
    Public Property fCadAz As Date

    Private _numId As String
    ''' <summary>
    ''' Read only by Cifras, which slices it at fixed offsets from both ends. It is not set by the
    ''' constructor, so it must be assigned before Cifras is called. It needs at least 17
    ''' characters, or Left/Right receive a negative length.
    ''' </summary>
    Public Property NumId As String
        Get
            Return _numId
        End Get
        Set(value As String)
            _numId = value
        End Set
    End Property

    ''' <summary>
    ''' Base folder under which RegOkWin writes its Fotos\Banderas flag file.
    ''' </summary>
    Private ruta_aplicacion As String


    ''' <summary>
    ''' Substitution alphabet for values stored in table temp_1. TRAD replaces digit d with the
    ''' character at 1-based position d+1, and UnTRAD reverses the lookup.
    ''' </summary>
    Const trad_Temp = "ZWTNMABCKL" 'Sustituye desde el 0 al  9
    ''' <summary>
    ''' Alphabet for table entradas. Because it differs from trad_Temp, the same digits are stored
    ''' as different text in the two tables, and CompararTablas must decode and re-encode before
    ''' comparing.
    ''' </summary>
    Const trad_Ent = "NQPADSMT2B" 'Sustituye desde el 0 al  9


    ''' <summary>
    ''' Stores the identifiers and the program type used by every later query. param4 is the
    ''' application folder used by RegOkWin.
    ''' </summary>
    Sub New(ByVal _bd As ConexionNet, ByVal param1 As String, ByVal param2 As String, ByVal param3 As String, ByVal param4 As String)
        disco_num = param1
        proc = param2
        tipo_programa = param3
        bd = _bd
        ruta_aplicacion = param4
    End Sub

    ''' <summary>
    ''' Reads the encoded installation date (column temp_1) of this terminal's row, undoes the digit
    ''' substitution, and rebuilds the date from its DDMMYY text. Returns the current moment when no
    ''' row matches.
    ''' </summary>
    Public Function obtenerF_Instalacion() As Date
        Dim fec As Date = Date.Now
        Dim drAux As OleDbDataReader = bd.ConsultaBD("Select temp_1 from temp_1 where temp_11 = '" & TRAD(disco_num, "temp_1") & "' and temp_13 = '" & TRAD(proc, "temp_1") & "'")
        If drAux.Read Then
            fec = UnConvFecha(UnTRAD(drAux("temp_1"), "TEMP_1"))
        End If
        Return fec
    End Function
    ''' <summary>
    ''' Chooses the column holding the licence start date from the licence type: types 0 and 1 read
    ''' temp_2, and every other type falls back to the installation column temp_1. The Select
    ''' compares the Integer type with string literals through implicit numeric conversion.
    ''' </summary>
    Public Function ObtenerFechaInicioLicencia() As Date
        Dim fec As Date = Date.Now
        Dim fechaSinConvertir As String = ""
        Select Case ObtenerTipoLic()
            Case "0"
                fechaSinConvertir = "temp_2"
            Case "1"
                fechaSinConvertir = "temp_2"
            Case Else
                fechaSinConvertir = "temp_1"
        End Select

        Dim drAux As OleDbDataReader = bd.ConsultaBD("Select " & fechaSinConvertir & " from temp_1 where temp_11 = '" & TRAD(disco_num, "temp_1") & "' and temp_13 = '" & TRAD(proc, "temp_1") & "'")
        If drAux.Read Then
            ' dato holds text, then the Date from UnConvFecha converted back to text. Assigning it
            ' to fec converts it to a Date again using the current culture.
            Dim dato As String = drAux(fechaSinConvertir)
            dato = UnTRAD(dato, "TEMP_1")
            dato = UnConvFecha(dato)
            fec = dato
        End If
        Return fec
    End Function

    ''' <summary>
    ''' Expiry column depends on licence type: 0 reads temp_7, 1 reads temp_3 (the column
    ''' ModificarCad and RegOk write), 2 reads temp_9, and any other type reads the installation
    ''' column temp_1.
    ''' </summary>
    Public Function ObtenerFechaCaducidad() As Date
        Dim fec As Date = Date.Now
        Dim fechaSinConvertir As String = ""


        Select Case ObtenerTipoLic()
            Case "0"
                fechaSinConvertir = "temp_7"
            Case "1"
                fechaSinConvertir = "temp_3"
            Case "2"
                fechaSinConvertir = "temp_9"
            Case Else
                fechaSinConvertir = "temp_1"
        End Select

        If fechaSinConvertir <> "" Then
            Dim drAux As OleDbDataReader = bd.ConsultaBD("Select " & fechaSinConvertir & " from temp_1 where temp_11 = '" & TRAD(disco_num, "temp_1") & "' and temp_13 = '" & TRAD(proc, "temp_1") & "'")
            If drAux.Read Then
                Dim dato As String = drAux(fechaSinConvertir)
                dato = UnTRAD(dato, "TEMP_1")
                dato = UnConvFecha(dato)
                fec = dato
            End If
        Else
            fec = ObtenerFechaInicioLicencia().AddDays(180) ' a fecha de instalacion + 180 dias
        End If
        Return fec
    End Function
    ''' <summary>
    ''' Returns the licence type digit stored inside temp_4. It returns 0 when the row is missing or
    ''' the column is empty.
    ''' </summary>
    Public Function ObtenerTipoLic() As Integer
        Dim tipolic As Integer = 0
        Dim tempStr As String = ""
        Dim strDisco As String = TRAD(disco_num, "temp_1")
        Dim strProc As String = TRAD(proc, "temp_1")
        Dim drAux As OleDbDataReader = bd.ConsultaBD("Select temp_4 from temp_1 where temp_11='" & strDisco & "' and temp_13='" & strProc & "'")
        If drAux.Read Then
            ' A null column is replaced by 0 before the length test.
            tempStr = IIf(IsDBNull(drAux("temp_4")), 0, drAux("temp_4"))
        End If
        If (tempStr.Length > 0) Then
            ' Index 2 is where RegOk, TipoAux and reparar place the encoded type. Those markers
            ' are two characters, then TRAD of the type, then two more characters. For example, a
            ' marker of "ab" plus the code plus "cd" yields the code at index 2.
            tipolic = CInt(UnTRAD(tempStr.Substring(2, 1), "temp_1"))
        End If

        Return tipolic
    End Function

    ''' <summary>
    ''' True when relaciones_fijas holds a row with index EmpeceComo, daton 3 and datoA equal to the
    ''' plain concatenation of disco_num and proc. No TRAD encoding is applied here.
    ''' </summary>
    Public Function ObtenerEmpeceComo() As Boolean
        Dim empiezaComo As Boolean = False
        Dim IdTer As String = disco_num & proc
        Dim drAux As OleDbDataReader = bd.ConsultaBD("select * from relaciones_fijas where indice = 'EmpeceComo' and daton=3  and datoA = '" & IdTer & "'")
        If drAux.Read() Then
            empiezaComo = True
        End If
        Return empiezaComo
    End Function

    ''' <summary>
    ''' Returns the plain counter stored in column _14 of temp_1 or entradas for this terminal.
    ''' RegOk writes this value plus one on each registration. Val turns a missing row or
    ''' non-numeric text into 0.
    ''' </summary>
    Public Function numeroActual(ByVal tabla As String) As Integer
        Dim numero As String = "0"
        Dim sufijo As String = ""
        Dim drAux As OleDbDataReader
        Select Case UCase(tabla)
            ' Only these two table names receive a column prefix. Any other name produces column
            ' names without one.
            Case "TEMP_1" : sufijo = "temp_"
            Case "ENTRADAS" : sufijo = "entradas_"
        End Select
        drAux = bd.ConsultaBD("Select " & sufijo & "14 from " & tabla & " where " & sufijo & "11 = '" & TRAD(disco_num, tabla) & "' and " & sufijo & "13='" & TRAD(proc, tabla) & "'")
        If drAux.Read Then
            numero = drAux(0)
        End If
        Return Val(numero)
    End Function
    ''' <summary>
    ''' Formats a date as six digits DDMMYY. For example, day 7 and month 11 give "0711", followed
    ''' by the last two digits of the year. The result is what TRAD encodes before it is stored.
    ''' </summary>
    Private Function ConvFecha(ByVal fec As Date) As String
        Dim dia As String = fec.Day
        Dim mes As String = fec.Month
        Dim anno As String = Microsoft.VisualBasic.Right(Year(fec), 2)
        ' Pads single-digit day and month with a leading zero so the text is exactly six
        ' characters, which UnConvFecha relies on.
        dia = IIf(Len(dia) = 1, "0" & dia, dia)
        mes = IIf(Len(mes) = 1, "0" & mes, mes)
        Return dia & mes & anno
    End Function
    ''' <summary>
    ''' Inverse of ConvFecha for years 2000 to 2099. "DDMMYY" first becomes "DD/MMYY" and then
    ''' "DD/MM/20YY", and the three parts are split out. The input must be six digits forming a
    ''' valid day and month, or New Date throws.
    ''' </summary>
    Private Function UnConvFecha(ByVal fec As String) As Date
        fec = Left(fec, 2) & "/" & Microsoft.VisualBasic.Right(fec, 4)
        fec = Left(fec, 5) & "/20" & Microsoft.VisualBasic.Right(fec, 2)
        Dim dd As Integer = Split(fec, "/")(0)
        Dim mm As Integer = Split(fec, "/")(1)
        Dim yy As Integer = Split(fec, "/")(2)
        Dim fc As Date = New Date(yy, mm, dd)
        Return fc
    End Function

    ''' <summary>
    ''' Encodes a digit string character by character for the given table. Val of a single character
    ''' gives its digit, and 0 for anything else. Adding 1 turns it into the 1-based Mid$ position
    ''' in the alphabet. Empty input, or a table name other than TEMP_1/ENTRADAS (any case), returns
    ''' an empty string.
    ''' </summary>
    Private Function TRAD(ByVal cadena As String, ByVal tabla As String) As String
        Dim i, pos As Integer
        Dim resultado As String = ""
        If Len(cadena) > 0 Then
            Select Case UCase(tabla)
                Case "TEMP_1"
                    For i = 0 To Len(cadena) - 1
                        ' Mid$ is 1-based, hence i + 1 when reading the source character.
                        pos = Val(Mid$(cadena, i + 1, 1)) + 1
                        resultado = resultado & Mid$(Me.trad_Temp, pos, 1)
                    Next i

                Case "ENTRADAS"
                    For i = 0 To Len(cadena) - 1
                        pos = Val(Mid$(cadena, i + 1, 1)) + 1
                        resultado = resultado & Mid$(Me.trad_Ent, pos, 1)
                    Next i
            End Select
        End If
        Return resultado
    End Function
    ''' <summary>
    ''' Decodes text produced by TRAD. InStr gives the 1-based position, so subtracting 1 restores
    ''' the digit. A character absent from the alphabet appends "-1". The table name is upper-cased,
    ''' so "temp_1" and "TEMP_1" behave the same.
    ''' </summary>
    Private Function UnTRAD(ByVal cadena As String, ByVal tabla As String) As String
        Dim i, pos As Integer
        Dim Letra, traduc As String
        traduc = ""
        If Len(cadena) > 0 Then
            Select Case UCase(tabla)
                Case "TEMP_1"
                    For i = 0 To Len(cadena) - 1
                        Letra = Mid$(cadena, i + 1, 1)
                        pos = InStr(1, Me.trad_Temp, Letra) - 1
                        traduc = traduc & pos
                    Next i

                Case "ENTRADAS"
                    For i = 0 To Len(cadena) - 1
                        Letra = Mid$(cadena, i + 1, 1)
                        pos = InStr(1, Me.trad_Ent, Letra) - 1
                        traduc = traduc & pos
                    Next i
            End Select
        End If
        Return traduc
    End Function

    ''' <summary>
    ''' Turns a five-character hex code into a date. Characters 1–2 are the year offset, 3–4 the day
    ''' and 5 the month. For example, day characters "0C" give 12. Inputs of any other length use
    ''' the fallback text set at declaration. CDate parses the built day/month/year text according
    ''' to the current culture.
    ''' </summary>
    Private Function traducir(ByVal cadena) As Date
        Dim tCadena As String
        Dim fecha As String = "1/1/1900"
        ' Cadena es date byVal y llega con 5 digitos
        If Len(cadena) = 5 Then
            tCadena = Mid$(cadena, 3, 1) & Mid$(cadena, 4, 1)
            fecha = PasarHexADecR(tCadena) 'Esto devuleve el dia
            tCadena = Mid$(cadena, 5, 1) 'Agarramos el mes
            fecha = fecha & "/" & PasarHexADecR(tCadena)
            tCadena = Mid$(cadena, 1, 1) & Mid$(cadena, 2, 1)
            tCadena = PasarHexADecR(tCadena) 'Obtenemos el anno
            If Len(tCadena) < 2 Then
                tCadena = "0" & tCadena
            End If
            ' A one-digit year value is padded, so hex "05" gives "5", then "05", then a year in
            ' the 2000s ending in 05.
            fecha = fecha & "/20" & tCadena
        End If
        traducir = CDate(fecha)
    End Function

    ''' <summary>
    ''' Public entry point to the private hex date decoding in traducir.
    ''' </summary>
    Public Function ObtenerFecha(ByVal cadena) As Date
        Return traducir(cadena)
    End Function

    ''' <summary>
    ''' Converts a hex string to decimal text. It collects up to eight digits from the right into
    ''' separate variables, but only the last two (K and B) enter the result. For example, "1C"
    ''' gives 12 + 1×16 = 28, and a single digit "5" gives 5.
    ''' </summary>
    Private Function PasarHexADecR(Vhex As String) As String
        Dim v, K, B As String
        Dim L, M, A, x, W, Z, y As String
        Dim D As Integer
        ' Each digit holder starts as "0", so positions beyond the input's length contribute zero
        ' after BMeSR.
        K = 0
        B = 0
        L = 0
        M = 0
        A = 0
        x = 0
        W = 0
        Z = 0
        v = UCase(Trim(Vhex))
        D = Len(v)
        K = Mid$(v, D, 1)
        D = D - 1
        If D = 0 Then
            GoTo FIN
        End If
        B = Mid$(v, D, 1)
        D = D - 1
        If D = 0 Then
            GoTo FIN
        End If
        L = Mid$(v, D, 1)
        D = D - 1
        If D = 0 Then
            GoTo FIN
        End If
        M = Mid$(v, D, 1)
        D = D - 1
        If D = 0 Then
            GoTo FIN
        End If
        A = Mid$(v, D, 1)
        D = D - 1
        If D = 0 Then
            GoTo FIN
        End If
        x = Mid$(v, D, 1)
        D = D - 1
        If D = 0 Then
            GoTo FIN
        End If
        W = Mid$(v, D, 1)
        D = D - 1
        If D = 0 Then
            GoTo FIN
        End If
        Z = Mid$(v, D, 1)
FIN:
        K = BMeSR(K)
        B = BMeSR(B)
        L = BMeSR(L)
        M = BMeSR(M)
        A = BMeSR(A)
        x = BMeSR(x)
        W = BMeSR(W)
        Z = BMeSR(Z)
        ' K is a String and B*16 is numeric, so + performs numeric addition rather than
        ' concatenation. The sum is then stored back as text.
        y = K + (B * 16)
        PasarHexADecR = y
    End Function
    ''' <summary>
    ''' Maps one upper-case hex character to its value. Characters outside 0–9 and A–F, including
    ''' lower case, give 0. PasarHexADecR upper-cases its input first.
    ''' </summary>
    Private Function BMeSR(ByVal msb As String) As String
        Dim T
        Select Case msb
            Case "A" : T = 10
            Case "B" : T = 11
            Case "C" : T = 12
            Case "E" : T = 14
            Case "D" : T = 13
            Case "F" : T = 15
            Case "1" To "9" : T = msb
            Case "0" : T = "0"

            Case Else : T = 0
        End Select
        BMeSR = T
    End Function
    ''' <summary>
    ''' Shifts each input character by the code of a key character chosen by a moving pointer,
    ''' wrapping sums above 255 by subtracting 255. The pointer starts at key position 81 and later
    ''' ranges up to 128. The key therefore needs at least 81 characters, and 128 for longer inputs,
    ''' otherwise Asc receives an empty string.
    ''' </summary>
    Public Function Crypt(ByVal Inpu As String, ByVal CKey As String) As String
        Dim EndWord As String = ""
        Dim Step1 As Integer
        Dim Ptr1 As Double
        Dim I As Integer
        Dim UWord As Double
        Step1 = 4
        Ptr1 = 3 ^ Step1
        For I = 1 To Len(Inpu)
            UWord = Asc(Mid$(Inpu, I, 1)) + Asc(Mid$(CKey, Ptr1, 1))
            If UWord > 255 Then UWord = UWord - 255
            EndWord = EndWord & Chr(UWord)
            Ptr1 = Ptr1 + 1
            ' When the pointer passes 2^(Step1+1), Step1 advances through the fixed cycle 4, 1, 0,
            ' 6, 3, 5, 2, 4, and the pointer restarts at 2^Step1. For example, the first character
            ' uses position 81, which already exceeds 32, so the second character uses position 2.
            If Ptr1 > 2 ^ (Step1 + 1) Then
                If Step1 = 6 Then
                    Step1 = 3
                ElseIf Step1 = 3 Then
                    Step1 = 5
                ElseIf Step1 = 5 Then
                    Step1 = 2
                ElseIf Step1 = 2 Then
                    Step1 = 4
                ElseIf Step1 = 4 Then
                    Step1 = 1
                ElseIf Step1 = 1 Then
                    Step1 = 0
                ElseIf Step1 = 0 Then
                    Step1 = 6
                End If
                Ptr1 = 2 ^ Step1
            End If
        Next I
        Crypt = EndWord
        Exit Function
    End Function


    ''' <summary>
    ''' Builds a four-digit check value from NumId and the key rec_aux. NumId slices form four
    ''' 4-character groups, optionally scaled by a factor chosen by NumId's last digit. The result
    ''' is encrypted five times with Crypt, and nivel selects which character codes are summed.
    ''' </summary>
    Public Function Cifras(rec_aux As String, nivel As Integer) As String
        Dim cifra As String
        Dim c_Aux As String
        Dim numero_licencia As String
        Dim p1, p2, p3, p4, p5, p6 As String
        '<------- MONTAR LA LICENCIA
        p1 = Left(Right(NumId, 13), 10)
        ' Takes NumId without its last 15 characters, then drops that part's first two characters.
        ' With a 20-character NumId this is characters 3 to 5.
        p2 = Right(Left(NumId, Len(NumId) - 15), Len(Left(NumId, Len(NumId) - 15)) - 2)
        p3 = Left(NumId, 2) & Left(p2, 2)
        p4 = Left(Right(NumId, 14), 2) & Right(p2, 2)
        p5 = Right(p1, 4)
        p6 = Right(NumId, 2) & Left(p1, 2)
        ' p3 to p6 are four characters each when NumId is long enough, giving a 16-character
        ' string. Nivel 4 needs at least 12 characters after encryption, and Crypt keeps the
        ' length.
        numero_licencia = p3 & p4 & p5 & p6
        '<-------  SEGUNDA PARTE DE LA CADENA
        If Val(Right(NumId, 1)) = 1 Then
            numero_licencia = (Left(Val(p3) * 5, 4)) & (Left(Val(p4) * 5, 4)) & (Left(Val(p5) * 5, 4)) & (Left(Val(p6) * 5, 4))
        End If
        If Val(Right(NumId, 1)) = 2 Then
            numero_licencia = (Left(Val(p3) * 6, 4)) & (Left(Val(p4) * 6, 4)) & (Left(Val(p5) * 6, 4)) & (Left(Val(p6) * 6, 4))
        End If
        If Val(Right(NumId, 1)) = 3 Then
            numero_licencia = (Left(Val(p3) * 7, 4)) & (Left(Val(p4) * 7, 4)) & (Left(Val(p5) * 7, 4)) & (Left(Val(p6) * 7, 4))
        End If
        If Val(Right(NumId, 1)) = 4 Then
            numero_licencia = (Left(Val(p3) * 8, 4)) & (Left(Val(p4) * 8, 4)) & (Left(Val(p5) * 8, 4)) & (Left(Val(p6) * 8, 4))
        End If
        If Val(Right(NumId, 1)) = 5 Then
            numero_licencia = (Left(Val(p3) * 9, 4)) & (Left(Val(p4) * 9, 4)) & (Left(Val(p5) * 9, 4)) & (Left(Val(p6) * 9, 4))
        End If
        If Val(Right(NumId, 1)) = 6 Then
            numero_licencia = (Left(Val(p3) * 2, 4)) & (Left(Val(p4) * 2, 4)) & (Left(Val(p5) * 2, 4)) & (Left(Val(p6) * 2, 4))
        End If
        If Val(Right(NumId, 1)) = 7 Then
            numero_licencia = (Left(Val(p3) * 3, 4)) & (Left(Val(p4) * 3, 4)) & (Left(Val(p5) * 3, 4)) & (Left(Val(p6) * 3, 4))
        End If
        If Val(Right(NumId, 1)) = 8 Then
            numero_licencia = (Left(Val(p3) * 4, 4)) & (Left(Val(p4) * 4, 4)) & (Left(Val(p5) * 4, 4)) & (Left(Val(p6) * 4, 4))
        End If
        '<-------- YA TENEMOS MONTADA EL NUMERO DE LICENCIA
        c_Aux = ""
        c_Aux = rec_aux
        If c_Aux <> "" Then
            ' Five chained Crypt passes with the same key.
            cifra = Crypt(Crypt(Crypt(Crypt(Crypt(numero_licencia, c_Aux), c_Aux), c_Aux), c_Aux), c_Aux)
        End If
        ' Each level picks four characters at fixed positions and joins the decimal codes of two
        ' of them into one number. The two numbers are added and the last four digits kept. For
        ' example, codes 65 and 66 give 6566, plus 6768 from 67 and 68 gives 13334, so the result
        ' is "3334".
        Select Case nivel
            Case 1
                cifra = Val(Asc(Left$(cifra, 1)) & Asc(Mid$(cifra, 3, 1))) + Val(Asc(Mid$(cifra, 5, 1)) & Asc(Mid$(cifra, 7, 1)))
                cifra = Right(cifra, 4)
            Case 2
                cifra = Val(Asc(Right(cifra, 1)) & Asc(Mid$(cifra, 2, 1))) + Val(Asc(Mid$(cifra, 4, 1)) & Asc(Mid$(cifra, 6, 1)))
                cifra = Right(cifra, 4)
            Case 3
                cifra = Val(Asc(Mid$(cifra, 8, 1)) & Asc(Left(cifra, 1))) + Val(Asc(Right(cifra, 1)) & Asc(Mid$(cifra, 9, 1)))
                cifra = Right(cifra, 4)
            Case 4 'Cifra segun Norma
                cifra = Val(Asc(Right(cifra, 1)) & Asc(Left(cifra, 1))) + Val(Asc(Mid$(cifra, 10, 1)) & Asc(Mid$(cifra, 12, 1)))
                cifra = Right(cifra, 4)
        End Select
        ' Left-pads to four characters, so a sum ending in 7 becomes "0007".
        If Len(cifra) = 1 Then
            cifra = "000" & cifra
        ElseIf Len(cifra) = 2 Then
            cifra = "00" & cifra
        ElseIf Len(cifra) = 3 Then
            cifra = "0" & cifra
        End If
        Return cifra
    End Function

    ''' <summary>
    ''' Copies every column of this terminal's temp_1 row, one value per line, into a flag file. The
    ''' file is named winOn plus the first three letters of tipo_programa, with dedicated names for
    ''' two TPV types. On Error Resume Next lets each failing statement be skipped, so the method
    ''' never raises.
    ''' </summary>
    Public Sub RegOkWin()
        On Error Resume Next
        Dim archivo As String = ruta_aplicacion & "\Fotos\Banderas\winOn" & tipo_programa.Substring(0, 3) & ".txt"
        If tipo_programa = "TPVTALLACOLOR" Then
            archivo = ruta_aplicacion & "\Fotos\Banderas\winOnTPVTC.txt"
        Else
            If tipo_programa = "TPVPELUQUERIA" Then
                archivo = ruta_aplicacion & "\Fotos\Banderas\winOnTPVP.txt"
            End If
        End If
        Dim strDisco As String = TRAD(disco_num, "temp_1")
        Dim strProc As String = TRAD(proc, "temp_1")
        Dim drAux As OleDbDataReader = bd.ConsultaBD("Select * from temp_1 where temp_11='" & strDisco & "' and temp_13='" & strProc & "'")
        If drAux.Read Then
            ' The file is deleted and recreated empty before the StreamWriter overwrites it. It is
            ' written only when the terminal row exists.
            If System.IO.File.Exists(archivo) = True Then
                System.IO.File.Delete(archivo)
            End If
            crearArchivo(archivo)
            Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(archivo)
            Dim i As Integer
            For i = 0 To (drAux.FieldCount - 1)
                sw.WriteLine(drAux(i))
                sw.Flush()
            Next
            sw.Close()
        End If
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Creates or truncates the file and closes it at once. Returns False instead of throwing when
    ''' the file cannot be created; RegOkWin does not check the result.
    ''' </summary>
    Function crearArchivo(ByVal nombre As String) As Boolean
        crearArchivo = True
        Try
            Dim fs As System.IO.FileStream = System.IO.File.Create(nombre)
            fs.Close()
            fs.Dispose()
        Catch ex As Exception
            crearArchivo = False
        End Try
    End Function

    ''' <summary>
    ''' Registers a licence event for this terminal in one table. cadenaR is split on "-" as
    ''' two-digit year, day, month and type, in that order. The method builds a pipe-separated list
    ''' of column=value pairs and applies it with Update_BD_Local to the row matching the encoded
    ''' identifiers.
    ''' </summary>
    Public Sub RegOk(cadenaR As String, tabla As String, numlic As String)
        Dim sufijo As String = ""
        Dim t1campo As String = ""
        Dim t2campo As String = ""
        Dim t3campo As String = ""
        Dim t4campo As String = ""
        Dim tipo As String = Split(cadenaR, "-")(3)
        Dim fec As Date = New Date(CLng("20" & Split(cadenaR, "-")(0)), Split(cadenaR, "-")(2), Split(cadenaR, "-")(1))

        Dim fechaLic As Date = fec
        ' Current minute as two digits, for example "07". It is encrypted below to form the
        ' marker's prefix.
        Dim min As String = IIf(Date.Now.Minute.ToString.Length = 1, "0" & Date.Now.Minute.ToString, Date.Now.Minute.ToString)

        ' First two digits of minute^4. For example, minute 7 gives 2401 and then "24", while
        ' minutes 0 and 1 give "00" and "01" thanks to the padding, so Substring(0, 2) has enough
        ' characters.
        Dim x3 As String = IIf(Math.Pow(Date.Now.Minute, 4).ToString.Length = 1, "0" & Math.Pow(Date.Now.Minute, 4).ToString, Math.Pow(Date.Now.Minute, 4).ToString)
        x3 = x3.Substring(0, 2)

        Dim accKey As String = ""
        ' Crypt key comes from column Cifras of the opciones table. Crypt needs it to be long
        ' enough.
        Dim drAux As OleDbDataReader = bd.ConsultaBD("Select Cifras from opciones")
        If drAux.Read Then
            accKey = drAux("cifras")
        End If

        min = Crypt(Crypt(Crypt(min, accKey), accKey), accKey).Substring(0, 2)
        x3 = Crypt(Crypt(Crypt(x3, accKey), accKey), accKey).Substring(0, 2)
        ' Marker stored in column _4: two encrypted minute characters, the encoded type, then two
        ' more characters. ObtenerTipoLic and CompararTablas read only the character at index 2,
        ' so the changing prefix and suffix do not affect the type.
        Dim ganador As String = min & TRAD(tipo, tabla) & x3


        Select Case UCase(tabla)
            Case "TEMP_1"
                sufijo = "temp_"
                t1campo = "TEMP_11"
                t2campo = "TEMP_13"
                t3campo = TRAD(disco_num, tabla)
                t4campo = TRAD(proc, tabla)


            Case "ENTRADAS"
                sufijo = "entradas_"
                t1campo = "ENTRADAS_11"
                t2campo = "ENTRADAS_13"
                t3campo = TRAD(disco_num, tabla)
                t4campo = TRAD(proc, tabla)

        End Select

        Dim sy As String = ""
        sy = sy & sufijo & "9=" & TRAD(ConvFecha(fechaLic), tabla) & "|" '    Fecha Instalacion
        Select Case tipo
            ' Column _12 carries the same marker shape with "0" as its type digit. LicCompleta
            ' treats only "1" there as a complete licence.
            Case "1" 'Licencia
                sy = sy & sufijo & "4=" & ganador & "|"
                sy = sy & sufijo & "3=" & TRAD(ConvFecha(fechaLic), tabla) & "|"
                sy = sy & sufijo & "2=" & TRAD(ConvFecha(Date.Now), tabla) & "|"
                If tipo_programa.Contains("TPV") Then
                    sy = sy & sufijo & "12=" & min & TRAD("0", tabla) & x3 & "|"
                End If

            Case "2" 'Prolongar
                    sy = sy & sufijo & "4=" & ganador & "|"
                    sy = sy & sufijo & "2=" & TRAD(ConvFecha(Date.Now), tabla) & "|"
                If tipo_programa.Contains("TPV") Then
                    sy = sy & sufijo & "12=" & min & TRAD("0", tabla) & x3 & "|"
                End If

            ' Type 7 rewrites the _4 marker with type 1, so ObtenerTipoLic then reports 1. It
            ' marks _12 with "1", which LicCompleta reads as complete. Non-TPV programs get no
            ' type-specific columns here.
            Case "7" 'Licencia No Completa Ok
                If tipo_programa.Contains("TPV") Then
                    ganador = min & TRAD("1", tabla) & x3
                    sy = sy & sufijo & "12=" & min & TRAD("1", tabla) & x3 & "|"
                    sy = sy & sufijo & "3=" & TRAD(ConvFecha(fechaLic), tabla) & "|"
                    sy = sy & sufijo & "2=" & TRAD(ConvFecha(Date.Now), tabla) & "|"
                    sy = sy & sufijo & "4=" & ganador & "|"
                End If
            Case Else

        End Select

        ' An installation date later than now is reset to today in column _1, which
        ' obtenerF_Instalacion reads.
        Dim fechaIns As Date = Me.obtenerF_Instalacion()
        If fechaIns > Date.Now Then
            sy = sy & sufijo & "1=" & TRAD(ConvFecha(Date.Now), tabla) & "|" '        Reparar Fecha Inicio 
        End If
        sy = sy & sufijo & "8=" & TRAD(ConvFecha(Date.Now), tabla) & "|" '        Fecha Ultima Actualizacion

        sy = sy & sufijo & "11=" & TRAD(disco_num, tabla) & "|" '        Disco numero serie
        sy = sy & sufijo & "13=" & TRAD(proc, tabla) & "|" '        Componete 323232
        ' The counter read by numeroActual is incremented and stored as text in _14.
        ' CompararTablas compares this column without decoding.
        Dim numero As String = numeroActual(tabla) + 1
        sy = sy & sufijo & "14=" & numero & "|"


        bd.Update_BD_Local(tabla, sy, "Tienda", False, t1campo & "='" & t3campo & "' and " & t2campo & "='" & t4campo & "'", False, "", "", "", -1)
    End Sub
    ''' <summary>
    ''' Stores a reason code in entradas.referencia_2 for this terminal. The code is inserted
    ''' unquoted, so it must be numeric text. Codes used here: 10 for table mismatch, 20 for a
    ''' failed date check, and 13 to 18 for exceeded limits.
    ''' </summary>
    Public Sub GuardarMotivo(motivo As String)
        Dim motivoBloqueo As String = "referencia_2 = " & motivo
        bd.GrabacionBD("update entradas set " & motivoBloqueo & " where entradas_11='" & TRAD(disco_num, "entradas") & "' and entradas_13='" & TRAD(proc, "entradas") & "'")
    End Sub
    ''' <summary>
    ''' Rewrites _4 with a type 5 marker and sets the installation column _9 to yesterday's date.
    ''' The row is matched by the encoded identifiers.
    ''' </summary>
    Public Sub RepararDatosTerminal(tabla As String)
        Dim t1, t2, t3, t4, t5 As String
        Dim sufijo As String = ""
        t1 = ""
        t2 = ""
        t3 = ""
        t4 = TRAD(disco_num, tabla)
        t3 = ""
        t5 = TRAD(proc, tabla)

        Dim tipoRep As String
        Select Case UCase(tabla)
            Case "TEMP_1"
                sufijo = "temp_"
                t2 = "TEMP_11"
                t3 = "TEMP_13"
            Case "ENTRADAS"
                sufijo = "entradas_"
                t2 = "ENTRADAS_11"
                t3 = "ENTRADAS_13"
        End Select
        'Tipo = 5 : Ganador de Tipo 2, para que inicie como Licencia Completa
        tipoRep = TipoAux("5", tabla)
        t1 = t1 & sufijo & "4=" & tipoRep & "|"
        t1 = t1 & sufijo & "9=" & TRAD(ConvFecha(Date.Now.AddDays(-1)), tabla) & "|" '    Fecha Instalacion

        bd.Update_BD_Local(tabla, t1, "Tienda", False, t2 & "='" & t4 & "' and " & t3 & "='" & t5 & "'", False, "", "", "", -1)
    End Sub
    ''' <summary>
    ''' Produces the same marker as RegOk's ganador for the given type, from the current minute and
    ''' the opciones key. Calls in different minutes give different prefixes and suffixes but the
    ''' same type character at index 2.
    ''' </summary>
    Private Function TipoAux(ByVal tipo As String, tabla As String) As String
        Dim min As String = IIf(Date.Now.Minute.ToString.Length = 1, "0" & Date.Now.Minute.ToString, Date.Now.Minute.ToString)

        Dim x3 As String = IIf(Math.Pow(Date.Now.Minute, 4).ToString.Length = 1, "0" & Math.Pow(Date.Now.Minute, 4).ToString, Math.Pow(Date.Now.Minute, 4).ToString)
        x3 = x3.Substring(0, 2)

        Dim accKey As String = ""
        Dim drAux As OleDbDataReader = bd.ConsultaBD("Select Cifras from opciones")
        If drAux.Read Then
            accKey = drAux("cifras")
        End If

        min = Crypt(Crypt(Crypt(min, accKey), accKey), accKey).Substring(0, 2)
        x3 = Crypt(Crypt(Crypt(x3, accKey), accKey), accKey).Substring(0, 2)
        Dim ganador As String = min & TRAD(tipo, tabla) & x3
        Return ganador
    End Function
    ''' <summary>
    ''' Runs the consistency checks in order: table comparison, then date checks by licence type,
    ''' then the item check for type 3. Each failure calls reparar, and most also record a reason.
    ''' tipoLic is read before any repair, so the later branches use the type found on entry.
    ''' Returns the day of the month, disco_num and the first three letters of tipo_programa joined
    ''' as text.
    ''' </summary>
    Public Function GoTo10() As String
        'Si llega aqui es que ya pasamos los test de tipo de Ordenador, su existencia, la hora del sistema y la validez del numero de licencia
        'Realizamos, los test de validez de la cadena de control
        'Obtenemos el Tipo de la licencia
        Dim tipoLic As Integer = ObtenerTipoLic()
        Dim accKey As String = Date.Now.Day & disco_num & Left(tipo_programa, 3)

        'Test que verifica que todos los elementos son iguales en las dos tablas
        If CompararTablas() = False Then
            reparar()
            GuardarMotivo("10")
        End If
        'Cada tipo de Licencia tiene su forma de probar las caducidadades. Las repasaremos por cada tipo de Licencia
        If tipoLic = "0" Then 'Licencia completa
            If ComprobarFechas(tipoLic) = False Then
                reparar()
                GuardarMotivo("20")
            End If
        ElseIf tipolic = "1" Then 'Licencia no completa
            ' Type 1 licences of TPV programs skip the date check entirely.
            If (Not tipo_programa.Contains("TPV")) Then
                If ComprobarFechas(tipoLic) = False Then
                    reparar()
                    GuardarMotivo("20")
                End If
            End If
        End If
        If tipoLic = "3" Then 'Licencia Punto Venta
            If (Not ComprobarItems()) Then
                reparar()
            End If
        End If
        Return accKey
    End Function

    ''' <summary>
    ''' Returns True only when both tables hold this terminal's row and all 17 columns agree. The
    ''' comparison stops at the first difference.
    ''' </summary>
    Private Function CompararTablas() As Boolean
        Dim i As Integer
        Dim drAux1 As OleDbDataReader
        Dim drAux2 As OleDbDataReader
        Dim tablasIguales As Boolean = True
        Dim cadena1 As String = "Select temp_1, temp_2, temp_3, temp_4, temp_5, temp_6, " &
            "temp_7,temp_8, temp_9, temp_10,temp_11, temp_12, temp_13, temp_14, temp_15, temp_16, " &
            "temp_17 from temp_1 where temp_11 = '" & TRAD(disco_num, "temp_1") & "' and " &
            "temp_13 = '" & TRAD(proc, "temp_1") & "'"
        Dim cadena2 As String = "Select entradas_1, entradas_2, entradas_3, entradas_4, " &
            "entradas_5, entradas_6, entradas_7, entradas_8, entradas_9, entradas_10, " &
            "entradas_11, entradas_12, entradas_13, entradas_14, entradas_15, entradas_16, " &
            "entradas_17 from entradas where entradas_11 = '" & TRAD(disco_num, "entradas") & "' and " &
            "entradas_13 = '" & TRAD(proc, "entradas") & "'"
        drAux1 = bd.ConsultaBD(cadena1)
        drAux2 = bd.ConsultaBD(cadena2)
        If drAux1.Read And drAux2.Read Then
            i = 0
            While i < drAux1.FieldCount And tablasIguales = True
                ' Indexes 3 and 11 are columns _4 and _12, whose marker prefixes depend on the
                ' minute. Only the decoded type character at position 2 is compared.
                If i = 3 Or i = 11 Then
                    If drAux1(i).ToString.Length > 1 Then
                        If Not UnTRAD(drAux1(i).ToString.Substring(2, 1), "TEMP_1") = UnTRAD(drAux2(i).ToString.Substring(2, 1), "ENTRADAS") Then
                            tablasIguales = False
                        End If
                    Else
                        If drAux1(i) <> drAux2(i) Then
                            tablasIguales = False
                        End If
                    End If
                ElseIf (i = 13) Then
                    If drAux1(i) <> drAux2(i) Then
                        tablasIguales = False
                    End If
                Else
                    ' Other columns are decoded with the entradas alphabet and re-encoded with the
                    ' temp_1 alphabet, so equal digits compare equal across the two encodings.
                    If drAux1(i) <> TRAD(UnTRAD(drAux2(i), "entradas"), "temp_1") Then
                        tablasIguales = False
                    End If
                End If
                i += 1
            End While
        Else
            tablasIguales = False
        End If
        Return tablasIguales
    End Function


    ''' <summary>
    ''' Sets _4 in both tables to a type 4 marker, optionally rewrites the processor or disk column
    ''' with the current encoded identifier, then refreshes the flag file through RegOkWin. The
    ''' campo value is matched case-insensitively. GoTo10 calls this without a field.
    ''' </summary>
    Private Sub reparar(Optional campo As String = "")
        Dim tipoRep As String
        Dim camposExtraT1 As String
        Dim camposExtraEnt As String

        'Tipo = 4 : Ganador de Tipo 1, para que inicie como Licencia No Completa
        tipoRep = TipoAux("4", "temp_1")
        camposExtraT1 = "TEMP_4 = '" & tipoRep & "',"

        tipoRep = TipoAux("4", "entradas")
        camposExtraEnt = "entradas_4 = '" & tipoRep & "',"

        If campo <> "" Then
            'si mandamos reparar un campo concreto, este se pone en las 2 tablas con el valor de la otra
            Select Case UCase(campo)
                Case "PROCESADOR"
                    camposExtraT1 = camposExtraT1 & "temp_13='" & TRAD(proc, "temp_1") & "'"
                    camposExtraEnt = camposExtraEnt & "entradas_13='" & TRAD(proc, "entradas") & "'"
                Case "DISCO"
                    camposExtraT1 = camposExtraT1 & "temp_11='" & TRAD(disco_num, "temp_1") & "'"
                    camposExtraEnt = camposExtraEnt & "entradas_11='" & TRAD(disco_num, "entradas") & "'"
            End Select
        End If

        'quitamos las comas finales si estan
        If Microsoft.VisualBasic.Right(camposExtraT1, 1) = "," Then
            camposExtraT1 = Microsoft.VisualBasic.Mid(camposExtraT1, 1, Len(camposExtraT1) - 1)
        End If

        If Microsoft.VisualBasic.Right(camposExtraEnt, 1) = "," Then
            camposExtraEnt = Microsoft.VisualBasic.Mid(camposExtraEnt, 1, Len(camposExtraEnt) - 1)
        End If

        bd.GrabacionBD("update TEMP_1 set " & camposExtraT1 & " where temp_11='" & TRAD(disco_num, "temp_1") & "' and temp_13='" & TRAD(proc, "temp_1") & "'")
        bd.GrabacionBD("update entradas set " & camposExtraEnt & " where entradas_11='" & TRAD(disco_num, "entradas") & "' and entradas_13='" & TRAD(proc, "entradas") & "'")
        RegOkWin()
    End Sub
    ''' <summary>
    ''' Types 2 and 8 always pass, and type 5 never does. Other types pass when the start date is
    ''' today or earlier and the expiry date is today or later, counted in whole days. For example,
    ''' a start 3 days ago gives -3 and an expiry in 10 days gives 10, so the result is True.
    ''' </summary>
    Public Function ComprobarFechas(ByVal param1 As Integer) As Boolean 'Devuelve True si es correcta, False si esta caducada
        Dim ok As Boolean = False
        If param1 = 2 Or param1 = 8 Then 'Demo o Licencia siempre completa 
            ok = True
        Else
            If param1 = 5 Then 'Licencia No completa ONLY Mobile
                ok = False
            Else
                Dim fech_ini = ObtenerFechaInicioLicencia()
                Dim fech_cad = ObtenerFechaCaducidad()

                If DateDiff(DateInterval.Day, Date.Now, fech_ini) <= 0 And DateDiff(DateInterval.Day, Date.Now, fech_cad) >= 0 Then
                    ok = True
                End If
            End If
        End If
        Return ok
    End Function
    ''' <summary>
    ''' Returns True, meaning the check passes, except when all three hold: the installation is at
    ''' least 10 months old, today is Monday to Thursday, and the accesos value exceeds 220. GoTo10
    ''' repairs only when this returns False.
    ''' </summary>
    Private Function ComprobarItems() As Boolean
        Dim bloqueo As Boolean = True

        'Obtenemos el valor restrictivo para 1 tpv
        Dim limiteVentasShd As Long = 0
        ' Here the entradas row is matched by identificador equal to the plain disco_num and proc
        ' joined together. Val gives 0 when the value is missing.
        Dim drAux As OleDbDataReader = bd.ConsultaBD("Select accesos from entradas where identificador = '" & disco_num & proc & "'")
        If drAux.Read Then
            limiteVentasShd = Val(drAux("accesos"))
        End If

        Dim fecha_ini = obtenerF_Instalacion()

        ' During the first 10 months after installation no limit is checked.
        If fecha_ini.AddMonths(10) > Date.Now Then



        Else
            If Date.Now.DayOfWeek = DayOfWeek.Monday Or Date.Now.DayOfWeek = DayOfWeek.Tuesday Or
                Date.Now.DayOfWeek = DayOfWeek.Wednesday Or Date.Now.DayOfWeek = DayOfWeek.Thursday Then
                If limiteVentasShd > 220 Then
                    bloqueo = False
                End If
            End If


        End If

        Return bloqueo
    End Function
    ''' <summary>
    ''' Applies fixed limits chosen by program type. Invoices, products, clients and accesses are
    ''' checked in sequence, and the first exceeded limit stops the chain and records reason 13 to
    ''' 16. A program type not listed leaves every limit at zero.
    ''' </summary>
    Private Function ComprobarFijos() As Boolean
        Dim fijosOK As Boolean = True
        Dim limiteventas As Long
        Dim limiteProductos As Long
        Dim limiteClientes As Long
        Dim limiteAccesos As Long
        Dim limiteDias As Long
        Dim limiteVentasShd As Long
        Dim limiteAccesosShd As Long

        Select Case UCase(tipo_programa)
            Case "PELUQUERIA", "PERFUMERIA", "TPV", "TALLACOLOR", "ESTETICA", "SPA", "DROGUERIA", "CLINICAS"
                limiteventas = 2000
                limiteProductos = 200
                limiteClientes = 200
                limiteAccesos = 400
                limiteDias = 180
                limiteVentasShd = limiteventas
                limiteAccesosShd = limiteAccesos
            Case "SUPERMERCADO"
                limiteventas = 7000
                limiteProductos = 1200
                limiteClientes = 200
                limiteAccesos = 500
                limiteDias = 180
                limiteVentasShd = limiteventas
                limiteAccesosShd = limiteAccesos
            Case "ZAPATERIA"
                limiteventas = 2000
                limiteProductos = 300
                limiteClientes = 200
                limiteAccesos = 400
                limiteDias = 180
                limiteVentasShd = limiteventas
                limiteAccesosShd = limiteAccesos
            Case "PANADERIA"
                limiteventas = 7000
                limiteProductos = 500
                limiteClientes = 200
                limiteAccesos = 500
                limiteDias = 180
                limiteVentasShd = limiteventas
                limiteAccesosShd = limiteAccesos
            Case "RESTAURANTE"
                limiteventas = 7000
                limiteProductos = 400
                limiteClientes = 200
                limiteAccesos = 500
                limiteDias = 180
                limiteVentasShd = limiteventas
                limiteAccesosShd = limiteAccesos
            Case "COPAS"
                limiteventas = 7000
                limiteProductos = 400
                limiteClientes = 200
                limiteAccesos = 500
                limiteDias = 180
                limiteVentasShd = limiteventas
                limiteAccesosShd = limiteAccesos
            Case "FASTFOOD"
                limiteventas = 7000
                limiteProductos = 400
                limiteClientes = 400
                limiteAccesos = 500
                limiteDias = 180
                limiteVentasShd = limiteventas
                limiteAccesosShd = limiteAccesos
        End Select

        'Si esta seteado el limite de items verificamos que no hay mas datos de los que puede contener
        Dim drAux As OleDbDataReader
        Dim Cantidad As Integer
        Dim cAccesos As Integer
        ' Cantidad keeps the invoice count for the later tightened check. It stays 0 if the query
        ' returns no row.
        drAux = bd.ConsultaBD("Select count(numero) as cantidad from Cabecera_factura")
        If drAux.Read Then
            Cantidad = drAux("cantidad")
            If Cantidad > limiteventas Then
                fijosOK = False
                GuardarMotivo("13")
            End If
        End If
        If fijosOK Then
            drAux = bd.ConsultaBD("Select count(codigo) as cantidad from Productos")
            If drAux.Read Then
                If drAux("cantidad") > limiteProductos Then
                    fijosOK = False
                    GuardarMotivo("14")
                End If
            End If
        End If
        If fijosOK Then
            drAux = bd.ConsultaBD("Select count(codigo) as cantidad from clientes")
            If drAux.Read Then
                If drAux("cantidad") > limiteClientes Then
                    fijosOK = False
                    GuardarMotivo("15")
                End If
            End If
        End If

        If fijosOK Then
            ' Accesses are read from the entradas row whose identificador is the plain disco_num
            ' and whose entradas_13 is the encoded processor.
            drAux = bd.ConsultaBD("Select accesos from entradas where identificador = '" & disco_num & "' and entradas_13 = '" & TRAD(proc, "entradas") & "'")
            If drAux.Read Then
                cAccesos = Val(drAux("accesos"))
                If cAccesos > limiteAccesos Then
                    fijosOK = False
                    GuardarMotivo("16")
                End If
            End If
        End If

        'Comprobamos en las fechas de instalacion y validez que no se excedan los limites en menos de 1000
        If fijosOK Then
            ' Once limiteDias days have passed since installation, thresholds tighten to 1000
            ' below the sales limit and 100 below the access limit. For SUPERMERCADO this means
            ' more than 6000 invoices or more than 400 accesses. Both reasons 17 and 18 may be
            ' recorded.
            Dim fechApr As Date = obtenerF_Instalacion.AddDays(limiteDias)
            Dim fechAct As Date = Date.Now
            If fechApr > fechAct Then
            Else
                If Cantidad > (limiteVentasShd - 1000) Then
                    fijosOK = False
                    GuardarMotivo("17")
                End If
                If cAccesos > (limiteAccesosShd - 100) Then
                    fijosOK = False
                    GuardarMotivo("18")
                End If
            End If
        End If
        Return fijosOK
    End Function
    ''' <summary>
    ''' Same sequence of checks and reason codes as ComprobarFijos, but all limits come from the
    ''' first row of the temporales table. Without a row, every limit stays zero.
    ''' </summary>
    Private Function comprobarTemporales() As Boolean
        Dim fijosOK As Boolean = True
        Dim limiteventas As Long
        Dim limiteProductos As Long
        Dim limiteClientes As Long
        Dim limiteAccesos As Long
        Dim limiteDias As Long
        Dim limiteVentasShd As Long
        Dim limiteAccesosShd As Long
        Dim drAux As OleDbDataReader = bd.ConsultaBD("Select * from temporales")
        If drAux.Read Then
            limiteventas = drAux("temp_ven")
            limiteProductos = drAux("temp_prod")
            limiteClientes = drAux("temp_cli")
            limiteAccesos = drAux("temp_acc")
            limiteDias = drAux("temp_dias")
            limiteVentasShd = drAux("temp_sven")
            limiteAccesosShd = drAux("temp_sacc")
        End If
        'Si esta seteado el limite de items verificamos que no hay mas datos de los que puede contener
        Dim Cantidad As Integer
        Dim cAccesos As Integer
        drAux = bd.ConsultaBD("Select count(numero) as cantidad from Cabecera_factura")
        If drAux.Read Then
            Cantidad = drAux("cantidad")
            If Cantidad > limiteventas Then
                fijosOK = False
                GuardarMotivo("13")
            End If
        End If
        If fijosOK Then
            drAux = bd.ConsultaBD("Select count(codigo) as cantidad from Productos")
            If drAux.Read Then
                If drAux("cantidad") > limiteProductos Then
                    fijosOK = False
                    GuardarMotivo("14")
                End If
            End If
        End If
        If fijosOK Then
            drAux = bd.ConsultaBD("Select count(codigo) as cantidad from clientes")
            If drAux.Read Then
                If drAux("cantidad") > limiteClientes Then
                    fijosOK = False
                    GuardarMotivo("15")
                End If
            End If
        End If

        If fijosOK Then
            drAux = bd.ConsultaBD("Select accesos from entradas where identificador = '" & disco_num & "' and entradas_13 = '" & TRAD(proc, "entradas") & "'")
            If drAux.Read Then
                cAccesos = Val(drAux("accesos"))
                If cAccesos > limiteAccesos Then
                    fijosOK = False
                    GuardarMotivo("16")
                End If
            End If
        End If

        'Comprobamos en las fechas de instalacion y validez que no se excedan los limites en menos de 1000
        If fijosOK Then
            Dim fechApr As Date = obtenerF_Instalacion.AddDays(limiteDias)
            Dim fechAct As Date = Date.Now

            If fechApr > fechAct Then
            Else
                If Cantidad > (limiteVentasShd - 1000) Then
                    fijosOK = False
                    GuardarMotivo("17")
                End If
                If cAccesos > (limiteAccesosShd - 100) Then
                    fijosOK = False
                    GuardarMotivo("18")
                End If
            End If
        End If

        Return fijosOK

    End Function

    ''' <summary>
    ''' True when the type character at position 2 of the temp_12 marker decodes to "1". RegOk
    ''' writes that value for type 7 and "0" for types 1 and 2 of TPV programs. A null column gives
    ''' False.
    ''' </summary>
    Public Function LicCompleta() As Boolean
        Dim lcomp As Boolean = False
        Dim strDisco As String = TRAD(disco_num, "temp_1")
        Dim strProc As String = TRAD(proc, "temp_1")
        Dim drAux As OleDbDataReader = bd.ConsultaBD("Select temp_12 from temp_1 where temp_11='" & strDisco & "' and temp_13='" & strProc & "'")
        If drAux.Read Then
            If Not IsDBNull(drAux(0)) Then
                If UnTRAD(drAux(0).ToString.Substring(2, 1), "temp_1") = "1" Then
                    lcomp = True
                End If
            End If
        End If
        Return lcomp
    End Function

    ''' <summary>
    ''' Returns True when a table has reached its item limit. This applies only to TPV programs
    ''' whose licence type is 8. The count uses column codigo, so the table must have it. Tables not
    ''' listed, and all other licence types, return False.
    ''' </summary>
    Public Function ComprobarLimiteItems(tabla As String) As Boolean
        Dim bloqueo = False
        'Licencia No completa solo se le prueban los items
        If tipo_programa.Contains("TPV") And ObtenerTipoLic() = "8" Then

            'Obtenemos la cantidad de items de la tabla mediante una consulta
            Dim drAux As OleDbDataReader = bd.ConsultaBD("Select count(codigo) as cantidad from " & tabla)
            If drAux.Read Then
                Select Case UCase(tabla)
                    Case "PROVEEDORES"
                        ' Limits use >=, so the sixth supplier already returns True.
                        If drAux("cantidad") >= 6 Then bloqueo = True
                    Case "PRODUCTOS"
                        If tipo_programa = "TPVPELUQUERIA" Then
                            If drAux("cantidad") >= 300 Then bloqueo = True

                        Else
                            If drAux("cantidad") >= 500 Then bloqueo = True

                        End If
                    Case "SECCION"
                        If drAux("cantidad") >= 5 Then bloqueo = True
                    Case "EMPLEADOS"
                        If drAux("cantidad") >= 3 Then bloqueo = True
                    Case "FORMAPAGO"
                        If tipo_programa = "TPVPELUQUERIA" Then
                            If drAux("cantidad") >= 4 Then bloqueo = True

                        Else
                            If drAux("cantidad") >= 3 Then bloqueo = True

                        End If

                    Case "CLIENTES"
                        If tipo_programa = "TPVPELUQUERIA" Then
                            If drAux("cantidad") >= 200 Then bloqueo = True

                        Else
                            If drAux("cantidad") >= 50 Then bloqueo = True

                        End If

                    Case "SERVICIOS"
                        If drAux("cantidad") >= 80 Then bloqueo = True
                End Select

            End If
        End If
        Return bloqueo
    End Function
    ''' <summary>
    ''' Counts the invoices dated on the given day and returns True when the daily limit for the
    ''' program type is reached. The check runs only for TPV programs with licence type 8 and only
    ''' when tabla is exactly CABECERA_FACTURA. The sentinel date in the code is replaced by today.
    ''' </summary>
    Public Function ComprobarLimiteItems(tabla As String, fechaventa As Date) As Boolean
        Dim bloqueo = False
        'Licencia No completa solo se le prueban los items
        If tipo_programa.Contains("TPV") And ObtenerTipoLic() = "8" Then
            If tabla = "CABECERA_FACTURA" Then
                If fechaventa = #1/1/2000# Then
                    fechaventa = Date.Now
                End If
                ' Access/Jet date literals between # are read month first, hence the MM/dd/yyyy
                ' format.
                Dim drAux As OleDbDataReader = bd.ConsultaBD("Select count(numero) as cantidad from cabecera_factura where fechaventa  = #" & Format(fechaventa, "MM/dd/yyyy") & "#")
                If drAux.Read Then
                    ' Default daily limit is 15, lowered to 10 for the listed retail types and to
                    ' 5 for the listed service types.
                    Dim limite = 15
                    If tipo_programa = "TPVTALLACOLOR" Or tipo_programa = "TPVZAPATERIA" Or
                        tipo_programa = "TPVPANADERIA" Or tipo_programa = "TPVPASTELERIA" Or
                        tipo_programa = "TPVSUPERMERCADO" Or tipo_programa = "TPVPERFUMERIA" Or
                        tipo_programa = "TPVPAPELERIA" Or tipo_programa = "TPVJOYERIA" Or tipo_programa = "Restaurante_Net" Then

                        limite = 10
                    End If
                    If tipo_programa = "TPVPELUQUERIA" Or tipo_programa = "TPVCANINA" Or
                        tipo_programa = "TPVCLINICAS" Or tipo_programa = "TPVESTETICA" Then

                        limite = 5
                    End If
                    If drAux("cantidad") >= limite Then bloqueo = True
                End If
            End If

        End If
        Return bloqueo
    End Function

    ''' <summary>
    ''' Sets the expiry date for this terminal in one table. It writes a type 1 marker into _4 and
    ''' the encoded date into _3, the column ObtenerFechaCaducidad reads for type 1 licences.
    ''' </summary>
    Public Sub ModificarCad(tabla As String, fCad As Date)
        Dim sufijo = ""
        Dim t1 = ""
        Dim t2 = ""
        Dim t3 = ""
        Dim t4 As String = TRAD(disco_num, tabla)
        t3 = ""
        Dim t5 As String = TRAD(proc, tabla)
        Select Case UCase(tabla)
            Case "TEMP_1"
                sufijo = "temp_"
                t2 = "TEMP_11"
                t3 = "TEMP_13"
            Case "ENTRADAS"
                sufijo = "entradas_"
                t2 = "ENTRADAS_11"
                t3 = "ENTRADAS_13"
        End Select
        Dim tipoRep As String
        tipoRep = TipoAux("1", tabla)
        t1 = ""
        t1 = t1 & sufijo & "4=" & tipoRep & "|"
        t1 = t1 & sufijo & "3=" & TRAD(ConvFecha(fCad), tabla) & "|"
        bd.Update_BD_Local(tabla, t1, "Tienda", False, t2 & "='" & t4 & "' and " & t3 & "='" & t5 & "'", False, "", "", "", -1)
    End Sub

End Class
