Partial Class frmPrincipal
    Inherits System.Windows.Forms.Form

#Region "Código generado por el Diseñador de Windows Forms "
    <System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrincipal))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.lblAvanceRegistros = New System.Windows.Forms.Label()
        Me.lblAvanceTablas = New System.Windows.Forms.Label()
        Me.prgRegistros = New System.Windows.Forms.ProgressBar()
        Me.prgTablas = New System.Windows.Forms.ProgressBar()
        Me.lblTablaActual = New System.Windows.Forms.Label()
        Me.lblTablas = New System.Windows.Forms.Label()
        Me.lblRegistros = New System.Windows.Forms.Label()
        Me.txtClave = New System.Windows.Forms.TextBox()
        Me.lblClave = New System.Windows.Forms.Label()
        Me.txtUsuario = New System.Windows.Forms.TextBox()
        Me.lblUsuario = New System.Windows.Forms.Label()
        Me.txtServidor = New System.Windows.Forms.TextBox()
        Me.lblServidor = New System.Windows.Forms.Label()
        Me.txtBaseDestino = New System.Windows.Forms.TextBox()
        Me.lblBaseDestino = New System.Windows.Forms.Label()
        Me.lblTablaDestino = New System.Windows.Forms.Label()
        Me.lblDestino = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnRefrescarGrilla = New System.Windows.Forms.Button()
        Me.dgvTablas = New System.Windows.Forms.DataGridView()
        Me.TablaOrigen = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CantRegOrigen = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CantRegMigrados = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Distintas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnBorrarDatos = New System.Windows.Forms.Button()
        Me.grbModulos = New System.Windows.Forms.GroupBox()
        Me.chbPersonasHuellas = New System.Windows.Forms.CheckBox()
        Me.chbTipoDocControl = New System.Windows.Forms.CheckBox()
        Me.chbProveedores = New System.Windows.Forms.CheckBox()
        Me.chbModuloSeguridad = New System.Windows.Forms.CheckBox()
        Me.chbModuloCtaCteProv = New System.Windows.Forms.CheckBox()
        Me.chbModuloReservasInfracciones = New System.Windows.Forms.CheckBox()
        Me.chbModuloCtaCte = New System.Windows.Forms.CheckBox()
        Me.chbModuloExpensas = New System.Windows.Forms.CheckBox()
        Me.chbModuloContratistas = New System.Windows.Forms.CheckBox()
        Me.chbModuloAccesos = New System.Windows.Forms.CheckBox()
        Me.chbGeneral = New System.Windows.Forms.CheckBox()
        Me.txtBaseFinal = New System.Windows.Forms.TextBox()
        Me.lblBaseFinal = New System.Windows.Forms.Label()
        Me.lblOdbcOrigen = New System.Windows.Forms.Label()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnDatosSQLServer = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        CType(Me.dgvTablas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grbModulos.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblAvanceRegistros
        '
        Me.lblAvanceRegistros.BackColor = System.Drawing.SystemColors.Control
        Me.lblAvanceRegistros.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAvanceRegistros.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAvanceRegistros.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAvanceRegistros.Location = New System.Drawing.Point(571, 282)
        Me.lblAvanceRegistros.Name = "lblAvanceRegistros"
        Me.lblAvanceRegistros.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAvanceRegistros.Size = New System.Drawing.Size(109, 18)
        Me.lblAvanceRegistros.TabIndex = 19
        Me.lblAvanceRegistros.Text = "1 / 1"
        Me.lblAvanceRegistros.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblAvanceTablas
        '
        Me.lblAvanceTablas.BackColor = System.Drawing.SystemColors.Control
        Me.lblAvanceTablas.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAvanceTablas.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAvanceTablas.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAvanceTablas.Location = New System.Drawing.Point(582, 207)
        Me.lblAvanceTablas.Name = "lblAvanceTablas"
        Me.lblAvanceTablas.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAvanceTablas.Size = New System.Drawing.Size(98, 18)
        Me.lblAvanceTablas.TabIndex = 13
        Me.lblAvanceTablas.Text = "1 / 1"
        Me.lblAvanceTablas.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'prgRegistros
        '
        Me.prgRegistros.ForeColor = System.Drawing.Color.Red
        Me.prgRegistros.Location = New System.Drawing.Point(16, 306)
        Me.prgRegistros.Name = "prgRegistros"
        Me.prgRegistros.Size = New System.Drawing.Size(664, 17)
        Me.prgRegistros.TabIndex = 20
        '
        'prgTablas
        '
        Me.prgTablas.ForeColor = System.Drawing.Color.Red
        Me.prgTablas.Location = New System.Drawing.Point(16, 228)
        Me.prgTablas.Name = "prgTablas"
        Me.prgTablas.Size = New System.Drawing.Size(664, 17)
        Me.prgTablas.TabIndex = 14
        '
        'lblTablaActual
        '
        Me.lblTablaActual.BackColor = System.Drawing.SystemColors.Control
        Me.lblTablaActual.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTablaActual.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTablaActual.ForeColor = System.Drawing.Color.Red
        Me.lblTablaActual.Location = New System.Drawing.Point(125, 264)
        Me.lblTablaActual.Name = "lblTablaActual"
        Me.lblTablaActual.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTablaActual.Size = New System.Drawing.Size(413, 19)
        Me.lblTablaActual.TabIndex = 17
        Me.lblTablaActual.Text = "Tabla Actual"
        '
        'lblTablas
        '
        Me.lblTablas.BackColor = System.Drawing.SystemColors.Control
        Me.lblTablas.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTablas.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTablas.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTablas.Location = New System.Drawing.Point(16, 203)
        Me.lblTablas.Name = "lblTablas"
        Me.lblTablas.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTablas.Size = New System.Drawing.Size(138, 21)
        Me.lblTablas.TabIndex = 12
        Me.lblTablas.Text = "Avance de Tablas"
        '
        'lblRegistros
        '
        Me.lblRegistros.BackColor = System.Drawing.SystemColors.Control
        Me.lblRegistros.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRegistros.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegistros.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRegistros.Location = New System.Drawing.Point(15, 262)
        Me.lblRegistros.Name = "lblRegistros"
        Me.lblRegistros.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRegistros.Size = New System.Drawing.Size(105, 21)
        Me.lblRegistros.TabIndex = 15
        Me.lblRegistros.Text = "Registros de :"
        '
        'txtClave
        '
        Me.txtClave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtClave.Location = New System.Drawing.Point(203, 46)
        Me.txtClave.Name = "txtClave"
        Me.txtClave.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtClave.Size = New System.Drawing.Size(85, 22)
        Me.txtClave.TabIndex = 7
        Me.txtClave.TabStop = False
        Me.txtClave.Text = "YOUR_PASSWORD"
        '
        'lblClave
        '
        Me.lblClave.BackColor = System.Drawing.SystemColors.Control
        Me.lblClave.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblClave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblClave.Location = New System.Drawing.Point(148, 48)
        Me.lblClave.Name = "lblClave"
        Me.lblClave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblClave.Size = New System.Drawing.Size(50, 19)
        Me.lblClave.TabIndex = 6
        Me.lblClave.Text = "Clave :"
        '
        'txtUsuario
        '
        Me.txtUsuario.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUsuario.Location = New System.Drawing.Point(93, 46)
        Me.txtUsuario.Name = "txtUsuario"
        Me.txtUsuario.Size = New System.Drawing.Size(46, 22)
        Me.txtUsuario.TabIndex = 5
        Me.txtUsuario.TabStop = False
        Me.txtUsuario.Text = "migrador"
        '
        'lblUsuario
        '
        Me.lblUsuario.BackColor = System.Drawing.SystemColors.Control
        Me.lblUsuario.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUsuario.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUsuario.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUsuario.Location = New System.Drawing.Point(16, 48)
        Me.lblUsuario.Name = "lblUsuario"
        Me.lblUsuario.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUsuario.Size = New System.Drawing.Size(65, 19)
        Me.lblUsuario.TabIndex = 4
        Me.lblUsuario.Text = "Usuario :"
        '
        'txtServidor
        '
        Me.txtServidor.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServidor.Location = New System.Drawing.Point(93, 19)
        Me.txtServidor.Name = "txtServidor"
        Me.txtServidor.Size = New System.Drawing.Size(195, 22)
        Me.txtServidor.TabIndex = 1
        Me.txtServidor.TabStop = False
        Me.txtServidor.Text = ".\SQLEXPRESS"
        '
        'lblServidor
        '
        Me.lblServidor.BackColor = System.Drawing.SystemColors.Control
        Me.lblServidor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblServidor.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServidor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblServidor.Location = New System.Drawing.Point(14, 21)
        Me.lblServidor.Name = "lblServidor"
        Me.lblServidor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblServidor.Size = New System.Drawing.Size(66, 19)
        Me.lblServidor.TabIndex = 0
        Me.lblServidor.Text = "Servidor :"
        '
        'txtBaseDestino
        '
        Me.txtBaseDestino.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBaseDestino.Location = New System.Drawing.Point(403, 19)
        Me.txtBaseDestino.Name = "txtBaseDestino"
        Me.txtBaseDestino.Size = New System.Drawing.Size(191, 22)
        Me.txtBaseDestino.TabIndex = 3
        Me.txtBaseDestino.Text = "SICAP"
        '
        'lblBaseDestino
        '
        Me.lblBaseDestino.AutoSize = True
        Me.lblBaseDestino.BackColor = System.Drawing.SystemColors.Control
        Me.lblBaseDestino.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBaseDestino.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBaseDestino.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBaseDestino.Location = New System.Drawing.Point(298, 21)
        Me.lblBaseDestino.Name = "lblBaseDestino"
        Me.lblBaseDestino.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBaseDestino.Size = New System.Drawing.Size(86, 16)
        Me.lblBaseDestino.TabIndex = 2
        Me.lblBaseDestino.Text = "Base Origen:"
        '
        'lblTablaDestino
        '
        Me.lblTablaDestino.BackColor = System.Drawing.SystemColors.Control
        Me.lblTablaDestino.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTablaDestino.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTablaDestino.ForeColor = System.Drawing.Color.Red
        Me.lblTablaDestino.Location = New System.Drawing.Point(124, 286)
        Me.lblTablaDestino.Name = "lblTablaDestino"
        Me.lblTablaDestino.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTablaDestino.Size = New System.Drawing.Size(394, 19)
        Me.lblTablaDestino.TabIndex = 18
        Me.lblTablaDestino.Text = "Tabla Destino"
        '
        'lblDestino
        '
        Me.lblDestino.BackColor = System.Drawing.SystemColors.Control
        Me.lblDestino.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDestino.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDestino.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDestino.Location = New System.Drawing.Point(46, 284)
        Me.lblDestino.Name = "lblDestino"
        Me.lblDestino.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDestino.Size = New System.Drawing.Size(69, 21)
        Me.lblDestino.TabIndex = 16
        Me.lblDestino.Text = "Destino :"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.btnRefrescarGrilla)
        Me.GroupBox1.Controls.Add(Me.dgvTablas)
        Me.GroupBox1.Controls.Add(Me.btnBorrarDatos)
        Me.GroupBox1.Controls.Add(Me.grbModulos)
        Me.GroupBox1.Controls.Add(Me.txtBaseFinal)
        Me.GroupBox1.Controls.Add(Me.lblBaseFinal)
        Me.GroupBox1.Controls.Add(Me.lblOdbcOrigen)
        Me.GroupBox1.Controls.Add(Me.lblTablaDestino)
        Me.GroupBox1.Controls.Add(Me.lblDestino)
        Me.GroupBox1.Controls.Add(Me.txtClave)
        Me.GroupBox1.Controls.Add(Me.lblClave)
        Me.GroupBox1.Controls.Add(Me.txtUsuario)
        Me.GroupBox1.Controls.Add(Me.lblUsuario)
        Me.GroupBox1.Controls.Add(Me.txtServidor)
        Me.GroupBox1.Controls.Add(Me.lblServidor)
        Me.GroupBox1.Controls.Add(Me.txtBaseDestino)
        Me.GroupBox1.Controls.Add(Me.lblBaseDestino)
        Me.GroupBox1.Controls.Add(Me.lblAvanceRegistros)
        Me.GroupBox1.Controls.Add(Me.lblAvanceTablas)
        Me.GroupBox1.Controls.Add(Me.prgRegistros)
        Me.GroupBox1.Controls.Add(Me.prgTablas)
        Me.GroupBox1.Controls.Add(Me.lblTablaActual)
        Me.GroupBox1.Controls.Add(Me.lblTablas)
        Me.GroupBox1.Controls.Add(Me.lblRegistros)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1029, 355)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'btnRefrescarGrilla
        '
        Me.btnRefrescarGrilla.BackColor = System.Drawing.SystemColors.Control
        Me.btnRefrescarGrilla.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnRefrescarGrilla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnRefrescarGrilla.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRefrescarGrilla.Image = CType(resources.GetObject("btnRefrescarGrilla.Image"), System.Drawing.Image)
        Me.btnRefrescarGrilla.Location = New System.Drawing.Point(686, 10)
        Me.btnRefrescarGrilla.Name = "btnRefrescarGrilla"
        Me.btnRefrescarGrilla.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnRefrescarGrilla.Size = New System.Drawing.Size(119, 32)
        Me.btnRefrescarGrilla.TabIndex = 22
        Me.btnRefrescarGrilla.Text = "&Refrescar Grilla"
        Me.btnRefrescarGrilla.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnRefrescarGrilla.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnRefrescarGrilla.UseVisualStyleBackColor = False
        '
        'dgvTablas
        '
        Me.dgvTablas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvTablas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TablaOrigen, Me.CantRegOrigen, Me.CantRegMigrados, Me.Distintas})
        Me.dgvTablas.Location = New System.Drawing.Point(686, 48)
        Me.dgvTablas.Name = "dgvTablas"
        Me.dgvTablas.RowHeadersVisible = False
        Me.dgvTablas.Size = New System.Drawing.Size(337, 287)
        Me.dgvTablas.TabIndex = 21
        '
        'TablaOrigen
        '
        Me.TablaOrigen.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.TablaOrigen.DataPropertyName = "TablaOrigen"
        Me.TablaOrigen.HeaderText = "Tabla Origen"
        Me.TablaOrigen.Name = "TablaOrigen"
        '
        'CantRegOrigen
        '
        Me.CantRegOrigen.DataPropertyName = "CantRegOrigen"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.CantRegOrigen.DefaultCellStyle = DataGridViewCellStyle1
        Me.CantRegOrigen.HeaderText = "Cant Reg Origen"
        Me.CantRegOrigen.Name = "CantRegOrigen"
        Me.CantRegOrigen.Width = 60
        '
        'CantRegMigrados
        '
        Me.CantRegMigrados.DataPropertyName = "CantRegMigrados"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.CantRegMigrados.DefaultCellStyle = DataGridViewCellStyle2
        Me.CantRegMigrados.HeaderText = "Cant Reg Destino"
        Me.CantRegMigrados.Name = "CantRegMigrados"
        Me.CantRegMigrados.Width = 60
        '
        'Distintas
        '
        Me.Distintas.DataPropertyName = "Distintas"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Distintas.DefaultCellStyle = DataGridViewCellStyle3
        Me.Distintas.HeaderText = "Dif."
        Me.Distintas.Name = "Distintas"
        Me.Distintas.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Distintas.Width = 30
        '
        'btnBorrarDatos
        '
        Me.btnBorrarDatos.BackColor = System.Drawing.SystemColors.Control
        Me.btnBorrarDatos.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnBorrarDatos.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnBorrarDatos.Location = New System.Drawing.Point(600, 38)
        Me.btnBorrarDatos.Name = "btnBorrarDatos"
        Me.btnBorrarDatos.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnBorrarDatos.Size = New System.Drawing.Size(59, 34)
        Me.btnBorrarDatos.TabIndex = 10
        Me.btnBorrarDatos.Text = "&Borrar Datos"
        Me.btnBorrarDatos.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBorrarDatos.UseVisualStyleBackColor = False
        '
        'grbModulos
        '
        Me.grbModulos.Controls.Add(Me.chbPersonasHuellas)
        Me.grbModulos.Controls.Add(Me.chbTipoDocControl)
        Me.grbModulos.Controls.Add(Me.chbProveedores)
        Me.grbModulos.Controls.Add(Me.chbModuloSeguridad)
        Me.grbModulos.Controls.Add(Me.chbModuloCtaCteProv)
        Me.grbModulos.Controls.Add(Me.chbModuloReservasInfracciones)
        Me.grbModulos.Controls.Add(Me.chbModuloCtaCte)
        Me.grbModulos.Controls.Add(Me.chbModuloExpensas)
        Me.grbModulos.Controls.Add(Me.chbModuloContratistas)
        Me.grbModulos.Controls.Add(Me.chbModuloAccesos)
        Me.grbModulos.Controls.Add(Me.chbGeneral)
        Me.grbModulos.Location = New System.Drawing.Point(14, 97)
        Me.grbModulos.Name = "grbModulos"
        Me.grbModulos.Size = New System.Drawing.Size(644, 103)
        Me.grbModulos.TabIndex = 11
        Me.grbModulos.TabStop = False
        Me.grbModulos.Text = "Datos a Migrar"
        '
        'chbPersonasHuellas
        '
        Me.chbPersonasHuellas.AutoSize = True
        Me.chbPersonasHuellas.Location = New System.Drawing.Point(312, 76)
        Me.chbPersonasHuellas.Name = "chbPersonasHuellas"
        Me.chbPersonasHuellas.Size = New System.Drawing.Size(132, 17)
        Me.chbPersonasHuellas.TabIndex = 10
        Me.chbPersonasHuellas.Text = "Solo Personas Huellas"
        Me.chbPersonasHuellas.UseVisualStyleBackColor = True
        '
        'chbTipoDocControl
        '
        Me.chbTipoDocControl.AutoSize = True
        Me.chbTipoDocControl.Location = New System.Drawing.Point(149, 76)
        Me.chbTipoDocControl.Name = "chbTipoDocControl"
        Me.chbTipoDocControl.Size = New System.Drawing.Size(138, 17)
        Me.chbTipoDocControl.TabIndex = 9
        Me.chbTipoDocControl.Text = "Solo Tipos Doc. Control"
        Me.chbTipoDocControl.UseVisualStyleBackColor = True
        '
        'chbProveedores
        '
        Me.chbProveedores.AutoSize = True
        Me.chbProveedores.Location = New System.Drawing.Point(27, 76)
        Me.chbProveedores.Name = "chbProveedores"
        Me.chbProveedores.Size = New System.Drawing.Size(110, 17)
        Me.chbProveedores.TabIndex = 8
        Me.chbProveedores.Text = "Solo Proveedores"
        Me.chbProveedores.UseVisualStyleBackColor = True
        '
        'chbModuloSeguridad
        '
        Me.chbModuloSeguridad.AutoSize = True
        Me.chbModuloSeguridad.Location = New System.Drawing.Point(27, 30)
        Me.chbModuloSeguridad.Name = "chbModuloSeguridad"
        Me.chbModuloSeguridad.Size = New System.Drawing.Size(74, 17)
        Me.chbModuloSeguridad.TabIndex = 0
        Me.chbModuloSeguridad.Text = "Seguridad"
        Me.chbModuloSeguridad.UseVisualStyleBackColor = True
        '
        'chbModuloCtaCteProv
        '
        Me.chbModuloCtaCteProv.AutoSize = True
        Me.chbModuloCtaCteProv.Location = New System.Drawing.Point(456, 30)
        Me.chbModuloCtaCteProv.Name = "chbModuloCtaCteProv"
        Me.chbModuloCtaCteProv.Size = New System.Drawing.Size(121, 17)
        Me.chbModuloCtaCteProv.TabIndex = 6
        Me.chbModuloCtaCteProv.Text = "Modulo CtaCte Prov"
        Me.chbModuloCtaCteProv.UseVisualStyleBackColor = True
        '
        'chbModuloReservasInfracciones
        '
        Me.chbModuloReservasInfracciones.AutoSize = True
        Me.chbModuloReservasInfracciones.Location = New System.Drawing.Point(456, 53)
        Me.chbModuloReservasInfracciones.Name = "chbModuloReservasInfracciones"
        Me.chbModuloReservasInfracciones.Size = New System.Drawing.Size(172, 17)
        Me.chbModuloReservasInfracciones.TabIndex = 7
        Me.chbModuloReservasInfracciones.Text = "Modulo Reservas/Infracciones"
        Me.chbModuloReservasInfracciones.UseVisualStyleBackColor = True
        '
        'chbModuloCtaCte
        '
        Me.chbModuloCtaCte.AutoSize = True
        Me.chbModuloCtaCte.Location = New System.Drawing.Point(312, 30)
        Me.chbModuloCtaCte.Name = "chbModuloCtaCte"
        Me.chbModuloCtaCte.Size = New System.Drawing.Size(99, 17)
        Me.chbModuloCtaCte.TabIndex = 4
        Me.chbModuloCtaCte.Text = "Modulo CtaCte "
        Me.chbModuloCtaCte.UseVisualStyleBackColor = True
        '
        'chbModuloExpensas
        '
        Me.chbModuloExpensas.AutoSize = True
        Me.chbModuloExpensas.Location = New System.Drawing.Point(149, 30)
        Me.chbModuloExpensas.Name = "chbModuloExpensas"
        Me.chbModuloExpensas.Size = New System.Drawing.Size(110, 17)
        Me.chbModuloExpensas.TabIndex = 2
        Me.chbModuloExpensas.Text = "Modulo Expensas"
        Me.chbModuloExpensas.UseVisualStyleBackColor = True
        '
        'chbModuloContratistas
        '
        Me.chbModuloContratistas.AutoSize = True
        Me.chbModuloContratistas.Location = New System.Drawing.Point(312, 53)
        Me.chbModuloContratistas.Name = "chbModuloContratistas"
        Me.chbModuloContratistas.Size = New System.Drawing.Size(119, 17)
        Me.chbModuloContratistas.TabIndex = 5
        Me.chbModuloContratistas.Text = "Modulo Contratistas"
        Me.chbModuloContratistas.UseVisualStyleBackColor = True
        '
        'chbModuloAccesos
        '
        Me.chbModuloAccesos.AutoSize = True
        Me.chbModuloAccesos.Location = New System.Drawing.Point(149, 53)
        Me.chbModuloAccesos.Name = "chbModuloAccesos"
        Me.chbModuloAccesos.Size = New System.Drawing.Size(105, 17)
        Me.chbModuloAccesos.TabIndex = 3
        Me.chbModuloAccesos.Text = "Modulo Accesos"
        Me.chbModuloAccesos.UseVisualStyleBackColor = True
        '
        'chbGeneral
        '
        Me.chbGeneral.AutoSize = True
        Me.chbGeneral.Location = New System.Drawing.Point(27, 53)
        Me.chbGeneral.Name = "chbGeneral"
        Me.chbGeneral.Size = New System.Drawing.Size(112, 17)
        Me.chbGeneral.TabIndex = 1
        Me.chbGeneral.Text = "Tablas Generales "
        Me.chbGeneral.UseVisualStyleBackColor = True
        '
        'txtBaseFinal
        '
        Me.txtBaseFinal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBaseFinal.Location = New System.Drawing.Point(403, 47)
        Me.txtBaseFinal.Name = "txtBaseFinal"
        Me.txtBaseFinal.Size = New System.Drawing.Size(191, 22)
        Me.txtBaseFinal.TabIndex = 9
        Me.txtBaseFinal.Text = "SICAPv2"
        '
        'lblBaseFinal
        '
        Me.lblBaseFinal.BackColor = System.Drawing.SystemColors.Control
        Me.lblBaseFinal.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBaseFinal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBaseFinal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBaseFinal.Location = New System.Drawing.Point(297, 50)
        Me.lblBaseFinal.Name = "lblBaseFinal"
        Me.lblBaseFinal.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBaseFinal.Size = New System.Drawing.Size(100, 19)
        Me.lblBaseFinal.TabIndex = 8
        Me.lblBaseFinal.Text = "Base Destino :"
        '
        'lblOdbcOrigen
        '
        Me.lblOdbcOrigen.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcOrigen.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcOrigen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOdbcOrigen.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcOrigen.Location = New System.Drawing.Point(375, 94)
        Me.lblOdbcOrigen.Name = "lblOdbcOrigen"
        Me.lblOdbcOrigen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcOrigen.Size = New System.Drawing.Size(98, 19)
        Me.lblOdbcOrigen.TabIndex = 12
        Me.lblOdbcOrigen.Text = "ODBC Origen :"
        Me.lblOdbcOrigen.Visible = False
        '
        'btnCancelar
        '
        Me.btnCancelar.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancelar.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Enabled = False
        Me.btnCancelar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancelar.Image = My.Resources.Resources.cancel_48
        Me.btnCancelar.Location = New System.Drawing.Point(781, 373)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnCancelar.Size = New System.Drawing.Size(121, 64)
        Me.btnCancelar.TabIndex = 3
        Me.btnCancelar.Text = "&Cancelar"
        Me.btnCancelar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancelar.UseVisualStyleBackColor = False
        '
        'btnDatosSQLServer
        '
        Me.btnDatosSQLServer.BackColor = System.Drawing.SystemColors.Control
        Me.btnDatosSQLServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnDatosSQLServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnDatosSQLServer.Image = My.Resources.Resources.play_48
        Me.btnDatosSQLServer.Location = New System.Drawing.Point(12, 376)
        Me.btnDatosSQLServer.Name = "btnDatosSQLServer"
        Me.btnDatosSQLServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnDatosSQLServer.Size = New System.Drawing.Size(153, 64)
        Me.btnDatosSQLServer.TabIndex = 1
        Me.btnDatosSQLServer.Text = "&Iniciar Migracion"
        Me.btnDatosSQLServer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDatosSQLServer.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDatosSQLServer.UseVisualStyleBackColor = False
        '
        'btnSalir
        '
        Me.btnSalir.BackColor = System.Drawing.SystemColors.Control
        Me.btnSalir.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSalir.Image = My.Resources.Resources.close_b_48
        Me.btnSalir.Location = New System.Drawing.Point(920, 373)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnSalir.Size = New System.Drawing.Size(121, 64)
        Me.btnSalir.TabIndex = 4
        Me.btnSalir.Text = "&Salir"
        Me.btnSalir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSalir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSalir.UseVisualStyleBackColor = False
        '
        'frmPrincipal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1053, 449)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnDatosSQLServer)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnSalir)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPrincipal"
        Me.Text = "SICAP - Migración de datos a SIGA"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.dgvTablas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grbModulos.ResumeLayout(False)
        Me.grbModulos.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
