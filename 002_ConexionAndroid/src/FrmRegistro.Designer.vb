<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRegistro
    Inherits System.Windows.Forms.Form

    'Form remplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmRegistro))
        Me.tmrIdiomas = New System.Windows.Forms.Timer(Me.components)
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.fr_SeparacionSuperior = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.bt_salir = New System.Windows.Forms.Button()
        Me.fr_SeparacionInferior = New System.Windows.Forms.Panel()
        Me.PanelFondo = New System.Windows.Forms.Panel()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fr_SeparacionSuperior.SuspendLayout()
        Me.fr_SeparacionInferior.SuspendLayout()
        Me.PanelFondo.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmrIdiomas
        '
        Me.tmrIdiomas.Interval = 5000
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(29, 16)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(50, 50)
        Me.PictureBox2.TabIndex = 56
        Me.PictureBox2.TabStop = False
        '
        'fr_SeparacionSuperior
        '
        Me.fr_SeparacionSuperior.BackColor = System.Drawing.Color.WhiteSmoke
        Me.fr_SeparacionSuperior.Controls.Add(Me.PictureBox2)
        Me.fr_SeparacionSuperior.Controls.Add(Me.Label3)
        Me.fr_SeparacionSuperior.Location = New System.Drawing.Point(0, 0)
        Me.fr_SeparacionSuperior.Name = "fr_SeparacionSuperior"
        Me.fr_SeparacionSuperior.Size = New System.Drawing.Size(1008, 90)
        Me.fr_SeparacionSuperior.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Verdana", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(85, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(654, 59)
        Me.Label3.TabIndex = 55
        Me.Label3.Text = "Conexion con dispositivo movil - android"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'bt_salir
        '
        Me.bt_salir.Cursor = System.Windows.Forms.Cursors.Hand
        Me.bt_salir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bt_salir.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_salir.ForeColor = System.Drawing.Color.Black
        Me.bt_salir.Image = CType(resources.GetObject("bt_salir.Image"), System.Drawing.Image)
        Me.bt_salir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_salir.Location = New System.Drawing.Point(854, 15)
        Me.bt_salir.Name = "bt_salir"
        Me.bt_salir.Size = New System.Drawing.Size(137, 60)
        Me.bt_salir.TabIndex = 235
        Me.bt_salir.Text = "Salir"
        Me.bt_salir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bt_salir.UseVisualStyleBackColor = True
        '
        'fr_SeparacionInferior
        '
        Me.fr_SeparacionInferior.BackColor = System.Drawing.Color.WhiteSmoke
        Me.fr_SeparacionInferior.Controls.Add(Me.bt_salir)
        Me.fr_SeparacionInferior.Location = New System.Drawing.Point(0, 639)
        Me.fr_SeparacionInferior.Name = "fr_SeparacionInferior"
        Me.fr_SeparacionInferior.Size = New System.Drawing.Size(1008, 90)
        Me.fr_SeparacionInferior.TabIndex = 1
        '
        'PanelFondo
        '
        Me.PanelFondo.BackColor = System.Drawing.Color.White
        Me.PanelFondo.Controls.Add(Me.fr_SeparacionInferior)
        Me.PanelFondo.Controls.Add(Me.fr_SeparacionSuperior)
        Me.PanelFondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelFondo.Location = New System.Drawing.Point(0, 0)
        Me.PanelFondo.Name = "PanelFondo"
        Me.PanelFondo.Size = New System.Drawing.Size(1008, 729)
        Me.PanelFondo.TabIndex = 2
        '
        'FrmRegistro
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1008, 729)
        Me.Controls.Add(Me.PanelFondo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmRegistro"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmRegistro"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fr_SeparacionSuperior.ResumeLayout(False)
        Me.fr_SeparacionInferior.ResumeLayout(False)
        Me.PanelFondo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#Region "Declaraciones"


    Friend WithEvents tmrIdiomas As Timer
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents fr_SeparacionSuperior As Panel
    Friend WithEvents Label3 As Label
    Friend WithEvents bt_salir As Button
    Friend WithEvents fr_SeparacionInferior As Panel
    Friend WithEvents PanelFondo As Panel
#End Region

End Class
