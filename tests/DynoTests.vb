Imports System.IO

''' <summary>
''' The dyno jobs: connection, live values, serial number, runs, manual stops, continuous mode,
''' off timeout and GPS, each from the program's start with a run of the stand-in dyno.
''' </summary>
Module DynoTests
    Private Function Status() As Integer
        ' Status codes as these tests read them: 5 armed, 9 recording, 2 stopped.
        Return CInt(SPVIEW50.SP_GetRecCtrl(RC.status))
    End Function

    Private Sub StartRun(ByVal f As frmMain, ByVal top As Single, Optional ByVal lost As Integer = 0)
        DynoRun(top, 3, lost)
        Press(f, Keys.F5)
        ' F5 only arms the test. Recording starts later, when the run itself starts.
        Check(Status() = 5 And f.fraMessage.Visible And f.lblMessage.Text = config.msg(12), "armed: " & Status())
    End Sub

    <Test>
    Sub ConnectionFollowsState()
        Dim f As frmMain = StartProgram()
        WaitFor(Function() config.con_status = config.COM_STAT.DATA, 5, "data from the dyno")
        Check(Not f.lblConectando.Visible And f.ToolTip1.GetToolTip(f.picConnection) = config.msg(23), "connected")
        Press(f, Keys.F4)
        Check(config.con_status = config.COM_STAT.NORETRY And SPVIEW50.SP_PortGetStatus() = 0 And f.lblVelocidad.Text = "-", "F4 disconnects")
        Check(f.ToolTip1.GetToolTip(f.picConnection) = config.msg(24), "icon shows it")
        Press(f, Keys.F3)
        WaitFor(Function() config.con_status = config.COM_STAT.DATA, 5, "F3 reconnects")
        Press(f, Keys.F4)
        Raise(f, "picConnection_Click")
        WaitFor(Function() config.con_status = config.COM_STAT.DATA, 5, "the icon reconnects")
    End Sub

    <Test>
    Sub LiveValuesWhileRunning()
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        ' The run is started and its end is answered before the live values are read, because the
        ' run finishes and saves while the waits below are still going.
        StartRun(f, 1500)
        Answer("OK")   ' the run ends and is saved meanwhile
        WaitFor(Function() f.lblPotencia.Text <> "0", 8, "power while speeding up")
        ' Power falls to 0 once the rpm stops rising and holds at its top of 1500.
        WaitFor(Function() f.lblRPM.Text = "1500" And f.lblPotencia.Text = "0", 8, "the top rpm held")
        ' 1500 * 100 * 0.000188496 is about 28.27, shown with two decimals.
        Check(f.lblVelocidad.Text = Format(1500 * config.diameter * 0.000188496F, "0.00"), "speed label: " & f.lblVelocidad.Text)
        ' The frequency label shows rpm / 30, which is 50 at 1500 rpm.
        WaitFor(Function() Math.Abs(Val(f.lblFreq.Text) - 50) < 0.5, 3, "frequency rpm / 30")
        Check(GAUGE_DLL.DD_Get_Prop(0, 9) = &HFF, "speed gauge red over the limit")
        Check(f.lblBat.Text = "64" And f.lblBat.ForeColor = Color.PaleGreen, "LiPo at 3.9 V: " & f.lblBat.Text)
        ' Changing the battery type while connected changes the displayed percentage for the same
        ' 3.9 V, from the LiPo table's 64 to the NiMH table's 50.
        config._bat_type = config.BAT_TYPE.NIMH
        WaitFor(Function() f.lblBat.Text = "50", 2, "NiMH at 3.9 V")
    End Sub

    <Test>
    Sub SerialNumberCertificatesAndDynoType()
        Environment.SetEnvironmentVariable("SPVIEW50_SERIAL", "040604")
        Dim main As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "DYNOTESTS")
        Directory.CreateDirectory(main)
        ' Two serial entries are written. The one whose serial carries the reported 040604 is the
        ' second, so its certificates CR-2 and CE-2 must be shown, not those of the first entry.
        File.WriteAllLines(Path.Combine(main, "certificados.dat"), {
            "Numero de serie dinamometro: SN:0001", "Certificado rodillo: CR-1", "Certificado electronica: CE-1",
            "Numero de serie dinamometro: SN:040604L", "Certificado rodillo: CR-2", "Certificado electronica: CE-2"})
        ' The dyno type question comes up during start-up, so its "Yes" is set before
        ' StartProgram.
        Answer("Yes")
        Dim f As frmMain = StartProgram()
        WaitFor(Function() f.txtNumSerieDyno.Text <> "", 5, "the serial number")
        WaitFor(Function() Shown.Count = 1, 5, "the dyno type question")
        Check(f.txtNumSerieDyno.Text = "SN:040604L" And f.txtCertRodillo.Text = "CR-2" And f.txtCertElectronica.Text = "CE-2", "serial and its certificates: " & f.txtNumSerieDyno.Text)
        Check(Shown(0) = config.msg(62) And config._dyno_type = config.DYNO_TYPE.SPEED And f.lblDynoName.Text = "Dinamometro velocidad", "Yes switches to the speed profile")
    End Sub

    <Test>
    Sub RunsPassAndFail()
        Dim f As frmMain = StartProgram()
        ' With this switch on, the 3 lost frames are reported in a message, which becomes
        ' Shown(0).
        config._show_missing_frames = 1
        Press(f, Keys.F2)
        StartRun(f, 1300, lost:=3)
        WaitFor(Function() Status() = 9 And f.lblMessage.Text = config.msg(13), 5, "recording")
        Answer("OK", "OK")
        WaitFor(Function() Status() = 2, 15, "the run to stop by itself")
        Check(Shown(0) = "Missing Frames: 3" And test._missing_frames = 3, "lost frames filled")
        Check(test._result_bool And f.txtLegend.Text.Contains(config.msg(20)) And f.txtLegend.ForeColor = Color.Blue, "24.5 km/h passes: " & f.txtLegend.Text)
        Check(Format(test._max_speed, "0.00") = Format(1300 * config.diameter * 0.000188496F, "0.00"), "the top speed the run holds: " & test._max_speed)
        Dim csv As String = test._filename
        Check(File.ReadAllLines(csv).Contains("Result=;1") And File.ReadAllLines(csv).Contains("Missing_Frames=;3"), "autosaved")
        Check(GetSetting(config.app_name, "log", "number_of_tests", "") = "1", "counted")
        config._show_missing_frames = 0
        StartRun(f, 1500)
        Answer("OK")
        ' Shown.Count reaches 3 because the first run showed two messages and the second only one,
        ' with the missing-frames message turned off.
        WaitFor(Function() Status() = 2 And Shown.Count = 3, 20, "the second run")
        Check(Not test._result_bool And f.txtLegend.Text.Contains(config.msg(21)) And f.txtLegend.ForeColor = Color.Red, "28.3 km/h fails: " & f.txtLegend.Text)
        Check(GetSetting(config.app_name, "log", "tests_no_pass", "") = "1" And test._filename <> csv, "counted as failed, saved under the next number")
        Check(Run("tail", "-n 1 " & (test.main_path & "/log/tests.log.csv").Replace("\", "/")).Contains(";" & config.msg(21) & ";"), "log line")
    End Sub

    <Test>
    Sub ManualStops()
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        ' F5 while recording and the message's stop button end the test and save it; the Stop
        ' button and Escape end it without saving.
        Dim stops As New Dictionary(Of String, Action) From {
            {"F5", Sub() Press(f, Keys.F5)}, {"btnStop", Sub() f.btnStop.PerformClick()},
            {"cmdStop", Sub() f.cmdStop.PerformClick()}, {"Escape", Sub() Press(f, Keys.Escape)}}
        For Each [stop] As KeyValuePair(Of String, Action) In stops
            If SPVIEW50.SP_GetTestCount() > 0 And test.changed Then Answer("No")
            DynoRun(1500, 8)
            Press(f, Keys.F5)
            WaitFor(Function() Status() = 9, 8, "recording")
            WaitFor(Function() SPVIEW50.SP_GetTestInfo(0, TD.count) > 60, 5, "samples")
            ' F5 and btnStop save, so their "OK" is set up before the stop. The wait below then
            ' needs test.changed to be the opposite of saved.
            Dim saved As Boolean = [stop].Key = "F5" Or [stop].Key = "btnStop"
            If saved Then Answer("OK")
            [stop].Value.Invoke()
            WaitFor(Function() Status() = 2 And Not test.changed = saved, 3, "the stop by " & [stop].Key)
            Check(SPVIEW50.SP_GetRecCtrl(1) = 0 And SPVIEW50.SP_GetTestSize(0) > 50 And f.txtLegend.Visible And f.cmdStart.Enabled, "stopped and judged: " & [stop].Key & " " & SPVIEW50.SP_GetRecCtrl(1) & " " & SPVIEW50.SP_GetTestSize(0) & " " & f.txtLegend.Visible & " " & f.cmdStart.Enabled)
        Next
        Check(Shown.Count = 3 And f.Visible, "two saves and one question")
    End Sub

    <Test>
    Sub ContinuousModeStartsTheNextTest()
        ' The setting is written before StartProgram so that continuous mode is on from the start.
        SaveSetting(config.app_name, "main", "continuous", "1")
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        StartRun(f, 1300)
        WaitFor(Function() File.Exists(test.work_path & "Test_000001.csv"), 15, "the first run")
        ' After the first run is saved, the next test is armed by itself with report number
        ' 000002, and no message is shown.
        WaitFor(Function() Status() = 5 And f.txtNumInforme.Text = "000002", 3, "the next test armed")
        WaitFor(Function() File.Exists(test.work_path & "Test_000002.csv"), 15, "the second run")
        Check(Shown.Count = 0, "no message in continuous mode")
    End Sub

    <Test>
    Sub OffTimeoutClosesLink()
        Dim f As frmMain = StartProgram()
        WaitFor(Function() config.con_status = config.COM_STAT.DATA, 5, "connected")
        ' One second of idle time is enough to close the link once ClearOffTimer restarts the
        ' count.
        config.time_to_off = 1
        test.ClearOffTimer()
        WaitFor(Function() SPVIEW50.SP_GetChTimeout(48) = 0, 3, "the link closed")
        Check(config.con_status = config.COM_STAT.NORETRY And f.lblVelocidad.Text = "-", "closed after time_to_off")
        ' The timeout is put back before F3, or the reopened link would close again after a
        ' second.
        config.time_to_off = 120
        Press(f, Keys.F3)
        WaitFor(Function() config.con_status = config.COM_STAT.DATA, 5, "F3 reopens it")
    End Sub

    <Test>
    Sub GpsPosition()
        ' Both values must come back unchanged and in the same order, one per line, in the Ctrl+F9
        ' message.
        Environment.SetEnvironmentVariable("SPVIEW50_GPS", "-0.3763;39.4699")
        Dim f As frmMain = StartProgram()
        Answer("OK")
        Press(f, Keys.Control Or Keys.F9)
        Check(Shown(0) = "-0.3763" & vbCrLf & "39.4699", "position: " & Shown(0))
    End Sub
End Module
