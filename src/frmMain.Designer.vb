<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.btnCamara = New System.Windows.Forms.Button()
    Me.lblConectando = New System.Windows.Forms.Label()
    Me.lblRPMtext = New System.Windows.Forms.Label()
    Me.lblFreqText = New System.Windows.Forms.Label()
    Me.lblFreq = New System.Windows.Forms.Label()
    Me.lblBat = New System.Windows.Forms.Label()
    Me.picBat = New System.Windows.Forms.PictureBox()
    Me.msGuardar = New System.Windows.Forms.Button()
    Me.lblRPM = New System.Windows.Forms.Label()
    Me.cmdPrinter = New System.Windows.Forms.Button()
    Me.cmdNew = New System.Windows.Forms.Button()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.lblPotencia = New System.Windows.Forms.Label()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.lblVelocidad = New System.Windows.Forms.Label()
    Me.cmdStop = New System.Windows.Forms.Button()
    Me.cmdStart = New System.Windows.Forms.Button()
    Me.cmdAbrir = New System.Windows.Forms.Button()
    Me.picConnection = New System.Windows.Forms.PictureBox()
    Me.fraMessage = New System.Windows.Forms.Panel()
    Me.btnStop = New System.Windows.Forms.Button()
    Me.lblMessage = New System.Windows.Forms.Label()
    Me.fraDatos = New System.Windows.Forms.Panel()
    Me.txtAgente = New System.Windows.Forms.TextBox()
    Me.Label14 = New System.Windows.Forms.Label()
    Me.txtCertElectronica = New System.Windows.Forms.TextBox()
    Me.Label13 = New System.Windows.Forms.Label()
    Me.txtCertRodillo = New System.Windows.Forms.TextBox()
    Me.Label12 = New System.Windows.Forms.Label()
    Me.cmdDelete4 = New System.Windows.Forms.Button()
    Me.cmdDelete3 = New System.Windows.Forms.Button()
    Me.cmdDelete2 = New System.Windows.Forms.Button()
    Me.cmdDelete1 = New System.Windows.Forms.Button()
    Me.picFoto4 = New System.Windows.Forms.PictureBox()
    Me.picFoto3 = New System.Windows.Forms.PictureBox()
    Me.picFoto2 = New System.Windows.Forms.PictureBox()
    Me.picFoto1 = New System.Windows.Forms.PictureBox()
    Me.Label11 = New System.Windows.Forms.Label()
    Me.txtLugar = New System.Windows.Forms.TextBox()
    Me.Label10 = New System.Windows.Forms.Label()
    Me.txtNumSerieDyno = New System.Windows.Forms.TextBox()
    Me.txtNumInforme = New System.Windows.Forms.TextBox()
    Me.Label9 = New System.Windows.Forms.Label()
    Me.cmbModelo = New System.Windows.Forms.ComboBox()
    Me.cmbMarca = New System.Windows.Forms.ComboBox()
    Me.txtNumSerieVMP = New System.Windows.Forms.TextBox()
    Me.Label8 = New System.Windows.Forms.Label()
    Me.txtObservaciones = New System.Windows.Forms.TextBox()
    Me.Label7 = New System.Windows.Forms.Label()
    Me.txtDni = New System.Windows.Forms.TextBox()
    Me.txtFecha = New System.Windows.Forms.TextBox()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.picLogo = New System.Windows.Forms.PictureBox()
    Me.tmrUpdate = New System.Windows.Forms.Timer(Me.components)
    Me.MainMenu = New System.Windows.Forms.MainMenu(Me.components)
    Me.MenuItem1 = New System.Windows.Forms.MenuItem()
    Me.mnNuevo = New System.Windows.Forms.MenuItem()
    Me.mnAbrir = New System.Windows.Forms.MenuItem()
    Me.mnGuardar = New System.Windows.Forms.MenuItem()
    Me.mnDirectorio = New System.Windows.Forms.MenuItem()
    Me.MenuItem5 = New System.Windows.Forms.MenuItem()
    Me.mnSalir = New System.Windows.Forms.MenuItem()
    Me.mnOpciones = New System.Windows.Forms.MenuItem()
    Me.mnIdioma = New System.Windows.Forms.MenuItem()
    Me.mnEnglish = New System.Windows.Forms.MenuItem()
    Me.mnCastellano = New System.Windows.Forms.MenuItem()
    Me.mnValencia = New System.Windows.Forms.MenuItem()
    Me.mnCatala = New System.Windows.Forms.MenuItem()
    Me.mnGalego = New System.Windows.Forms.MenuItem()
    Me.mnEuskara = New System.Windows.Forms.MenuItem()
    Me.mnItaliano = New System.Windows.Forms.MenuItem()
    Me.mnPolski = New System.Windows.Forms.MenuItem()
    Me.mnArabic = New System.Windows.Forms.MenuItem()
    Me.mnBLEtool = New System.Windows.Forms.MenuItem()
    Me.txtLegend = New System.Windows.Forms.TextBox()
    Me.fraGauges = New System.Windows.Forms.Panel()
    Me.lblDynoName = New System.Windows.Forms.Label()
    Me.picPrilaVik = New System.Windows.Forms.PictureBox()
    Me.picRPM = New System.Windows.Forms.PictureBox()
    Me.picPot = New System.Windows.Forms.PictureBox()
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.tmrNewTest = New System.Windows.Forms.Timer(Me.components)
    Me.im = New System.Windows.Forms.ImageList(Me.components)
    Me.picGraphs = New System.Windows.Forms.PictureBox()
    Me.Panel1.SuspendLayout()
    CType(Me.picBat, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picConnection, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.fraMessage.SuspendLayout()
    Me.fraDatos.SuspendLayout()
    CType(Me.picFoto4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picFoto3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picFoto2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picFoto1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.fraGauges.SuspendLayout()
    CType(Me.picPrilaVik, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picRPM, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picPot, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picGraphs, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'Panel1
    '
    Me.Panel1.Controls.Add(Me.btnCamara)
    Me.Panel1.Controls.Add(Me.lblConectando)
    Me.Panel1.Controls.Add(Me.lblRPMtext)
    Me.Panel1.Controls.Add(Me.lblFreqText)
    Me.Panel1.Controls.Add(Me.lblFreq)
    Me.Panel1.Controls.Add(Me.lblBat)
    Me.Panel1.Controls.Add(Me.picBat)
    Me.Panel1.Controls.Add(Me.msGuardar)
    Me.Panel1.Controls.Add(Me.lblRPM)
    Me.Panel1.Controls.Add(Me.cmdPrinter)
    Me.Panel1.Controls.Add(Me.cmdNew)
    Me.Panel1.Controls.Add(Me.Label6)
    Me.Panel1.Controls.Add(Me.lblPotencia)
    Me.Panel1.Controls.Add(Me.Label5)
    Me.Panel1.Controls.Add(Me.lblVelocidad)
    Me.Panel1.Controls.Add(Me.cmdStop)
    Me.Panel1.Controls.Add(Me.cmdStart)
    Me.Panel1.Controls.Add(Me.cmdAbrir)
    Me.Panel1.Controls.Add(Me.picConnection)
    Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
    Me.Panel1.Location = New System.Drawing.Point(0, 0)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(1510, 58)
    Me.Panel1.TabIndex = 90
    '
    'btnCamara
    '
    Me.btnCamara.Enabled = False
    Me.btnCamara.Image = My.Resources.Resources.camera
    Me.btnCamara.Location = New System.Drawing.Point(285, 4)
    Me.btnCamara.Name = "btnCamara"
    Me.btnCamara.Size = New System.Drawing.Size(50, 50)
    Me.btnCamara.TabIndex = 6
    Me.btnCamara.UseVisualStyleBackColor = True
    '
    'lblConectando
    '
    Me.lblConectando.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblConectando.AutoSize = True
    Me.lblConectando.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblConectando.ForeColor = System.Drawing.Color.Red
    Me.lblConectando.Location = New System.Drawing.Point(1189, 17)
    Me.lblConectando.Name = "lblConectando"
    Me.lblConectando.Size = New System.Drawing.Size(222, 33)
    Me.lblConectando.TabIndex = 124
    Me.lblConectando.Tag = "39"
    Me.lblConectando.Text = "CONECTANDO"
    Me.lblConectando.Visible = False
    '
    'lblRPMtext
    '
    Me.lblRPMtext.AutoSize = True
    Me.lblRPMtext.Location = New System.Drawing.Point(742, 28)
    Me.lblRPMtext.Name = "lblRPMtext"
    Me.lblRPMtext.Size = New System.Drawing.Size(31, 13)
    Me.lblRPMtext.TabIndex = 123
    Me.lblRPMtext.Tag = ""
    Me.lblRPMtext.Text = "RPM"
    '
    'lblFreqText
    '
    Me.lblFreqText.AutoSize = True
    Me.lblFreqText.Location = New System.Drawing.Point(866, 29)
    Me.lblFreqText.Name = "lblFreqText"
    Me.lblFreqText.Size = New System.Drawing.Size(60, 13)
    Me.lblFreqText.TabIndex = 122
    Me.lblFreqText.Tag = ""
    Me.lblFreqText.Text = "Frecuencia"
    Me.lblFreqText.Visible = False
    '
    'lblFreq
    '
    Me.lblFreq.BackColor = System.Drawing.Color.Black
    Me.lblFreq.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.lblFreq.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblFreq.ForeColor = System.Drawing.Color.Lime
    Me.lblFreq.Location = New System.Drawing.Point(928, 11)
    Me.lblFreq.Name = "lblFreq"
    Me.lblFreq.Size = New System.Drawing.Size(92, 42)
    Me.lblFreq.TabIndex = 121
    Me.lblFreq.Text = "0"
    Me.lblFreq.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.lblFreq.Visible = False
    '
    'lblBat
    '
    Me.lblBat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblBat.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
    Me.lblBat.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblBat.ForeColor = System.Drawing.Color.Lime
    Me.lblBat.Location = New System.Drawing.Point(1421, 20)
    Me.lblBat.Margin = New System.Windows.Forms.Padding(0)
    Me.lblBat.Name = "lblBat"
    Me.lblBat.Size = New System.Drawing.Size(34, 24)
    Me.lblBat.TabIndex = 116
    Me.lblBat.Text = "-"
    Me.lblBat.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.ToolTip1.SetToolTip(Me.lblBat, "-")
    '
    'picBat
    '
    Me.picBat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.picBat.Image = My.Resources.Resources.battery48x481
    Me.picBat.Location = New System.Drawing.Point(1417, 14)
    Me.picBat.Name = "picBat"
    Me.picBat.Size = New System.Drawing.Size(53, 37)
    Me.picBat.TabIndex = 115
    Me.picBat.TabStop = False
    '
    'msGuardar
    '
    Me.msGuardar.Image = CType(resources.GetObject("msGuardar.Image"), System.Drawing.Image)
    Me.msGuardar.Location = New System.Drawing.Point(117, 3)
    Me.msGuardar.Name = "msGuardar"
    Me.msGuardar.Size = New System.Drawing.Size(50, 50)
    Me.msGuardar.TabIndex = 21
    Me.msGuardar.Tag = "16"
    Me.msGuardar.UseVisualStyleBackColor = True
    '
    'lblRPM
    '
    Me.lblRPM.BackColor = System.Drawing.Color.Black
    Me.lblRPM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.lblRPM.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblRPM.ForeColor = System.Drawing.Color.Lime
    Me.lblRPM.Location = New System.Drawing.Point(776, 11)
    Me.lblRPM.Name = "lblRPM"
    Me.lblRPM.Size = New System.Drawing.Size(72, 42)
    Me.lblRPM.TabIndex = 19
    Me.lblRPM.Text = "0"
    Me.lblRPM.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'cmdPrinter
    '
    Me.cmdPrinter.Image = CType(resources.GetObject("cmdPrinter.Image"), System.Drawing.Image)
    Me.cmdPrinter.Location = New System.Drawing.Point(341, 3)
    Me.cmdPrinter.Name = "cmdPrinter"
    Me.cmdPrinter.Size = New System.Drawing.Size(50, 50)
    Me.cmdPrinter.TabIndex = 7
    Me.cmdPrinter.UseVisualStyleBackColor = True
    '
    'cmdNew
    '
    Me.cmdNew.Image = CType(resources.GetObject("cmdNew.Image"), System.Drawing.Image)
    Me.cmdNew.Location = New System.Drawing.Point(5, 3)
    Me.cmdNew.Name = "cmdNew"
    Me.cmdNew.Size = New System.Drawing.Size(50, 50)
    Me.cmdNew.TabIndex = 17
    Me.cmdNew.Tag = "14"
    Me.cmdNew.UseVisualStyleBackColor = True
    '
    'Label6
    '
    Me.Label6.AutoSize = True
    Me.Label6.Location = New System.Drawing.Point(581, 29)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(49, 13)
    Me.Label6.TabIndex = 9
    Me.Label6.Tag = "5"
    Me.Label6.Text = "Potencia"
    '
    'lblPotencia
    '
    Me.lblPotencia.BackColor = System.Drawing.Color.Black
    Me.lblPotencia.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.lblPotencia.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblPotencia.ForeColor = System.Drawing.Color.Lime
    Me.lblPotencia.Location = New System.Drawing.Point(640, 11)
    Me.lblPotencia.Name = "lblPotencia"
    Me.lblPotencia.Size = New System.Drawing.Size(72, 42)
    Me.lblPotencia.TabIndex = 8
    Me.lblPotencia.Text = "0"
    Me.lblPotencia.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'Label5
    '
    Me.Label5.AutoSize = True
    Me.Label5.Location = New System.Drawing.Point(433, 28)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(54, 13)
    Me.Label5.TabIndex = 7
    Me.Label5.Tag = "7"
    Me.Label5.Text = "Velocidad"
    '
    'lblVelocidad
    '
    Me.lblVelocidad.BackColor = System.Drawing.Color.Black
    Me.lblVelocidad.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.lblVelocidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblVelocidad.ForeColor = System.Drawing.Color.Lime
    Me.lblVelocidad.Location = New System.Drawing.Point(493, 10)
    Me.lblVelocidad.Name = "lblVelocidad"
    Me.lblVelocidad.Size = New System.Drawing.Size(78, 42)
    Me.lblVelocidad.TabIndex = 6
    Me.lblVelocidad.Text = "0"
    Me.lblVelocidad.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'cmdStop
    '
    Me.cmdStop.Enabled = False
    Me.cmdStop.Image = CType(resources.GetObject("cmdStop.Image"), System.Drawing.Image)
    Me.cmdStop.Location = New System.Drawing.Point(229, 3)
    Me.cmdStop.Name = "cmdStop"
    Me.cmdStop.Size = New System.Drawing.Size(50, 50)
    Me.cmdStop.TabIndex = 5
    Me.cmdStop.UseVisualStyleBackColor = True
    '
    'cmdStart
    '
    Me.cmdStart.Enabled = False
    Me.cmdStart.Image = CType(resources.GetObject("cmdStart.Image"), System.Drawing.Image)
    Me.cmdStart.Location = New System.Drawing.Point(173, 3)
    Me.cmdStart.Name = "cmdStart"
    Me.cmdStart.Size = New System.Drawing.Size(50, 50)
    Me.cmdStart.TabIndex = 4
    Me.cmdStart.UseVisualStyleBackColor = True
    '
    'cmdAbrir
    '
    Me.cmdAbrir.Image = CType(resources.GetObject("cmdAbrir.Image"), System.Drawing.Image)
    Me.cmdAbrir.Location = New System.Drawing.Point(61, 2)
    Me.cmdAbrir.Name = "cmdAbrir"
    Me.cmdAbrir.Size = New System.Drawing.Size(50, 50)
    Me.cmdAbrir.TabIndex = 20
    Me.cmdAbrir.Tag = "15"
    Me.cmdAbrir.UseVisualStyleBackColor = True
    '
    'picConnection
    '
    Me.picConnection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.picConnection.Location = New System.Drawing.Point(1470, 15)
    Me.picConnection.Name = "picConnection"
    Me.picConnection.Size = New System.Drawing.Size(36, 37)
    Me.picConnection.TabIndex = 114
    Me.picConnection.TabStop = False
    Me.picConnection.Visible = False
    '
    'fraMessage
    '
    Me.fraMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraMessage.BackColor = System.Drawing.Color.Lime
    Me.fraMessage.Controls.Add(Me.btnStop)
    Me.fraMessage.Controls.Add(Me.lblMessage)
    Me.fraMessage.Location = New System.Drawing.Point(289, 4)
    Me.fraMessage.Name = "fraMessage"
    Me.fraMessage.Size = New System.Drawing.Size(929, 85)
    Me.fraMessage.TabIndex = 106
    Me.fraMessage.Visible = False
    '
    'btnStop
    '
    Me.btnStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnStop.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.btnStop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.btnStop.Image = CType(resources.GetObject("btnStop.Image"), System.Drawing.Image)
    Me.btnStop.Location = New System.Drawing.Point(864, 16)
    Me.btnStop.Name = "btnStop"
    Me.btnStop.Size = New System.Drawing.Size(50, 50)
    Me.btnStop.TabIndex = 100
    Me.btnStop.Tag = "14"
    Me.btnStop.UseVisualStyleBackColor = False
    Me.btnStop.Visible = False
    '
    'lblMessage
    '
    Me.lblMessage.AllowDrop = True
    Me.lblMessage.BackColor = System.Drawing.Color.Lime
    Me.lblMessage.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblMessage.Location = New System.Drawing.Point(0, 0)
    Me.lblMessage.Name = "lblMessage"
    Me.lblMessage.Size = New System.Drawing.Size(929, 85)
    Me.lblMessage.TabIndex = 99
    Me.lblMessage.Tag = "12"
    Me.lblMessage.Text = "Acelere"
    Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'fraDatos
    '
    Me.fraDatos.AutoScroll = True
    Me.fraDatos.Controls.Add(Me.txtAgente)
    Me.fraDatos.Controls.Add(Me.Label14)
    Me.fraDatos.Controls.Add(Me.txtCertElectronica)
    Me.fraDatos.Controls.Add(Me.Label13)
    Me.fraDatos.Controls.Add(Me.txtCertRodillo)
    Me.fraDatos.Controls.Add(Me.Label12)
    Me.fraDatos.Controls.Add(Me.cmdDelete4)
    Me.fraDatos.Controls.Add(Me.cmdDelete3)
    Me.fraDatos.Controls.Add(Me.cmdDelete2)
    Me.fraDatos.Controls.Add(Me.cmdDelete1)
    Me.fraDatos.Controls.Add(Me.picFoto4)
    Me.fraDatos.Controls.Add(Me.picFoto3)
    Me.fraDatos.Controls.Add(Me.picFoto2)
    Me.fraDatos.Controls.Add(Me.picFoto1)
    Me.fraDatos.Controls.Add(Me.Label11)
    Me.fraDatos.Controls.Add(Me.txtLugar)
    Me.fraDatos.Controls.Add(Me.Label10)
    Me.fraDatos.Controls.Add(Me.txtNumSerieDyno)
    Me.fraDatos.Controls.Add(Me.txtNumInforme)
    Me.fraDatos.Controls.Add(Me.Label9)
    Me.fraDatos.Controls.Add(Me.cmbModelo)
    Me.fraDatos.Controls.Add(Me.cmbMarca)
    Me.fraDatos.Controls.Add(Me.txtNumSerieVMP)
    Me.fraDatos.Controls.Add(Me.Label8)
    Me.fraDatos.Controls.Add(Me.txtObservaciones)
    Me.fraDatos.Controls.Add(Me.Label7)
    Me.fraDatos.Controls.Add(Me.txtDni)
    Me.fraDatos.Controls.Add(Me.txtFecha)
    Me.fraDatos.Controls.Add(Me.Label4)
    Me.fraDatos.Controls.Add(Me.Label3)
    Me.fraDatos.Controls.Add(Me.Label2)
    Me.fraDatos.Controls.Add(Me.Label1)
    Me.fraDatos.Controls.Add(Me.picLogo)
    Me.fraDatos.Dock = System.Windows.Forms.DockStyle.Left
    Me.fraDatos.Enabled = False
    Me.fraDatos.Location = New System.Drawing.Point(0, 58)
    Me.fraDatos.Name = "fraDatos"
    Me.fraDatos.Size = New System.Drawing.Size(289, 718)
    Me.fraDatos.TabIndex = 95
    '
    'txtAgente
    '
    Me.txtAgente.Location = New System.Drawing.Point(104, 408)
    Me.txtAgente.Name = "txtAgente"
    Me.txtAgente.Size = New System.Drawing.Size(158, 20)
    Me.txtAgente.TabIndex = 10
    '
    'Label14
    '
    Me.Label14.AutoSize = True
    Me.Label14.Location = New System.Drawing.Point(15, 409)
    Me.Label14.Name = "Label14"
    Me.Label14.Size = New System.Drawing.Size(69, 13)
    Me.Label14.TabIndex = 125
    Me.Label14.Tag = "58"
    Me.Label14.Text = "Núm. Agente"
    '
    'txtCertElectronica
    '
    Me.txtCertElectronica.Location = New System.Drawing.Point(104, 555)
    Me.txtCertElectronica.Name = "txtCertElectronica"
    Me.txtCertElectronica.ReadOnly = True
    Me.txtCertElectronica.Size = New System.Drawing.Size(161, 20)
    Me.txtCertElectronica.TabIndex = 14
    '
    'Label13
    '
    Me.Label13.AutoSize = True
    Me.Label13.Location = New System.Drawing.Point(15, 558)
    Me.Label13.Name = "Label13"
    Me.Label13.Size = New System.Drawing.Size(85, 13)
    Me.Label13.TabIndex = 123
    Me.Label13.Tag = "57"
    Me.Label13.Text = "Cert, Electrónica"
    '
    'txtCertRodillo
    '
    Me.txtCertRodillo.Location = New System.Drawing.Point(104, 530)
    Me.txtCertRodillo.Name = "txtCertRodillo"
    Me.txtCertRodillo.ReadOnly = True
    Me.txtCertRodillo.Size = New System.Drawing.Size(161, 20)
    Me.txtCertRodillo.TabIndex = 13
    '
    'Label12
    '
    Me.Label12.AutoSize = True
    Me.Label12.Location = New System.Drawing.Point(17, 535)
    Me.Label12.Name = "Label12"
    Me.Label12.Size = New System.Drawing.Size(64, 13)
    Me.Label12.TabIndex = 121
    Me.Label12.Tag = "56"
    Me.Label12.Text = "Cert. Rodillo"
    '
    'cmdDelete4
    '
    Me.cmdDelete4.Enabled = False
    Me.cmdDelete4.Image = CType(resources.GetObject("cmdDelete4.Image"), System.Drawing.Image)
    Me.cmdDelete4.Location = New System.Drawing.Point(242, 1168)
    Me.cmdDelete4.Name = "cmdDelete4"
    Me.cmdDelete4.Size = New System.Drawing.Size(26, 33)
    Me.cmdDelete4.TabIndex = 120
    Me.cmdDelete4.UseVisualStyleBackColor = True
    '
    'cmdDelete3
    '
    Me.cmdDelete3.Enabled = False
    Me.cmdDelete3.Image = CType(resources.GetObject("cmdDelete3.Image"), System.Drawing.Image)
    Me.cmdDelete3.Location = New System.Drawing.Point(242, 972)
    Me.cmdDelete3.Name = "cmdDelete3"
    Me.cmdDelete3.Size = New System.Drawing.Size(26, 33)
    Me.cmdDelete3.TabIndex = 119
    Me.cmdDelete3.UseVisualStyleBackColor = True
    '
    'cmdDelete2
    '
    Me.cmdDelete2.Enabled = False
    Me.cmdDelete2.Image = CType(resources.GetObject("cmdDelete2.Image"), System.Drawing.Image)
    Me.cmdDelete2.Location = New System.Drawing.Point(242, 776)
    Me.cmdDelete2.Name = "cmdDelete2"
    Me.cmdDelete2.Size = New System.Drawing.Size(26, 33)
    Me.cmdDelete2.TabIndex = 118
    Me.cmdDelete2.UseVisualStyleBackColor = True
    '
    'cmdDelete1
    '
    Me.cmdDelete1.Enabled = False
    Me.cmdDelete1.Image = My.Resources.Resources.delete
    Me.cmdDelete1.Location = New System.Drawing.Point(244, 582)
    Me.cmdDelete1.Name = "cmdDelete1"
    Me.cmdDelete1.Size = New System.Drawing.Size(26, 33)
    Me.cmdDelete1.TabIndex = 117
    Me.cmdDelete1.UseVisualStyleBackColor = True
    '
    'picFoto4
    '
    Me.picFoto4.Anchor = System.Windows.Forms.AnchorStyles.Top
    Me.picFoto4.BackColor = System.Drawing.Color.White
    Me.picFoto4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.picFoto4.Location = New System.Drawing.Point(8, 1168)
    Me.picFoto4.MaximumSize = New System.Drawing.Size(240, 190)
    Me.picFoto4.Name = "picFoto4"
    Me.picFoto4.Size = New System.Drawing.Size(240, 190)
    Me.picFoto4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.picFoto4.TabIndex = 116
    Me.picFoto4.TabStop = False
    '
    'picFoto3
    '
    Me.picFoto3.Anchor = System.Windows.Forms.AnchorStyles.Top
    Me.picFoto3.BackColor = System.Drawing.Color.White
    Me.picFoto3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.picFoto3.Location = New System.Drawing.Point(8, 972)
    Me.picFoto3.MaximumSize = New System.Drawing.Size(240, 190)
    Me.picFoto3.Name = "picFoto3"
    Me.picFoto3.Size = New System.Drawing.Size(240, 190)
    Me.picFoto3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.picFoto3.TabIndex = 115
    Me.picFoto3.TabStop = False
    '
    'picFoto2
    '
    Me.picFoto2.Anchor = System.Windows.Forms.AnchorStyles.Top
    Me.picFoto2.BackColor = System.Drawing.Color.White
    Me.picFoto2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.picFoto2.Location = New System.Drawing.Point(8, 776)
    Me.picFoto2.MaximumSize = New System.Drawing.Size(240, 190)
    Me.picFoto2.Name = "picFoto2"
    Me.picFoto2.Size = New System.Drawing.Size(240, 190)
    Me.picFoto2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.picFoto2.TabIndex = 114
    Me.picFoto2.TabStop = False
    '
    'picFoto1
    '
    Me.picFoto1.Anchor = System.Windows.Forms.AnchorStyles.Top
    Me.picFoto1.BackColor = System.Drawing.Color.White
    Me.picFoto1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.picFoto1.Location = New System.Drawing.Point(8, 584)
    Me.picFoto1.MaximumSize = New System.Drawing.Size(240, 190)
    Me.picFoto1.Name = "picFoto1"
    Me.picFoto1.Size = New System.Drawing.Size(240, 190)
    Me.picFoto1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.picFoto1.TabIndex = 113
    Me.picFoto1.TabStop = False
    '
    'Label11
    '
    Me.Label11.Location = New System.Drawing.Point(17, 501)
    Me.Label11.Name = "Label11"
    Me.Label11.Size = New System.Drawing.Size(85, 33)
    Me.Label11.TabIndex = 112
    Me.Label11.Tag = "29"
    Me.Label11.Text = "Num. Serie Dinamómetro"
    '
    'txtLugar
    '
    Me.txtLugar.Location = New System.Drawing.Point(104, 254)
    Me.txtLugar.Multiline = True
    Me.txtLugar.Name = "txtLugar"
    Me.txtLugar.Size = New System.Drawing.Size(158, 49)
    Me.txtLugar.TabIndex = 5
    '
    'Label10
    '
    Me.Label10.AutoSize = True
    Me.Label10.Location = New System.Drawing.Point(15, 257)
    Me.Label10.Name = "Label10"
    Me.Label10.Size = New System.Drawing.Size(34, 13)
    Me.Label10.TabIndex = 110
    Me.Label10.Tag = "31"
    Me.Label10.Text = "Lugar"
    '
    'txtNumSerieDyno
    '
    Me.txtNumSerieDyno.Location = New System.Drawing.Point(104, 505)
    Me.txtNumSerieDyno.Name = "txtNumSerieDyno"
    Me.txtNumSerieDyno.ReadOnly = True
    Me.txtNumSerieDyno.Size = New System.Drawing.Size(161, 20)
    Me.txtNumSerieDyno.TabIndex = 12
    '
    'txtNumInforme
    '
    Me.txtNumInforme.BackColor = System.Drawing.SystemColors.Control
    Me.txtNumInforme.Location = New System.Drawing.Point(104, 203)
    Me.txtNumInforme.Name = "txtNumInforme"
    Me.txtNumInforme.ReadOnly = True
    Me.txtNumInforme.Size = New System.Drawing.Size(158, 20)
    Me.txtNumInforme.TabIndex = 3
    '
    'Label9
    '
    Me.Label9.AutoSize = True
    Me.Label9.Location = New System.Drawing.Point(15, 206)
    Me.Label9.Name = "Label9"
    Me.Label9.Size = New System.Drawing.Size(56, 13)
    Me.Label9.TabIndex = 107
    Me.Label9.Tag = "22"
    Me.Label9.Text = "N. Informe"
    '
    'cmbModelo
    '
    Me.cmbModelo.FormattingEnabled = True
    Me.cmbModelo.Location = New System.Drawing.Point(104, 357)
    Me.cmbModelo.Name = "cmbModelo"
    Me.cmbModelo.Size = New System.Drawing.Size(158, 21)
    Me.cmbModelo.TabIndex = 8
    '
    'cmbMarca
    '
    Me.cmbMarca.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
    Me.cmbMarca.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
    Me.cmbMarca.FormattingEnabled = True
    Me.cmbMarca.Location = New System.Drawing.Point(104, 332)
    Me.cmbMarca.Name = "cmbMarca"
    Me.cmbMarca.Size = New System.Drawing.Size(158, 21)
    Me.cmbMarca.TabIndex = 7
    '
    'txtNumSerieVMP
    '
    Me.txtNumSerieVMP.Location = New System.Drawing.Point(104, 382)
    Me.txtNumSerieVMP.Name = "txtNumSerieVMP"
    Me.txtNumSerieVMP.Size = New System.Drawing.Size(158, 20)
    Me.txtNumSerieVMP.TabIndex = 9
    '
    'Label8
    '
    Me.Label8.AutoSize = True
    Me.Label8.Location = New System.Drawing.Point(15, 383)
    Me.Label8.Name = "Label8"
    Me.Label8.Size = New System.Drawing.Size(85, 13)
    Me.Label8.TabIndex = 10
    Me.Label8.Tag = "32"
    Me.Label8.Text = "Num. Serie VMP"
    '
    'txtObservaciones
    '
    Me.txtObservaciones.Location = New System.Drawing.Point(104, 434)
    Me.txtObservaciones.Multiline = True
    Me.txtObservaciones.Name = "txtObservaciones"
    Me.txtObservaciones.Size = New System.Drawing.Size(158, 64)
    Me.txtObservaciones.TabIndex = 11
    '
    'Label7
    '
    Me.Label7.AutoSize = True
    Me.Label7.Location = New System.Drawing.Point(15, 434)
    Me.Label7.Name = "Label7"
    Me.Label7.Size = New System.Drawing.Size(44, 13)
    Me.Label7.TabIndex = 8
    Me.Label7.Tag = "6"
    Me.Label7.Text = "Observ."
    '
    'txtDni
    '
    Me.txtDni.Location = New System.Drawing.Point(104, 308)
    Me.txtDni.Name = "txtDni"
    Me.txtDni.Size = New System.Drawing.Size(158, 20)
    Me.txtDni.TabIndex = 6
    '
    'txtFecha
    '
    Me.txtFecha.Location = New System.Drawing.Point(104, 228)
    Me.txtFecha.Name = "txtFecha"
    Me.txtFecha.Size = New System.Drawing.Size(158, 20)
    Me.txtFecha.TabIndex = 4
    '
    'Label4
    '
    Me.Label4.AutoSize = True
    Me.Label4.Location = New System.Drawing.Point(15, 232)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(71, 13)
    Me.Label4.TabIndex = 3
    Me.Label4.Tag = "1"
    Me.Label4.Text = "Fecha y Hora"
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Location = New System.Drawing.Point(15, 333)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(37, 13)
    Me.Label3.TabIndex = 2
    Me.Label3.Tag = "3"
    Me.Label3.Text = "Marca"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(15, 357)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(42, 13)
    Me.Label2.TabIndex = 1
    Me.Label2.Tag = "4"
    Me.Label2.Text = "Modelo"
    '
    'Label1
    '
    Me.Label1.Location = New System.Drawing.Point(15, 308)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(74, 26)
    Me.Label1.TabIndex = 0
    Me.Label1.Tag = "2"
    Me.Label1.Text = "DNI persona conductora"
    '
    'picLogo
    '
    Me.picLogo.Anchor = System.Windows.Forms.AnchorStyles.Top
    Me.picLogo.BackColor = System.Drawing.Color.White
    Me.picLogo.Location = New System.Drawing.Point(27, 4)
    Me.picLogo.MaximumSize = New System.Drawing.Size(200, 190)
    Me.picLogo.Name = "picLogo"
    Me.picLogo.Size = New System.Drawing.Size(200, 190)
    Me.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.picLogo.TabIndex = 108
    Me.picLogo.TabStop = False
    '
    'tmrUpdate
    '
    Me.tmrUpdate.Enabled = True
    Me.tmrUpdate.Interval = 500
    '
    'MainMenu
    '
    Me.MainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.mnOpciones})
    '
    'MenuItem1
    '
    Me.MenuItem1.Index = 0
    Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnNuevo, Me.mnAbrir, Me.mnGuardar, Me.mnDirectorio, Me.MenuItem5, Me.mnSalir})
    Me.MenuItem1.Tag = "18"
    Me.MenuItem1.Text = "Fichero"
    '
    'mnNuevo
    '
    Me.mnNuevo.Index = 0
    Me.mnNuevo.Tag = "14"
    Me.mnNuevo.Text = "Nuevo"
    '
    'mnAbrir
    '
    Me.mnAbrir.Index = 1
    Me.mnAbrir.Tag = "15"
    Me.mnAbrir.Text = "Abrir"
    '
    'mnGuardar
    '
    Me.mnGuardar.Index = 2
    Me.mnGuardar.Tag = "16"
    Me.mnGuardar.Text = "Guardar"
    '
    'mnDirectorio
    '
    Me.mnDirectorio.Index = 3
    Me.mnDirectorio.Tag = "59"
    Me.mnDirectorio.Text = "Cambiar Directorio"
    '
    'MenuItem5
    '
    Me.MenuItem5.Index = 4
    Me.MenuItem5.Text = "-"
    '
    'mnSalir
    '
    Me.mnSalir.Index = 5
    Me.mnSalir.Tag = "17"
    Me.mnSalir.Text = "Salir"
    '
    'mnOpciones
    '
    Me.mnOpciones.Index = 1
    Me.mnOpciones.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnIdioma, Me.mnBLEtool})
    Me.mnOpciones.Tag = "9"
    Me.mnOpciones.Text = "Configuración"
    '
    'mnIdioma
    '
    Me.mnIdioma.Index = 0
    Me.mnIdioma.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnEnglish, Me.mnCastellano, Me.mnValencia, Me.mnCatala, Me.mnGalego, Me.mnEuskara, Me.mnItaliano, Me.mnPolski, Me.mnArabic})
    Me.mnIdioma.Tag = "10"
    Me.mnIdioma.Text = "Idioma"
    '
    'mnEnglish
    '
    Me.mnEnglish.Index = 0
    Me.mnEnglish.Text = "English"
    '
    'mnCastellano
    '
    Me.mnCastellano.Index = 1
    Me.mnCastellano.Text = "Castellano"
    '
    'mnValencia
    '
    Me.mnValencia.Index = 2
    Me.mnValencia.Text = "Valencià"
    '
    'mnCatala
    '
    Me.mnCatala.Index = 3
    Me.mnCatala.Text = "Català"
    '
    'mnGalego
    '
    Me.mnGalego.Index = 4
    Me.mnGalego.Text = "Galego"
    '
    'mnEuskara
    '
    Me.mnEuskara.Index = 5
    Me.mnEuskara.Text = "Euskara"
    '
    'mnItaliano
    '
    Me.mnItaliano.Index = 6
    Me.mnItaliano.Text = "Italiano"
    '
    'mnPolski
    '
    Me.mnPolski.Index = 7
    Me.mnPolski.Text = "Polski"
    '
    'mnArabic
    '
    Me.mnArabic.Index = 8
    Me.mnArabic.Text = "Arabic"
    Me.mnArabic.Visible = False
    '
    'mnBLEtool
    '
    Me.mnBLEtool.Index = 1
    Me.mnBLEtool.Text = "BLE Tool"
    '
    'txtLegend
    '
    Me.txtLegend.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtLegend.ForeColor = System.Drawing.Color.Blue
    Me.txtLegend.Location = New System.Drawing.Point(330, 110)
    Me.txtLegend.Multiline = True
    Me.txtLegend.Name = "txtLegend"
    Me.txtLegend.Size = New System.Drawing.Size(280, 110)
    Me.txtLegend.TabIndex = 103
    Me.txtLegend.Visible = False
    '
    'fraGauges
    '
    Me.fraGauges.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
    Me.fraGauges.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.fraGauges.Controls.Add(Me.lblDynoName)
    Me.fraGauges.Controls.Add(Me.picPrilaVik)
    Me.fraGauges.Controls.Add(Me.picRPM)
    Me.fraGauges.Controls.Add(Me.picPot)
    Me.fraGauges.Cursor = System.Windows.Forms.Cursors.Default
    Me.fraGauges.Dock = System.Windows.Forms.DockStyle.Right
    Me.fraGauges.ForeColor = System.Drawing.SystemColors.ControlText
    Me.fraGauges.Location = New System.Drawing.Point(1218, 58)
    Me.fraGauges.Name = "fraGauges"
    Me.fraGauges.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.fraGauges.Size = New System.Drawing.Size(292, 718)
    Me.fraGauges.TabIndex = 105
    '
    'lblDynoName
    '
    Me.lblDynoName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblDynoName.AutoSize = True
    Me.lblDynoName.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
    Me.lblDynoName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblDynoName.Location = New System.Drawing.Point(3, 687)
    Me.lblDynoName.Name = "lblDynoName"
    Me.lblDynoName.Size = New System.Drawing.Size(66, 20)
    Me.lblDynoName.TabIndex = 112
    Me.lblDynoName.Text = "Label15"
    Me.lblDynoName.Visible = False
    '
    'picPrilaVik
    '
    Me.picPrilaVik.BackColor = System.Drawing.Color.Black
    Me.picPrilaVik.Cursor = System.Windows.Forms.Cursors.Default
    Me.picPrilaVik.Dock = System.Windows.Forms.DockStyle.Top
    Me.picPrilaVik.ForeColor = System.Drawing.SystemColors.ControlText
    Me.picPrilaVik.Image = My.Resources.Resources.logop
    Me.picPrilaVik.Location = New System.Drawing.Point(0, 0)
    Me.picPrilaVik.Name = "picPrilaVik"
    Me.picPrilaVik.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.picPrilaVik.Size = New System.Drawing.Size(288, 50)
    Me.picPrilaVik.TabIndex = 111
    Me.picPrilaVik.TabStop = False
    '
    'picRPM
    '
    Me.picRPM.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
    Me.picRPM.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.picRPM.Cursor = System.Windows.Forms.Cursors.Default
    Me.picRPM.ForeColor = System.Drawing.SystemColors.ControlText
    Me.picRPM.Location = New System.Drawing.Point(0, 51)
    Me.picRPM.Name = "picRPM"
    Me.picRPM.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.picRPM.Size = New System.Drawing.Size(288, 238)
    Me.picRPM.TabIndex = 110
    Me.picRPM.TabStop = False
    Me.picRPM.Visible = False
    '
    'picPot
    '
    Me.picPot.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
    Me.picPot.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.picPot.Cursor = System.Windows.Forms.Cursors.Default
    Me.picPot.ForeColor = System.Drawing.SystemColors.ControlText
    Me.picPot.Location = New System.Drawing.Point(0, 290)
    Me.picPot.Name = "picPot"
    Me.picPot.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.picPot.Size = New System.Drawing.Size(288, 238)
    Me.picPot.TabIndex = 107
    Me.picPot.TabStop = False
    Me.picPot.Visible = False
    '
    'tmrNewTest
    '
    Me.tmrNewTest.Interval = 500
    '
    'im
    '
    Me.im.ImageStream = CType(resources.GetObject("im.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.im.TransparentColor = System.Drawing.Color.Transparent
    Me.im.Images.SetKeyName(0, "BT_blue")
    Me.im.Images.SetKeyName(1, "BT_err")
    Me.im.Images.SetKeyName(2, "BT_on")
    Me.im.Images.SetKeyName(3, "usb_blue")
    Me.im.Images.SetKeyName(4, "usb_err")
    '
    'picGraphs
    '
    Me.picGraphs.BackColor = System.Drawing.Color.Gray
    Me.picGraphs.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.picGraphs.Cursor = System.Windows.Forms.Cursors.Default
    Me.picGraphs.Dock = System.Windows.Forms.DockStyle.Fill
    Me.picGraphs.ForeColor = System.Drawing.SystemColors.ControlText
    Me.picGraphs.Location = New System.Drawing.Point(289, 58)
    Me.picGraphs.Name = "picGraphs"
    Me.picGraphs.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.picGraphs.Size = New System.Drawing.Size(929, 718)
    Me.picGraphs.TabIndex = 94
    Me.picGraphs.TabStop = False
    '
    'frmMain
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.ClientSize = New System.Drawing.Size(1510, 776)
    Me.Controls.Add(Me.fraMessage)
    Me.Controls.Add(Me.txtLegend)
    Me.Controls.Add(Me.picGraphs)
    Me.Controls.Add(Me.fraGauges)
    Me.Controls.Add(Me.fraDatos)
    Me.Controls.Add(Me.Panel1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.KeyPreview = True
    Me.Menu = Me.MainMenu
    Me.Name = "frmMain"
    Me.Text = "SD LITE."
    Me.Panel1.ResumeLayout(False)
    Me.Panel1.PerformLayout()
    CType(Me.picBat, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picConnection, System.ComponentModel.ISupportInitialize).EndInit()
    Me.fraMessage.ResumeLayout(False)
    Me.fraDatos.ResumeLayout(False)
    Me.fraDatos.PerformLayout()
    CType(Me.picFoto4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picFoto3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picFoto2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picFoto1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
    Me.fraGauges.ResumeLayout(False)
    Me.fraGauges.PerformLayout()
    CType(Me.picPrilaVik, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picRPM, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picPot, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picGraphs, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents cmdStop As System.Windows.Forms.Button
  Friend WithEvents cmdStart As System.Windows.Forms.Button
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents lblVelocidad As System.Windows.Forms.Label
  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents lblPotencia As System.Windows.Forms.Label
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents cmdNew As System.Windows.Forms.Button
  Public WithEvents picGraphs As System.Windows.Forms.PictureBox
  Friend WithEvents fraDatos As System.Windows.Forms.Panel
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents txtObservaciones As System.Windows.Forms.TextBox
  Friend WithEvents Label7 As System.Windows.Forms.Label
  Friend WithEvents txtDni As System.Windows.Forms.TextBox
  Friend WithEvents txtFecha As System.Windows.Forms.TextBox
  Friend WithEvents cmdPrinter As System.Windows.Forms.Button
  Friend WithEvents tmrUpdate As System.Windows.Forms.Timer
  Friend WithEvents lblRPM As System.Windows.Forms.Label
  Friend WithEvents txtNumSerieVMP As System.Windows.Forms.TextBox
  Friend WithEvents Label8 As System.Windows.Forms.Label
  Friend WithEvents cmbMarca As System.Windows.Forms.ComboBox
  Friend WithEvents cmbModelo As System.Windows.Forms.ComboBox
  Public WithEvents MainMenu As System.Windows.Forms.MainMenu
  Public WithEvents mnOpciones As System.Windows.Forms.MenuItem
  Friend WithEvents mnIdioma As System.Windows.Forms.MenuItem
  Friend WithEvents mnCastellano As System.Windows.Forms.MenuItem
  Friend WithEvents mnValencia As System.Windows.Forms.MenuItem
  Friend WithEvents txtLegend As System.Windows.Forms.TextBox
  Friend WithEvents mnEnglish As System.Windows.Forms.MenuItem
  Public WithEvents fraGauges As System.Windows.Forms.Panel
  Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
  Friend WithEvents mnAbrir As System.Windows.Forms.MenuItem
  Friend WithEvents mnGuardar As System.Windows.Forms.MenuItem
  Friend WithEvents mnNuevo As System.Windows.Forms.MenuItem
  Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
  Friend WithEvents mnSalir As System.Windows.Forms.MenuItem
  Friend WithEvents cmdAbrir As System.Windows.Forms.Button
  Friend WithEvents msGuardar As System.Windows.Forms.Button
  Friend WithEvents fraMessage As System.Windows.Forms.Panel
  Friend WithEvents lblMessage As System.Windows.Forms.Label
  Friend WithEvents mnGalego As System.Windows.Forms.MenuItem
  Friend WithEvents txtNumInforme As System.Windows.Forms.TextBox
  Friend WithEvents Label9 As System.Windows.Forms.Label
  Friend WithEvents picLogo As System.Windows.Forms.PictureBox
  Public WithEvents picPot As System.Windows.Forms.PictureBox
  Public WithEvents picRPM As System.Windows.Forms.PictureBox
  Friend WithEvents mnCatala As System.Windows.Forms.MenuItem
  Friend WithEvents mnBLEtool As System.Windows.Forms.MenuItem
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
  Friend WithEvents picConnection As System.Windows.Forms.PictureBox
  Friend WithEvents lblBat As System.Windows.Forms.Label
  Friend WithEvents picBat As System.Windows.Forms.PictureBox
  Friend WithEvents txtNumSerieDyno As System.Windows.Forms.TextBox
  Friend WithEvents lblFreq As System.Windows.Forms.Label
  Friend WithEvents lblFreqText As System.Windows.Forms.Label
  Friend WithEvents lblRPMtext As System.Windows.Forms.Label
  Friend WithEvents txtLugar As System.Windows.Forms.TextBox
  Friend WithEvents Label10 As System.Windows.Forms.Label
  Friend WithEvents Label11 As System.Windows.Forms.Label
  Friend WithEvents picFoto1 As System.Windows.Forms.PictureBox
  Friend WithEvents lblConectando As System.Windows.Forms.Label
  Public WithEvents picPrilaVik As System.Windows.Forms.PictureBox
  Friend WithEvents mnEuskara As System.Windows.Forms.MenuItem
  Friend WithEvents btnStop As System.Windows.Forms.Button
  Friend WithEvents tmrNewTest As System.Windows.Forms.Timer
  Friend WithEvents mnItaliano As System.Windows.Forms.MenuItem
  Friend WithEvents mnArabic As System.Windows.Forms.MenuItem
  Friend WithEvents im As System.Windows.Forms.ImageList
  Friend WithEvents btnCamara As System.Windows.Forms.Button
  Friend WithEvents picFoto2 As System.Windows.Forms.PictureBox
  Friend WithEvents picFoto3 As System.Windows.Forms.PictureBox
  Friend WithEvents picFoto4 As System.Windows.Forms.PictureBox
  Friend WithEvents mnPolski As System.Windows.Forms.MenuItem
  Friend WithEvents cmdDelete4 As System.Windows.Forms.Button
  Friend WithEvents cmdDelete3 As System.Windows.Forms.Button
  Friend WithEvents cmdDelete2 As System.Windows.Forms.Button
  Friend WithEvents cmdDelete1 As System.Windows.Forms.Button
  Friend WithEvents Label12 As System.Windows.Forms.Label
  Friend WithEvents txtCertRodillo As System.Windows.Forms.TextBox
  Friend WithEvents txtCertElectronica As System.Windows.Forms.TextBox
  Friend WithEvents Label13 As System.Windows.Forms.Label
  Friend WithEvents txtAgente As System.Windows.Forms.TextBox
  Friend WithEvents Label14 As System.Windows.Forms.Label
  Friend WithEvents mnDirectorio As System.Windows.Forms.MenuItem
  Friend WithEvents lblDynoName As System.Windows.Forms.Label

End Class
