<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMantenimiento
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMantenimiento))
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.bt_salir = New System.Windows.Forms.Button()
        Me.tmrIdiomas = New System.Windows.Forms.Timer(Me.components)
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.fr_SeparacionSuperior = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.fr_SeparacionInferior = New System.Windows.Forms.Panel()
        Me.bt_aceptar = New System.Windows.Forms.Button()
        Me.PanelFondo = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblSinispositivos = New System.Windows.Forms.Label()
        Me.gridCorreos2 = New System.Windows.Forms.DataGridView()
        Me.email_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dispositivo_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.licencia_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fechaCad_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.idMovil_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.idAzure_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Estado_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.gridCorreos = New System.Windows.Forms.DataGridView()
        Me.Email = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dispositivo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Licencia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FechaCad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.idMovil = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.idAzure = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Estado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fr_SeparacionSuperior.SuspendLayout()
        Me.fr_SeparacionInferior.SuspendLayout()
        Me.PanelFondo.SuspendLayout()
        CType(Me.gridCorreos2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridCorreos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        'fr_SeparacionInferior
        '
        Me.fr_SeparacionInferior.BackColor = System.Drawing.Color.WhiteSmoke
        Me.fr_SeparacionInferior.Controls.Add(Me.bt_aceptar)
        Me.fr_SeparacionInferior.Controls.Add(Me.bt_salir)
        Me.fr_SeparacionInferior.Location = New System.Drawing.Point(0, 639)
        Me.fr_SeparacionInferior.Name = "fr_SeparacionInferior"
        Me.fr_SeparacionInferior.Size = New System.Drawing.Size(1008, 90)
        Me.fr_SeparacionInferior.TabIndex = 1
        '
        'bt_aceptar
        '
        Me.bt_aceptar.BackColor = System.Drawing.Color.NavajoWhite
        Me.bt_aceptar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.bt_aceptar.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.bt_aceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bt_aceptar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_aceptar.ForeColor = System.Drawing.Color.Black
        Me.bt_aceptar.Image = CType(resources.GetObject("bt_aceptar.Image"), System.Drawing.Image)
        Me.bt_aceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_aceptar.Location = New System.Drawing.Point(240, 15)
        Me.bt_aceptar.Name = "bt_aceptar"
        Me.bt_aceptar.Size = New System.Drawing.Size(529, 60)
        Me.bt_aceptar.TabIndex = 237
        Me.bt_aceptar.Text = "Guardar Cambios"
        Me.bt_aceptar.UseVisualStyleBackColor = False
        Me.bt_aceptar.Visible = False
        '
        'PanelFondo
        '
        Me.PanelFondo.BackColor = System.Drawing.Color.White
        Me.PanelFondo.Controls.Add(Me.Label1)
        Me.PanelFondo.Controls.Add(Me.Label9)
        Me.PanelFondo.Controls.Add(Me.lblSinispositivos)
        Me.PanelFondo.Controls.Add(Me.gridCorreos2)
        Me.PanelFondo.Controls.Add(Me.Label4)
        Me.PanelFondo.Controls.Add(Me.gridCorreos)
        Me.PanelFondo.Controls.Add(Me.fr_SeparacionInferior)
        Me.PanelFondo.Controls.Add(Me.fr_SeparacionSuperior)
        Me.PanelFondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelFondo.Location = New System.Drawing.Point(0, 0)
        Me.PanelFondo.Name = "PanelFondo"
        Me.PanelFondo.Size = New System.Drawing.Size(1008, 729)
        Me.PanelFondo.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(88, 175)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(382, 13)
        Me.Label1.TabIndex = 241
        Me.Label1.Text = "Seleccione de la lista el dispositivo que desea cambiar de licencia"
        Me.Label1.Visible = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(88, 397)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(384, 13)
        Me.Label9.TabIndex = 240
        Me.Label9.Text = "Seleccione de la lista el dispositivo al que quiere enviar la licencia"
        Me.Label9.Visible = False
        '
        'lblSinispositivos
        '
        Me.lblSinispositivos.Font = New System.Drawing.Font("Verdana", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSinispositivos.Location = New System.Drawing.Point(182, 351)
        Me.lblSinispositivos.Name = "lblSinispositivos"
        Me.lblSinispositivos.Size = New System.Drawing.Size(654, 59)
        Me.lblSinispositivos.TabIndex = 60
        Me.lblSinispositivos.Text = "No tiene dispositivos con licencia anual"
        Me.lblSinispositivos.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSinispositivos.Visible = False
        '
        'gridCorreos2
        '
        Me.gridCorreos2.AllowUserToAddRows = False
        Me.gridCorreos2.AllowUserToDeleteRows = False
        Me.gridCorreos2.AllowUserToResizeRows = False
        Me.gridCorreos2.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gridCorreos2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.gridCorreos2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridCorreos2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.email_2, Me.dispositivo_2, Me.licencia_2, Me.fechaCad_2, Me.idMovil_2, Me.idAzure_2, Me.Estado_2})
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gridCorreos2.DefaultCellStyle = DataGridViewCellStyle7
        Me.gridCorreos2.EnableHeadersVisualStyles = False
        Me.gridCorreos2.GridColor = System.Drawing.SystemColors.Control
        Me.gridCorreos2.Location = New System.Drawing.Point(91, 413)
        Me.gridCorreos2.MultiSelect = False
        Me.gridCorreos2.Name = "gridCorreos2"
        Me.gridCorreos2.ReadOnly = True
        Me.gridCorreos2.RowHeadersVisible = False
        Me.gridCorreos2.RowTemplate.Height = 30
        Me.gridCorreos2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridCorreos2.Size = New System.Drawing.Size(857, 169)
        Me.gridCorreos2.TabIndex = 59
        Me.gridCorreos2.Visible = False
        '
        'email_2
        '
        Me.email_2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.email_2.DataPropertyName = "email"
        Me.email_2.HeaderText = "Usuarios"
        Me.email_2.Name = "email_2"
        Me.email_2.ReadOnly = True
        '
        'dispositivo_2
        '
        Me.dispositivo_2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.dispositivo_2.FillWeight = 200.0!
        Me.dispositivo_2.HeaderText = "Dispositivos"
        Me.dispositivo_2.Name = "dispositivo_2"
        Me.dispositivo_2.ReadOnly = True
        '
        'licencia_2
        '
        Me.licencia_2.FillWeight = 50.0!
        Me.licencia_2.HeaderText = "Licencia"
        Me.licencia_2.Name = "licencia_2"
        Me.licencia_2.ReadOnly = True
        '
        'fechaCad_2
        '
        Me.fechaCad_2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.fechaCad_2.FillWeight = 70.0!
        Me.fechaCad_2.HeaderText = "Caducidad"
        Me.fechaCad_2.Name = "fechaCad_2"
        Me.fechaCad_2.ReadOnly = True
        '
        'idMovil_2
        '
        Me.idMovil_2.HeaderText = "idMovil"
        Me.idMovil_2.Name = "idMovil_2"
        Me.idMovil_2.ReadOnly = True
        Me.idMovil_2.Visible = False
        '
        'idAzure_2
        '
        Me.idAzure_2.HeaderText = "idAzure"
        Me.idAzure_2.Name = "idAzure_2"
        Me.idAzure_2.ReadOnly = True
        Me.idAzure_2.Visible = False
        '
        'Estado_2
        '
        Me.Estado_2.HeaderText = "Estado"
        Me.Estado_2.Name = "Estado_2"
        Me.Estado_2.ReadOnly = True
        Me.Estado_2.Visible = False
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Verdana", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(185, 93)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(612, 64)
        Me.Label4.TabIndex = 58
        Me.Label4.Text = "Dispositivos con licencia"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'gridCorreos
        '
        Me.gridCorreos.AllowUserToAddRows = False
        Me.gridCorreos.AllowUserToDeleteRows = False
        Me.gridCorreos.AllowUserToResizeColumns = False
        Me.gridCorreos.AllowUserToResizeRows = False
        Me.gridCorreos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gridCorreos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.gridCorreos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridCorreos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Email, Me.dispositivo, Me.Licencia, Me.FechaCad, Me.idMovil, Me.idAzure, Me.Estado})
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gridCorreos.DefaultCellStyle = DataGridViewCellStyle4
        Me.gridCorreos.EnableHeadersVisualStyles = False
        Me.gridCorreos.GridColor = System.Drawing.SystemColors.Control
        Me.gridCorreos.Location = New System.Drawing.Point(91, 191)
        Me.gridCorreos.MultiSelect = False
        Me.gridCorreos.Name = "gridCorreos"
        Me.gridCorreos.ReadOnly = True
        Me.gridCorreos.RowHeadersVisible = False
        Me.gridCorreos.RowTemplate.Height = 30
        Me.gridCorreos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridCorreos.Size = New System.Drawing.Size(857, 169)
        Me.gridCorreos.TabIndex = 57
        Me.gridCorreos.Visible = False
        '
        'Email
        '
        Me.Email.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Email.DataPropertyName = "nickFacebook"
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.White
        Me.Email.DefaultCellStyle = DataGridViewCellStyle5
        Me.Email.HeaderText = "Usuarios"
        Me.Email.Name = "Email"
        Me.Email.ReadOnly = True
        '
        'dispositivo
        '
        Me.dispositivo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.dispositivo.FillWeight = 200.0!
        Me.dispositivo.HeaderText = "Dispositivos"
        Me.dispositivo.Name = "dispositivo"
        Me.dispositivo.ReadOnly = True
        '
        'Licencia
        '
        Me.Licencia.FillWeight = 50.0!
        Me.Licencia.HeaderText = "Licencia"
        Me.Licencia.Name = "Licencia"
        Me.Licencia.ReadOnly = True
        '
        'FechaCad
        '
        Me.FechaCad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.FechaCad.FillWeight = 70.0!
        Me.FechaCad.HeaderText = "Caducidad"
        Me.FechaCad.Name = "FechaCad"
        Me.FechaCad.ReadOnly = True
        '
        'idMovil
        '
        Me.idMovil.HeaderText = "idMovil"
        Me.idMovil.Name = "idMovil"
        Me.idMovil.ReadOnly = True
        Me.idMovil.Visible = False
        '
        'idAzure
        '
        Me.idAzure.HeaderText = "idAzure"
        Me.idAzure.Name = "idAzure"
        Me.idAzure.ReadOnly = True
        Me.idAzure.Visible = False
        '
        'Estado
        '
        Me.Estado.HeaderText = "Estado"
        Me.Estado.Name = "Estado"
        Me.Estado.ReadOnly = True
        Me.Estado.Visible = False
        '
        'FrmMantenimiento
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1008, 729)
        Me.Controls.Add(Me.PanelFondo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMantenimiento"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mantenimiento"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fr_SeparacionSuperior.ResumeLayout(False)
        Me.fr_SeparacionInferior.ResumeLayout(False)
        Me.PanelFondo.ResumeLayout(False)
        Me.PanelFondo.PerformLayout()
        CType(Me.gridCorreos2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridCorreos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents bt_salir As System.Windows.Forms.Button
    Friend WithEvents tmrIdiomas As System.Windows.Forms.Timer
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents fr_SeparacionSuperior As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents fr_SeparacionInferior As System.Windows.Forms.Panel
    Friend WithEvents PanelFondo As System.Windows.Forms.Panel
    Friend WithEvents gridCorreos As System.Windows.Forms.DataGridView
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents gridCorreos2 As System.Windows.Forms.DataGridView
    Friend WithEvents bt_aceptar As System.Windows.Forms.Button
    Friend WithEvents lblSinispositivos As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents email_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dispositivo_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents licencia_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents fechaCad_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents idMovil_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents idAzure_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Estado_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Email As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dispositivo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Licencia As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FechaCad As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents idMovil As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents idAzure As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Estado As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
