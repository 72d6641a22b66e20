Imports System.Runtime.InteropServices

''' <summary>
''' Envia texto y comandos (ESC/POS) a la impresora tal cual, sin pasar por el driver: un
''' documento RAW de winspool por llamada. Usa las declaraciones de la API de impresionTicket.
''' </summary>
Public Class RawPrinterHelper

    ''' <summary>
    ''' Cada caracter va como un byte con su codigo (Chr(27), Chr(0), "ñ" = 241). Los caracteres
    ''' por encima de 255 van como "?". Devuelve False si no se pudo abrir la impresora, empezar
    ''' el documento o escribir todos los bytes.
    ''' </summary>
    Public Shared Function SendStringToPrinter(ByVal szPrinterName As String, ByVal szString As String) As Boolean
        Dim bytes(szString.Length - 1) As Byte
        For i As Integer = 0 To szString.Length - 1
            Dim codigo As Integer = AscW(szString(i))
            bytes(i) = IIf(codigo > 255, 63, codigo)
        Next
        Return SendBytesToPrinter(szPrinterName, bytes)
    End Function

    Private Shared Function SendBytesToPrinter(ByVal szPrinterName As String, ByVal bytes() As Byte) As Boolean
        Dim hPrinter As IntPtr = IntPtr.Zero
        Dim di As New impresionTicket.DOCINFOA
        Dim dwWritten As Int32 = 0
        Dim bSuccess As Boolean = False

        di.pDocName = "Ticket"
        di.pDataType = "RAW"

        '' Copia los bytes a memoria no administrada para WritePrinter
        Dim pBytes As IntPtr = Marshal.AllocCoTaskMem(bytes.Length)
        Marshal.Copy(bytes, 0, pBytes, bytes.Length)

        If impresionTicket.OpenPrinter(szPrinterName.Normalize, hPrinter, IntPtr.Zero) Then
            If impresionTicket.StartDocPrinter(hPrinter, 1, di) Then
                If impresionTicket.StartPagePrinter(hPrinter) Then
                    bSuccess = impresionTicket.WritePrinter(hPrinter, pBytes, bytes.Length, dwWritten) _
                               AndAlso dwWritten = bytes.Length
                    impresionTicket.EndPagePrinter(hPrinter)
                End If
                ' EndDocPrinter es quien manda el trabajo a la cola.
                bSuccess = impresionTicket.EndDocPrinter(hPrinter) AndAlso bSuccess
            End If
            impresionTicket.ClosePrinter(hPrinter)
        End If

        Marshal.FreeCoTaskMem(pBytes)
        Return bSuccess
    End Function

End Class
