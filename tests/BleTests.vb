Imports System.IO

''' <summary>
''' The connection window (frmBLE): opening, connection types, MAC, Advanced menu, COM list.
''' </summary>
Module BleTests
    ''' <summary>
    ''' Both environment lists are set before the program starts and before Ctrl+F1 opens the
    ''' window, so the window is built from them. Later checks rely on two entries being dropped:
    ''' COMX, which has no number, and XX09, which does not start with SP0. DoEvents lets the window
    ''' finish showing before the default frmBLE instance is returned, and the main form comes back
    ''' through the ByRef argument for the checks that compare the two windows.
    ''' </summary>
    Private Function OpenBle(ByRef f As frmMain) As frmBLE
        Environment.SetEnvironmentVariable("SPVIEW50_PORTS", "COM3=\Device\Silabser0;COM5=\Device\VCP0;COMX=\Device\Silabser9")
        Environment.SetEnvironmentVariable("SPVIEW50_DYNOS", "SP01...Dinamometro uno-20:c3:8f:e3:8d:28|XX09...otro-11:22:33:44:55:66|SP02...Dinamometro dos-20:c3:8f:e3:8d:29")
        f = StartProgram()
        Press(f, Keys.Control Or Keys.F1)
        Application.DoEvents()
        Return TestComms.My.MyProject.Forms.frmBLE
    End Function

    ''' <summary>
    ''' Joins the ToString of every item with "|", so a whole list can be compared in one string. An
    ''' empty list gives "", and an item that itself contains "|" would blur the boundary.
    ''' </summary>
    Private Function Items(ByVal list As IEnumerable) As String
        Return String.Join("|", list.Cast(Of Object)().Select(Function(o) o.ToString()))
    End Function

    <Test>
    Sub WindowShowsTheChoicesAndCloses()
        Dim f As frmMain = Nothing
        Dim b As frmBLE = OpenBle(f)
        Check(b.Visible And config.frmBLE_visible And f.mnBLEtool.Visible, "open from Ctrl+F1")
        Check(b.optUSB_BLE.Checked And b.txtMAC.Text = "20C38FE38D28" And b.txtDynoName.Text = "Dinamometro potencia", "port choice, MAC, profile")
        Check(b.txtDiametro.Text = " 100" And b.txtMOI_PPR.Text = " .025 2" And b.mnFilterSilabs.Checked And b.mnShowFreq.Checked And Not b.mnGenerarZIP.Checked And b.mnLipo.Checked And b.mnPotencia.Checked, "profile and Advanced checks")
        ' Each dyno is listed as its name, a tab and its MAC in capitals. From the three entries
        ' set in OpenBle, XX09 is left out, which leaves exactly two lines.
        Check(Items(b.lstBLE.Items) = "SP01" & vbTab & "20:C3:8F:E3:8D:28|SP02" & vbTab & "20:C3:8F:E3:8D:29", "dynos in reach, SP0 only: " & Items(b.lstBLE.Items))
        ' The window does not keep its own connection state. It must show the same "connecting"
        ' label visibility and the very same icon object as the main window.
        Check(b.lblConectando.Visible = f.lblConectando.Visible And b.picConnection.Image Is f.picConnection.Image, "the main window's connection state")
        Press(b, Keys.Escape)
        Check(Not b.Visible And Not config.frmBLE_visible, "Escape closes it")
        ' Reopening through the Options menu must set config.frmBLE_visible again, just as Ctrl+F1
        ' does.
        f.mnBLEtool.PerformClick()
        b = TestComms.My.MyProject.Forms.frmBLE
        Check(b.Visible And config.frmBLE_visible, "Options, BLE Tool")
        b.btnOK.PerformClick()
        Check(Not b.Visible, "OK closes it")
    End Sub

    <Test>
    Sub ConnectionTypes()
        Dim f As frmMain = Nothing
        Dim b As frmBLE = OpenBle(f)
        Dim main As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "DYNOTESTS")
        File.WriteAllLines(Path.Combine(main, "certificados.dat"), {"Numero de serie dinamometro: SP02", "Certificado rodillo: CR-SP02", "Certificado electronica: CE-SP02"})
        b.optFTDI.PerformClick()
        ' Port 1002 is the FTDI cable. Status 2 means connected, and the dyno list is disabled
        ' because no dyno is chosen by MAC on a cable.
        Check(config.port = 1002 And SPVIEW50.SP_PortGetStatus() = 2 And Not b.lstBLE.Enabled, "cable connects")
        b.optOFF.PerformClick()
        Check(SPVIEW50.SP_PortGetStatus() = 0 And config.con_status = config.COM_STAT.NORETRY, "Off closes the link")
        b.optUSB_BLE.PerformClick()
        ' COM3 is the only port left once the SiLabs filter is applied, so it is the port taken on
        ' switching to USB-BLE.
        Check(b.cmbCOM.Text = "COM3" And config.port = 3 And b.lblPleaseSelectBT.Visible, "USB-BLE takes a COM port")
        ' COM3 is already selected, so setting index 0 again would not raise SelectedIndexChanged.
        ' Clearing the selection first forces the change that connects and saves the port.
        b.cmbCOM.SelectedIndex = -1
        b.cmbCOM.SelectedIndex = 0
        Check(SPVIEW50.SP_PortGetStatus() = 2 And GetSetting(config.app_name, "main", "port", "") = "3", "and connects on it, saved")
        b.optDirectBT.PerformClick()
        Check(config.port = 1003 And b.lstBLE.Items.Count = 2, "direct Bluetooth lists the dynos")
        ' Index 1 is SP02, whose MAC ends in 29. The click handler is raised directly, because
        ' setting SelectedIndex alone does not run it.
        b.lstBLE.SelectedIndex = 1
        Raise(b, "lstBLE_Click")
        Check(config.MAC = "20C38FE38D29" And b.txtMAC.Text = config.MAC And SPVIEW50.SP_PortGetStatus() = 2, "picking a dyno sets the MAC and connects")
        Check(b.txtNumSerieDyno.Text = "SP02" And config._certificado_rodillo = "CR-SP02", "serial number and certificates")
        Check(GetSetting(config.app_name, "main", "MAC", "") = "20C38FE38D29" And GetSetting(config.app_name, "main", "port", "") = "1003", "saved")
        ' An edited MAC is taken up only in the Validated handler, so the handler is raised by
        ' hand after the text is set.
        b.txtMAC.Text = "AABBCCDDEEFF"
        Raise(b, "txtMAC_Validated")
        Check(config.MAC = "AABBCCDDEEFF" And GetSetting(config.app_name, "main", "MAC", "") = "AABBCCDDEEFF", "an edited MAC is used and saved")
    End Sub

    <Test>
    Sub AdvancedMenu()
        Dim f As frmMain = Nothing
        Dim b As frmBLE = OpenBle(f)
        Check(Items(b.cmbCOM.Items) = "COM3", "SiLabs only")
        b.mnFilterSilabs.PerformClick()
        Check(Items(b.cmbCOM.Items) = "COM3|COM5" And GetSetting(config.app_name, "main", "filter_silabs", "") = "0", "unfiltered, saved")
        b.mnShowFreq.PerformClick()
        Check(Not f.lblRPM.Visible And Not f.lblFreq.Visible And GetSetting(config.app_name, "main", "show_freq", "") = "0", "frequency hidden, saved")
        b.mnGenerarZIP.PerformClick()
        b.mnGenerarPreview.PerformClick()
        Check(config._create_zip_files = 1 And config._create_preview_file = 1 And GetSetting(config.app_name, "main", "create_zip_files", "") = "1", "ZIP and preview files")
        b.mnNiMh.PerformClick()
        Check(config._bat_type = config.BAT_TYPE.NIMH, "battery type")
        b.mnVelocidad.PerformClick()
        ' The speed profile is the second one in the default configuration. Its inertia of 0 and
        ' PPR of 1 show in the text box as " 0 1", the same spacing as " .025 2" for the power
        ' profile.
        Check(config._dyno_type = config.DYNO_TYPE.SPEED And b.txtDynoName.Text = "Dinamometro velocidad" And b.txtMOI_PPR.Text = " 0 1", "speed profile: " & b.txtMOI_PPR.Text)
        ' Switching the profile also rebuilds the main window: the name label changes, the power
        ' gauge is hidden and the library is put in time mode.
        Check(f.lblDynoName.Text = "Dinamometro velocidad" And Not f.picPot.Visible And SPVIEW50.SP_GetMode() = SPVIEW50.GM.MODE_TIME, "graph and gauges rebuilt")
        b.mnPotencia.PerformClick()
        Check(b.txtDynoName.Text = "Dinamometro potencia" And f.picPot.Visible, "power profile again")
        f.Close()
        ' dyno_type and battery_type are only checked after the main window closes, since the test
        ' expects them to be written on exit.
        Check(GetSetting(config.app_name, "main", "dyno_type", "") = "0" And GetSetting(config.app_name, "main", "battery_type", "") = "0", "saved on exit")
    End Sub

    <Test>
    Sub ComListFollowsDevices()
        Dim f As frmMain = Nothing
        Dim b As frmBLE = OpenBle(f)
        ' The name starts with "tty", so the ManagementEventWatcher raises EventArrived for both
        ' its creation and its deletion.
        Dim node As String = "/dev/ttyUSB97"
        ' The port list is changed before the node is created, so the reload the event triggers
        ' already sees COM7.
        Environment.SetEnvironmentVariable("SPVIEW50_PORTS", "COM3=\Device\Silabser0;COM7=\Device\Silabser1")
        File.WriteAllText(node, "")
        Try
            WaitFor(Function() Items(b.cmbCOM.Items) = "COM3|COM7", 5, "the plugged-in port")
        Finally
            ' The node is removed even if the wait fails, so no file is left behind in /dev for
            ' later tests.
            File.Delete(node)
        End Try
        Environment.SetEnvironmentVariable("SPVIEW50_PORTS", "COM3=\Device\Silabser0")
        ' Deleting the node raises the event too, and the reload then finds only COM3.
        WaitFor(Function() Items(b.cmbCOM.Items) = "COM3", 5, "the port gone")
        ' The watch on /dev is an inotify watch of this process.
        Dim watches As Func(Of Integer) = Function() Directory.GetFiles("/proc/self/fdinfo").Where(AddressOf File.Exists).Sum(Function(fd) File.ReadLines(fd).Count(Function(l) l.StartsWith("inotify wd:")))
        ' Each inotify watch of this process appears as one "inotify wd:" line in its fdinfo files
        ' under /proc. The File.Exists filter skips descriptors that close between the listing and
        ' the read. Counting before and after Escape shows the window's watch is released exactly
        ' once.
        Dim open As Integer = watches()
        Press(b, Keys.Escape)
        Check(open > 0 And watches() = open - 1, "closing the window stops its watch: " & open & " -> " & watches())
        Press(f, Keys.Control Or Keys.F1)
        ' Reopening must start a new watch, bringing the count back to what it was before Escape.
        Check(watches() = open, "opened again, it watches again")
    End Sub

    <Test>
    Sub ComListRules()
        StartProgram()
        ' COMX has no number and is never listed. COM5 is the only port on a VCP device, and the
        ' filter removes it.
        Environment.SetEnvironmentVariable("SPVIEW50_PORTS", "COM3=\Device\Silabser0;COM5=\Device\VCP0;COMX=\Device\VCP1;COM12=\Device\Silabser1")
        config._filter_silabs = 0
        Dim cmb As New ComboBox()
        ' LoadCOMcombo selects the entry matching the current port number it is given, here 5.
        comms.LoadCOMcombo(cmb, 5)
        Check(Items(cmb.Items) = "COM3|COM5|COM12" And cmb.Text = "COM5", "ports with a number, the current one selected")
        cmb.SelectedIndex = 0
        ' The second call with the same list and port leaves the user's selection of COM3 in place
        ' instead of moving back to COM5.
        comms.LoadCOMcombo(cmb, 5)
        Check(cmb.SelectedIndex = 0, "an unchanged list keeps the user's choice")
        config._filter_silabs = 1
        comms.LoadCOMcombo(cmb, 12)
        Check(Items(cmb.Items) = "COM3|COM12" And cmb.Text = "COM12", "SiLabs filter")
        ' Port 1000 selects "(Simulation)". The last two flags add the FTDI and simulation entries
        ' after the COM ports.
        comms.LoadCOMcombo(cmb, 1000, False, True, True)
        Check(Items(cmb.Items) = "COM3|COM12|(FTDI)|(Simulation)" And cmb.Text = "(Simulation)", "FTDI and simulation when asked for")
    End Sub

    <Test>
    Sub ProfileComesFromDefaultConfig()
        StartProgram()
        config._dyno_type = config.DYNO_TYPE.SPEED
        config.ReadDefaultConfigFile()
        Check(config.dyno_profile_name = "Dinamometro velocidad" And config.moi = 0 And config.PPR = 1 And config.diameter = 100, "the second profile")
        Check(SPVIEW50.SP_GetTestInfo(-1, TD.moi) = 0 And SPVIEW50.SP_GetRecCtrl(SPVIEW50.SP_CI_PPR) = 1, "handed to the library")
        config._dyno_type = config.DYNO_TYPE.POWER
        config.ReadDefaultConfigFile()
        Check(config.dyno_profile_name = "Dinamometro potencia" And config.moi = 0.025F And config.PPR = 2, "the first profile")
    End Sub
End Module
