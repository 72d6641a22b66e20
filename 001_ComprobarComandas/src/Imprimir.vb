' Prints receipt tickets and keeps the ticket layout used for them. The constructor reads its
' settings through the shared ConexionNet: whether unit prices are shown, whether the NUEVO ticket
' design is active (with an optional logo), and the company country and currency. If the
' DatosImpresion table has no rows, the constructor writes a default layout into it.
' ImprimirTicketOnOff copies the caller's values into the fields ending in PD and then calls
' ImprimirTextoPD. ImprimirTextoPD builds a PrintDocument whose PrintPage handler, pd_PrintPD,
' runs during Print, so those fields must be set before printing starts.
Imports System.Data.OleDb
Imports System.Drawing.Printing

Partial Public Class Imprimir

    Private IdEnvioPD As Long
    Private codZonaPD As Long
    Private nomZonaPD As String
    Private codMesaPD As Long
    Private numMesaPD As String
    Private nomSalonPD As String
    Private nomEmpleadoPD As String
    Private indicePD As Integer = -1
    Private NumVentaPD As String
    Private EsReimpresionPD As Boolean
    Private ImpresoraPD As String
    Private numCaracteresPD As Integer
    Private tablaPD As String
    Private entregaPD As String
    Private cambioPD As String
    Private imagenPD As Image
    Private codigoBarras As String = ""
    Private imagen As Image
    Private pos_Imagen As Point
    Private tamImagen As Size
    Private bd As ConexionNet
    Private numDecimales As Integer = 2
    Private PrecioUnit As Boolean = True
    Private numFacturaEspecial As String = ""
    Private paisEmp As String = ""
    Private nomMoneda As String = ""
    Private textoImpresion As String = ""
    ''' <summary>
    ''' The constructor sets disTicketOnOff. logoTicket stays Nothing unless the NUEVO design is
    ''' active and a LogoTicket row has a non-empty DatoA.
    ''' </summary>
    Dim AltoHoja As Integer = 0
    Dim disTicketOnOff As Boolean = False
    Dim logoTicket As PictureBox = Nothing

    Dim tipoLetra As String = "Courier New"
    Dim tamLetraTitulo As Single = 9.2
    Dim tamLetraCuerpo As Single = 7.2


    ''' <summary>
    ''' bd must be assigned first because every helper called here queries through it. ObtenerPais
    ''' also fills nomMoneda.
    ''' </summary>
    Public Sub New(ByVal bd_parametro As ConexionNet, ByVal idTerminal As String, ByVal numDecimales_parametro As Integer)
        bd = bd_parametro
        numDecimales = numDecimales_parametro
        PrecioUnit = MostrarPUnitarioTicket()
        disTicketOnOff = ObtenerDisTicketOnOff()
        paisEmp = ObtenerPais()

        ' The default layout is seeded only when DatosImpresion is completely empty, so an
        ' existing custom layout is never overwritten here.
        If DatosImpresionVacio() Then
            CrearDiseñoTicketPredefinido()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when relaciones_fijas has a DisTicketUtilizado row whose DatoA is NUEVO.
    ''' Any exception, including one raised while loading the logo, makes the result False.
    ''' </summary>
    Private Function ObtenerDisTicketOnOff() As Boolean
        ObtenerDisTicketOnOff = False
        Try
            Dim dr As OleDbDataReader = bd.ConsultaBD("select * From relaciones_fijas where indice like 'DisTicketUtilizado' and DatoA like 'NUEVO'")
            If dr.Read Then
                ObtenerDisTicketOnOff = True
                dr.Close()
                ' The first reader is closed before dr is reused for the logo query. The Close
                ' after the If then closes whichever reader dr holds at that point.
                dr = bd.ConsultaBD("select * From relaciones_fijas where indice like 'LogoTicket' and DatoA <> ''")
                If dr.Read Then
                    ' The logo file name comes from the datoa column and is looked up in the fotos
                    ' folder under the executable's folder. If the file is missing, the 90x80
                    ' PictureBox is still created but stays empty.
                    Dim rutaFotosProductos As String = Application.StartupPath & "\fotos\"
                    logoTicket = New PictureBox
                    logoTicket.Width = 90
                    logoTicket.Height = 80
                    If IO.File.Exists(rutaFotosProductos & dr.Item("datoa")) Then
                        logoTicket.Load(rutaFotosProductos & dr.Item("datoa"))
                    End If
                End If
            End If
            dr.Close()
        Catch ex As Exception
            ObtenerDisTicketOnOff = False
        End Try
    End Function

    ''' <summary>
    ''' Reads only the first opciones row. A DBNull pais or Moneda becomes an empty string, and with
    ''' no row both keep their empty starting values.
    ''' </summary>
    Private Function ObtenerPais() As String
        ObtenerPais = ""
        Dim sql As String = "select pais,Moneda from opciones"
        Dim dr As OleDbDataReader = bd.ConsultaBD(sql)
        If dr.Read Then
            ObtenerPais = IIf(IsDBNull(dr.Item("pais")), "", dr.Item("pais"))
            nomMoneda = IIf(IsDBNull(dr.Item("Moneda")), "", dr.Item("Moneda"))
        End If
        dr.Close()
    End Function

    ''' <summary>
    ''' Only checks whether at least one row exists. The row contents are not inspected.
    ''' </summary>
    Private Function DatosImpresionVacio() As Boolean
        'Funcion que revisa si existen datos de impresion, si no devuelve True
        DatosImpresionVacio = True
        Dim dr As OleDbDataReader = bd.ConsultaBD("Select * from datosimpresion")
        If dr.Read Then
            DatosImpresionVacio = False
        End If
        dr.Close()
    End Function

    Public Sub CrearDiseñoTicketPredefinido()
        bd.Delete_BD_Local("DatosImpresion", "", False, "")
        Dim strInsert As String
        Dim dr As OleDbDataReader = bd.ConsultaBD("Select * from opciones")
        If dr.Read() Then

            'Nombre de la empresa
            strInsert = "NumLinea=" & 0 & "|"
            strInsert &= "Contenido=" & dr.Item("nombre") & "|"
            bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

            'Direccion de la Empresa	
            strInsert = "NumLinea=" & 1 & "|"
            strInsert &= "Contenido=" & IIf(IsDBNull(dr.Item("Direccion")), "-", dr.Item("Direccion")) & "|"
            bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

            'Poblacion y Provincia de la Empresa	
            strInsert = "NumLinea=" & 2 & "|"
            ' Example: poblacion Sevilla with a null provincia gives "Sevilla " with a trailing
            ' space. If both are null, the line holds a single space.
            strInsert &= "Contenido=" & IIf(IsDBNull(dr.Item("poblacion")), "", dr.Item("poblacion")) & " " & _
                                        IIf(IsDBNull(dr.Item("provincia")), "", dr.Item("provincia")) & "|"
            bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

            'CIF de la Empresa	
            strInsert = "NumLinea=" & 3 & "|"
            ' The label comes from obtenerNomIDFiscal and the value from cif, joined by " : ".
            strInsert &= "Contenido=" & obtenerNomIDFiscal() & " : " & IIf(IsDBNull(dr.Item("cif")), "", dr.Item("cif")) & "|"
            bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

            'Telefono de la Empresa	
            strInsert = "NumLinea=" & 4 & "|"
            strInsert &= "Contenido=" & "Tlf: " & IIf(IsDBNull(dr.Item("telefono")), "-", dr.Item("telefono")) & "|"
            bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

        End If
        dr.Close()

        'Numero y fecha de factura correspondiente
        strInsert = "NumLinea=" & 5 & "|"
        ' Text in angle brackets, such as <Nro Venta> and <Fecha>, is stored in the table exactly
        ' as written.
        strInsert &= "Contenido=" & "Factura: " & "<Nro Venta>   <Fecha>" & "|"
        bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

        'Empleado que le atendio
        strInsert = "NumLinea=" & 6 & "|"
        strInsert &= "Contenido=" & "Empleado: <Empleado que le atendio>" & "|"
        bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

        'Nombre del Cliente
        strInsert = "NumLinea=" & 7 & "|"
        strInsert &= "Contenido=" & "Cliente: <Nombre del Cliente>" & "|"
        bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

        'Direccion del Cliente, tlf del cliente
        strInsert = "NumLinea=" & 8 & "|"
        strInsert &= "Contenido=" & "Direccion: <dir del Cliente>" & "|"
        bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

        'CIF del Cliente
        strInsert = "NumLinea=" & 9 & "|"
        strInsert &= "Contenido=" & "<nomIdFiscal> : <CIF del Cliente>" & "|"
        bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

        'Impuestos
        strInsert = "NumLinea=" & 10 & "|"
        strInsert &= "Contenido=" & "Impuestos: <IMPUESTO>" & "|"
        bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

        'Linea blanco
        strInsert = "NumLinea=" & 11 & "|"
        strInsert &= "Contenido=" & "|"
        bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

        'Linea Detalle de Venta
        strInsert = "NumLinea=" & 12 & "|"
        strInsert &= "Contenido=" & "|"
        bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

        'Linea Blanco
        strInsert = "NumLinea=" & 13 & "|"
        strInsert &= "Contenido= " & "|"
        bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

        'Forma de Pago
        strInsert = "NumLinea=" & 14 & "|"
        strInsert &= "Contenido=" & "Forma de Pago: <Forma de Pago>" & "|"
        bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

        'Mensaje importe impuestos incluidos
        strInsert = "NumLinea=" & 15 & "|"
        strInsert &= "Contenido=" & "Impuestos Incluidos" & "|"
        bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")

        'Mensaje gracias por su vista
        strInsert = "NumLinea=" & 16 & "|"
        strInsert &= "Contenido=" & "** Gracias por su Visita **" & "|"
        bd.Insert_BD_Local("DatosImpresion", strInsert, "", False, "")


    End Sub

    ''' <summary>
    ''' Printing starts only when impticket is non-empty; an empty printer name returns without any
    ''' message. Example: numVenta 125 becomes NumVentaPD "125". EsReimpresionPD is set to False for
    ''' this call.
    ''' </summary>
    Friend Sub ImprimirTicketOnOff(ByVal impticket As String, ByVal numCaracteres As Integer, ByVal secuenciaCorte As String,
                                   ByVal numVenta As Integer, ByVal tabla As String, ByVal entrega As String,
                                   ByVal cambio As String, ByVal imagen As Image)

        Dim impriCB As Boolean = ImpCodBarras()
        If impticket.Length > 0 Then
            EsReimpresionPD = False
            NumVentaPD = CStr(numVenta)
            ImpresoraPD = impticket
            numCaracteresPD = numCaracteres
            tablaPD = tabla
            entregaPD = entrega
            cambioPD = cambio
            imagenPD = imagen
            ImprimirTextoPD()
        Else
        End If

    End Sub


    ''' <summary>
    ''' A DBNull nombre yields "C. rapida", and a missing salon row yields an empty string. codSalon
    ''' is an Integer joined directly into the SQL text.
    ''' </summary>
    Private Function obtenerNomSalon(ByVal codSalon As Integer) As String
        obtenerNomSalon = ""
        Dim sql As String = "select nombre From salones where codigo = " & codSalon
        Dim dr As OleDbDataReader = bd.ConsultaBD(sql)

        If dr.Read Then
            obtenerNomSalon = IIf(IsDBNull(dr("nombre")), "C. rapida", dr("nombre"))
        End If
        dr.Close()
    End Function


    ''' <summary>
    ''' A missing mesa row or a DBNull nummesa both yield an empty string.
    ''' </summary>
    Private Function obtenerNomMesa(ByVal codMesa As Integer) As String
        obtenerNomMesa = ""
        Dim sql As String = "select nummesa From mesas where codigo = " & codMesa
        Dim dr As OleDbDataReader = bd.ConsultaBD(sql)

        If dr.Read Then
            obtenerNomMesa = IIf(IsDBNull(dr("nummesa")), "", dr("nummesa"))
        End If
        dr.Close()
    End Function

    Public Sub ImprimirTextoPD()
        ' An empty ImpresoraPD shows a message. A name containing "generic" in any letter case is
        ' skipped with no message and nothing is printed.
        If ImpresoraPD.Length > 0 Then
            If Not LCase(ImpresoraPD).Contains("generic") Then
                Dim pd As New PrintDocument

                pd.PrinterSettings.PrinterName = ImpresoraPD
                ' StandardPrintController sends the job without the status dialog that Windows
                ' Forms printing otherwise shows.
                pd.PrintController = New Printing.StandardPrintController

                Dim psour As New System.Drawing.Printing.PaperSource
                psour.SourceName = "Receipt[No feed]"
                psour.RawKind = 276
                ' The paper source is set on the default page settings, so it applies to every
                ' page of this document.
                pd.DefaultPageSettings.PaperSource = psour


                ' A new PrintDocument is created on each call, so the handler is attached once per
                ' document and handlers never build up across prints. Print runs pd_PrintPD for
                ' each page until that handler stops asking for more pages.
                AddHandler pd.PrintPage, AddressOf pd_PrintPD
                pd.Print()

            End If
        Else
            MsgBox("Tiene que seleccionar una impresora de tickets", vbInformation)
        End If
    End Sub
End Class
