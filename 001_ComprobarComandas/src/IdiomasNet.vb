' Translates the visible text of a Windows Forms form by looking up each caption in the
' traducciones table through an OLE DB connection. Both public entry points create the ConexionNet
' helper in bd, which Traduccion needs, and then walk the control tree recursively. Each control's
' children are translated before the control itself. Errors raised while handling a single control
' are suppressed so that the walk carries on.
Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class IdiomasNet
    Dim bd As ConexionNet
    Dim _conexion As OleDbConnection

    ''' <summary>
    ''' Translates every control on the form, including nested ones, but not the form's own caption.
    ''' </summary>
    Public Sub TraducirFormulario(ByVal Conexion As OleDbConnection, ByRef form As Form)
        _conexion = Conexion
        bd = New ConexionNet(Conexion)
        For Each c As Control In form.Controls
            ' Resume Next makes a failing control (for example a failed lookup) be skipped instead
            ' of ending the loop. GoTo 0 turns normal error handling back on after each control.
            On Error Resume Next
            If c.HasChildren Then
                TraducirHijos(c)
            End If
            TraducirComponente(c)
            On Error GoTo 0
        Next
    End Sub

    Private Sub TraducirHijos(ByRef form As Control)
        For Each c As Control In form.Controls
            On Error Resume Next
            If c.HasChildren Then
                TraducirHijos(c)
            End If
            TraducirComponente(c)
            On Error GoTo 0
        Next
    End Sub

    ''' <summary>
    ''' Unlike TraducirFormulario, this leaves _conexion unset and translates only the descendants
    ''' of the given control, not the control's own text.
    ''' </summary>
    Public Sub TraducirPrincipalWindows8(ByVal Conexion As OleDbConnection, ByRef form As Control)
        bd = New ConexionNet(Conexion)
        TraducirHijos(form)
    End Sub

    Private Sub TraducirComponente(ByVal ctl As Control)
        ' Controls with these names keep their text untranslated.
        If (ctl.Name = "ct_Peluqueria" Or ctl.Name = "ct_Estetica" Or ctl.Name = "ct_Drogueria" Or ctl.Name = "ct_Spa" Or ctl.Name = "ct_Clinicas" Or ctl.Name = "ct_supermercado" Or ctl.Name = "ct_Panaderia" Or ctl.Name = "ct_zapateria" Or ctl.Name = "ct_textil") Then
            'Ninguna accion si el control es un tag de categorias o secciones del editor de categorias.
        Else
            ' For grids, the column headers are translated instead of Text. Empty headers and
            ' empty texts skip the database query entirely.
            If (TypeOf ctl Is DataGridView) Then
                Dim dgv As New DataGridView
                dgv = ctl
                For Each col As DataGridViewColumn In dgv.Columns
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

    ''' <summary>
    ''' Returns the input unchanged when no row matches. Rows whose stored translation is empty or
    ''' null are excluded, and only the first row is used. Single quotes are doubled for the SQL
    ''' literal, so a caption of O'Neil becomes 'O''Neil'.
    ''' </summary>
    Private Function Traduccion(ByVal textoOrigen As String) As String
        Traduccion = textoOrigen
        Dim ConsultaTrad As OleDbDataReader
        ConsultaTrad = bd.ConsultaBD("SELECT traducciones.traduccion FROM(traducciones) WHERE (((traducciones.[traduccion])<>'') AND ((traducciones.[caption])='" & textoOrigen.Replace("'", "''") & "') AND ((traducciones.Traduccion) Is Not Null));")
        If (ConsultaTrad.Read()) Then
            Traduccion = ConsultaTrad("traduccion")
        End If
        ConsultaTrad.Close()
    End Function

End Class
