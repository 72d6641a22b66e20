<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrincipal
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrincipal))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.PanelFondo = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtRutaGD = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.gridCorreos = New System.Windows.Forms.DataGridView()
        Me.Email = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dispositivo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Enviados = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Borrar = New System.Windows.Forms.DataGridViewImageColumn()
        Me.Id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PanelEmail = New System.Windows.Forms.Panel()
        Me.txtCorreo = New System.Windows.Forms.TextBox()
        Me.bt_aceptar = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblAltacomandas = New System.Windows.Forms.Button()
        Me.btAltacomandas = New System.Windows.Forms.Button()
        Me.fr_SeparacionInferior = New System.Windows.Forms.Panel()
        Me.bt_salir = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.fr_SeparacionSuperior = New System.Windows.Forms.Panel()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tmrIdiomas = New System.Windows.Forms.Timer(Me.components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.PanelFondo.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.gridCorreos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelEmail.SuspendLayout()
        Me.fr_SeparacionInferior.SuspendLayout()
        Me.fr_SeparacionSuperior.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelFondo
        '
        Me.PanelFondo.BackColor = System.Drawing.Color.White
        Me.PanelFondo.Controls.Add(Me.Label8)
        Me.PanelFondo.Controls.Add(Me.Label7)
        Me.PanelFondo.Controls.Add(Me.Button5)
        Me.PanelFondo.Controls.Add(Me.Label14)
        Me.PanelFondo.Controls.Add(Me.Button4)
        Me.PanelFondo.Controls.Add(Me.Label13)
        Me.PanelFondo.Controls.Add(Me.Label12)
        Me.PanelFondo.Controls.Add(Me.Button3)
        Me.PanelFondo.Controls.Add(Me.Label11)
        Me.PanelFondo.Controls.Add(Me.Button1)
        Me.PanelFondo.Controls.Add(Me.Panel1)
        Me.PanelFondo.Controls.Add(Me.Label9)
        Me.PanelFondo.Controls.Add(Me.Label6)
        Me.PanelFondo.Controls.Add(Me.Label5)
        Me.PanelFondo.Controls.Add(Me.Label4)
        Me.PanelFondo.Controls.Add(Me.gridCorreos)
        Me.PanelFondo.Controls.Add(Me.PanelEmail)
        Me.PanelFondo.Controls.Add(Me.lblAltacomandas)
        Me.PanelFondo.Controls.Add(Me.btAltacomandas)
        Me.PanelFondo.Controls.Add(Me.fr_SeparacionInferior)
        Me.PanelFondo.Controls.Add(Me.fr_SeparacionSuperior)
        Me.PanelFondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelFondo.Location = New System.Drawing.Point(0, 0)
        Me.PanelFondo.Name = "PanelFondo"
        Me.PanelFondo.Size = New System.Drawing.Size(1008, 729)
        Me.PanelFondo.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(588, 166)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(420, 32)
        Me.Label8.TabIndex = 249
        Me.Label8.Text = "Dispositivo Movil"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(12, 166)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(495, 32)
        Me.Label7.TabIndex = 248
        Me.Label7.Text = "PC"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button5
        '
        Me.Button5.BackColor = System.Drawing.Color.NavajoWhite
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button5.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.Button5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button5.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.ForeColor = System.Drawing.Color.Black
        Me.Button5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button5.Location = New System.Drawing.Point(588, 523)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(400, 60)
        Me.Button5.TabIndex = 247
        Me.Button5.Text = "Una vez concluidos los anteriores pasos cierre la aplicacion del movil y se sincro" & _
    "nizara con los datos de su PC"
        Me.Button5.UseVisualStyleBackColor = False
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(582, 482)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(157, 38)
        Me.Label14.TabIndex = 246
        Me.Label14.Text = "Paso 3:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button4
        '
        Me.Button4.BackColor = System.Drawing.Color.NavajoWhite
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.ForeColor = System.Drawing.Color.Black
        Me.Button4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button4.Location = New System.Drawing.Point(588, 405)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(400, 60)
        Me.Button4.TabIndex = 245
        Me.Button4.Text = "Descargue Google Drive desde Google Play Para su dispositivo movil haciendo un cl" & _
    "ick aqui"
        Me.Button4.UseVisualStyleBackColor = False
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(582, 355)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(157, 37)
        Me.Label13.TabIndex = 244
        Me.Label13.Text = "Paso 2:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(583, 214)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(157, 34)
        Me.Label12.TabIndex = 243
        Me.Label12.Text = "Paso 1:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.Color.NavajoWhite
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.ForeColor = System.Drawing.Color.Black
        Me.Button3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button3.Location = New System.Drawing.Point(35, 405)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(400, 60)
        Me.Button3.TabIndex = 242
        Me.Button3.Text = "Descargue Google Drive (Opcion Personal) Para su Pc haciendo un click aqui"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(12, 481)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(157, 30)
        Me.Label11.TabIndex = 241
        Me.Label11.Text = "Paso 3:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.NavajoWhite
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.Black
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button1.Location = New System.Drawing.Point(587, 262)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(400, 60)
        Me.Button1.TabIndex = 237
        Me.Button1.Text = "Descargue la aplicacion movil de Google Play TPV 123 Hosteleria. Inicie la aplicac" & _
    "ion movil  y ponga el mismo correo que ha puesto en el paso 1 del PC"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.txtRutaGD)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Location = New System.Drawing.Point(12, 514)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(495, 84)
        Me.Panel1.TabIndex = 240
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(23, 12)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(195, 13)
        Me.Label10.TabIndex = 238
        Me.Label10.Text = "Seleccione Carpeta Google drive"
        '
        'txtRutaGD
        '
        Me.txtRutaGD.Enabled = False
        Me.txtRutaGD.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRutaGD.Location = New System.Drawing.Point(23, 33)
        Me.txtRutaGD.Name = "txtRutaGD"
        Me.txtRutaGD.Size = New System.Drawing.Size(315, 23)
        Me.txtRutaGD.TabIndex = 237
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.NavajoWhite
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.ForeColor = System.Drawing.Color.Black
        Me.Button2.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
        Me.Button2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button2.Location = New System.Drawing.Point(344, 13)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(137, 60)
        Me.Button2.TabIndex = 236
        Me.Button2.Text = "Buscar"
        Me.Button2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(603, 623)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(379, 13)
        Me.Label9.TabIndex = 239
        Me.Label9.Text = "Seleccione de la lista el dispositivo al que quiere enviar los datos"
        Me.Label9.Visible = False
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(12, 361)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(157, 31)
        Me.Label6.TabIndex = 59
        Me.Label6.Text = "Paso 2:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(12, 215)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(157, 32)
        Me.Label5.TabIndex = 58
        Me.Label5.Text = "Paso 1:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(198, 93)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(638, 61)
        Me.Label4.TabIndex = 57
        Me.Label4.Text = "Para sincronzar su Pc con un comandero en Android (Telefono movil o Tablet) Siga " & _
    "los siguientes pasos:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'gridCorreos
        '
        Me.gridCorreos.AllowUserToAddRows = False
        Me.gridCorreos.AllowUserToDeleteRows = False
        Me.gridCorreos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gridCorreos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.gridCorreos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridCorreos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Email, Me.dispositivo, Me.Enviados, Me.Borrar, Me.Id})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gridCorreos.DefaultCellStyle = DataGridViewCellStyle2
        Me.gridCorreos.Location = New System.Drawing.Point(891, 555)
        Me.gridCorreos.Name = "gridCorreos"
        Me.gridCorreos.ReadOnly = True
        Me.gridCorreos.RowHeadersVisible = False
        Me.gridCorreos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridCorreos.Size = New System.Drawing.Size(561, 151)
        Me.gridCorreos.TabIndex = 56
        Me.gridCorreos.Visible = False
        '
        'Email
        '
        Me.Email.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Email.DataPropertyName = "email"
        Me.Email.HeaderText = "Usuarios Disponibles"
        Me.Email.Name = "Email"
        Me.Email.ReadOnly = True
        '
        'dispositivo
        '
        Me.dispositivo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.dispositivo.HeaderText = "Dispositivos"
        Me.dispositivo.Name = "dispositivo"
        Me.dispositivo.ReadOnly = True
        Me.dispositivo.Width = 110
        '
        'Enviados
        '
        Me.Enviados.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.Enviados.FillWeight = 10.0!
        Me.Enviados.HeaderText = "Enviado"
        Me.Enviados.Name = "Enviados"
        Me.Enviados.ReadOnly = True
        Me.Enviados.Width = 84
        '
        'Borrar
        '
        Me.Borrar.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Borrar.FillWeight = 15.0!
        Me.Borrar.HeaderText = ""
        Me.Borrar.Image = CType(resources.GetObject("Borrar.Image"), System.Drawing.Image)
        Me.Borrar.Name = "Borrar"
        Me.Borrar.ReadOnly = True
        Me.Borrar.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'Id
        '
        Me.Id.HeaderText = "IdMovil"
        Me.Id.Name = "Id"
        Me.Id.ReadOnly = True
        Me.Id.Visible = False
        '
        'PanelEmail
        '
        Me.PanelEmail.Controls.Add(Me.txtCorreo)
        Me.PanelEmail.Controls.Add(Me.bt_aceptar)
        Me.PanelEmail.Controls.Add(Me.Label2)
        Me.PanelEmail.Location = New System.Drawing.Point(12, 250)
        Me.PanelEmail.Name = "PanelEmail"
        Me.PanelEmail.Size = New System.Drawing.Size(495, 84)
        Me.PanelEmail.TabIndex = 55
        '
        'txtCorreo
        '
        Me.txtCorreo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCorreo.Location = New System.Drawing.Point(23, 49)
        Me.txtCorreo.Name = "txtCorreo"
        Me.txtCorreo.Size = New System.Drawing.Size(315, 23)
        Me.txtCorreo.TabIndex = 237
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
        Me.bt_aceptar.Location = New System.Drawing.Point(344, 13)
        Me.bt_aceptar.Name = "bt_aceptar"
        Me.bt_aceptar.Size = New System.Drawing.Size(137, 60)
        Me.bt_aceptar.TabIndex = 236
        Me.bt_aceptar.Text = "Aceptar"
        Me.bt_aceptar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bt_aceptar.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(23, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(315, 33)
        Me.Label2.TabIndex = 238
        Me.Label2.Text = "Escriba Su Correo electronico. Recuerde que tiene que ser un correo de gmail"
        '
        'lblAltacomandas
        '
        Me.lblAltacomandas.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblAltacomandas.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblAltacomandas.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAltacomandas.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAltacomandas.Location = New System.Drawing.Point(920, 103)
        Me.lblAltacomandas.Name = "lblAltacomandas"
        Me.lblAltacomandas.Size = New System.Drawing.Size(495, 60)
        Me.lblAltacomandas.TabIndex = 51
        Me.lblAltacomandas.Text = "Sincronizar PC -> a la Tablet"
        Me.lblAltacomandas.UseVisualStyleBackColor = True
        Me.lblAltacomandas.Visible = False
        '
        'btAltacomandas
        '
        Me.btAltacomandas.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btAltacomandas.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btAltacomandas.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btAltacomandas.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btAltacomandas.Image = CType(resources.GetObject("btAltacomandas.Image"), System.Drawing.Image)
        Me.btAltacomandas.Location = New System.Drawing.Point(854, 103)
        Me.btAltacomandas.Name = "btAltacomandas"
        Me.btAltacomandas.Size = New System.Drawing.Size(67, 60)
        Me.btAltacomandas.TabIndex = 50
        Me.btAltacomandas.UseVisualStyleBackColor = True
        Me.btAltacomandas.Visible = False
        '
        'fr_SeparacionInferior
        '
        Me.fr_SeparacionInferior.BackColor = System.Drawing.Color.WhiteSmoke
        Me.fr_SeparacionInferior.Controls.Add(Me.bt_salir)
        Me.fr_SeparacionInferior.Controls.Add(Me.Label1)
        Me.fr_SeparacionInferior.Location = New System.Drawing.Point(0, 639)
        Me.fr_SeparacionInferior.Name = "fr_SeparacionInferior"
        Me.fr_SeparacionInferior.Size = New System.Drawing.Size(1008, 90)
        Me.fr_SeparacionInferior.TabIndex = 1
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
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Verdana", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(842, 59)
        Me.Label1.TabIndex = 54
        Me.Label1.Text = "PC < - > Movil  "
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label1.Visible = False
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
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(29, 16)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(50, 50)
        Me.PictureBox2.TabIndex = 56
        Me.PictureBox2.TabStop = False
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
        'tmrIdiomas
        '
        Me.tmrIdiomas.Interval = 5000
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.RootFolder = System.Environment.SpecialFolder.UserProfile
        '
        'frmPrincipal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1008, 729)
        Me.Controls.Add(Me.PanelFondo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrincipal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Conexion Android"
        Me.PanelFondo.ResumeLayout(False)
        Me.PanelFondo.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.gridCorreos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelEmail.ResumeLayout(False)
        Me.PanelEmail.PerformLayout()
        Me.fr_SeparacionInferior.ResumeLayout(False)
        Me.fr_SeparacionSuperior.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelFondo As System.Windows.Forms.Panel
    Friend WithEvents fr_SeparacionInferior As System.Windows.Forms.Panel
    Friend WithEvents fr_SeparacionSuperior As System.Windows.Forms.Panel
    Friend WithEvents tmrIdiomas As System.Windows.Forms.Timer
    Friend WithEvents bt_aceptar As System.Windows.Forms.Button
    Friend WithEvents bt_salir As System.Windows.Forms.Button
    Friend WithEvents PanelEmail As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblAltacomandas As System.Windows.Forms.Button
    Friend WithEvents btAltacomandas As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtCorreo As System.Windows.Forms.TextBox
    Friend WithEvents gridCorreos As System.Windows.Forms.DataGridView
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Email As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dispositivo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Enviados As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Borrar As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents Id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtRutaGD As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
End Class
