''' <summary>
''' Registration form that builds its designer controls when constructed and closes itself when the
''' exit button is clicked.
''' </summary>
Public Class FrmRegistro
    Sub New()
        lanzarPrincipal()
    End Sub
    Public Sub lanzarPrincipal()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub

    Private Sub bt_salir_Click(sender As Object, e As EventArgs) Handles bt_salir.Click
        Me.Close()
    End Sub


End Class
