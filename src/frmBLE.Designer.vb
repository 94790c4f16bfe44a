<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBLE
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBLE))
        Me.EventLog1 = New System.Diagnostics.EventLog()
        Me.tmrRead = New System.Windows.Forms.Timer(Me.components)
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtMAC = New System.Windows.Forms.TextBox()
        Me.fraConection = New System.Windows.Forms.GroupBox()
        Me.txtNumSerieDyno = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.MainMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnAdvanced = New System.Windows.Forms.MenuItem()
        Me.mnFilterSilabs = New System.Windows.Forms.MenuItem()
        Me.mnShowFreq = New System.Windows.Forms.MenuItem()
        Me.mnGenerarZIP = New System.Windows.Forms.MenuItem()
        Me.mnGenerarPreview = New System.Windows.Forms.MenuItem()
        Me.mnTipoBateria = New System.Windows.Forms.MenuItem()
        Me.mnLipo = New System.Windows.Forms.MenuItem()
        Me.mnNiMh = New System.Windows.Forms.MenuItem()
        Me.mnDinamometro = New System.Windows.Forms.MenuItem()
        Me.mnPotencia = New System.Windows.Forms.MenuItem()
        Me.mnVelocidad = New System.Windows.Forms.MenuItem()
        Me.fraFTDI = New System.Windows.Forms.GroupBox()
        Me.lblPleaseSelectBT = New System.Windows.Forms.Label()
        Me.optOFF = New System.Windows.Forms.RadioButton()
        Me.picConnection = New System.Windows.Forms.PictureBox()
        Me.lblConectando = New System.Windows.Forms.Label()
        Me.lblBat = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.optUSB_BLE = New System.Windows.Forms.RadioButton()
        Me.cmbCOM = New System.Windows.Forms.ComboBox()
        Me.lstBLE = New System.Windows.Forms.ListBox()
        Me.optFTDI = New System.Windows.Forms.RadioButton()
        Me.picUSB = New System.Windows.Forms.PictureBox()
        Me.optDirectBT = New System.Windows.Forms.RadioButton()
        Me.picBat = New System.Windows.Forms.PictureBox()
        Me.tmrClose = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtMOI_PPR = New System.Windows.Forms.TextBox()
        Me.txtDynoName = New System.Windows.Forms.TextBox()
        Me.txtDiametro = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraConection.SuspendLayout()
        Me.fraFTDI.SuspendLayout()
        CType(Me.picConnection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picUSB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'EventLog1
        '
        Me.EventLog1.SynchronizingObject = Me
        '
        'tmrRead
        '
        Me.tmrRead.Interval = 500
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Enabled = False
        Me.btnOK.Location = New System.Drawing.Point(609, 277)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(160, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 111
        Me.Label1.Tag = ""
        Me.Label1.Text = "MAC"
        '
        'txtMAC
        '
        Me.txtMAC.BackColor = System.Drawing.Color.Black
        Me.txtMAC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMAC.ForeColor = System.Drawing.Color.Lime
        Me.txtMAC.Location = New System.Drawing.Point(192, 16)
        Me.txtMAC.Name = "txtMAC"
        Me.txtMAC.Size = New System.Drawing.Size(113, 22)
        Me.txtMAC.TabIndex = 113
        Me.txtMAC.Text = "-"
        '
        'fraConection
        '
        Me.fraConection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraConection.Controls.Add(Me.txtNumSerieDyno)
        Me.fraConection.Controls.Add(Me.Label2)
        Me.fraConection.Controls.Add(Me.txtMAC)
        Me.fraConection.Controls.Add(Me.Label1)
        Me.fraConection.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraConection.Location = New System.Drawing.Point(277, 186)
        Me.fraConection.Name = "fraConection"
        Me.fraConection.Size = New System.Drawing.Size(377, 44)
        Me.fraConection.TabIndex = 117
        Me.fraConection.TabStop = False
        Me.fraConection.Tag = "54"
        Me.fraConection.Text = "Última conexión"
        '
        'txtNumSerieDyno
        '
        Me.txtNumSerieDyno.BackColor = System.Drawing.Color.Black
        Me.txtNumSerieDyno.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNumSerieDyno.ForeColor = System.Drawing.Color.Lime
        Me.txtNumSerieDyno.Location = New System.Drawing.Point(38, 16)
        Me.txtNumSerieDyno.Name = "txtNumSerieDyno"
        Me.txtNumSerieDyno.Size = New System.Drawing.Size(113, 22)
        Me.txtNumSerieDyno.TabIndex = 115
        Me.txtNumSerieDyno.Text = "-"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(22, 13)
        Me.Label2.TabIndex = 114
        Me.Label2.Tag = ""
        Me.Label2.Text = "SN"
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnAdvanced})
        '
        'mnAdvanced
        '
        Me.mnAdvanced.Index = 0
        Me.mnAdvanced.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnFilterSilabs, Me.mnShowFreq, Me.mnGenerarZIP, Me.mnGenerarPreview, Me.mnTipoBateria, Me.mnDinamometro})
        Me.mnAdvanced.Tag = "51"
        Me.mnAdvanced.Text = "Avanzado"
        '
        'mnFilterSilabs
        '
        Me.mnFilterSilabs.Index = 0
        Me.mnFilterSilabs.Tag = "53"
        Me.mnFilterSilabs.Text = "Filtrar COMs BLE Externo"
        '
        'mnShowFreq
        '
        Me.mnShowFreq.Index = 1
        Me.mnShowFreq.Tag = "52"
        Me.mnShowFreq.Text = "Mostrar Frecuencia"
        '
        'mnGenerarZIP
        '
        Me.mnGenerarZIP.Index = 2
        Me.mnGenerarZIP.Text = "Generar ficheros ZIP (BETA)"
        '
        'mnGenerarPreview
        '
        Me.mnGenerarPreview.Index = 3
        Me.mnGenerarPreview.Text = "Generar fichero Vista Previa (BETA)"
        '
        'mnTipoBateria
        '
        Me.mnTipoBateria.Index = 4
        Me.mnTipoBateria.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnLipo, Me.mnNiMh})
        Me.mnTipoBateria.Text = "Tipo de bateria"
        '
        'mnLipo
        '
        Me.mnLipo.Index = 0
        Me.mnLipo.Text = "Lipo (interna)"
        '
        'mnNiMh
        '
        Me.mnNiMh.Index = 1
        Me.mnNiMh.Text = "NiMh (3 x AAA)"
        '
        'mnDinamometro
        '
        Me.mnDinamometro.Index = 5
        Me.mnDinamometro.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnPotencia, Me.mnVelocidad})
        Me.mnDinamometro.Text = "Tipo de dinamómetro"
        '
        'mnPotencia
        '
        Me.mnPotencia.Index = 0
        Me.mnPotencia.Text = "Potencia"
        '
        'mnVelocidad
        '
        Me.mnVelocidad.Index = 1
        Me.mnVelocidad.Text = "Velocidad"
        '
        'fraFTDI
        '
        Me.fraFTDI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFTDI.Controls.Add(Me.lblPleaseSelectBT)
        Me.fraFTDI.Controls.Add(Me.optOFF)
        Me.fraFTDI.Controls.Add(Me.picConnection)
        Me.fraFTDI.Controls.Add(Me.lblConectando)
        Me.fraFTDI.Controls.Add(Me.lblBat)
        Me.fraFTDI.Controls.Add(Me.fraConection)
        Me.fraFTDI.Controls.Add(Me.PictureBox1)
        Me.fraFTDI.Controls.Add(Me.optUSB_BLE)
        Me.fraFTDI.Controls.Add(Me.cmbCOM)
        Me.fraFTDI.Controls.Add(Me.lstBLE)
        Me.fraFTDI.Controls.Add(Me.optFTDI)
        Me.fraFTDI.Controls.Add(Me.picUSB)
        Me.fraFTDI.Controls.Add(Me.optDirectBT)
        Me.fraFTDI.Controls.Add(Me.picBat)
        Me.fraFTDI.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraFTDI.Location = New System.Drawing.Point(15, 29)
        Me.fraFTDI.Name = "fraFTDI"
        Me.fraFTDI.Size = New System.Drawing.Size(669, 237)
        Me.fraFTDI.TabIndex = 116
        Me.fraFTDI.TabStop = False
        Me.fraFTDI.Tag = "46"
        Me.fraFTDI.Text = "Conexión"
        '
        'lblPleaseSelectBT
        '
        Me.lblPleaseSelectBT.AutoSize = True
        Me.lblPleaseSelectBT.BackColor = System.Drawing.Color.Yellow
        Me.lblPleaseSelectBT.Location = New System.Drawing.Point(348, 66)
        Me.lblPleaseSelectBT.Name = "lblPleaseSelectBT"
        Me.lblPleaseSelectBT.Size = New System.Drawing.Size(244, 13)
        Me.lblPleaseSelectBT.TabIndex = 130
        Me.lblPleaseSelectBT.Tag = "50"
        Me.lblPleaseSelectBT.Text = "Seleccione el dispositivo WELTEVIA (Bluetooth)"
        Me.lblPleaseSelectBT.Visible = False
        '
        'optOFF
        '
        Me.optOFF.AutoSize = True
        Me.optOFF.Location = New System.Drawing.Point(52, 23)
        Me.optOFF.Name = "optOFF"
        Me.optOFF.Size = New System.Drawing.Size(48, 17)
        Me.optOFF.TabIndex = 129
        Me.optOFF.TabStop = True
        Me.optOFF.Text = "OFF"
        Me.optOFF.UseVisualStyleBackColor = True
        '
        'picConnection
        '
        Me.picConnection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picConnection.Location = New System.Drawing.Point(629, 9)
        Me.picConnection.Name = "picConnection"
        Me.picConnection.Size = New System.Drawing.Size(36, 37)
        Me.picConnection.TabIndex = 127
        Me.picConnection.TabStop = False
        Me.picConnection.Visible = False
        '
        'lblConectando
        '
        Me.lblConectando.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblConectando.AutoSize = True
        Me.lblConectando.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConectando.ForeColor = System.Drawing.Color.Red
        Me.lblConectando.Location = New System.Drawing.Point(345, 9)
        Me.lblConectando.Name = "lblConectando"
        Me.lblConectando.Size = New System.Drawing.Size(222, 33)
        Me.lblConectando.TabIndex = 126
        Me.lblConectando.Tag = "39"
        Me.lblConectando.Text = "CONECTANDO"
        Me.lblConectando.Visible = False
        '
        'lblBat
        '
        Me.lblBat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBat.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblBat.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBat.ForeColor = System.Drawing.Color.Lime
        Me.lblBat.Location = New System.Drawing.Point(580, 14)
        Me.lblBat.Margin = New System.Windows.Forms.Padding(0)
        Me.lblBat.Name = "lblBat"
        Me.lblBat.Size = New System.Drawing.Size(34, 24)
        Me.lblBat.TabIndex = 125
        Me.lblBat.Text = "-"
        Me.lblBat.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.BT_blue
        Me.PictureBox1.Location = New System.Drawing.Point(15, 91)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(31, 31)
        Me.PictureBox1.TabIndex = 118
        Me.PictureBox1.TabStop = False
        '
        'optUSB_BLE
        '
        Me.optUSB_BLE.AutoSize = True
        Me.optUSB_BLE.Location = New System.Drawing.Point(52, 89)
        Me.optUSB_BLE.Name = "optUSB_BLE"
        Me.optUSB_BLE.Size = New System.Drawing.Size(139, 17)
        Me.optUSB_BLE.TabIndex = 119
        Me.optUSB_BLE.TabStop = True
        Me.optUSB_BLE.Tag = "47"
        Me.optUSB_BLE.Text = "Adaptador USB-BLE"
        Me.optUSB_BLE.UseVisualStyleBackColor = True
        '
        'cmbCOM
        '
        Me.cmbCOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCOM.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbCOM.FormattingEnabled = True
        Me.cmbCOM.Location = New System.Drawing.Point(197, 85)
        Me.cmbCOM.Name = "cmbCOM"
        Me.cmbCOM.Size = New System.Drawing.Size(56, 21)
        Me.cmbCOM.TabIndex = 114
        '
        'lstBLE
        '
        Me.lstBLE.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstBLE.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstBLE.FormattingEnabled = True
        Me.lstBLE.Location = New System.Drawing.Point(277, 85)
        Me.lstBLE.Name = "lstBLE"
        Me.lstBLE.Size = New System.Drawing.Size(377, 95)
        Me.lstBLE.TabIndex = 112
        '
        'optFTDI
        '
        Me.optFTDI.AutoSize = True
        Me.optFTDI.Location = New System.Drawing.Point(52, 51)
        Me.optFTDI.Name = "optFTDI"
        Me.optFTDI.Size = New System.Drawing.Size(203, 17)
        Me.optFTDI.TabIndex = 120
        Me.optFTDI.TabStop = True
        Me.optFTDI.Tag = "49"
        Me.optFTDI.Text = "Conexión por cable USB (FTDI)"
        Me.optFTDI.UseVisualStyleBackColor = True
        '
        'picUSB
        '
        Me.picUSB.Image = My.Resources.Resources.usb_blue
        Me.picUSB.Location = New System.Drawing.Point(15, 44)
        Me.picUSB.Name = "picUSB"
        Me.picUSB.Size = New System.Drawing.Size(31, 31)
        Me.picUSB.TabIndex = 7
        Me.picUSB.TabStop = False
        '
        'optDirectBT
        '
        Me.optDirectBT.AutoSize = True
        Me.optDirectBT.Location = New System.Drawing.Point(52, 114)
        Me.optDirectBT.Name = "optDirectBT"
        Me.optDirectBT.Size = New System.Drawing.Size(130, 17)
        Me.optDirectBT.TabIndex = 120
        Me.optDirectBT.TabStop = True
        Me.optDirectBT.Tag = "48"
        Me.optDirectBT.Text = "Bluetooth (interno)"
        Me.optDirectBT.UseVisualStyleBackColor = True
        '
        'picBat
        '
        Me.picBat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picBat.Image = My.Resources.Resources.battery48x481
        Me.picBat.Location = New System.Drawing.Point(576, 8)
        Me.picBat.Name = "picBat"
        Me.picBat.Size = New System.Drawing.Size(53, 37)
        Me.picBat.TabIndex = 128
        Me.picBat.TabStop = False
        '
        'tmrClose
        '
        Me.tmrClose.Interval = 1000
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(693, 24)
        Me.MenuStrip1.TabIndex = 117
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(29, 3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(108, 13)
        Me.Label4.TabIndex = 122
        Me.Label4.Tag = "60"
        Me.Label4.Text = "Tipo de Dinamómetro"
        '
        'txtMOI_PPR
        '
        Me.txtMOI_PPR.BackColor = System.Drawing.SystemColors.Control
        Me.txtMOI_PPR.Location = New System.Drawing.Point(469, 0)
        Me.txtMOI_PPR.Name = "txtMOI_PPR"
        Me.txtMOI_PPR.ReadOnly = True
        Me.txtMOI_PPR.Size = New System.Drawing.Size(82, 20)
        Me.txtMOI_PPR.TabIndex = 121
        '
        'txtDynoName
        '
        Me.txtDynoName.BackColor = System.Drawing.SystemColors.Control
        Me.txtDynoName.Location = New System.Drawing.Point(148, 0)
        Me.txtDynoName.Name = "txtDynoName"
        Me.txtDynoName.ReadOnly = True
        Me.txtDynoName.Size = New System.Drawing.Size(152, 20)
        Me.txtDynoName.TabIndex = 120
        '
        'txtDiametro
        '
        Me.txtDiametro.BackColor = System.Drawing.SystemColors.Control
        Me.txtDiametro.Location = New System.Drawing.Point(429, 0)
        Me.txtDiametro.Name = "txtDiametro"
        Me.txtDiametro.ReadOnly = True
        Me.txtDiametro.Size = New System.Drawing.Size(35, 20)
        Me.txtDiametro.TabIndex = 119
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(312, 3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(109, 13)
        Me.Label3.TabIndex = 118
        Me.Label3.Tag = "61"
        Me.Label3.Text = "Diametro Rodillo (mm)"
        '
        'frmBLE
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(693, 310)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtMOI_PPR)
        Me.Controls.Add(Me.txtDynoName)
        Me.Controls.Add(Me.txtDiametro)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.fraFTDI)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Menu = Me.MainMenu
        Me.Name = "frmBLE"
        Me.Tag = "9"
        Me.Text = "Configuración"
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraConection.ResumeLayout(False)
        Me.fraConection.PerformLayout()
        Me.fraFTDI.ResumeLayout(False)
        Me.fraFTDI.PerformLayout()
        CType(Me.picConnection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picUSB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EventLog1 As System.Diagnostics.EventLog
    Friend WithEvents tmrRead As System.Windows.Forms.Timer
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtMAC As System.Windows.Forms.TextBox
    Friend WithEvents fraConection As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNumSerieDyno As System.Windows.Forms.TextBox
    Public WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents fraFTDI As System.Windows.Forms.GroupBox
    Friend WithEvents cmbCOM As System.Windows.Forms.ComboBox
    Friend WithEvents lstBLE As System.Windows.Forms.ListBox
    Friend WithEvents picUSB As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents tmrClose As System.Windows.Forms.Timer
    Friend WithEvents optDirectBT As System.Windows.Forms.RadioButton
    Friend WithEvents optUSB_BLE As System.Windows.Forms.RadioButton
    Friend WithEvents optFTDI As System.Windows.Forms.RadioButton
    Friend WithEvents lblConectando As System.Windows.Forms.Label
    Friend WithEvents lblBat As System.Windows.Forms.Label
    Friend WithEvents picConnection As System.Windows.Forms.PictureBox
    Friend WithEvents picBat As System.Windows.Forms.PictureBox
    Friend WithEvents optOFF As System.Windows.Forms.RadioButton
    Friend WithEvents lblPleaseSelectBT As System.Windows.Forms.Label
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnAdvanced As System.Windows.Forms.MenuItem
    Friend WithEvents mnFilterSilabs As System.Windows.Forms.MenuItem
    Friend WithEvents mnShowFreq As System.Windows.Forms.MenuItem
    Friend WithEvents mnGenerarZIP As System.Windows.Forms.MenuItem
    Friend WithEvents mnGenerarPreview As System.Windows.Forms.MenuItem
    Friend WithEvents mnTipoBateria As System.Windows.Forms.MenuItem
    Friend WithEvents mnLipo As System.Windows.Forms.MenuItem
    Friend WithEvents mnNiMh As System.Windows.Forms.MenuItem
    Friend WithEvents mnDinamometro As System.Windows.Forms.MenuItem
    Friend WithEvents mnPotencia As System.Windows.Forms.MenuItem
    Friend WithEvents mnVelocidad As System.Windows.Forms.MenuItem
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMOI_PPR As System.Windows.Forms.TextBox
    Friend WithEvents txtDynoName As System.Windows.Forms.TextBox
    Friend WithEvents txtDiametro As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
