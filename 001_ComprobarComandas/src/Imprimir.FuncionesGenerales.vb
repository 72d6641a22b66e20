' Helpers for the Imprimir class that turn data into print-ready text. EnLetras spells a numeric
' string out in Spanish words, calling itself once to spell the decimal part. LineaDesglose builds
' one fixed-width line of a tax breakdown from a label, a base and an amount. ObtenerCodBarras
' queries the productos table through the class's bd member and returns a product's barcode text.
' The three functions share no state and can be called in any order.
Partial Public Class Imprimir

    'Anexion a los datos de objetos propietarios de la clase general

#Region "funciones Generales"
    '#######################################################################
    'Monta de forma textual un numero. En euro.
    '#######################################################################
    ''' <summary>
    ''' Transforma numeros, en texto.
    ''' </summary>
    ''' <param name="numero">Cadena numerica a transformar</param>
    ''' <param name="moneda">divisa a poner a continuacion.</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function EnLetras(ByVal numero As String, ByVal moneda As String) As String
        ' n is first the input length and later the digit place counted from the right; f walks
        ' the input; cadndec is the same digit's position counted from the left.
        Dim n As Integer, f As Integer, cadndec As Integer
        Dim literal As String = ""
        Dim decimales As String
        Dim parteentera As String
        ' punto serves two purposes: while splitting it marks that the dot has been passed, and in
        ' the spelling loop "S" means the tens word already said the units digit.
        Dim punto As String = "N"

        n = Len(numero)
        f = 1
        ' Splits the input at the dot: characters before it go to parteentera and characters after
        ' it go to decimales; any later dot is skipped rather than stored.
        Do While f <= n
            If Mid$(numero, f, 1) = "." Then
                punto = "S"
            Else
                If punto = "N" Then
                    parteentera = parteentera + Mid$(numero, f, 1)
                Else
                    decimales = decimales + Mid$(numero, f, 1)
                End If
            End If
            f = f + 1
        Loop
        ' The minus sign is no digit position: it is taken off here and said as "menos" below.
        Dim negativo As Boolean = Left$(parteentera, 1) = "-"
        If negativo Then parteentera = Mid$(parteentera, 2)

        ' A single decimal digit is read as tenths, so ".5" becomes "50" and is spelled
        ' "cincuenta" rather than "cinco".
        If Len(decimales) = 1 Then
            decimales = decimales + "0"
        End If

        If Len(decimales) > 0 Then
            ' The decimal digits hold no dot, so the recursive call treats them as a whole number
            ' and adds no currency; "05" is spelled "cinco ".
            decimales = EnLetras(decimales, "")
        End If

        ' Reset needed because a dot in the input leaves punto at "S", which would otherwise
        ' suppress the units digit of a number with no tens position, such as "7.5".
        punto = "N"

        ' The range test uses Val of the whole input, decimals included; anything outside plus or
        ' minus 999,999,999 returns an empty string instead of words.
        If Val(numero) >= -999999999# And Val(numero) <= 999999999# Then
            ' Digits are read left to right while n counts down the place value; for "1234" the
            ' first pass has n=4 and cadndec=1, and the last has n=1 and cadndec=4.
            For n = Len(parteentera) To 1 Step -1
                cadndec = Len(parteentera) - (n - 1)
                ' Places 3, 6 and 9 are hundreds, 2, 5 and 8 are tens, and 1, 4 and 7 are units of
                ' the units, thousands and millions groups; a "0" digit matches no case and adds
                ' nothing.
                Select Case n
                    Case 3, 6, 9
                        Select Case Mid$(parteentera, cadndec, 1)
                            ' A "1" in the hundreds is "cien" only when both following digits are
                            ' "0" (100 gives "cien", 101 gives "ciento uno").
                            Case "1"
                                'centena
                                If Mid$(parteentera, cadndec + 1, 1) = "0" And Mid$(parteentera, cadndec + 2, 1) = "0" Then
                                    'cien
                                    literal = literal + "cien "
                                Else
                                    'ciento
                                    literal = literal + "ciento "
                                End If
                            Case "2"
                                'doscientos
                                literal = literal + "doscientos "
                            Case "3"
                                'trescientos
                                literal = literal + "trescientos "
                            Case "4"
                                'cuatrocientos
                                literal = literal + "cuatrocientos "
                            Case "5"
                                'quinientos
                                literal = literal + "quinientos "
                            Case "6"
                                'seiscientos
                                literal = literal + "seiscientos "
                            Case "7"
                                'setecientos
                                literal = literal + "setecientos "
                            Case "8"
                                'ochocientos
                                literal = literal + "ochocientos "
                            Case "9"
                                'novecientos
                                literal = literal + "novecientos "
                        End Select
                    Case 2, 5, 8
                        'Decena
                        punto = "N"
                        Select Case Mid$(parteentera, cadndec, 1)
                            ' For 10 to 15 the tens digit already names the whole pair, so punto
                            ' is set to "S" and the units digit is skipped.
                            Case "1"
                                'diez
                                If Mid$(parteentera, cadndec + 1, 1) = "0" Then
                                    punto = "S"
                                    literal = literal + "diez "
                                End If
                                'once
                                If Mid$(parteentera, cadndec + 1, 1) = "1" Then
                                    punto = "S"
                                    literal = literal + "once "
                                End If
                                'doce
                                If Mid$(parteentera, cadndec + 1, 1) = "2" Then
                                    punto = "S"
                                    literal = literal + "doce "
                                End If
                                'trece
                                If Mid$(parteentera, cadndec + 1, 1) = "3" Then
                                    punto = "S"
                                    literal = literal + "trece "
                                End If
                                'catorce
                                If Mid$(parteentera, cadndec + 1, 1) = "4" Then
                                    punto = "S"
                                    literal = literal + "catorce "
                                End If
                                'quince
                                If Mid$(parteentera, cadndec + 1, 1) = "5" Then
                                    punto = "S"
                                    literal = literal + "quince "
                                End If
                                '-----
                                If Mid$(parteentera, cadndec + 1, 1) > "5" Then
                                    punto = "N"
                                    literal = literal + "dieci"
                                End If
                            Case "2"
                                'veinte
                                If Mid$(parteentera, cadndec + 1, 1) = "0" Then
                                    literal = literal + "veinte "
                                    punto = "S"
                                Else
                                    ' Same joining as "dieci": 23 gives "veintitres ".
                                    literal = literal + "veinti"
                                    punto = "N"
                                End If
                            Case "3"
                                'treinta
                                If Mid$(parteentera, cadndec + 1, 1) = "0" Then
                                    literal = literal + "treinta "
                                    punto = "S"
                                Else
                                    ' From thirty upward the units word follows "y", so 34 gives
                                    ' "treinta y cuatro ".
                                    literal = literal + "treinta y "
                                    punto = "N"
                                End If
                            Case "4"
                                'cuarenta
                                If Mid$(parteentera, cadndec + 1, 1) = "0" Then
                                    literal = literal + "cuarenta "
                                    punto = "S"
                                Else
                                    literal = literal + "cuarenta y "
                                    punto = "N"
                                End If
                            Case "5"
                                'cincuenta
                                If Mid$(parteentera, cadndec + 1, 1) = "0" Then
                                    literal = literal + "cincuenta "
                                    punto = "S"
                                Else
                                    literal = literal + "cincuenta y "
                                    punto = "N"
                                End If
                            Case "6"
                                'sesenta
                                If Mid$(parteentera, cadndec + 1, 1) = "0" Then
                                    literal = literal + "sesenta "
                                    punto = "S"
                                Else
                                    literal = literal + "sesenta y "
                                    punto = "N"
                                End If
                            Case "7"
                                'setenta
                                If Mid$(parteentera, cadndec + 1, 1) = "0" Then
                                    literal = literal + "setenta "
                                    punto = "S"
                                Else
                                    literal = literal + "setenta y "
                                    punto = "N"
                                End If
                            Case "8"
                                'ochenta
                                If Mid$(parteentera, cadndec + 1, 1) = "0" Then
                                    literal = literal + "ochenta "
                                    punto = "S"
                                Else
                                    literal = literal + "ochenta y "
                                    punto = "N"
                                End If
                            Case "9"
                                'noventa
                                If Mid$(parteentera, cadndec + 1, 1) = "0" Then
                                    literal = literal + "noventa "
                                    punto = "S"
                                Else
                                    literal = literal + "noventa y "
                                    punto = "N"
                                End If
                        End Select
                    ' Units words are added only when punto is "N", that is when the tens digit
                    ' did not already name them.
                    Case 1, 4, 7
                        Select Case Mid$(parteentera, cadndec, 1)
                            Case "1"
                                'unidad
                                If punto = "N" Then
                                    ' A final 1 is "uno"; a 1 in the thousands or millions place
                                    ' is "un" after other words (21000 gives "veintiun mil ") and
                                    ' nothing when it leads, giving "mil" rather than "un mil".
                                    If n = 1 Then
                                        literal = literal + "uno "
                                    Else
                                        'miles-millones
                                        If Len(literal) > 0 Then
                                            literal = literal + "un "
                                        Else
                                            literal = ""
                                        End If

                                    End If
                                End If
                            Case "2"
                                'dos
                                If punto = "N" Then
                                    literal = literal + "dos "
                                End If
                            Case "3"
                                'tres
                                If punto = "N" Then
                                    literal = literal + "tres "
                                End If
                            Case "4"
                                'cuatro
                                If punto = "N" Then
                                    literal = literal + "cuatro "
                                End If
                            Case "5"
                                'cinco
                                If punto = "N" Then
                                    literal = literal + "cinco "
                                End If
                            Case "6"
                                'seis
                                If punto = "N" Then
                                    literal = literal + "seis "
                                End If
                            Case "7"
                                'siete
                                If punto = "N" Then
                                    literal = literal + "siete "
                                End If
                            Case "8"
                                'ocho
                                If punto = "N" Then
                                    literal = literal + "ocho "
                                End If
                            Case "9"
                                'nueve
                                If punto = "N" Then
                                    literal = literal + "nueve "
                                End If
                        End Select
                End Select

                'Veo -quizas- si se ponen miles
                If n = 4 Then
                    ' With six digits or fewer, "mil" is always added at this position. For longer
                    ' numbers it depends on the thousands group, the three digits up to this one.
                    If Right$(Left$(parteentera, cadndec), 3) <> "000" Or _
                         Len(parteentera) <= 6 Then
                        ' Example: "5000000" reaches n=4 with Left$ giving "5000" and Right$
                        ' giving "000", and the length is 7, so no "mil" is added and the result
                        ' is "cinco millones ".
                        literal = literal + "mil "
                    End If
                End If
                'Veo -quizas- si se ponen millones
                If n = 7 Then
                    ' Singular "millón" only for a seven-digit number starting with 1; eight or
                    ' nine digits always use "millones" (21000000 gives "veintiun millones ").
                    If Len(parteentera) = 7 And _
                       Mid$(parteentera, 1, 1) = "1" Then
                        ' The leading 1 at place 7 added nothing, so the empty literal gets "un "
                        ' here to read "un millón".
                        If Len(literal) = 0 Then
                            literal = "un "
                        End If
                        literal = literal + "millón "
                    Else
                        literal = literal + "millones "
                    End If
                End If
            Next n
            ' Example "1234.5": the integer part gives "mil doscientos treinta y cuatro " and the
            ' decimals give "cincuenta ", joined with "con ". A zero integer part adds no words,
            ' so only "con" and the decimals remain.
            If decimales <> "" Then
                'Si los tiene...
                If negativo Then
                    literal = "menos " + literal + "con " + decimales
                Else
                    literal = literal + "con " + decimales
                End If
            Else
                'Si no los tiene...
                If negativo Then
                    ' The sign removed earlier is spoken first, ahead of both the integer and
                    ' decimal words.
                    literal = "menos " + literal
                Else
                End If
            End If
            'Si tiene alguna moneda la pongo
            If Len(moneda) > 0 Then
                ' The literal already ends in a space, so the currency follows after one more
                ' space.
                literal = literal + " " + moneda
            End If
            'devuelvo el literal...
            EnLetras = literal
        Else
            ' Si pasamos al parametro de la funcion numeros mayores de
            ' novecientos noventa y nueve millones,
            ' ha de ser modificada...
            EnLetras = ""
        End If
    End Function

    'Funcion que me hace una linea de desglose de IVA.
    ''' <summary>
    ''' Crea una linea para imprimir las cuotas.
    ''' </summary>
    ''' <param name="numcaracteres"></param>
    ''' <param name="Tipo">Cadena inicio de la linea.</param>
    ''' <param name="base">Base imponible a imprimir</param>
    ''' <param name="cuota">cantidad de la cuota</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Private Function LineaDesglose(ByVal numcaracteres As Integer, ByVal Tipo As String, ByVal base As String, ByVal cuota As String) As String
        ' Right-aligns the amount in 10 characters by padding on the left; longer values are kept
        ' whole and make the line longer.
        While Len(cuota) < 10
            cuota = " " + cuota
        End While

        ' Right-aligns the base in 9 characters the same way.
        While Len(base) < 9
            base = " " + base
        End While

        ' The label gets what is left after 20 characters: 9 for the base, 1 separator space and
        ' 10 for the amount.
        Dim cad As Integer = numcaracteres - 20

        If Len(Tipo) < cad Then
            While Len(Tipo) < cad
                Tipo = Tipo + " "
            End While
        Else
            ' A long label is cut to cad characters; with numcaracteres of 20 it is dropped
            ' entirely, and below 20 the negative length makes Mid raise an exception.
            Tipo = Mid(Tipo, 1, cad)
        End If
        ' Example with numcaracteres 40: a 20-character label + 9 + 1 + 10 gives a 40-character
        ' line, as long as base and amount fit their widths.
        LineaDesglose = Tipo + base + " " + cuota
    End Function
#End Region

#Region "funciones para el String Grid"
    'ObtenerCodBarras
    '#######################################################################
    'Funcion que busca en la BD (ATENCION necesita conocer los datos
    'propietarios del objeto Imprimir
    '#######################################################################
    ''' <summary>
    ''' Busca un registro por su codigo, para recuperar su codigo de barras de productos.
    ''' </summary>
    ''' <param name="codigo">Código de producto a buscar.</param>
    ''' <returns>String</returns>
    ''' <remarks>Realiza la apertura de un DataReader</remarks>
    Private Function ObtenerCodBarras(ByVal codigo As Long) As String
        ' Empty is the result when no product row matches the code.
        ObtenerCodBarras = ""
        Dim Consulta As String = ""

        ' The code is a Long, so only its digits and an optional minus sign go into the query
        ' text.
        Consulta = "select codigoBarras from productos where codigo = " & codigo
        Dim ReadR As OleDb.OleDbDataReader = bd.ConsultaBD(Consulta)
        ' Only the first returned row is read; further matches are ignored.
        If ReadR.Read Then
            ' A NULL barcode column comes back as an empty string rather than DBNull.
            ObtenerCodBarras = IIf(IsDBNull(ReadR("codigoBarras")), "", ReadR("codigoBarras"))
        End If
        ' The reader is closed on both paths, whether or not a row was found.
        ReadR.Close()
    End Function
#End Region


End Class
