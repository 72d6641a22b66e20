' Replaces the visible texts of a Windows Forms form with translations looked up in a translations
' table. The lookup goes through a ConexionNet built from the caller's connection.
' TraducirFormulario or TraducirPrincipalWindows8 must run first, because both set the shared bd
' field that Traduccion queries. Each control tree is walked depth first, with children handled
' before their parent.
Imports ClasesNet
Public Class IdiomasNet

    Private bd As ConexionNet
    Private _conexion As OleDb.OleDbConnection
    Public Sub New()

    End Sub

    Public Sub TraducirFormulario(Conexion As OleDb.OleDbConnection, ByRef form As Form)
        _conexion = Conexion
        bd = New ConexionNet(Conexion)

        Dim Ctl As Control
        Dim Controles As Control.ControlCollection = form.Controls()
        ' With On Error Resume Next, a failure on one control falls through to the next statement,
        ' so one bad control does not stop the walk.
        For Each Ctl In Controles
            On Error Resume Next
            If Ctl.HasChildren Then
                TraducirHijos(Ctl)
            End If
            TraducirComponente(Ctl)
            On Error GoTo 0
        Next

    End Sub

    Private Sub TraducirHijos(ByRef form As Control)
        Dim Ctl As Control
        Dim Controles As Control.ControlCollection = form.Controls()
        For Each Ctl In Controles
            On Error Resume Next
            If Ctl.HasChildren Then
                TraducirHijos(Ctl)
            End If
            TraducirComponente(Ctl)
            On Error GoTo 0
        Next
    End Sub

    Public Sub TraducirPrincipalWindows8(Conexion As OleDb.OleDbConnection, ByRef form As Control)
        bd = New ConexionNet(Conexion)
        ' Only bd is set here. The given control's own text is left alone and only its descendants
        ' are translated.
        TraducirHijos(form)
    End Sub

    Private Sub TraducirComponente(ctl As Control)
        ' Controls with any of these names keep their text untouched.
        If ctl.Name = "ct_Peluqueria" Or ctl.Name = "ct_Estetica" Or ctl.Name = "ct_Drogueria" Or ctl.Name = "ct_Spa" Or ctl.Name = "ct_Clinicas" Or ctl.Name = "ct_supermercado" Or ctl.Name = "ct_Panaderia" Or ctl.Name = "ct_zapateria" Or ctl.Name = "ct_textil" Then

        Else

            'Se tiene que puntualizar por si el control que se le pasa es un CTL_BUSCADOR con lo que hay dentro que puede ser un datagridview
            If TypeOf ctl Is DataGridView Then
                Dim dg As New DataGridView
                dg = DirectCast(ctl, DataGridView)
                Dim col As DataGridViewColumn
                ' Grids are translated through their column headers rather than their Text. Empty
                ' headers and empty texts are skipped, so they never reach the query.
                For Each col In dg.Columns
                    If (col.HeaderText.Length > 0) Then
                        col.HeaderText = Traduccion(col.HeaderText)
                    End If
                Next
            Else
                If (ctl.Text.Length > 0) Then
                    ctl.Text = Traduccion(ctl.Text)
                End If
            End If

        End If
    End Sub

    Private Function Traduccion(textoOrigen As String) As String
        Dim dr As OleDb.OleDbDataReader
        ' Single quotes are doubled so the text fits inside the SQL literal. Rows with an empty or
        ' null translation are excluded, so a caption 'Salir' stored with translation 'Exit'
        ' returns 'Exit', while text with no usable row comes back unchanged.
        dr = bd.ConsultaBD("SELECT traducciones.traduccion FROM(traducciones) WHERE (((traducciones.[traduccion])<>'') AND ((traducciones.[caption])='" & textoOrigen.Replace("'", "''") & "') AND ((traducciones.Traduccion) Is Not Null));")
        Dim textoTraducido As String = textoOrigen
        If dr.Read Then
            textoTraducido = dr.Item("traduccion")
        End If
        dr.Close()
        Return textoTraducido
    End Function


End Class
