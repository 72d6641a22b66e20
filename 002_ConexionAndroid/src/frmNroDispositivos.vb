Public Class frmNroDispositivos
    ' Numero de dispositivos elegido, al menos 1. Solo vale cuando ShowDialog devuelve OK.
    Public nroDispositivos As Integer = 1

    Public Sub New()
        lanzarPrincipal()
    End Sub

    Public Sub lanzarPrincipal()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub

    Private Sub bt_aceptar_Click(sender As System.Object, e As System.EventArgs) Handles bt_aceptar.Click
        nroDispositivos = CInt(nudDispositivos.Value)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
