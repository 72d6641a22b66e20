Partial Class FrmOpciones
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOpciones))
        Me.tmrIdiomas = New System.Windows.Forms.Timer(Me.components)
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.fr_SeparacionSuperior = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.bt_salir = New System.Windows.Forms.Button()
        Me.lblAltacomandas = New System.Windows.Forms.Button()
        Me.btnAltaComandas = New System.Windows.Forms.Button()
        Me.fr_SeparacionInferior = New System.Windows.Forms.Panel()
        Me.PanelFondo = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.lblRegistro = New System.Windows.Forms.Button()
        Me.btnRegistro = New System.Windows.Forms.Button()
        Me.lblMantenimiento = New System.Windows.Forms.Button()
        Me.btnMantenimiento = New System.Windows.Forms.Button()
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
        'lblAltacomandas
        '
        Me.lblAltacomandas.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblAltacomandas.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblAltacomandas.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAltacomandas.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAltacomandas.Location = New System.Drawing.Point(342, 252)
        Me.lblAltacomandas.Name = "lblAltacomandas"
        Me.lblAltacomandas.Size = New System.Drawing.Size(391, 60)
        Me.lblAltacomandas.TabIndex = 51
        Me.lblAltacomandas.Text = "Sincronizar PC -> a Dispositivo"
        Me.lblAltacomandas.UseVisualStyleBackColor = True
        '
        'btnAltaComandas
        '
        Me.btnAltaComandas.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAltaComandas.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnAltaComandas.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAltaComandas.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnAltaComandas.Image = CType(resources.GetObject("btnAltaComandas.Image"), System.Drawing.Image)
        Me.btnAltaComandas.Location = New System.Drawing.Point(276, 252)
        Me.btnAltaComandas.Name = "btnAltaComandas"
        Me.btnAltaComandas.Size = New System.Drawing.Size(67, 60)
        Me.btnAltaComandas.TabIndex = 50
        Me.btnAltaComandas.UseVisualStyleBackColor = True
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
        Me.PanelFondo.Controls.Add(Me.Label1)
        Me.PanelFondo.Controls.Add(Me.Button1)
        Me.PanelFondo.Controls.Add(Me.Button2)
        Me.PanelFondo.Controls.Add(Me.lblRegistro)
        Me.PanelFondo.Controls.Add(Me.btnRegistro)
        Me.PanelFondo.Controls.Add(Me.lblMantenimiento)
        Me.PanelFondo.Controls.Add(Me.btnMantenimiento)
        Me.PanelFondo.Controls.Add(Me.lblAltacomandas)
        Me.PanelFondo.Controls.Add(Me.btnAltaComandas)
        Me.PanelFondo.Controls.Add(Me.fr_SeparacionInferior)
        Me.PanelFondo.Controls.Add(Me.fr_SeparacionSuperior)
        Me.PanelFondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelFondo.Location = New System.Drawing.Point(0, 0)
        Me.PanelFondo.Name = "PanelFondo"
        Me.PanelFondo.Size = New System.Drawing.Size(1008, 729)
        Me.PanelFondo.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Verdana", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(83, 538)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(842, 98)
        Me.Label1.TabIndex = 66
        Me.Label1.Text = "PC < - > Movil  "
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label1.Visible = False
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button1.Location = New System.Drawing.Point(342, 409)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(391, 60)
        Me.Button1.TabIndex = 65
        Me.Button1.Text = "Enviar datos a dispositivo movil"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Button2.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
        Me.Button2.Location = New System.Drawing.Point(276, 409)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(67, 60)
        Me.Button2.TabIndex = 64
        Me.Button2.UseVisualStyleBackColor = True
        '
        'lblRegistro
        '
        Me.lblRegistro.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblRegistro.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblRegistro.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegistro.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRegistro.Location = New System.Drawing.Point(342, 475)
        Me.lblRegistro.Name = "lblRegistro"
        Me.lblRegistro.Size = New System.Drawing.Size(391, 60)
        Me.lblRegistro.TabIndex = 63
        Me.lblRegistro.Text = "Registro Dispositivo"
        Me.lblRegistro.UseVisualStyleBackColor = True
        Me.lblRegistro.Visible = False
        '
        'btnRegistro
        '
        Me.btnRegistro.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnRegistro.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnRegistro.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRegistro.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnRegistro.Image = CType(resources.GetObject("btnRegistro.Image"), System.Drawing.Image)
        Me.btnRegistro.Location = New System.Drawing.Point(276, 475)
        Me.btnRegistro.Name = "btnRegistro"
        Me.btnRegistro.Size = New System.Drawing.Size(67, 60)
        Me.btnRegistro.TabIndex = 62
        Me.btnRegistro.UseVisualStyleBackColor = True
        Me.btnRegistro.Visible = False
        '
        'lblMantenimiento
        '
        Me.lblMantenimiento.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblMantenimiento.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblMantenimiento.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMantenimiento.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMantenimiento.Location = New System.Drawing.Point(342, 330)
        Me.lblMantenimiento.Name = "lblMantenimiento"
        Me.lblMantenimiento.Size = New System.Drawing.Size(391, 60)
        Me.lblMantenimiento.TabIndex = 61
        Me.lblMantenimiento.Text = "Pasar licencia a otro dispositivo movil"
        Me.lblMantenimiento.UseVisualStyleBackColor = True
        '
        'btnMantenimiento
        '
        Me.btnMantenimiento.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnMantenimiento.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnMantenimiento.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMantenimiento.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnMantenimiento.Image = CType(resources.GetObject("btnMantenimiento.Image"), System.Drawing.Image)
        Me.btnMantenimiento.Location = New System.Drawing.Point(276, 330)
        Me.btnMantenimiento.Name = "btnMantenimiento"
        Me.btnMantenimiento.Size = New System.Drawing.Size(67, 60)
        Me.btnMantenimiento.TabIndex = 60
        Me.btnMantenimiento.UseVisualStyleBackColor = True
        '
        'FrmOpciones
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1008, 729)
        Me.Controls.Add(Me.PanelFondo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmOpciones"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Opciones"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fr_SeparacionSuperior.ResumeLayout(False)
        Me.fr_SeparacionInferior.ResumeLayout(False)
        Me.PanelFondo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmrIdiomas As System.Windows.Forms.Timer
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents fr_SeparacionSuperior As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents bt_salir As System.Windows.Forms.Button
    Friend WithEvents lblAltacomandas As System.Windows.Forms.Button
    Friend WithEvents btnAltaComandas As System.Windows.Forms.Button
    Friend WithEvents fr_SeparacionInferior As System.Windows.Forms.Panel
    Friend WithEvents PanelFondo As System.Windows.Forms.Panel
    Friend WithEvents lblRegistro As System.Windows.Forms.Button
    Friend WithEvents btnRegistro As System.Windows.Forms.Button
    Friend WithEvents lblMantenimiento As System.Windows.Forms.Button
    Friend WithEvents btnMantenimiento As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
