' Runs a roller test on the SPVIEW50 graph control and the dial gauges. It records a run, decides
' when the run has ended, judges the result against a speed limit, and saves or loads the run as a
' semicolon-separated CSV with photos beside it and an optional zip archive. Starting a run goes
' StartTest → AddTest → ConfigureAutoStart. CheckStopTest is then polled and calls EndOfTest,
' which trims and repairs the data, sets the result, calls UpdateMaxs and may call SaveTest.
' Loading goes LoadTest → NuevoEnsayo → AddTest → parsing → LoadFotos. The module fields
' (_filename, changed, _result_*, _max_*) are shared by all of these, most calls work on test
' index 0, and config.moi being zero or not switches the views between speed only and power.
Imports System.IO

Module test

    ''' <summary>
    ''' Pass/fail of the current run. EndOfTest sets it from the speed limit and LoadTest from the
    ''' "result" key; it picks the legend colour and is written as Result=1 or 0.
    ''' </summary>
    Public _result_bool As Boolean 'true=OK
    Public _result_txt As String = ""
    ''' <summary>
    ''' Peak speed in displayed speed units, not raw RPM; _max_power below is the peak of the power
    ''' data in W.
    ''' </summary>
    Public _max_speed As Single = 0
    Public _max_power As Single = 0
    ''' <summary>
    ''' Count returned by RepairTest; it is saved and loaded as the Missing_Frames key.
    ''' </summary>
    Public _missing_frames As Integer = 0

    ''' <summary>
    ''' When True, CheckStopTest re-enables tmrNewTest after each end of test and SaveTest skips its
    ''' confirmation box.
    ''' </summary>
    Public _continuous As Boolean = False
    ''' <summary>
    ''' Nonzero makes GenerarEnsayo and EndOfTest save straight to _filename without a dialog.
    ''' </summary>
    Public _autosave As Integer = 1
    ''' <summary>
    ''' Unsaved-data flag; it is written only through SetChanged and read by CheckChanges.
    ''' </summary>
    Public changed As Boolean = False
    ''' <summary>
    ''' Buffer length AddTest uses when it is called with no length or with 0.
    ''' </summary>
    Public MAX_LEN As Integer = 3000
    ''' <summary>
    ''' Full path of the current CSV; "" means no name yet. GetNewFilename, ShowSaveDialog and
    ''' LoadTest set it; RemoveAllTests and NuevoEnsayo clear it.
    ''' </summary>
    Public _filename As String = ""
    Public _dyno_serial_number As String = ""

    Public Const THRESHOLD As Integer = 100

    ''' <summary>
    ''' Deadline in DateAndTime.Timer seconds; ClearOffTimer moves it forward and GetOffTimeout
    ''' compares against it.
    ''' </summary>
    Private _offtimer As Single
    Private velocidad_maxima_leida As Single
    ''' <summary>
    ''' Seconds CheckStopTest waits, while speed stays under its tracked maximum plus 100, before it
    ''' ends the run.
    ''' </summary>
    Private Const STOP_TIMER_VAL As Single = 3

    ''' <summary>
    ''' Reassigned in SetupGraph from config.moi, so this initial value holds only until SetupGraph
    ''' has run.
    ''' </summary>
    Public DEF_MODE As SPVIEW50.GM = SPVIEW50.GM.MODE_SPEED

    Public main_path As String 'carpeta del progrma
    Public work_path As String 'carpeta del trabajo (misma del programa)

    Dim unit_speed As String = "Km/h"

    ''' <summary>
    ''' With config.moi = 0 the TGRD view runs in time mode, with axis "T" and only the RPM data
    ''' scaled to speed; otherwise it runs in speed mode with power and custom2 on group 2.
    ''' </summary>
    Public Sub SetupGraph()
        DEF_MODE = IIf(config.moi = 0, SPVIEW50.GM.MODE_TIME, SPVIEW50.GM.MODE_SPEED)
        SPVIEW50.SP_SetMode(DEF_MODE)
        If config.moi = 0 Then
            SPVIEW50.SP_SetXnameC("T")
        Else
            SPVIEW50.SP_SetXnameC(unit_speed)
        End If
        SPVIEW50.SP_SetViewOpt(VIEW.MAIN, CF.bkg_color, DARK_GREEN, "")
        SPVIEW50.SP_SetViewOpt(VIEW.MAIN, CF.grid_color, DARK_GREEN, "")

        If config.moi = 0 Then
            ' Zero-inertia branch: the RPM data is drawn red and multiplied by diameter *
            ' RPM_TO_KMH_CT, the same factor the rest of the module uses to turn RPM into shown
            ' speed.
            SPVIEW50.SP_SetCh(TGRD, CD.RPM, CI.color, RGB(255, 0, 0))
            SPVIEW50.SP_SetCh(TGRD, CD.RPM, CI.minzv, config.MIN_SPEED_GRD)
            SPVIEW50.SP_SetCh(TGRD, CD.RPM, CI.group, 2)
            SPVIEW50.SP_SetCh(TGRD, CD.RPM, CI.graph_scale, config.diameter * config.RPM_TO_KMH_CT)
            SPVIEW50.SP_SetChName(TGRD, CD.RPM, config.msg(7) & " (" & "Km/h" & ")")
            SPVIEW50.SP_SetViewOpt(VIEW.MAIN, CF.skip_bp, 2, "")
        Else
            ' Inertia branch: power and custom2 share MIN_POWER as their floor so both plots start
            ' from the same level.
            SPVIEW50.SP_SetCh(TGRD, CD.RPM, CI.minzv, config.MAX_ROLLER_GRD)
            SPVIEW50.SP_SetCh(TGRD, CD.RPM, CI.color, DARK_GREEN)
            SPVIEW50.SP_SetChName(TGRD, CD.RPM, unit_speed)
            SPVIEW50.SP_SetCh(TGRD, CD.power, CI.color, RED)
            SPVIEW50.SP_SetCh(TGRD, CD.power, CI.minzv, config.MIN_POWER)
            SPVIEW50.SP_SetCh(TGRD, CD.power, CI.group, 2)
            SPVIEW50.SP_SetChName(TGRD, CD.power, config.msg(5) & " (" & "W" & ")")
            SPVIEW50.SP_SetCh(TGRD, CD.custom2, CI.color, MAGENTA)
            SPVIEW50.SP_SetCh(TGRD, CD.custom2, CI.minzv, config.MIN_POWER)
            SPVIEW50.SP_SetCh(TGRD, CD.custom2, CI.group, 2)
            SPVIEW50.SP_SetViewOpt(VIEW.MAIN, CF.skip_bp, 1, "")
        End If
        ' Visibility is set here and again after the removal loop, so the ids that are kept end up
        ' with the final settings.
        CanalesVisibles(TGRD)

        SPVIEW50.SP_SetViewOpt(VIEW.MAIN, CF.Md_bkg_color, WHITE, "") 'mid backgroud que al principio o al final del grafico que no toma datos
        SPVIEW50.SP_SetViewOpt(VIEW.MAIN, CF.Md_ch_amp, 1, "") 'amplitud de la reduccion de la velocidad en la zona sin datos

        SPVIEW50.SP_SetMode(DEF_MODE)
        SPVIEW50.SP_SetTestInfo(TGRD, TD.pulse_dist, config.diameter * config.RPM_TO_KMH_CT, "")
        'clear all data from all tests
        Dim c As Short
        ' Removes every id from 0 to 255 on TGRD except the five listed, so data left from an
        ' earlier setup does not stay on the view.
        For c = 0 To 255
            If c <> CD.accel And c <> CD.RPM And c <> CD.power And c <> CD.custom2 And c <> CD.EST_RPM Then SPVIEW50.SP_RemoveCh(TGRD, c)
        Next

        SPVIEW50.SP_SetViewOpt(VIEW.MAIN, CF.bkg_img, 0, "2") 'tipo de representacion del dibujo de fondo: imagen=0, color=1(area de medicion, mode==2 o limites en mode==3)
        CanalesVisibles(TGRD)

        ' In BLE direct mode with close_often set, the port is closed once setup is done;
        ' StartTest reopens the link through comms.CheckConnection.
        If config.port = COMM_BLE_DIRECT And config.close_often Then comms.myClose() 'close port when using this com mode
        frmMain.lblDynoName.Text = config.dyno_profile_name
        frmMain.lblDynoName.Visible = True
    End Sub

    ''' <summary>
    ''' Gauge 0 on picRPM always shows speed up to MAX_SPEED_GRD; gauge 1 on picPot is set up only
    ''' when config.moi &gt; 0, and otherwise its picture is hidden. Gauge names are applied last
    ''' through UpdateGaugesNames.
    ''' </summary>
    Public Sub SetupGauges()
        Dim pic As System.Windows.Forms.PictureBox
        pic = frmMain.picRPM
        DD_Set_HWND(0, pic.Handle, ControlEnum.GT_GAUGE)
        pic.Visible = True
        pic.Left = 0
        DD_Set_Prop(0, DialProp.DP_RANGE, config.MAX_SPEED_GRD)
        DD_Set_Prop(0, DialProp.DP_STYLE, GaugeStyle.GS_WHITE)
        DD_Set_Prop(0, DialProp.DP_BORDER, 1)
        pic = Nothing
        pic = frmMain.picPot
        If config.moi > 0 Then
            DD_Set_HWND(1, pic.Handle, ControlEnum.GT_GAUGE)
            pic.Visible = True
            pic.Left = 0
            DD_Set_Prop(1, DialProp.DP_RANGE, config.MAX_POT_GRD)
            DD_Set_Prop(1, DialProp.DP_STYLE, GaugeStyle.GS_WHITE)
            DD_Set_Prop(1, DialProp.DP_BORDER, 1)
        Else
            pic.Visible = False
        End If
        pic = Nothing
        config.UpdateGaugesNames()
    End Sub

    ''' <summary>
    ''' Accel is always hidden and unfiltered; with config.moi &gt; 0 power is shown and RPM hidden,
    ''' with 0 only RPM is shown; the custom ids are always hidden. Callers pass 0 for the recorded
    ''' test and TGRD for the view.
    ''' </summary>
    Public Sub CanalesVisibles(ByVal test As Integer)
        SPVIEW50.SP_SetCh(test, CD.accel, CI.visible, 0)
        SPVIEW50.SP_SetCh(test, CD.accel, CI.filter, 0)

        If config.moi > 0 Then
            SPVIEW50.SP_SetCh(test, CD.RPM, CI.visible, 0)
            SPVIEW50.SP_SetCh(test, CD.energy, CI.visible, 0)
            SPVIEW50.SP_SetCh(test, CD.power, CI.visible, 1)
        Else
            SPVIEW50.SP_SetCh(test, CD.RPM, CI.visible, 1)
            SPVIEW50.SP_SetCh(test, CD.energy, CI.visible, 0)
            SPVIEW50.SP_SetCh(test, CD.power, CI.visible, 0)
        End If
        SPVIEW50.SP_SetCh(test, CD.custom1, CI.visible, 0)
        SPVIEW50.SP_SetCh(test, CD.custom2, CI.visible, 0)
        SPVIEW50.SP_SetCh(test, CD.custom8, CI.visible, 0)
        SPVIEW50.SP_SetCh(test, CD.custom15, CI.visible, 0)

        If config.moi > 0 Then
            SPVIEW50.SP_SetViewOpt(VIEW.MAIN, CF.bkg_img, 0, "2") 'tipo de representacion del dibujo de fondo (imagen/color/blanco)
        Else
            SPVIEW50.SP_SetViewOpt(VIEW.MAIN, CF.bkg_img, 0, "0") 'tipo de representacion del dibujo de fondo (imagen/color/blanco)
        End If

    End Sub

    ''' <summary>
    ''' The start conditions (any change, id 1, threshold config.START_RPM, expanding range, no stop
    ''' detection) are all set before status goes to WM.START, so recording begins under them.
    ''' </summary>
    Public Sub ConfigureAutoStart()
        'start/stop recording conditions
        SPVIEW50.SP_SetRecCtrl(RC.autostart, 2)  '0=disabled, 1=start with cursor 0, 2=start with any change
        SPVIEW50.SP_SetRecCtrl(RC.start_chan, 1) 'channel id to start recording (if start_condition>0)
        SPVIEW50.SP_SetRecCtrl(RC.start_zv, config.START_RPM) 'threshold
        SPVIEW50.SP_SetRecCtrl(RC.auto_range, 1) '0=normal range (only limit at end of circular buffer), 1=range expands automatically
        SPVIEW50.SP_SetRecCtrl(RC.stop_type, 0) 'stop detection, 0=disabled, 1=to stop, 2=to stop and cut off end of size
        SPVIEW50.SP_SetRecCtrl(RC.status, WM.START) 'start recording
    End Sub

    ''' <summary>
    ''' Appends a test buffer of len samples, or MAX_LEN (3000) when len is 0, then configures index
    ''' 0. StartTest and LoadTest call it after every test has been removed.
    ''' </summary>
    Public Sub AddTest(Optional ByVal len As Long = 0)
        If len = 0 Then len = MAX_LEN
        SPVIEW50.SP_AddTest(len)
        SPVIEW50.SP_AddCh(0, CD.accel, "Accel", -1)
        Dim namer As String = "                "
        SPVIEW50.SP_GetCh(0, CD.accel, CI.name, namer)
        SPVIEW50.SP_AddCh(0, CD.RPM, config.msg(7) & " (" & unit_speed & ")", -1)
        SPVIEW50.SP_AddCh(0, CD.power, config.msg(5) & " (" & "W" & ")", -1)
        SPVIEW50.SP_SetCh(0, CD.RPM, CI.minzv, config.MAX_ROLLER_GRD)
        ' The graph scale turns RPM into speed only in the zero-inertia layout, matching
        ' SetupGraph.
        If config.moi = 0 Then SPVIEW50.SP_SetCh(0, CD.RPM, CI.graph_scale, config.diameter * config.RPM_TO_KMH_CT)
        SPVIEW50.SP_SetTestInfo(0, TD.pulse_dist, config.diameter * config.RPM_TO_KMH_CT, "") 'mm/pulso
        SPVIEW50.SP_SetTestInfo(0, TD.moi, config.moi, "") 'inercia  (kgm2)
        SPVIEW50.SP_SetTestInfo(0, TD.PPR, config.PPR, "")
        SPVIEW50.SP_SetCh(0, CD.accel, CI.filter, 15) 'supresion de muestras en blanco
        ' custom15 holds a per-sample counter that RepairTest reads to find gaps.
        SPVIEW50.SP_AddCh(0, CD.custom15, "samples", -1)
        SPVIEW50.SP_SetTestInfo(0, TD.sampling_freq, 12, "") 'pulsos/seg
        ' A freshly added test counts as unsaved.
        SetChanged(True)
        frmMain.picGraphs.Refresh()
        CanalesVisibles(0)
    End Sub

    ''' <summary>
    ''' Builds a synthetic run in test 0 and then goes through the same steps as a real end of test:
    ''' power calculation, maxima, refresh and optional autosave.
    ''' </summary>
    Public Sub GenerarEnsayo()
        Dim size As Integer = 900
        Dim i As Integer
        AddTest(size)
        Dim v, vv, inc As Single
        vv = 900
        inc = 1.002

        ' The loop runs 0..size inclusive, so 901 samples are written while TD.count is set to
        ' 900.
        For i = 0 To size
            ' For i < 700, accel = (i/3)/(i*4/1000) = 1/0.012 ≈ 83.3 for every i. From 700 on, v
            ' is multiplied by inc, which itself shrinks by 0.9998 each step. i = 0 is given 0 so
            ' that nothing is divided by zero.
            If i < 700 Then
                v = i / 3
            Else
                v = v * inc
                inc = inc * 0.9998
            End If
            SPVIEW50.SP_SetDataMatrix(0, i, CD.RPM, vv)
            SPVIEW50.SP_SetDataMatrix(0, i, CD.accel, IIf(i > 0, v / (i * 4 / 1000), 0))
            ' RPM starts at 900 and grows 0.2% per sample while inc is 1.002. 900 * 1.002^700 ≈
            ' 3644 at sample 700, and after that the growth slows as inc decays.
            vv = vv * inc
        Next

        SPVIEW50.SP_SetTestInfo(0, TD.count, size, "")   'tamaño a visualizar
        SPVIEW50.SP_SetCh(0, CD.RPM, CI.pos, size)
        SPVIEW50.SP_SetCh(0, CD.RPM, CI.graph_offset, 0)
        SPVIEW50.SP_SetCh(0, CD.RPM, CI.graph_scale, config.diameter * config.RPM_TO_KMH_CT)
        SPVIEW50.SP_SetCh(0, CD.accel, CI.pos, size)
        SPVIEW50.SP_SetCh(0, CD.power, CI.pos, size)
        SPVIEW50.SP_HPcalculate(0, 1)    'calculo de la potencia con el true!
        SPVIEW50.SP_SetTestInfo(0, TD.pulse_dist, config.diameter * config.RPM_TO_KMH_CT, "")
        CanalesVisibles(0)
        SPVIEW50.SP_SetViewOpt(VIEW.MAIN, CF.bkg_img, 0, "2") 'tipo de representacion del dibujo de fondo (imagen/color/blanco)
        ' Maxima are read only after HPcalculate has filled the power data, because UpdateMaxs
        ' takes the power peak.
        UpdateMaxs()
        SPVIEW50.SP_Refresh()
        SetChanged(True)
        EnablePicButtons(True)
        ' With no name yet, the autosave uses the Test_<number>.csv name in work_path.
        If _autosave <> 0 Then
            If _filename = "" Then GetNewFilename()
            SaveTest(0, _filename)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the legend and printer state from test 0. With no test loaded it clears the maxima
    ''' and sets the result back to OK.
    ''' </summary>
    Public Sub UpdateMaxs()
        SPVIEW50.SP_SetChName(TGRD, CD.power, config.msg(5) & " (" & "W" & ")")
        If SPVIEW50.SP_GetTestCount = 0 Then
            _max_speed = 0
            _max_power = 0
            frmMain.txtLegend.Visible = False
            frmMain.txtLegend.Text = ""
            frmMain.cmdPrinter.Enabled = False
            _result_bool = True ' = true
            _result_txt = ""
        Else
            Dim test As Integer = 0
            _max_speed = SPVIEW50.SP_GetCh(test, CD.RPM, CI.peak, "") * config.diameter * config.RPM_TO_KMH_CT
            ' For the SPEED dyno type the peak is replaced by the stable maximum; otherwise the
            ' RPM peak is copied into CI.water.
            If config._dyno_type = config.DYNO_TYPE.SPEED Then ' solo para zonas sin sensor de velocidad, el resto usa _read_rpm()
                _max_speed = calcular_velocidad_maxima_estable(test)
            Else
                SPVIEW50.SP_SetCh(test, CD.RPM, SPVIEW50.CI.water, SPVIEW50.SP_GetCh(test, CD.RPM, SPVIEW50.CI.peak, ""))
            End If
            _max_power = SPVIEW50.SP_GetCh(test, CD.power, CI.peak, "")
            ' The legend has a speed line, a power line only when config.moi > 0, and a result
            ' line. It reads _result_txt, so UpdateResultTxt has to run before this, as it does in
            ' EndOfTest.
            Dim lab As String = config.msg(7) & ": " & Format(_max_speed, "0.0") & " " & unit_speed & vbCrLf & IIf(config.moi > 0, config.msg(5) & ": " & Format(_max_power, "0") & " W" & vbCrLf, "") & config.msg(19) & ": " & _result_txt
            ' A speed above MAX_DYNO_SPEED adds the msg(28) line under the result.
            If _max_speed > config.MAX_DYNO_SPEED Then lab &= vbCrLf & config.msg(28)
            With frmMain.txtLegend
                .Text = lab
                ' Blue for a pass, red for a fail.
                .ForeColor = IIf(_result_bool, Color.Blue, Color.Red)
                .Visible = True
                UpdateLegendPosition()
            End With
            frmMain.cmdPrinter.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Pixel offsets from picGraphs: bottom-left in the zero-inertia layout, top-left with inertia.
    ''' </summary>
    Public Sub UpdateLegendPosition()
        With frmMain.txtLegend
            If config.moi = 0 Then
                .Left = frmMain.picGraphs.Left + 330
                .Top = frmMain.picGraphs.Bottom - 200
            Else
                .Left = frmMain.picGraphs.Left + 65
                .Top = frmMain.picGraphs.Top + 110
            End If

        End With
    End Sub

    ''' <summary>
    ''' True means the caller may go on and discard the current test. False comes from Cancel or
    ''' from a save that failed.
    ''' </summary>
    Public Function CheckChanges() As Boolean
        If SPVIEW50.SP_GetTestCount() = 0 Then Return True
        ' In zip mode a CSV that exists with no zip next to it is treated as unsaved, so the user
        ' is asked again.
        If config._create_zip_files <> 0 Then
            If _filename = "" Then Return True
            Dim filezip As String = RemoveExt(_filename) & ".zip"
            If Dir(_filename, FileAttribute.Normal) <> "" And Dir(filezip, FileAttribute.Normal) = "" Then
                SetChanged(True)
            End If
        End If
        If changed = False Then Return True
        Dim response As Long = MsgBox(Replace(config.msg(11), "%1", _filename), MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel)
        If response = vbCancel Then Return False
        ' Yes saves to _filename; an empty name opens the save dialog inside SaveTest. No falls
        ' through to True without saving.
        If response = vbYes Then If Not SaveTest(0, _filename) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Acts only in zip mode. For C:\w\Test_000012.csv the base is Test_000012: photos matching
    ''' Test_000012*.jpg always go, and every other Test_000012*.* file goes only once
    ''' Test_000012.zip exists.
    ''' </summary>
    Public Sub DeleteTempFiles(ByVal filename As String)
        If config._create_zip_files = 0 Then
        Else
            If filename = "" Then Exit Sub
            filename = RemoveExt(filename) & ".zip"
            DeleteFilesbyExt(filename, "*.jpg")
            If Dir(filename, FileAttribute.Normal) = "" Then Exit Sub
            DeleteFilesbyExt(filename, "*.*")
        End If
    End Sub

    ''' <summary>
    ''' The folder comes from the file's path, or work_path when there is none; the pattern is the
    ''' bare name plus ext, for example "Test_000012" &amp; "*.jpg".
    ''' </summary>
    Private Sub DeleteFilesbyExt(ByVal filename As String, ByVal ext As String)
        Dim subdir As String = GetLocalPath(filename)
        If subdir = "" Then subdir = work_path
        filename = System.IO.Path.GetFileNameWithoutExtension(GetOnlyName(filename)) & ext
        For Each filepath As String In Directory.GetFiles(subdir, filename)
            ' The archive itself is always kept.
            If GetExt(filepath) <> ".zip" Then File.Delete(filepath)
        Next
    End Sub

    ''' <summary>
    ''' Removes index 0 until none is left. The temp files are deleted before _filename is cleared
    ''' because DeleteTempFiles needs the old name.
    ''' </summary>
    Private Sub RemoveAllTests()
        While SPVIEW50.SP_GetTestCount() > 0
            SPVIEW50.SP_RemoveTest(0)
        End While
        SPVIEW50.SP_Refresh()
        SetChanged(False)
        DeleteTempFiles(_filename)
        _filename = ""
    End Sub

    ''' <summary>
    ''' Resets the form for a new run. It stops at once if CheckChanges returns False, leaving the
    ''' current test and fields as they are.
    ''' </summary>
    Public Sub NuevoEnsayo()
        ClearOffTimer()
        If CheckChanges() = False Then Exit Sub
        _max_speed = 0
        _max_power = 0
        _missing_frames = 0
        SetChanged(False)
        ' A zero timeout from SP_GetChTimeout for RPM is the case that sends the config.MAC line
        ' to the port before the tests are removed.
        Dim tout As Long = SPVIEW50.SP_GetChTimeout(CD.RPM)
        If tout = 0 Then SPVIEW50.SP_PortOutput("AT+CON" & config.MAC)
        RemoveAllTests()
        frmMain.picGraphs.Refresh()
        UpdateMaxs()
        _result_txt = ""
        _result_bool = True

        ' cargando is set around the field resets and cleared once they are done.
        With frmMain
            .cargando = True
            HideMessage()
            ' All MAX_FOTOS picture boxes are emptied; LoadFotos fills only the ones that have a
            ' file.
            For c As Integer = 1 To config.MAX_FOTOS
                .GetFoto(c).Image = Nothing
            Next
            .fraDatos.Enabled = True
            .txtNumInforme.Text = GetNumInforme()
            .txtFecha.Text = CStr(Date.Today) & "  " & CStr(TimeOfDay)
            .txtDni.Text = ""
            .cmbMarca.Text = ""
            .cmbModelo.Text = ""
            .txtNumSerieVMP.Text = ""
            .txtAgente.Text = ""
            .txtObservaciones.Text = ""

            .cmdStart.Enabled = True
            EnablePicButtons(False)

            _filename = ""
            _dyno_serial_number = ""
            .fraDatos.AutoScrollPosition = New Point(0, 0)
            .txtNumSerieDyno.Text = ""
            .txtCertRodillo.Text = ""
            .txtCertElectronica.Text = ""

            .cargando = False
        End With
    End Sub

    ''' <summary>
    ''' Fills only empty fields: the dyno serial from the last one stored in config, and the
    ''' certificates when config holds them.
    ''' </summary>
    Public Sub CheckDefaults()
        If _dyno_serial_number = "" Then _dyno_serial_number = config._ultimo_sn
        If frmMain.txtNumSerieDyno.Text = "" Then frmMain.txtNumSerieDyno.Text = _dyno_serial_number

        If config._certificado_rodillo <> "" Then frmMain.txtCertRodillo.Text = config._certificado_rodillo
        If config._certificado_electronica <> "" Then frmMain.txtCertElectronica.Text = config._certificado_electronica

    End Sub

    ''' <summary>
    ''' The camera button and the four photo delete buttons share one state.
    ''' </summary>
    Public Sub EnablePicButtons(ByVal new_state As Boolean)
        With frmMain
            .btnCamara.Enabled = new_state
            .cmdDelete1.Enabled = new_state
            .cmdDelete2.Enabled = new_state
            .cmdDelete3.Enabled = new_state
            .cmdDelete4.Enabled = new_state

        End With
    End Sub

    ''' <summary>
    ''' Zero-padded to six digits: 12 gives "000012".
    ''' </summary>
    Private Function GetNumInforme() As String
        Return Format(config.num_informe, "000000")
    End Function

    ''' <summary>
    ''' The counter is persisted at once with SaveSetting, so the next number survives a restart.
    ''' </summary>
    Public Sub IncNumInforme()
        config.num_informe += 1
        SaveSetting(config.app_name, "main", "num_informe", config.num_informe)
    End Sub

    ''' <summary>
    ''' Walks back from the last sample while power is &lt;= 0. With 400 samples whose last 30 have
    ''' zero power, index 399 steps back to 369 and the size becomes 370. If the walk reaches 50,
    ''' the size is left unchanged.
    ''' </summary>
    Private Sub CutEndOfTest(ByVal test As Short)
        Dim size As Long
        size = SPVIEW50.SP_GetTestInfo(0, TD.size, "") - 1 ' the last sample's index
        While size > 50 And SPVIEW50.SP_GetDataMatrix(test, size, CD.power) <= 0
            size -= 1
        End While
        If size > 50 Then
            SPVIEW50.SP_SetTestSize(test, size + 1) 'ajustar fin del ensayo sin cabeceo
            frmMain.picGraphs.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Polled while recording. t_out and max_RPM are Static, so they keep their values between
    ''' calls and are reset only while the test holds fewer than 100 samples.
    ''' </summary>
    Public Sub CheckStopTest()    'call this at the end of the data collection process
        Static t_out As Single = 0
        Static max_RPM As Single = 0
        Dim last_rpm As Single
        Dim rpm_length As Long
        Dim earlier_rpm As Single

        Const SAMPLES As Integer = 50 'samples to check
        Const SAMPLE_INCS As Single = 100 ' 100 RPM

        ' Under 100 samples the stop check is not armed, and both statics restart for the next
        ' run.
        rpm_length = SPVIEW50.SP_GetTestInfo(0, TD.count, "")
        If rpm_length < 100 Then
            t_out = 0
            max_RPM = 0
        Else
            earlier_rpm = SPVIEW50.SP_GetDataMatrix(0, rpm_length - SAMPLES, CD.RPM)
            last_rpm = SPVIEW50.SP_GetDataMatrix(0, rpm_length - 1, CD.RPM)
            ' The tracked maximum follows the sample 50 places back, so a short spike in the
            ' newest samples does not raise it.
            If earlier_rpm > max_RPM Then max_RPM = earlier_rpm
            'si la velocidad es inferio a un umbral
            If last_rpm < (max_RPM + SAMPLE_INCS) Then
                'primera ez
                If t_out = 0 Then t_out = DateAndTime.Timer + STOP_TIMER_VAL

                ' Example: with max_RPM at 1000, a last value of 1050 (< 1100) arms a 3 s deadline
                ' and the test ends once it has passed. A value of 1150 goes to the Else branch,
                ' clears the deadline and raises max_RPM to 1150.
                If DateAndTime.Timer > t_out Then
                    EndOfTest(0)
                    ' In continuous mode tmrNewTest is re-enabled after each end.
                    If _continuous Then frmMain.tmrNewTest.Enabled = True
                End If
            Else
                If last_rpm > max_RPM Then
                    t_out = 0
                    max_RPM = last_rpm
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' CheckCurDir takes its argument ByRef, so main_path and work_path themselves gain a trailing
    ''' "\". The result looks like work_path &amp; "Test_000012.csv".
    ''' </summary>
    Public Sub GetNewFilename()
        CheckCurDir(main_path)
        CheckCurDir(work_path)
        _filename = work_path & "Test_" & frmMain.txtNumInforme.Text & ".csv"
    End Sub

    ''' <summary>
    ''' Two cases. When not recording it prepares a fresh test, sends "R" and arms autostart. When
    ''' recording is already on, it switches to manual record.
    ''' </summary>
    Public Sub StartTest()
        If SPVIEW50.SP_GetRecCtrl(RC.status) < WM.START Then 'not recording
            ' A cancelled save question stops the start and keeps the current test.
            If CheckChanges() = False Then Exit Sub
            RemoveAllTests()
        End If
        ' A disabled data frame leads to a full reset through NuevoEnsayo before the report number
        ' and name are taken.
        If frmMain.fraDatos.Enabled = False Then NuevoEnsayo() 'borra el display
        With frmMain.txtNumInforme
            .Text = GetNumInforme()
            .Refresh()
        End With
        GetNewFilename()
        CheckDefaults()
        _dyno_serial_number = frmMain.txtNumSerieDyno.Text
        ClearOffTimer()
        ' The status is read again after the resets above; RemoveAllTests runs a second time, so
        ' AddTest always starts from zero tests in this branch.
        If SPVIEW50.SP_GetRecCtrl(RC.status) < WM.START Then
            frmMain.cmdStop.Enabled = True
            RemoveAllTests()
            If SPVIEW50.SP_GetTestCount() = 0 Then
                UpdateMaxs()
                AddTest()
                SPVIEW50.SP_Process(0, -1) 'to resize buffer
                CanalesVisibles(0)
                CanalesVisibles(TGRD)
            End If
            comms.CheckConnection()
            frmMain.btnStop.Visible = True
            ShowMessage(config.msg(12))
            ' A negative result from SP_PortOutput marks the link as disconnected, but autostart
            ' is still configured below.
            If SPVIEW50.SP_PortOutput("R") < 0 Then
                config.con_status = config.COM_STAT.DISC
                config.UpdateConStatus()
            End If
            ConfigureAutoStart()
        Else
            SPVIEW50.SP_SetRecCtrl(RC.manual_condition, 1) 'manual record stop
            SPVIEW50.SP_SetRecCtrl(RC.status, WM.RECORD)
            ShowMessage(config.msg(13))
        End If
    End Sub

    ''' <summary>
    ''' Ends the run in test: bumps the report number, trims and repairs the data, sets pass/fail
    ''' and legend, logs, and autosaves unless cancel is True.
    ''' </summary>
    Public Sub EndOfTest(ByVal test As Short, Optional ByVal cancel As Boolean = False)
        ' The number is incremented before saving, so the saved file keeps the number already
        ' shown in txtNumInforme while the counter moves to the next one.
        IncNumInforme()
        Dim size As Integer
        size = SPVIEW50.SP_GetTestInfo(0, TD.count, "")
        ' The test is cut to the recorded count before trimming and repair, so both work only on
        ' real samples.
        SPVIEW50.SP_SetTestSize(test, size)
        SPVIEW50.SP_SetRecCtrl(RC.manual_condition, 0)
        SPVIEW50.SP_SetRecCtrl(RC.status, WM.GAUGES)
        frmMain.cmdNew.Enabled = True
        frmMain.cmdStart.Enabled = True
        frmMain.cmdStop.Enabled = False
        EnablePicButtons(True)
        HideMessage()
        CutEndOfTest(0)
        ' RepairTest may insert samples and grow the test, so it runs after CutEndOfTest, and
        ' power is recalculated only when something was inserted.
        _missing_frames = RepairTest(0)
        If _missing_frames > 0 Then
            SPVIEW50.SP_HPcalculate(0, 1) 'recalculate power
            SPVIEW50.SP_Refresh()
            If config._show_missing_frames Then MsgBox("Missing Frames: " & _missing_frames, MsgBoxStyle.Information)
        End If
        'report speed check (speed property must be set correctly)
        velocidad_maxima_leida = SPVIEW50.SP_GetCh(test, CD.RPM, CI.peak, "") * config.diameter * config.RPM_TO_KMH_CT
        If config._dyno_type = config.DYNO_TYPE.SPEED Then ' solo para zonas sin sensor de velocidad, el resto usa _read_rpm()
            velocidad_maxima_leida = calcular_velocidad_maxima_estable(test)
        End If
        ' Strictly below max_velocidad_permitida passes; equal fails.
        _result_bool = velocidad_maxima_leida < config.max_velocidad_permitida
        UpdateResultTxt()
        ' UpdateResultTxt runs first so the legend shows the new result text.
        UpdateMaxs()
        config.Datalog_do()
        SPVIEW50.SP_Refresh()
        If config.port = COMM_BLE_DIRECT And config.close_often Then comms.myClose() 'close port when using this com mode

        ' size is reused to hold the PID non-response count, which goes into the msg(30) text
        ' before its line break.
        size = SPVIEW50.SP_GetTestInfo(test, TD.PID_not_responding_times, "")
        If size > 0 Then MsgBox(Replace(config.msg(30), vbCrLf, " (" & size & ")" & vbCrLf), MsgBoxStyle.Exclamation)

        If _autosave And Not cancel Then
            If _filename = "" Then GetNewFilename()
            SaveTest(0, _filename)
        End If
    End Sub

    ''' <summary>
    ''' Scans every RPM sample converted to speed units and returns the highest stable speed. A new
    ''' peak is taken only after 50 consecutive samples above the current maximum, each no more than
    ''' 0.2 below the previous one.
    ''' </summary>
    Public Function calcular_velocidad_maxima_estable(ByVal test As Integer) As Single
        Dim longitud As Long = SPVIEW50.SP_GetTestSize(test)
        Dim maximo As Single = 0
        Dim actual As Single = 0
        Dim contador As Integer = 0
        For i As Long = 0 To longitud - 1
            Dim valor As Single = SPVIEW50.SP_GetDataMatrixF(test, i, CD.RPM) * config.diameter * config.RPM_TO_KMH_CT
            ' The first sample sets maximo; because it is not greater than itself, contador stays
            ' 0.
            If i = 0 Then maximo = valor : actual = valor
            ' Example with maximo 20: 20.5 then 20.4 keeps counting (20.4 ≥ 20.3), 20.2 after 20.5
            ' restarts at 1, and any value ≤ 20 resets to 0. On the 50th count maximo becomes that
            ' sample, which need not be the highest one in the run.
            If valor > maximo Then
                'comprueba si el nuevo valor es estable para distinguir la velocidad real del deslizamiento
                If valor >= actual - 0.2F Then
                    actual = valor
                    contador += 1
                    If contador >= 50 Then maximo = actual
                Else
                    actual = valor
                    contador = 1
                End If
            Else
                actual = maximo
                contador = 0
            End If
        Next
        ' The stable peak is written back as RPM by dividing by the same factor, so later peak
        ' reads such as UpdateMaxs use it.
        SPVIEW50.SP_SetCh(test, CD.RPM, CI.peak, maximo / (config.diameter * config.RPM_TO_KMH_CT))
        SPVIEW50.SP_Refresh()
        frmMain.picGraphs.Refresh()
        Return maximo
    End Function

    Private Sub UpdateResultTxt()
        _result_txt = IIf(_result_bool, config.msg(20), config.msg(21)) ' "OK / FAIL"
    End Sub

    ''' <summary>
    ''' Lets the user pick a new name, copies the photos to it, saves there, then deletes the old
    ''' name's temp files; Cancel leaves everything as it was.
    ''' </summary>
    Public Sub SaveFileAs()
        If config.port = COMM_BLE_DIRECT And config.close_often Then comms.myClose() 'close port when using this com mode
        Dim old_file As String = _filename
        If ShowSaveDialog() = False Then Exit Sub

        ' Paths are compared with folder ("/" as "\") and ignoring case; photos are copied to the
        ' new name or folder before the old files are deleted below.
        If LCase(Replace(old_file, "/", "\")) <> LCase(Replace(_filename, "/", "\")) Then
            For c As Integer = 1 To config.MAX_FOTOS
                ' Photo names: the first is <base>.jpg and later ones are <base>_2.jpg,
                ' <base>_3.jpg and so on, the same scheme LoadFotos reads.
                Dim oldfoto As String = RemoveExt(old_file) & IIf(c > 1, "_" & c, "") & ".jpg"

                If Dir(oldfoto, FileAttribute.Normal) <> "" Then
                    Dim newfoto As String = RemoveExt(_filename) & IIf(c > 1, "_" & c, "") & ".jpg"
                    FileCopy(oldfoto, newfoto)
                End If
            Next
        End If
        SaveTest(0, _filename)
        ' Old files are deleted only after the new save, and only in zip mode through
        ' DeleteTempFiles.
        If LCase(old_file) <> LCase(_filename) Then DeleteTempFiles(old_file)
    End Sub

    ''' <summary>
    ''' Builds the folder part as each piece config.parse returns plus "\". The loop ends only once
    ''' no "\" is left in fullfilename, and that remainder is the name GetOnlyName returns.
    ''' </summary>
    Private Function GetLocalPath(ByVal fullfilename As String) As String
        GetLocalPath = ""
        fullfilename = Replace(fullfilename, "/", "\") ' a file dialog here gives "/" paths
        While InStr(fullfilename, "\") <> 0
            GetLocalPath = GetLocalPath & config.parse(fullfilename, "\") & "\"
        End While
        Return GetLocalPath
    End Function

    ''' <summary>
    ''' Same loop as GetLocalPath, but it keeps the last piece instead of the folder.
    ''' </summary>
    Private Function GetOnlyName(ByVal fullfilename As String) As String
        ' Obtener el Name.ext de un filename (path\name.ext) 
        fullfilename = Replace(fullfilename, "/", "\")
        While InStr(fullfilename, "\") <> 0
            config.parse(fullfilename, "\")
        End While
        Return fullfilename
    End Function

    ''' <summary>
    ''' Only .zip names are expanded. The archive's files are extracted into its own folder, and
    ''' filename (ByRef) becomes &lt;folder&gt;&lt;base&gt;.csv, which LoadTest then opens; the
    ''' archive has to hold a CSV with its own base name.
    ''' </summary>
    Private Sub ExpandZIP(ByRef filename As String)
        If GetExt(filename) <> ".zip" Then Exit Sub
        Dim subdir As String
        Dim extractedfilename As String = GetOnlyName(filename)
        subdir = GetLocalPath(filename) 'get path from ..\new_b\1.csv
        CheckCurDir(subdir)
        ' The extractor is given the bare file name, so the process working directory is changed
        ' to the archive's folder first, and it stays changed afterwards.
        ChDir(subdir)
        Dim myproc As System.Diagnostics.Process
        Dim mystart As New System.Diagnostics.ProcessStartInfo
        mystart.FileName = config.appdir & "\7z.exe"
        mystart.Arguments = "e """ & extractedfilename & """ -y"
        mystart.WindowStyle = ProcessWindowStyle.Hidden
        mystart.CreateNoWindow = False
        mystart.UseShellExecute = True
        myproc = System.Diagnostics.Process.Start(mystart)
        ' The wait makes the CSV exist before LoadTest opens it.
        myproc.WaitForExit()
        extractedfilename = RemoveExt(extractedfilename)
        filename = subdir & extractedfilename & ".csv"
    End Sub

    ''' <summary>
    ''' ByRef: the caller's variable itself gains the trailing "\".
    ''' </summary>
    Public Sub CheckCurDir(ByRef mypath As String)
        If Right(mypath, 1) <> "\" Then mypath = mypath & "\"
    End Sub

    ''' <summary>
    ''' Returns True after reading a CSV (or an expanded zip) into a new test 0, filling the form
    ''' fields and loading the photos. It returns False when the reset is refused or the file cannot
    ''' be opened.
    ''' </summary>
    Public Function LoadTest(ByVal filename As String) As Boolean
        If config._create_zip_files <> 0 Then ExpandZIP(filename)
        NuevoEnsayo()
        ' A test still there is the one whose save question was cancelled: it stays as it is.
        If SPVIEW50.SP_GetTestCount() > 0 Then Return False
        ' The buffer is MAX_LEN long and is then sized by Test_Length when that key appears.
        AddTest() 'si se inserta una marca de fin de curso este es el tamaño del ensayo
        Dim tm As Long = -1
        Dim accel As Single
        On Error Resume Next
        ' On an open failure the message is shown and False is returned, with the empty test added
        ' above left in place.
        FileOpen(1, filename, OpenMode.Input)
        If Err.Number > 0 Then
            MsgBox(Err.Description, MsgBoxStyle.Exclamation)
            Exit Function
        End If
        On Error GoTo 0
        Dim t_size As Long
        _filename = filename
        While Not EOF(1)
            Dim txt As String = LineInput(1)
            ' The column header line (case-insensitive) switches tm from -1 to 0; every line after
            ' it is read as data.
            If Left(LCase(txt), 6) = "t;vel;" Then
                'nueva linea, deblockar los datos
                tm = 0
                'skip next line
            ElseIf tm < 0 Then
                'datos generales
                Dim tname As String = config.parse(txt, "=")
                ' The ';' after '=' is dropped here; an escaped ';' inside the value survives as
                ' "&#59" until Text2Control.
                Dim tval As String = Replace(txt, ";", "")
                tval = Text2Control(tval)

                ' Keys are matched case-insensitively and several have alternate names; unknown
                ' keys and the blank separator line are ignored.
                Select Case LCase(tname)
                    Case "test_length"
                        t_size = Val(tval)
                        SPVIEW50.SP_SetTestSize(0, t_size)
                    Case "informe", "parte" 'numero de informe
                        frmMain.txtNumInforme.Text = tval
                    Case "fecha", "date"  'fecha del ensayo
                        frmMain.txtFecha.Text = tval
                    Case "lugar"  'lugar del ensayo
                        frmMain.txtLugar.Text = tval
                    Case "id"
                        frmMain.txtDni.Text = tval
                    Case "marca", "brand"
                        frmMain.cmbMarca.Text = tval
                    Case "modelo", "model"
                        frmMain.cmbModelo.Text = tval
                    Case "num_serie_vmp", "num_serie"
                        frmMain.txtNumSerieVMP.Text = tval
                    Case "agente", "operador"
                        frmMain.txtAgente.Text = tval
                    Case "comments", "coments"
                        frmMain.txtObservaciones.Text = tval
                    Case "result"
                        ' Any nonzero number counts as a pass.
                        _result_bool = Val(tval) <> 0
                        UpdateResultTxt()
                    Case "max_speed"
                        _max_speed = config.ValC(tval)
                        UpdateResultTxt()
                    Case "max_power"
                        _max_power = config.ValC(tval)
                        UpdateResultTxt()
                    Case "num_serie_dyno", "serial_number"
                        frmMain.txtNumSerieDyno.Text = tval
                    Case "certificado_rodillo"
                        frmMain.txtCertRodillo.Text = tval
                    Case "certificado_electronica"
                        frmMain.txtCertElectronica.Text = tval
                    Case "missing_frames"
                        _missing_frames = config.ValC(tval)
                End Select
            Else
                ' A data row such as "0.04;12.5;300;1.2;" gives speed 12.5, which is divided back
                ' to RPM by diameter and RPM_TO_KMH_CT (the inverse of SaveTest), then power 300
                ' and accel 1.2, all stored at row tm.
                config.parse(txt, ";") 'skip t
                Dim rpm As Single = config.ValC(config.parse(txt, ";")) / config.diameter / config.RPM_TO_KMH_CT
                Dim power As Single = config.ValC(config.parse(txt, ";"))
                accel = config.ValC(config.parse(txt, ";"))
                SPVIEW50.SP_SetDataMatrix(0, tm, CD.RPM, rpm)
                SPVIEW50.SP_SetDataMatrix(0, tm, CD.power, power)
                SPVIEW50.SP_SetDataMatrix(0, tm, CD.accel, accel)
                tm += 1
            End If
        End While
        FileClose(1)
        ' The number of data rows read becomes the position of RPM and power and the size of the
        ' test.
        SPVIEW50.SP_SetCh(0, CD.RPM, CI.pos, tm)
        SPVIEW50.SP_SetCh(0, CD.power, CI.pos, tm)
        SPVIEW50.SP_SetTestInfo(0, TD.size, tm, "")     'tamaño del ensayo a visualizar
        SPVIEW50.SP_SetTestInfo(0, TD.sampling_freq, 0, "")
        CanalesVisibles(0)
        SPVIEW50.SP_HPcalculate(0, 4) 'recalcular potencia con la formula que corresponda segun la inercia
        frmMain.picGraphs.Refresh()
        UpdateMaxs()
        SetChanged(False)
        EnablePicButtons(True)
        LoadFotos()
        Return True
    End Function

    ''' <summary>
    ''' Only picFoto1 is cleared here; NuevoEnsayo, called from LoadTest, clears all of them. Each
    ''' photo that exists is loaded and rotated by its EXIF tag, and a bad photo only shows a
    ''' message.
    ''' </summary>
    Public Sub LoadFotos()
        frmMain.picFoto1.Image = Nothing
        If _filename = "" Then Exit Sub
        Dim basename As String
        For c As Integer = 1 To config.MAX_FOTOS
            basename = RemoveExt(_filename) & IIf(c > 1, "_" & c, "") & ".jpg"
            If Dir(basename, FileAttribute.Normal) <> "" Then
                Dim pic As System.Windows.Forms.PictureBox = frmMain.GetFoto(c)
                ' The whole file is copied to memory and the FileStream is closed at End Using, so
                ' the jpg is not held open and SaveFileAs or DeleteTempFiles can copy or delete
                ' it.
                Using sourceStream As New FileStream(basename, FileMode.Open, FileAccess.Read)
                    Using Dest As New MemoryStream
                        ' A VB array declared (4096) has 4097 bytes; only the count Read returns
                        ' is written out.
                        Dim dataarray(4096) As Byte, dataread As Integer
                        Do
                            dataread = sourceStream.Read(dataarray, 0, dataarray.Length)
                            If dataread > 0 Then Dest.Write(dataarray, 0, dataread)
                        Loop While dataread > 0

                        Dest.Position = 0
                        Try
                            ' An image reads its stream for as long as it lives: it gets one of
                            ' its own, which End Using does not close.
                            Dim img As Image = Image.FromStream(New MemoryStream(Dest.ToArray()))
                            ' Rotar automáticamente la imagen según la etiqueta EXIF
                            CheckImageRotation(basename, img)
                            pic.Image = img
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, "Load Image: " & basename, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End Try
                    End Using
                End Using
            End If
        Next
        EnablePicButtons(True)
    End Sub

    ''' <summary>
    ''' Rotates or flips img in place according to EXIF orientation; the caller's picture box shows
    ''' the changed image. Any exception, such as an unreadable file, leaves img as it was.
    ''' </summary>
    Public Function CheckImageRotation(ByVal imagePath As String, ByVal img As Image) As Boolean
        ' Intentar leer la etiqueta EXIF "Orientación" (valor de 274)
        Dim orientationProperty As Integer = 274

        Try
            ' Obtener la propiedad de la imagen
            ' Read from the file: an image loaded from a stream here carries no EXIF properties.
            Dim propItem As System.Drawing.Imaging.PropertyItem
            Using fileimg As Image = Image.FromFile(Replace(imagePath, "\", "/"))
                propItem = fileimg.GetPropertyItem(orientationProperty)
            End Using

            ' Obtener el valor de la etiqueta 
            Dim orientation As Integer = propItem.Value(0)

            Console.WriteLine("Orientación EXIF: " & orientation)

            Select Case orientation
                Case 1
                    ' Sin rotación
                Case 2
                    ' Espejo horizontal (sin rotación)
                    img.RotateFlip(RotateFlipType.RotateNoneFlipX)
                Case 3
                    ' Rotado 180 grados
                    img.RotateFlip(RotateFlipType.Rotate180FlipNone)
                Case 4
                    ' Espejo vertical (sin rotación adicional)
                    Console.WriteLine("Orientación: Espejo vertical")
                    img.RotateFlip(RotateFlipType.RotateNoneFlipY)
                Case 5
                    ' Espejo diagonal
                    img.RotateFlip(RotateFlipType.Rotate90FlipX)
                Case 6
                    ' Rotado 90 grados en sentido horario
                    img.RotateFlip(RotateFlipType.Rotate90FlipNone)
                Case 7
                    ' Espejo diagonal y rotado 90 grados
                    img.RotateFlip(RotateFlipType.Rotate270FlipX)
                Case 8
                    ' Rotado 270 grados en sentido horario
                    img.RotateFlip(RotateFlipType.Rotate270FlipNone)
            End Select
        Catch ex As Exception ' Mono reports a missing property as Exception
            'La imagen no tiene la etiqueta EXIF de orientación
            Console.WriteLine("No se encontraron metadatos EXIF de orientación en la imagen.")
        End Try
    End Function

    ''' <summary>
    ''' Returns True and sets _filename to the chosen path only when the dialog returns OK. When the
    ''' name was empty, _filename keeps the Test_&lt;number&gt;.csv default from the top even after
    ''' a cancel.
    ''' </summary>
    Public Function ShowSaveDialog() As Boolean
        Dim filedialog As New SaveFileDialog
        If _filename = "" Then _filename = "Test_" & frmMain.txtNumInforme.Text & ".csv"
        With filedialog
            .InitialDirectory = work_path
            .FileName = _filename
            .DefaultExt = "*.csv"
            .Filter = "Archivos de datos separados por comas (*.csv)|*.csv|Todos los archivos|*.*"
            On Error Resume Next
            Dim response As DialogResult = .ShowDialog()

            If response <> DialogResult.OK Then Exit Function
            If _filename = "" Then Exit Function
            On Error GoTo 0
            _filename = .FileName
            Return True
        End With
    End Function

    ''' <summary>
    ''' Makes &lt;base&gt;.zip in the file's folder from every &lt;base&gt;*.* file: the CSV, the
    ''' photos and the preview. The old archive is deleted first so the add does not merge into it.
    ''' </summary>
    Private Sub CreateZip(ByVal filename As String)
        Dim subdir As String
        Dim extractedfilename As String = GetOnlyName(filename)
        extractedfilename = RemoveExt(extractedfilename)
        subdir = GetLocalPath(filename) 'get path from ..\new_b\1.csv
        CheckCurDir(subdir)
        ChDir(subdir)
        ' The path is relative, so it relies on the ChDir just above.
        System.IO.File.Delete(extractedfilename & ".zip")
        Dim myproc As System.Diagnostics.Process
        Dim mystart As New System.Diagnostics.ProcessStartInfo
        mystart.FileName = config.appdir & "\7z.exe"
        mystart.Arguments = "a """ & extractedfilename & ".zip"" """ & extractedfilename & "*.*"""
        mystart.WindowStyle = ProcessWindowStyle.Hidden
        mystart.CreateNoWindow = False
        mystart.UseShellExecute = True
        myproc = System.Diagnostics.Process.Start(mystart)
        myproc.WaitForExit()
    End Sub

    ''' <summary>
    ''' Renders the report at 1200×1700 into a white bitmap and writes it next to the file. Because
    ''' filename still ends in .csv, Test_000012.csv gives Test_000012.csv_preview.png.
    ''' </summary>
    Public Sub CreatePreview(ByVal filename As String)
        Report.PrinterWidth = 1200
        Report.PrinterHeight = 1700
        ' Sets portrait in config, and the setting stays after this call.
        config.report_landscape = 0
        Dim bmp As New Bitmap(Report.PrinterWidth, Report.PrinterHeight)
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.Clear(Color.White)
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        Report.PrintReport(g, False)
        Using fs As FileStream = File.Create(filename & "_preview.png")
            bmp.Save(fs, System.Drawing.Imaging.ImageFormat.Png)
        End Using
        g.Dispose()
        bmp.Dispose()
    End Sub

    ''' <summary>
    ''' Writes the header keys and the data rows of the run to a CSV, then optionally the preview
    ''' and the zip. It returns False only when the dialog is cancelled or gives no name.
    ''' </summary>
    Public Function SaveTest(ByVal test As Integer, ByVal filename As String) As Boolean
        Dim tm As Single = 0
        Dim accel, rpm, vel, pw As Single
        Dim v As Integer
        Dim tm_size As Long = SPVIEW50.SP_GetTestSize(test)
        If filename = "" Then
            If ShowSaveDialog() = False Then Return False
            filename = _filename
            If filename = "" Then Return False
        End If
        ' Any other extension gets .csv added: "a.txt" stays "a.txt" in RemoveExt and becomes
        ' "a.txt.csv", while "a.zip" becomes "a.csv".
        If GetExt(filename) <> ".csv" Then filename = RemoveExt(filename) & ".csv"

        FileOpen(1, filename, OpenMode.Output) 'output:1 output_append:2
        ' Each header line is Key=;value, with the value escaped by GetText. LoadTest splits it at
        ' "=" and drops the ";".
        Print(1, "Test_Length=;" & tm_size & vbCrLf)
        Print(1, "Informe=;" & GetText(frmMain.txtNumInforme.Text) & vbCrLf)
        Print(1, "Fecha=;" & GetText(frmMain.txtFecha.Text) & vbCrLf)
        Print(1, "Lugar=;" & GetText(frmMain.txtLugar.Text) & vbCrLf)
        Print(1, "ID=;" & GetText(frmMain.txtDni.Text) & vbCrLf)
        Print(1, "Marca=;" & GetText(frmMain.cmbMarca.Text) & vbCrLf)
        Print(1, "Modelo=;" & GetText(frmMain.cmbModelo.Text) & vbCrLf)
        Print(1, "Num_serie_VMP=;" & GetText(frmMain.txtNumSerieVMP.Text) & vbCrLf)
        Print(1, "Agente=;" & GetText(frmMain.txtAgente.Text) & vbCrLf)
        Print(1, "Comments=;" & GetText(frmMain.txtObservaciones.Text) & vbCrLf)
        Print(1, "Result=;" & IIf(_result_bool, "1", "0") & vbCrLf)
        Print(1, "Max_speed=;" & Format(_max_speed, "0.0") & vbCrLf)
        Print(1, "Max_power=;" & Format(_max_power, "0") & vbCrLf)
        Print(1, "Num_Serie_Dyno=;" & GetText(frmMain.txtNumSerieDyno.Text) & vbCrLf)
        Print(1, "Certificado_Rodillo=;" & GetText(frmMain.txtCertRodillo.Text) & vbCrLf)
        Print(1, "Certificado_Electronica=;" & GetText(frmMain.txtCertElectronica.Text) & vbCrLf)
        Print(1, "Missing_Frames=;" & _missing_frames & vbCrLf)
        Print(1, vbCrLf)
        ' This header line is what LoadTest looks for to start reading data rows.
        Print(1, "t;Vel;Power;Accel;" & vbCrLf) 'vbCrLf <> vbCr & vbLf diferentes en el gps
        For k As Short = 0 To tm_size - 1
            accel = SPVIEW50.SP_GetDataMatrix(0, k, CD.accel)
            rpm = SPVIEW50.SP_GetDataMatrix(0, k, CD.RPM)
            ' Speed is stored, not RPM; LoadTest divides by the same two factors to get RPM back.
            vel = rpm * config.diameter * config.RPM_TO_KMH_CT
            pw = SPVIEW50.SP_GetDataMatrix(0, k, CD.power)
            v = SPVIEW50.SP_GetDataMatrix(0, k, CD.custom15) 'reason-> repeated samples
            Print(1, tm & ";" & vel & ";" & pw & ";" & accel & ";" & vbCrLf)
            ' The time column starts at 0 and adds 0.02 per row, so 100 rows end at 1.98.
            tm = tm + 0.02
        Next
        FileClose(1)
        SetChanged(False)
        ' The preview is written before the zip so that CreateZip's <base>*.* pattern picks it up.
        If config._create_preview_file Then CreatePreview(filename)
        If config._create_zip_files Then CreateZip(filename)
        If Not _continuous Then MsgBox(filename & vbCrLf & config.msg(27), MsgBoxStyle.Information)
        Return True
    End Function

    ''' <summary>
    ''' Moves the off deadline config.time_to_off seconds past now.
    ''' </summary>
    Public Sub ClearOffTimer()
        _offtimer = DateAndTime.Timer + config.time_to_off
    End Sub

    ''' <summary>
    ''' Returns 1 on the FTDI direct port. Otherwise it returns the Boolean converted to Integer, so
    ''' -1 before the deadline and 0 after it.
    ''' </summary>
    Public Function GetOffTimeout() As Integer
        GetOffTimeout = 1 ' OK
        If config.port <> COMM_FTDI_DIRECT Then
            GetOffTimeout = (DateAndTime.Timer < _offtimer)
        End If
    End Function

    Public Sub ShowMessage(ByVal txt As String, Optional ByVal err As Boolean = False)
        ' Two greens tell idle (LimeGreen) from recording (Lime); err overrides both with red.
        Dim col As Color = IIf(SPVIEW50.SP_GetRecCtrl(RC.status) < WM.START, Color.LimeGreen, Color.Lime)
        With frmMain
            .lblMessage.BackColor = IIf(err, Color.Red, col)
            .fraMessage.Visible = True
            .fraMessage.BringToFront()
            .lblMessage.Text = txt
        End With
    End Sub

    ''' <summary>
    ''' The stop button is hidden together with the message frame, and StartTest shows them
    ''' together.
    ''' </summary>
    Public Sub HideMessage()
        frmMain.fraMessage.Visible = False
        frmMain.btnStop.Visible = False
    End Sub

    ''' <summary>
    ''' Returns a lowercase 4- or 5-character extension with its dot, or "". For "Test_000012.csv"
    ''' (15 characters) position 11 is "2" and position 12 is ".", which gives ".csv". Names of 4
    ''' characters or fewer give "".
    ''' </summary>
    Public Function GetExt(ByVal filename As String) As String
        Dim Length As Integer = Len(filename)
        If Length <= 4 Then GetExt = "" : Exit Function
        If Mid(filename, Length - 4, 1) = "." Then GetExt = LCase(Mid(filename, Length - 4)) : Exit Function
        If Mid(filename, Length - 3, 1) = "." Then GetExt = LCase(Mid(filename, Length - 3)) : Exit Function
        GetExt = ""
    End Function

    ''' <summary>
    ''' Only .csv and .zip are stripped; "photo.jpg" comes back unchanged.
    ''' </summary>
    Public Function RemoveExt(ByVal filename As String) As String
        RemoveExt = filename
        If GetExt(filename) = ".csv" Or GetExt(filename) = ".zip" Then RemoveExt = Mid(filename, 1, Len(filename) - 4)
    End Function

    ''' <summary>
    ''' Uses the custom15 sample counter to find dropped samples. It makes room for each gap, fills
    ''' it with RPM interpolated linearly, recomputes accel around the filled spots, and returns how
    ''' many samples were inserted.
    ''' </summary>
    Public Function RepairTest(ByVal test As Integer) As Integer
        Dim Length As Long = SPVIEW50.SP_GetTestSize(test)
        Dim lastval, val As Single
        Dim missing As Long
        Dim last_counter, counter As Short
        Dim t As Short
        last_counter = 0
        counter = 0
        val = 0
        lastval = 0
        Dim k As Short = 0
        While k < Length
            val = SPVIEW50.SP_GetDataMatrix(test, k, CD.RPM)
            counter = SPVIEW50.SP_GetDataMatrix(test, k, CD.custom15)
            ' Gaps are checked from the third sample (k = 2) on.
            If k > 1 Then
                t = counter - last_counter
                ' The counter wraps at 256: last 254 then 1 gives t = -253 + 256 = 3, so 2 samples
                ' are inserted.
                If t < 0 Then t += 256
                If t > 1 Then
                    missing += t - 1
                    ' Missing RPM values are spread linearly between the last good sample and this
                    ' one; a step from 900 to 1000 over t = 4 gives increments of 25. This sample
                    ' and the ones after it move t - 1 places on to make room for them.
                    For j As Long = Length - 1 To k Step -1
                        For Each ch As CD In {CD.RPM, CD.power, CD.accel, CD.custom15}
                            SPVIEW50.SP_SetDataMatrix(test, j + t - 1, ch, SPVIEW50.SP_GetDataMatrix(test, j, ch))
                        Next
                    Next
                    Length += t - 1
                    SPVIEW50.SP_SetTestSize(test, Length)
                    Dim interval As Single = (val - lastval) / t
                    While t > 1
                        lastval += interval
                        ' Inserted samples get counter 0, which the second pass below uses to find
                        ' them; energy gets the same interpolated value as RPM.
                        SPVIEW50.SP_SetDataMatrix(test, k, CD.custom15, 0)
                        SPVIEW50.SP_SetDataMatrix(test, k, CD.RPM, lastval)
                        SPVIEW50.SP_SetDataMatrix(test, k, CD.energy, lastval)
                        t -= 1
                        k += 1
                    End While
                End If
            End If
            ' After the fill, k points at the moved real sample, which becomes the new base for
            ' the next gap.
            lastval = val
            last_counter = counter
            k += 1
        End While
        If missing = 0 Then Exit Function
        Dim rpm_value As Single = 0.4 'sensor_pulse   'valor de incremento propuesto detectado
        Dim sincro, sinc_diff As Long

        sincro = 0 'variable de sincronismo...
        ' The first and last 30 samples are left alone, and reads reach k + 30 after k steps on, so
        ' the loops have to stay 30 and 31 short of the end.
        For k = 30 To Length - 30 'esto se supone que el ruido eléctrico de no afecta a los primeros 30 datos...
            ' A zero counter 10 places ahead starts a window of 60 samples, and each further zero
            ' found 30 ahead extends the window.
            sinc_diff = SPVIEW50.SP_GetDataMatrix(test, k + 10, CD.custom15)
            If sinc_diff = 0 Then
                sincro = k + 30 * 2
                While k < sincro And k < Length - 31
                    lastval = SPVIEW50.SP_GetDataMatrix(test, k - 10, CD.RPM)
                    val = SPVIEW50.SP_GetDataMatrix(test, k + 10, CD.RPM)
                    ' Accel from RPM 20 samples apart: lastval 900 and val 960 give
                    ' (60/60)*2*3.1416/0.4 ≈ 15.71.
                    Dim accel As Single = ((val - lastval) / 60) * 2 * 3.1416 / rpm_value
                    SPVIEW50.SP_SetDataMatrix(test, k, CD.accel, accel)
                    k += 1
                    sinc_diff = SPVIEW50.SP_GetDataMatrix(test, k + 30, CD.custom15)
                    If sinc_diff = 0 Then
                        counter = SPVIEW50.SP_GetDataMatrix(test, k + 30 - 1, CD.custom15)
                        ' A zero found 30 ahead is given the previous counter plus one before the
                        ' window extends.
                        SPVIEW50.SP_SetDataMatrix(test, k + 30, CD.custom15, counter + 1)
                        sincro = k + 30 * 2
                    End If
                End While
            End If
        Next
        Return missing
    End Function

    ''' <summary>
    ''' While changed is True and no test is loaded, the call is ignored, so RemoveAllTests' False
    ''' does not take effect; CheckChanges returns True before reading the flag in that state.
    ''' </summary>
    Public Sub SetChanged(ByVal new_val As Boolean)
        If changed And SPVIEW50.SP_GetTestCount() = 0 Then Exit Sub
        changed = new_val
    End Sub

    ''' <summary>
    ''' Escapes a form field for one CSV value: a quote becomes &amp;#34, ";" becomes &amp;#59 and
    ''' line breaks become tags, so the value cannot split the line or its ";" column.
    ''' </summary>
    Public Function GetText(ByVal txt As String) As String
        txt = Replace(txt, """", "&#34")
        txt = Replace(txt, ";", "&#59")
        ' CrLf is replaced first so a pair becomes one <br> and not <cr><lf>.
        txt = Replace(txt, vbCrLf, "<br>")
        txt = Replace(txt, vbCr, "<cr>")
        txt = Replace(txt, vbLf, "<lf>")
        Return txt
    End Function

    ''' <summary>
    ''' Reverses GetText for LoadTest; "a&amp;#59b&lt;br&gt;c" comes back as "a;b", a line break,
    ''' then "c".
    ''' </summary>
    Public Function Text2Control(ByVal txt As String) As String
        txt = Replace(txt, "&#34", """")
        txt = Replace(txt, "&#59", ";")
        txt = Replace(txt, "<br>", vbCrLf)
        txt = Replace(txt, "<cr>", vbCr)
        txt = Replace(txt, "<lf>", vbLf)
        Return txt
    End Function

End Module
