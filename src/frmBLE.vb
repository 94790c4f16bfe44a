' A settings window that chooses how the program reaches the dyno: direct FTDI, direct Bluetooth
' LE, or a USB BLE adapter on a COM port. Load copies config state into the menus and option
' buttons, fills the COM combo and starts a WMI watcher that refreshes that combo when devices
' come and go. Choosing a mode sets config.port and calls UpdateFrames, which in non-FTDI modes
' closes the link and rebuilds the BLE device list. Clicking a list row stores the serial and MAC
' and opens the port through conect_com. Menu toggles are applied to config at once, and most are
' saved with SaveSetting.
Imports System.Management

Public Class frmBLE

    ''' <summary>
    ''' A WMI subscription that is created in SuscribirEventoCOM on every Load and stopped and
    ''' disposed in FormClosing.
    ''' </summary>
    Private watcher As ManagementEventWatcher

    Private Sub frmBLE_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Flag that lets other code see this window is open; FormClosing clears it.
        config.frmBLE_visible = True
        config.ChangeLanguage(Me)
        config.ChangeLanguageMenu(MainMenu)
        ActualizarListaPuertos()
        mnFilterSilabs.Checked = config._filter_silabs
        mnShowFreq.Checked = config._show_freq
        mnGenerarZIP.Checked = config._create_zip_files
        mnGenerarPreview.Checked = config._create_preview_file
        ' Each battery and dyno-type pair is derived from one enum value, so at most one item of a
        ' pair starts checked.
        mnLipo.Checked = config._bat_type = config.BAT_TYPE.LIPO
        mnNiMh.Checked = config._bat_type = config.BAT_TYPE.NIMH
        mnPotencia.Checked = config._dyno_type = config.DYNO_TYPE.POWER
        mnVelocidad.Checked = config._dyno_type = config.DYNO_TYPE.SPEED
        UpdateProfile()
        ' Any stored port other than the two direct constants is taken as a COM port for the USB
        ' adapter.
        Select Case config.port
            Case COMM_FTDI_DIRECT
                optFTDI.Checked = True
            Case COMM_BLE_DIRECT
                optDirectBT.Checked = True
            Case Else
                optUSB_BLE.Checked = True
        End Select
        UpdateFrames()
        txtNumSerieDyno.Text = config._ultimo_sn
        txtMAC.Text = config.MAC
        ' Lets the form receive Escape before the focused control, so KeyDown can close the
        ' window.
        Me.KeyPreview = True
        ' Started last, after ActualizarListaPuertos has filled the combo once.
        SuscribirEventoCOM()
    End Sub


    Private Sub frmBLE_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Close()
        End If
    End Sub


    Private Sub frmBLE_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        config.frmBLE_visible = False
        ' The watcher goes with the window; Load starts a new one when it opens again.
        watcher.Stop()
        watcher.Dispose()
    End Sub

    Private Sub UpdateFrames()
        ' FTDI mode does not use the BLE list, so the list, OK button and connection frame are
        ' disabled; every other port value enables them and refreshes the list.
        lstBLE.Enabled = (config.port <> COMM_FTDI_DIRECT)
        btnOK.Enabled = lstBLE.Enabled
        fraConection.Enabled = lstBLE.Enabled

        If config.port = COMM_FTDI_DIRECT Then
            ' not valid
        Else
            UpdateWindowsBLElist()
        End If

    End Sub



    ''' <summary>
    ''' Clears the serial in both this form and frmMain, cancels the off timer and closes the
    ''' current link before enumerating, so the list starts from a disconnected state.
    ''' </summary>
    Private Sub UpdateWindowsBLElist()
        lstBLE.Enabled = True
        fraConection.Enabled = True
        frmMain.txtNumSerieDyno.Text = ""
        Me.txtNumSerieDyno.Text = ""
        ClearOffTimer()
        myClose()

        '  inicializar las COM
        Dim entrada As String = New String(" ", 500)
        Dim sp As String
        Dim mac As String
        Dim dyno_name As String
        SP_EnumIPs(IP_INF.BLE, entrada)

        ' refresh connections
        lstBLE.Items.Clear()
        ' Consumes one "|"-separated entry per pass. Text before "..." is the name, text up to "-"
        ' is dropped, and the rest, uppercased, is the MAC. For example, "SP012...x-aa:bb" becomes
        ' the row "SP012<tab>AA:BB".
        Do While (Not Mid(entrada, 1, 1) = " ") And (Not entrada = "")
            sp = parse(entrada, "|")
            If (Mid(sp, 1, 1) = " ") Or (sp = "") Then Exit Do
            dyno_name = parse(sp, "...")
            parse(sp, "-")
            mac = UCase(sp)
            ' Only names beginning with "SP0", in any letter case, are listed.
            If UCase(Mid(dyno_name, 1, 3)) = "SP0" Then lstBLE.Items.Add(dyno_name & vbTab & mac)

        Loop


    End Sub

    ''' <summary>
    ''' A hand-typed MAC is applied to the remote host and saved once the box validates, which
    ''' happens when focus leaves it.
    ''' </summary>
    Private Sub txtMAC_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMAC.Validated
        config.MAC = txtMAC.Text
        SP_SetRemoteHost(config.MAC, 0)
        SaveSetting(config.app_name, "main", "MAC", config.MAC)

    End Sub

    Private Sub mnFilterSilabs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnFilterSilabs.Click
        mnFilterSilabs.Checked = Not (mnFilterSilabs.Checked)
        config._filter_silabs = mnFilterSilabs.Checked
        SaveSetting(config.app_name, "main", "filter_silabs", config._filter_silabs)
        ActualizarListaPuertos()

    End Sub

    Private Sub mnShowFreq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnShowFreq.Click
        mnShowFreq.Checked = Not (mnShowFreq.Checked)
        config._show_freq = mnShowFreq.Checked
        SaveSetting(config.app_name, "main", "show_freq", config._show_freq)
        frmMain.UpdateVisibles()
    End Sub
    ''' <summary>
    ''' A row is "serial&lt;tab&gt;MAC". parse takes the serial and leaves the MAC, which loses its
    ''' colons and is uppercased: "AA:BB:CC" becomes "AABBCC". A row with no MAC part keeps the
    ''' previous config.MAC.
    ''' </summary>
    Private Sub lstBLE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstBLE.Click
        Dim Temp_MAC As String
        Dim SN As String = ""

        config.UpdateConStatus()

        Temp_MAC = lstBLE.Text

        ' BLE 
        If config.port <= COMM_BLE_DIRECT Then
            SN = config.parse(Temp_MAC, vbTab)
            If Temp_MAC <> "" Then
                Temp_MAC = Replace(Temp_MAC, ":", "")
                config.MAC = UCase(Temp_MAC)
            End If
            ' connect to the dyno
            conect_com()
        End If


        ' SiLabs
        If config.port < COMM_BLE_DIRECT Then
            SP_PortOutput("AT")
            Sleep(100)
            ' connectar amb la MAC si es que no ho esta encara!
            SP_PortOutput("AT+CAN" + config.MAC)
        End If

        config.UpdateConStatus()
        ' The chosen serial becomes the last-used one, and certificates are reloaded for it below.
        config._ultimo_sn = SN
        Me.txtNumSerieDyno.Text = SN
        Me.txtMAC.Text = config.MAC

        Me.btnOK.Enabled = True

        ' reload certificates
        LoadCertificados(config._ultimo_sn)

    End Sub

    ''' <summary>
    ''' Forces FTDI mode, connects, then enables tmrClose, whose Tick closes this window.
    ''' </summary>
    Private Sub btnFTDIconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        config.port = COMM_FTDI_DIRECT
        conect_com()
        tmrClose.Enabled = True
    End Sub

    Private Sub cmbCOM_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCOM.SelectedIndexChanged
        ' GetCOM turns the combo text into the port value that conect_com opens.
        config.port = GetCOM(cmbCOM.Text)
        conect_com()

    End Sub

    ''' <summary>
    ''' Callers set config.port and config.MAC first. This saves the port, points the remote host at
    ''' config.MAC, opens the port into con_status, saves the serial and MAC, then calls myConnect.
    ''' </summary>
    Private Sub conect_com()
        lblPleaseSelectBT.Visible = False
        SaveSetting(config.app_name, "main", "port", config.port)
        txtMAC.Text = ""
        SP_SetRemoteHost(config.MAC, 0)

        'Wha es un pas pel port
        config.con_status = SP_PortOpen(config.port)
        SaveSetting(config.app_name, "main", "SN", config._ultimo_sn)
        SaveSetting(config.app_name, "main", "MAC", config.MAC)
        myConnect()
        ' si es BLE y el status es mayor o igual a 0 (que sera 1) ponerlo a 1 siempre
        If config.port = COMM_BLE_DIRECT AndAlso config.con_status >= config.COM_STAT.DISC Then config.con_status = config.COM_STAT.CONN
        config.UpdateConStatus()

    End Sub

    Private Sub SuscribirEventoCOM()
        watcher = New ManagementEventWatcher()
        ' In Win32_DeviceChangeEvent, EventType 2 is device arrival and 3 is removal; other change
        ' types are ignored.
        Dim query = New WqlEventQuery("SELECT * FROM Win32_DeviceChangeEvent WHERE EventType = 2 or EventType =3")
        AddHandler watcher.EventArrived, New EventArrivedEventHandler(AddressOf DispositivoUSBConectado)
        watcher.Query = query
        watcher.Start()
    End Sub

    Private Sub DispositivoUSBConectado(sender As Object, e As EventArrivedEventArgs)
        ' EventArrived runs on a WMI thread, so Invoke moves the combo refresh onto the UI thread
        ' and waits for it.
        Invoke(New MethodInvoker(AddressOf ActualizarListaPuertos))
    End Sub

    Private Sub ActualizarListaPuertos()
        ' Rebuilds cmbCOM, passing config.port as the current port.
        LoadCOMcombo(cmbCOM, config.port, False, False, False)
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrClose.Tick
        Me.Close()
    End Sub

    Private Sub optOFF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOFF.Click
        ' In adapter mode an AT and a 100 ms pause come before closing. The port is then parked at
        ' FTDI, which UpdateFrames turns into a disabled list.
        If config.port < COMM_BLE_DIRECT Then
            SP_PortOutput("AT")
            Sleep(100)

        End If
        myClose()
        config.port = COMM_FTDI_DIRECT
        UpdateFrames()
        txtNumSerieDyno.Text = ""
        config.UpdateConStatus()
    End Sub

    Private Sub optFTDI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFTDI.Click
        config.port = COMM_FTDI_DIRECT
        UpdateFrames()
        config.UpdateConStatus()
        conect_com()
    End Sub

    Private Sub optUSB_BLE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optUSB_BLE.Click
        ' With nothing selected, picking the first item gives GetCOM a port. The change also
        ' raises SelectedIndexChanged, which connects at once.
        If (cmbCOM.Text = "") And (cmbCOM.Items.Count > 0) Then cmbCOM.SelectedIndex = 0
        config.port = GetCOM(cmbCOM.Text)

        ' Prompts the user to pick a device; conect_com hides it again.
        lblPleaseSelectBT.Visible = True
        UpdateFrames()
        myClose()
        txtNumSerieDyno.Text = ""
        config.UpdateConStatus()
    End Sub

    Private Sub optDirectBT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDirectBT.Click
        config.port = COMM_BLE_DIRECT
        lblPleaseSelectBT.Visible = True
        UpdateFrames()
        myClose()
        txtNumSerieDyno.Text = ""
        config.UpdateConStatus()
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub mnGenerarZIP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnGenerarZIP.Click
        mnGenerarZIP.Checked = Not (mnGenerarZIP.Checked)
        ' Stored as 1 or 0 rather than a Boolean.
        config._create_zip_files = IIf(mnGenerarZIP.Checked, 1, 0)
        SaveSetting(config.app_name, "main", "create_zip_files", config._create_zip_files)
    End Sub

    Private Sub mnGenerarPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnGenerarPreview.Click
        mnGenerarPreview.Checked = Not (mnGenerarPreview.Checked)
        config._create_preview_file = IIf(mnGenerarPreview.Checked, 1, 0)
        SaveSetting(config.app_name, "main", "create_preview_file", config._create_preview_file)
    End Sub

    Private Sub mnLipo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnLipo.Click
        ' The two items act as a radio pair; each click sets both check marks explicitly.
        config._bat_type = config.BAT_TYPE.LIPO
        mnLipo.Checked = True
        mnNiMh.Checked = False
    End Sub

    Private Sub mnNiMh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnNiMh.Click
        config._bat_type = config.BAT_TYPE.NIMH
        mnLipo.Checked = False
        mnNiMh.Checked = True
    End Sub

    Private Sub mnPotencia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnPotencia.Click
        config._dyno_type = config.DYNO_TYPE.POWER
        mnPotencia.Checked = True
        mnVelocidad.Checked = False
        ' Defaults are reread before the graph, gauges and profile boxes are rebuilt, so they all
        ' show the new dyno type's values.
        config.ReadDefaultConfigFile()
        SetupGraph()
        SetupGauges()
        UpdateProfile()
    End Sub

    Private Sub mnVelocidad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnVelocidad.Click
        config._dyno_type = config.DYNO_TYPE.SPEED
        mnPotencia.Checked = False
        mnVelocidad.Checked = True
        config.ReadDefaultConfigFile()
        SetupGraph()
        SetupGauges()
        UpdateProfile()
    End Sub

    Private Sub UpdateProfile()
        txtDynoName.Text = config.dyno_profile_name
        txtDiametro.Text = Str(config.diameter)
        ' MOI and PPR share one box separated by a space. Str adds a leading space to positive
        ' numbers, so a MOI of 2 and a PPR of 4 show as " 2 4".
        txtMOI_PPR.Text = Str(config.moi) & " " & config.PPR

    End Sub

End Class
