' Prints tickets through two paths that share one printer name. Raw strings are written to a
' Windows spooler handle opened through winspool, while formatted text is drawn on the VB6
' compatibility Printer held in p. InicioImpresion opens the raw document and selects p by device
' name. Layout methods then move CurrentX and CurrentY, set fonts and alignment, and print text.
' FinImpresion closes the raw job and ends p's document. Raw commands such as AbrirGaveta only
' reach the printer between those two calls, and EscogerDiseno picks the layout used for product
' rows.
Option Strict Off

Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Text
Imports System.ComponentModel

Public Class impresionTicket


    ''' <summary>
    ''' Starts as a new Printer and is replaced by SetPrinterName when an installed printer's
    ''' DeviceName matches the requested name.
    ''' </summary>
    Private p As New VB6.Printer
    Public nombreImpresora As String
    Private _Path As String

#Region "Types"

    ''' <summary>
    ''' Default leaves CurrentX untouched, so EscribirLinea continues from wherever the last IrColum
    ''' or Write left it. The other values reposition CurrentX before each line is printed.
    ''' </summary>
    Public Enum TextAlignment As Byte
        [Default] = 0
        Left
        Center
        Right
    End Enum

#End Region

    'Enums

    Private _Align As TextAlignment = TextAlignment.Default

    'Api's

    <DllImport("winspool.Drv", EntryPoint:="OpenPrinterA", SetLastError:=True,
    CharSet:=CharSet.Ansi, ExactSpelling:=True,
   CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function OpenPrinter(
          <MarshalAs(UnmanagedType.LPStr)> ByVal szPrinter As String,
           ByRef hPrinter As IntPtr, ByVal pd As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="ClosePrinter", SetLastError:=True,
   ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function ClosePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="StartDocPrinterA", SetLastError:=True,
    CharSet:=CharSet.Ansi, ExactSpelling:=True,
    CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function StartDocPrinter(ByVal hPrinter As IntPtr,
          ByVal level As Int32, <[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal di As DOCINFOA) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="EndDocPrinter", SetLastError:=True,
    ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function EndDocPrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="StartPagePrinter", SetLastError:=True,
    ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function StartPagePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="EndPagePrinter", SetLastError:=True,
    ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function EndPagePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="WritePrinter", SetLastError:=True,
    ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function WritePrinter(ByVal hPrinter As IntPtr,
           ByVal pBytes As IntPtr, ByVal dwCount As Int32,
          ByRef dwWritten As Int32) As Boolean
    End Function

    ''' <summary>
    ''' Laid out sequentially with ANSI string pointers so it can be passed to StartDocPrinterA at
    ''' level 1. pOutputFile is never assigned and stays Nothing.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Class DOCINFOA
        <MarshalAs(UnmanagedType.LPStr)>
        Public pDocName As String
        <MarshalAs(UnmanagedType.LPStr)>
        Public pOutputFile As String
        <MarshalAs(UnmanagedType.LPStr)>
        Public pDataType As String
    End Class

#Region "Funciones"

    Public Const eInicio As String = Chr(27) + "@"
    ''' <summary>
    ''' Begins with eInicio, so AbrirGaveta sends eInicio's bytes before the rest of the sequence.
    ''' </summary>
    Public Const eGaveta As String = eInicio + Chr(27) + "p" + Chr(0) + "." + "}"

    Dim bIsDebug As Boolean = True

    '' Declaraciones para usar la API de windows
    Dim hPrinter As New System.IntPtr(0)
    ''' <summary>
    ''' hPrinter and di are shared by OpenPrint, EnviarComando and ClosePrint, so one instance holds
    ''' at most one open raw document.
    ''' </summary>
    Dim di As New ComprobarComandas.impresionTicket.DOCINFOA

    Private PrinterOpen As Boolean = False

    Private ReadOnly Property PrinterIsOpen() As Boolean
        Get
            Return PrinterOpen
        End Get
    End Property
    ''' <summary>
    ''' A second call while a document is already open does not reopen anything. It returns True and
    ''' only reselects p. The RAW datatype asks the spooler to pass the written bytes to the printer
    ''' as they are.
    ''' </summary>
    Private Function OpenPrint(ByVal szPrinterName As String) As Boolean
        If PrinterOpen = 0 Then
            'Crea un nuevo documento para enviar datos a la impresora
            di.pDocName = "Documento"
            di.pDataType = "RAW"
            ' If any of the three steps fails, PrinterOpen stays False and every later
            ' EnviarComando returns False; what was already opened is closed again.
            If (OpenPrinter(szPrinterName.Normalize, hPrinter, System.IntPtr.Zero)) Then
                If (StartDocPrinter(hPrinter, 1, di)) Then
                    If (StartPagePrinter(hPrinter)) Then
                       PrinterOpen = True
                    Else
                        EndDocPrinter(hPrinter)
                    End If
                End If
                If Not PrinterOpen Then ClosePrinter(hPrinter)
            End If
        End If
        OpenPrint = PrinterOpen
        ' Runs even when opening failed, so the text path through p can still work without the raw
        ' handle.
        Call SetPrinterName(szPrinterName)
    End Function
    ''' <summary>
    ''' Errors while enumerating printers are ignored. If no name matches, p keeps its previous
    ''' printer, but the document name and font are still reset on every call.
    ''' </summary>
    Private Sub SetPrinterName(ByVal PrinterName As String)
        On Error Resume Next
        For Each inter As VB6.Printer In VB6.Printers
            If inter.DeviceName = PrinterName Then
                p = inter
                Exit For
            End If
        Next
        On Error GoTo 0
        p.DocumentName = "Garravio CRM"
        p.FontName = "Arial"
    End Sub

    ''' <summary>
    ''' Ends the page, then the document, then closes the handle, which is the reverse of the order
    ''' OpenPrint opened them.
    ''' </summary>
    Private Sub ClosePrint()
        If PrinterOpen Then
        EndPagePrinter(hPrinter)
        EndDocPrinter(hPrinter)
        ClosePrinter(hPrinter)
            PrinterOpen = False
        End If
    End Sub


    ''' <summary>
    ''' Decomposes to FormD, drops the NonSpacingMark combining characters and recomposes. For
    ''' example, "Camión" becomes "Camion" and "ñ" becomes "n".
    ''' </summary>
    Private Shared Function QuitarAcento(ByVal stIn As String) As String
        Dim stFormD = stIn.Normalize(NormalizationForm.FormD)
        Dim sb As New Text.StringBuilder()

        For ich = 0 To stFormD.Length - 1
            Dim uc As UnicodeCategory =
    CharUnicodeInfo.GetUnicodeCategory(stFormD(ich))
            If uc <> UnicodeCategory.NonSpacingMark Then
                sb.Append(stFormD(ich))
            End If
        Next
        Return sb.ToString().Normalize(NormalizationForm.FormC)
    End Function
    ''' <summary>
    ''' Returns False without writing when no raw document is open. Otherwise it copies the string
    ''' into an ANSI buffer, writes it to the open handle and frees the buffer immediately. The byte
    ''' count reported back in bytesEscritos is discarded.
    ''' </summary>
    Function EnviarComando(ByVal szPrinterName As String, ByVal szString As String) As Boolean
        Dim bytesEscritos As Integer
        If PrinterOpen = True Then

            Dim nLength As Int32
            Dim pBytes As IntPtr
            bytesEscritos = 0
            nLength = szString.Length
            '' Convierte el string de la impresora a un puntero no administrado
            pBytes = StringToCoTaskMemAnsi(szString)
            '' Envia los bytes de la impresora en el documento abierto
            EnviarComando = WritePrinter(hPrinter, pBytes, nLength, bytesEscritos)
            '' Libera el puntero sin cargar
            FreeCoTaskMem(pBytes)

        Else
            EnviarComando = False
        End If

    End Function
    Public Sub NuevaPagina()
        p.NewPage()
    End Sub


#End Region

    ''' <summary>
    ''' Each feed prints an empty line through EscribirLinea, moving CurrentY down by one line of
    ''' the current font.
    ''' </summary>
    Public Sub FeedPaper(Optional ByVal nSalto As Integer = 1)
        Dim i As Integer
        For i = 1 To nSalto
            EscribirLinea("")
        Next
    End Sub

    ''' <summary>
    ''' Divides the printable width into 100 units, so column 50 starts at half the width.
    ''' </summary>
    Public Sub IrColum(Optional ByVal NumColum As Integer = 0)
        Dim intLugar As Single
        intLugar = p.Width / 100
        p.CurrentX = intLugar * NumColum
    End Sub
    ''' <summary>
    ''' Divides the width into tenths starting at zero: tab 1 is the left edge, and tab 4 is three
    ''' tenths across.
    ''' </summary>
    Public Sub IrTabs(ByVal nTab As Integer)
        Dim intLugar As Single
        intLugar = p.Width / 10
        p.CurrentX = intLugar * (nTab - 1)
    End Sub
    Public Sub SubrayadoOn()
        p.FontUnderline = 1
    End Sub
    Public Sub SubrayadoOff()
        p.FontUnderline = 0
    End Sub

    ''' <summary>
    ''' Convert.ToInt16 throws for non-numeric text and for values above 32767.
    ''' </summary>
    Public Sub Copias(ByVal copias As String)
        Dim copis As Int16
        copis = Convert.ToInt16(copias)
        p.Copies = copis
    End Sub

    Public Sub EndDoc()
        p.EndDoc()
    End Sub

    Public Sub EndJob()
        EndDoc()
    End Sub
#Region "Funciones"

    Public Property Alignment() As TextAlignment
        Get
            Return _Align
        End Get
        Set(ByVal value As TextAlignment)
            _Align = value
        End Set
    End Property

    Public Sub AlignLeft()
        _Align = TextAlignment.Left
    End Sub

    Public Sub AlignCenter()
        _Align = TextAlignment.Center
    End Sub

    Public Sub AlignRight()
        _Align = TextAlignment.Right
    End Sub

    Public Property FontName() As String
        Get
            Return p.FontName
        End Get
        Set(ByVal value As String)
            p.FontName = value
        End Set
    End Property

    Public Property FontSize() As Single
        Get
            Return p.FontSize
        End Get
        Set(ByVal value As Single)
            p.FontSize = value
        End Set
    End Property

    Public Property Bold() As Boolean
        Get
            Return p.FontBold
        End Get
        Set(ByVal value As Boolean)
            p.FontBold = value
        End Set
    End Property

    ''' <summary>
    ''' Draws from the current position to the right edge at the same height, then moves CurrentY
    ''' down 70 units in p's scale.
    ''' </summary>
    Public Sub DrawLine()
        p.DrawWidth = 1
        p.Line(p.Width, p.CurrentY)
        p.CurrentY += 70
    End Sub

    ''' <summary>
    ''' These presets change only the size, keeping the current font name and bold state.
    ''' </summary>
    Public Sub FuenteNormal()
        FontSize = 8.75
    End Sub
    Public Sub FuenteGrande()
        FontSize = 11.5
    End Sub
    Public Sub FuenteMediana()
        FontSize = 7.2
    End Sub
    Public Sub FuentePequena()
        FontSize = 5.5
    End Sub

    Public Sub AsignarTamFuente(Optional ByVal Tam As Single = 7.2)
        FontSize = Tam
    End Sub
    ''' <summary>
    ''' Calling it with no arguments resets the font to 9.5 point Arial, not bold.
    ''' </summary>
    Public Sub SetFont(Optional ByVal FontTamano As Single = 9.5,
        Optional ByVal FontNombre As String = "Arial",
        Optional ByVal BoldEstado As Boolean = False)
        FontSize = FontTamano
        FontName = FontNombre
        Bold = BoldEstado
    End Sub

    ''' <summary>
    ''' The width x is measured on the text before accents are removed. For Center with a width of
    ''' 4000 and x of 1000, CurrentX becomes 2000 − 750 = 1250. Print then ends the line, so
    ''' CurrentY advances.
    ''' </summary>
    Public Sub EscribirLinea(ByVal Text As String)

        Dim x As Single

        x = p.TextWidth(Text)

        Select Case _Align
            Case TextAlignment.Default
            Case TextAlignment.Left
                p.CurrentX = 0
            Case TextAlignment.Center
                p.CurrentX = (p.Width / 2) - (x + 500) / 2
            Case TextAlignment.Right
                p.CurrentX = (p.Width) - x
        End Select
        p.Print(QuitarAcento(Text))
    End Sub
    ''' <summary>
    ''' Centered with the same formula as EscribirLinea, but it ignores _Align and prints the text
    ''' without removing accents.
    ''' </summary>
    Public Sub ImprimirCodBarras(ByVal numeroCodBarras As String)
        Dim x As Single
        x = p.TextWidth(numeroCodBarras)

        p.CurrentX = (p.Width / 2) - (x + 500) / 2
        p.Print(numeroCodBarras)
    End Sub

    ''' <summary>
    ''' Headings are placed at columns 0, 11, 58 and 72, the same positions Diseno2 uses for its
    ''' rows.
    ''' </summary>
    Public Sub CabeceraProdutos(ByVal txtcantidad As String, _
                                ByVal txtdetalle As String, _
                                ByVal txtPU As String, _
                                ByVal txtptotal As String)

        IrColum(0)
        EscribirLetras(txtcantidad)

        IrColum(11)
        EscribirLetras(txtdetalle)

        IrColum(58)
        EscribirLetras(txtPU)

        IrColum(72)
        EscribirLetras(txtptotal)

        EscribirLinea("")
        DrawLine()
      End Sub

    ''' <summary>
    ''' Unlike EscribirLinea, this stays on the current line, so a row is built from several IrColum
    ''' and EscribirLetras calls and is ended by EscribirLinea("").
    ''' </summary>
    Public Sub EscribirLetras(ByVal Text As String)
        p.Write(QuitarAcento(Text))
    End Sub
    ''' <summary>
    ''' Breaks only at 40 characters. A 55-character address prints as 40 characters and then 15;
    ''' any remainder beyond that stays on the second line however long it is.
    ''' </summary>
    Public Sub Escribirdireccion(ByVal Text As String)

        Dim intLongitud As Integer = Text.Length
        Dim stDireccion1 As String = Text
        Dim stlongitud_direccion As Integer = intLongitud - 40
        Dim stDireccion2 As String = Text
        If intLongitud <= 40 Then
            EscribirLinea(Text)
        ElseIf intLongitud > 40 Then
            stDireccion1 = Text.Substring(0, 40)
            stDireccion2 = Text.Substring(40, stlongitud_direccion)
            EscribirLinea(stDireccion1)
            EscribirLinea(stDireccion2)
        End If
    End Sub

    ''' <summary>
    ''' Uses tabs 1, 4 and 7, which are 0, 3 and 6 tenths of the width, matching DetalleImpuestos.
    ''' </summary>
    Public Sub CabeceraImpuestos(ByVal txttipoIva As String, _
                                 ByVal txtbase As String, _
                                 ByVal txtcuota As String)

        IrTabs(1)
        EscribirLetras(txttipoIva)

        IrTabs(4)
        EscribirLetras(txtbase)

        IrTabs(7)
        EscribirLetras(txtcuota)

        EscribirLinea("")
        DrawLine()
    End Sub

    Public Sub DetalleImpuestos(ByVal tipoIva As String, ByVal base As String, ByVal cuota As String)

        IrTabs(1)
        EscribirLetras(tipoIva)

        IrTabs(4)
        EscribirLetras(base)

        IrTabs(7)
        EscribirLetras(cuota)
        EscribirLinea("")

    End Sub

    ''' <summary>
    ''' Must be called before any ImprimirComando or AbrirGaveta, since EnviarComando only writes
    ''' while the raw document is open.
    ''' </summary>
    Public Sub InicioImpresion(ByVal impresora As String)
        nombreImpresora = impresora

        OpenPrint(nombreImpresora)
    End Sub

    ''' <summary>
    ''' Ends the raw spooler job first and then ends p's document, which releases the formatted
    ''' pages.
    ''' </summary>
    Public Sub FinImpresion()
        ClosePrint()
        EndDoc()
    End Sub

    ''' <summary>
    ''' The result of EnviarComando is discarded, so a call made while no document is open has no
    ''' effect and reports nothing.
    ''' </summary>
    Public Sub ImprimirComando(ByVal Line As String)
        EnviarComando(nombreImpresora, Line)
    End Sub

    Public Sub AbrirGaveta()
        ImprimirComando(eGaveta)
    End Sub

#Region "Disenos"
    ''' <summary>
    ''' Writes two lines: the description left-aligned, then "x" plus the quantity with the prices
    ''' at columns 53 and 70. AlignLeft stays in force for later EscribirLinea calls.
    ''' </summary>
    Private Sub Diseno1(ByVal Cantidad As String, ByVal Descripcion As String, ByVal PrecioUnit As String, ByVal PrecioTotal As String)
        For ii As Integer = 1 To 2
            If (ii = 1) Then
                AlignLeft()
                EscribirLinea(Descripcion)
            Else
                IrColum(0)
                EscribirLetras("x " + Cantidad)
                IrColum(53)
                EscribirLetras(PrecioUnit)
                IrColum(70)
                EscribirLetras(PrecioTotal)
                EscribirLinea("")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes one row. Descriptions longer than 20 characters are cut to their first 21; a
    ''' 30-character name prints 21.
    ''' </summary>
    Private Sub Diseno2(ByVal Cantidad As String, ByVal Descripcion As String, ByVal PrecioUnit As String, ByVal PrecioTotal As String)
        AlignLeft()
        IrColum(0)
        EscribirLetras(Cantidad)
        IrColum(11)
        If Descripcion.Length > 20 Then
            EscribirLetras(Descripcion.Substring(0, 21))
        Else
            EscribirLetras(Descripcion)
        End If
        IrColum(58)
        EscribirLetras(PrecioUnit)
        IrColum(72)
        EscribirLetras(PrecioTotal)
        EscribirLinea("")
    End Sub
#End Region

    ''' <summary>
    ''' Starts at 1, so Diseno1 is used until EscogerDiseno selects otherwise.
    ''' </summary>
    Dim tipoTicket As Integer = 1
    ''' <summary>
    ''' Any value other than 1 or 2 is ignored and the previous design stays selected.
    ''' </summary>
    Public Sub EscogerDiseno(ByVal _tipoTicket As Integer)
        If _tipoTicket = 1 Then
            tipoTicket = _tipoTicket
        ElseIf _tipoTicket = 2 Then
            tipoTicket = _tipoTicket
        End If
    End Sub

    ''' <summary>
    ''' Because EscogerDiseno only stores 1 or 2, every call prints one of the two designs.
    ''' </summary>
    Public Sub DetalleProductos(ByVal cantidad As String, ByVal detalle As String, ByVal precioUnitarioSubtotal As String, ByVal cantidadXprecioUnitario As String)

        Select Case (tipoTicket)
            Case 1
                Diseno1(cantidad, detalle, precioUnitarioSubtotal, cantidadXprecioUnitario)
            Case 2
                Diseno2(cantidad, detalle, precioUnitarioSubtotal, cantidadXprecioUnitario)
        End Select
    End Sub

#End Region

End Class
