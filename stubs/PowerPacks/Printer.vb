' Stand-in for the VB6 Printer of Microsoft Visual Basic PowerPacks
' (Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer and VB6.Printers), which is
' not on any package registry. Only the members impresionTicket.vb calls. Units are twips
' (1440 per inch). Text, lines and pages are recorded as they come; EndDoc draws them through a
' System.Drawing.Printing.PrintDocument on the printer named DeviceName (StandardPrintController,
' no dialog), one print job per document (Mono names every such CUPS job "Untitled").

Imports System.Drawing.Printing

Namespace Global.Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6

    ''' <summary>VB6.Printers: one Printer per installed printer.</summary>
    Public Module PrinterCollection
        Public ReadOnly Property Printers As List(Of Printer)
            Get
                Dim lista As New List(Of Printer)
                For Each nombre As String In PrinterSettings.InstalledPrinters
                    lista.Add(New Printer(nombre))
                Next
                Return lista
            End Get
        End Property
    End Module

    Public Class Printer
        Private Const TwipsPorPunto As Single = 20

        ' One item drawn on a page: text (Texto set) or a line (Texto Nothing). Positions in twips.
        Private Class Elemento
            Public X, Y, X2, Y2 As Single
            Public Texto As String
            Public Fuente As Font
            Public Grosor As Single
        End Class

        Private ReadOnly _deviceName As String
        Private ReadOnly _width As Integer = 11906   ' A4 unless the printer says otherwise
        Private ReadOnly _height As Integer = 16838
        Private paginas As New List(Of List(Of Elemento))

        Public Property DocumentName As String = "Document"
        Public Property FontName As String = "Arial"
        Public Property FontSize As Single = 8.25
        Public Property FontBold As Boolean
        Public Property FontUnderline As Boolean
        Public Property Copies As Integer = 1
        Public Property DrawWidth As Integer = 1
        Public Property CurrentX As Single
        Public Property CurrentY As Single

        ''' <summary>The default printer.</summary>
        Public Sub New()
            Me.New(New PrinterSettings().PrinterName)
        End Sub

        Friend Sub New(ByVal nombre As String)
            _deviceName = nombre
            Try
                Dim ajustes As New PrinterSettings With {.PrinterName = nombre}
                Dim papel As PaperSize = ajustes.DefaultPageSettings.PaperSize
                ' PaperSize is in hundredths of an inch.
                If papel.Width > 0 AndAlso papel.Height > 0 Then
                    _width = papel.Width * 1440 \ 100
                    _height = papel.Height * 1440 \ 100
                End If
            Catch
            End Try
        End Sub

        Public ReadOnly Property DeviceName As String
            Get
                Return _deviceName
            End Get
        End Property

        ''' <summary>Page width in twips.</summary>
        Public ReadOnly Property Width As Integer
            Get
                Return _width
            End Get
        End Property

        Private Function FuenteActual() As Font
            Dim estilo As FontStyle = FontStyle.Regular
            If FontBold Then estilo = estilo Or FontStyle.Bold
            If FontUnderline Then estilo = estilo Or FontStyle.Underline
            Return New Font(FontName, FontSize, estilo, GraphicsUnit.Point)
        End Function

        Public Function TextWidth(ByVal texto As String) As Single
            Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp), f As Font = FuenteActual()
                g.PageUnit = GraphicsUnit.Point
                Return g.MeasureString(texto, f, New PointF(0, 0), StringFormat.GenericTypographic).Width * TwipsPorPunto
            End Using
        End Function

        Private Function PaginaActual() As List(Of Elemento)
            If paginas.Count = 0 Then paginas.Add(New List(Of Elemento))
            Return paginas(paginas.Count - 1)
        End Function

        ' Draws the text at CurrentX, CurrentY (on a new page if it does not fit) and returns its
        ' line height in twips.
        Private Function Dibujar(ByVal args() As Object) As Single
            Dim f As Font = FuenteActual()
            Dim alto As Single = f.GetHeight(72) * TwipsPorPunto
            If CurrentY + alto > _height AndAlso CurrentY > 0 Then NewPage()
            Dim texto As String = String.Concat(args)
            If texto <> "" Then PaginaActual().Add(New Elemento With {.X = CurrentX, .Y = CurrentY, .Texto = texto, .Fuente = f})
            CurrentX += TextWidth(texto)
            Return alto
        End Function

        ''' <summary>Prints at the current position and moves to the start of the next line.</summary>
        Public Sub Print(ByVal ParamArray args() As Object)
            Dim alto As Single = Dibujar(args)
            CurrentX = 0
            CurrentY += alto
        End Sub

        ''' <summary>Prints at the current position and stays on the same line.</summary>
        Public Sub Write(ByVal ParamArray args() As Object)
            Dibujar(args)
        End Sub

        ''' <summary>Line from the current position to (x, y), which becomes the current position.</summary>
        Public Sub Line(ByVal x As Single, ByVal y As Single)
            PaginaActual().Add(New Elemento With {.X = CurrentX, .Y = CurrentY, .X2 = x, .Y2 = y, .Grosor = DrawWidth * 15})
            CurrentX = x
            CurrentY = y
        End Sub

        Public Sub NewPage()
            PaginaActual()
            paginas.Add(New List(Of Elemento))
            CurrentX = 0
            CurrentY = 0
        End Sub

        ''' <summary>Sends what was recorded as one print job; nothing is sent if nothing was drawn.</summary>
        Public Sub EndDoc()
            Dim doc As List(Of List(Of Elemento)) = paginas
            paginas = New List(Of List(Of Elemento))
            CurrentX = 0
            CurrentY = 0
            If Not doc.Exists(Function(pag) pag.Count > 0) Then Return

            Dim pd As New PrintDocument
            pd.PrinterSettings.PrinterName = _deviceName
            pd.PrinterSettings.Copies = CShort(Copies)
            pd.DocumentName = DocumentName
            pd.PrintController = New StandardPrintController
            Dim n As Integer = 0
            AddHandler pd.PrintPage,
                Sub(sender As Object, e As PrintPageEventArgs)
                    e.Graphics.PageUnit = GraphicsUnit.Point
                    For Each el As Elemento In doc(n)
                        If el.Texto IsNot Nothing Then
                            e.Graphics.DrawString(el.Texto, el.Fuente, Brushes.Black, el.X / TwipsPorPunto, el.Y / TwipsPorPunto, StringFormat.GenericTypographic)
                        Else
                            Using lapiz As New Pen(Color.Black, el.Grosor / TwipsPorPunto)
                                e.Graphics.DrawLine(lapiz, el.X / TwipsPorPunto, el.Y / TwipsPorPunto, el.X2 / TwipsPorPunto, el.Y2 / TwipsPorPunto)
                            End Using
                        End If
                    Next
                    n += 1
                    e.HasMorePages = n < doc.Count
                End Sub
            pd.Print()
            pd.Dispose()
        End Sub
    End Class

End Namespace
