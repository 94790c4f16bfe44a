''' <summary>
''' Main window of a roller test bench: it shows live speed, power, roller RPM, frequency and
''' battery charge, runs tests, and handles test files, printing, photos and the interface language.
''' A 50 ms timer drives the live side. On each tick GetRealTimeValues refreshes the shared fields
''' vel, rpm, hp, bat and echo, and UpdateGaugeValues then draws from those same fields. The tick
''' also keeps the port alive or closes it, moves the record status from START_PAUSE to RECORD, and
''' refreshes the graph while a test runs. During Load the cargando flag stays True, so that control
''' events raised while the form is filled do not mark the test as changed.
''' </summary>
Public Class frmMain
#Region "Variables"
  'Variables relacionadas con las medidas en tiempo real (velocidad, caballos, revoluciones y batería)
  Private vel As Single = sp_GetChValue(CH.ROLLER_M, 0) * diameter * RPM_TO_KMH_CT
  ''' <summary>
  ''' These starting readings are replaced on every timer tick by GetRealTimeValues, which fills rpm
  ''' from the roller channel rather than from CH.CALC_RPM.
  ''' </summary>
  Private rpm As Single = sp_GetChValue(CH.CALC_RPM, 0)
  Private hp As Single = sp_GetChValue(CH.POWER, 0)
  Private bat As Single = sp_GetChValue(CH.ANA1, 0)
  ''' <summary>
  ''' Smoothed battery voltage; 0 means there is no data link or the filter is restarting, and
  ''' filt_cont counts samples since the link came up.
  ''' </summary>
  Private bat_filt As Single
  Private filt_cont As Integer
  ''' <summary>
  ''' Per the comment in GetRealTimeValues, this is the time since the last roller speed reading; 0
  ''' is treated as "no data", which shows "-" on the labels and makes the tick call TryOpen.
  ''' </summary>
  Private echo As Long = sp_GetChTimeout(CH.ROLLER_M)

  Private cambios As Boolean

  ''' <summary>
  ''' Path of the photo reported by the folder watcher; OnPhotoTaken writes it and ShowCamera reads
  ''' it after the camera closes.
  ''' </summary>
  Private _phototaken As String = ""

  ''' <summary>
  ''' While True, the brand combo handlers skip SetChanged and Resize skips redrawing; Load sets it
  ''' to False as its last step.
  ''' </summary>
  Public cargando As Boolean = True

#End Region

#Region "Load"
  ''' <summary>
  ''' The order matters: sp_Init gets the graph's window handle before SetupGraph, SetupGauges and
  ''' the other sp_ calls; configuration and language load before the controls are translated; the
  ''' timer interval is set near the end.
  ''' </summary>
  Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    If IsPreviousInstanceRunning() Then
      MsgBox("No se permite la ejecución de mas de una instancia del programa simultaneamente", MsgBoxStyle.Exclamation)
      End
    End If

    ' Any stored value whose Val is nonzero turns continuous mode on; a missing setting defaults
    ' to "0", which means off.
    _continuous = Val(GetSetting(app_name, "main", "continuous", "0")) <> 0

    Call sp_Init(picGraphs.Handle.ToInt32())

    LoadConfig()
    LoadLanguage()

    Call SetupGraph()

    Call SetupGauges()

    ' With the BLE direct port nothing is opened here; every other port type is tried at once.
    If port = COMM_BLE_DIRECT Then
    Else
      TryOpen()
    End If

    Call sp_HPcalculate(TGRD, -1)

    LoadVehicles(cmbMarca)

    Call ChangeLanguage(Me)
    Call ChangeLanguageMenu(MainMenu)

    Call UpdateVisibles()

    Call ClearOffTimer()

    ' 50 ms gives about 20 ticks per second, and that rate sets how often readings, gauges and
    ' connection checks are refreshed.
    Me.tmrUpdate.Interval = 50

    ' Cleared only now, so that SelectedIndexChanged events fired while LoadVehicles filled
    ' cmbMarca did not call SetChanged.
    cargando = False

  End Sub

#End Region

#Region "Activated"
  Private Sub frmMain_Activated(sender As Object, e As EventArgs) Handles Me.Activated
    Call UpdateToolTips()
  End Sub

#End Region

#Region "Updates"

  ''' <summary>
  ''' _show_freq controls the RPM and frequency labels together; UpdateGaugeValues computes the
  ''' frequency only while lblFreq is visible.
  ''' </summary>
  Public Sub UpdateVisibles()
    lblRPM.Visible = _show_freq
    lblRPMtext.Visible = _show_freq
    lblFreq.Visible = _show_freq
    lblFreqText.Visible = _show_freq
  End Sub

#End Region

#Region "Teclas"
  ''' <summary>
  ''' Without Ctrl: F2 new, F3 connect, F4 disconnect, F5 start, F6 camera, F11 print, F9 reset
  ''' graph, Esc abort or quit. With Ctrl: F8 datalog, F5 GenerarEnsayo, F9 coordinates, F1 BLE
  ''' tool, N new.
  ''' </summary>
  Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    If Not e.Control Then
      If e.KeyCode = Keys.F2 Then
        Call NuevoEnsayo()
      End If
      If e.KeyCode = Keys.F3 Then
        Call conectar()
      End If
      If e.KeyCode = Keys.F4 Then
        Call myClose()
        ' NORETRY makes TmrUpdate_Tick return early, so the timer does not reopen the port after a
        ' manual disconnect.
        con_status = COM_STAT.NORETRY 'Stop Retries
      End If
      If e.KeyCode = Keys.F5 Then
        Call StartTest()
      End If
      If e.KeyCode = Keys.F6 Then
        Call ShowCamera()
      End If
      If e.KeyCode = Keys.F11 Then
        Call Imprimir()
      End If
      If e.KeyCode = Keys.F9 Then
        ' Returns the graph to its default mode, sets the pulse-distance test value to the speed
        ' factor diameter * RPM_TO_KMH_CT, then redraws and updates the maxima.
        sp_HPcalculate(0, 1)
        Call CanalesVisibles(0)
        sp_SetMode(DEF_MODE)
        sp_SetTestInfo(0, TD.pulse_dist, diameter * RPM_TO_KMH_CT, "")
        Call picGraphs.Refresh()
        Call UpdateMaxs()
      End If
      If e.KeyCode = Keys.Escape Then
        ' Esc aborts while the message frame is shown or a test is running; otherwise it closes
        ' the form, which goes through FormClosing.
        If fraMessage.Visible Or sp_GetRecCtrl(CTRL.running) Then 'aborta
          Call StopTest()
        Else
          Call Me.Close()
        End If
      End If

    Else
      If e.KeyCode = Keys.F8 Then
        Call Datalog_do()
      End If
      If e.KeyCode = Keys.F5 Then
        Call GenerarEnsayo()
      End If
      If e.KeyCode = Keys.F9 Then
        Call ShowCoordinates()
      End If
      If e.KeyCode = Keys.F1 Then
        mnBLEtool.Visible = True
        frmBLE.Show()
      ElseIf e.KeyCode = Keys.N Then
        Call NuevoEnsayo()
      End If
    End If

  End Sub

#End Region

#Region "Closing"
  Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

    ' The config is saved and "S" is sent before CheckChanges, so both happen even when the user
    ' then cancels closing.
    Call SaveConfig()

    ' A negative return from sp_PortOutput means the send failed, so the status becomes
    ' disconnected.
    If sp_PortOutput("S") < 0 Then
      con_status = COM_STAT.DISC
      Call UpdateConStatus()
    End If

    If Not CheckChanges() Then
      e.Cancel = True
      Exit Sub
    End If

    Call DeleteTempFiles(_filename)

    myClose()

    ' Polls every 100 ms until the port status reads 0 or 10 seconds have passed; for example, a
    ' port that closes after 250 ms ends the wait after the third sleep.
    Dim t As Single = DateAndTime.Timer
    Me.Cursor = Cursors.WaitCursor
    Do
      Sleep(100)
    Loop While sp_PortGetStatus() <> 0 And DateAndTime.Timer - t < 10
    Me.Cursor = Cursors.Default

  End Sub

#End Region


#Region "Click"

#Region "Archivos"
  Private Sub mnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnNuevo.Click
    Call NuevoEnsayo()
  End Sub

  Private Sub mnAbrir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnAbrir.Click
    Call OpenFile()

  End Sub

  Private Sub mnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnGuardar.Click
    Call SaveFileAs()
  End Sub

  Private Sub mnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnSalir.Click
    Call Me.Close()
  End Sub

  Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
    Call NuevoEnsayo()
  End Sub

  Private Sub cmdAbrir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbrir.Click
    Call OpenFile()
  End Sub
  Private Sub msGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msGuardar.Click
    Call SaveFileAs()
  End Sub

#End Region

#Region "Imprimir"

  Private Sub cmdPrinter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrinter.Click
    Call Imprimir()
  End Sub


  ''' <summary>
  ''' When the dialog sets reloadme, Imprimir calls itself, so each reload shows a new dialog one
  ''' call deeper; a BLE direct port is closed first when close_often is set.
  ''' </summary>
  Private Sub Imprimir()
    If port = COMM_BLE_DIRECT And close_often Then
      myClose()
    End If

    Dim obj As New frmImpresora

    obj.ShowDialog()
    ' The landscape button closes the preview so that it is built again in the new orientation.
    If obj.reloadme Then Call Imprimir()

    obj = Nothing


  End Sub
#End Region

#Region "Coche"

  Private Sub cmbMarca_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMarca.LostFocus
    Call LoadModels()
  End Sub

  Private Sub cmbMarca_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMarca.SelectedIndexChanged
    Call LoadModels()
    If cargando Then
    Else
      Call SetChanged(True)
    End If
  End Sub

  Private Sub cmbMarca_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMarca.Validated
    Call LoadModels()
    If cargando Then
    Else
      Call SetChanged(True)
    End If
  End Sub

  ''' <summary>
  ''' Keeps only the lines of models whose parse result, upper-cased, equals the upper-cased brand;
  ''' each kept line is added with every semicolon removed, so "A;B" is shown as "AB".
  ''' </summary>
  Private Sub LoadModels()

    Dim brand As String = UCase(cmbMarca.Text)
    Dim modelo As String

    cmbModelo.Items.Clear()
    For Each ligne As String In models
      modelo = UCase(parse(ligne, ";"))
      If brand = modelo Then
        ligne = Replace(ligne, ";", "") + ""
        cmbModelo.Items.Add(ligne)
      End If
    Next

  End Sub

#End Region


#Region "StartStop"
  Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
    Call StartTest()
  End Sub

  ''' <summary>
  ''' The stop button and Esc pass True to EndOfTest; btnStop and the END_NOW status pass False.
  ''' </summary>
  Private Sub StopTest()
    Call EndOfTest(0, True)
  End Sub

  Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
    Call StopTest()

  End Sub

#End Region

#Region "Idiomas"

  ''' <summary>
  ''' Clears every language item so that only the one the caller then checks stays ticked.
  ''' </summary>
  Private Sub UntickLanguages()
    Dim obj As MenuItem
    For Each obj In mnIdioma.MenuItems
      obj.Checked = False
    Next
  End Sub

  ''' <summary>
  ''' Each language handler follows the same pattern: untick all items, set idioma, tick its own
  ''' item, then ReloadLanguage, which relies on idioma already holding the new value.
  ''' </summary>
  Private Sub mnCastellano_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnCastellano.Click
    Call UntickLanguages()
    idioma = "Castellano"
    mnCastellano.Checked = True
    ReloadLanguage()
  End Sub

  Private Sub mnValencia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnValencia.Click
    Call UntickLanguages()
    idioma = "Valencia"
    mnValencia.Checked = True
    ReloadLanguage()
  End Sub

  Private Sub mnCatala_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnCatala.Click
    Call UntickLanguages()
    idioma = "Catala"
    mnCatala.Checked = True
    ReloadLanguage()
  End Sub

  Private Sub mnEnglish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnEnglish.Click
    Call UntickLanguages()
    idioma = "English"
    mnEnglish.Checked = True
    ReloadLanguage()
  End Sub

  Private Sub mnGalego_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnGalego.Click
    Call UntickLanguages()
    idioma = "Galego"
    mnGalego.Checked = True
    ReloadLanguage()
  End Sub

  Private Sub mnEuskara_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnEuskara.Click
    Call UntickLanguages()
    idioma = "Euskara"
    mnEuskara.Checked = True
    ReloadLanguage()
  End Sub

  Private Sub mnItaliano_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnItaliano.Click
    Call UntickLanguages()
    idioma = "Italiano"
    mnItaliano.Checked = True
    ReloadLanguage()
  End Sub

  Private Sub mnPolski_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnPolski.Click
    Call UntickLanguages()
    idioma = "Polski"
    mnPolski.Checked = True
    ReloadLanguage()

  End Sub

  Private Sub mnArabic_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnArabic.Click
    Call UntickLanguages()
    idioma = "Arabic"
    mnArabic.Checked = True
    ReloadLanguage()
  End Sub

#End Region

#End Region

#Region "Ficheros"
  Private Sub OpenFile()

    If port = COMM_BLE_DIRECT And close_often Then
      myClose()
    End If

    Dim ofd As New OpenFileDialog
    ofd.InitialDirectory = work_path
    ofd.DefaultExt = "*.csv"
    ofd.Title = msg(35)
    ' Zip files are offered only when _create_zip_files is set.
    If _create_zip_files Then
      ofd.Filter = "Ensayos (*.csv, *.zip)|*.csv;*.zip|Todos los archivos|*.*"
    Else
      ofd.Filter = "Ensayos (*.csv)|*.csv|Todos los archivos|*.*"
    End If
    On Error Resume Next
    Dim dr As DialogResult = ofd.ShowDialog()

    ' If ShowDialog fails under Resume Next, dr keeps its default of None, so an error exits here
    ' just as a cancel does.
    If dr <> DialogResult.OK Then Exit Sub
    On Error GoTo 0

    Call LoadTest(ofd.FileName)

  End Sub

#End Region

  ''' <summary>
  ''' The order of steps matters: read values, stop on port or NORETRY states, process incoming
  ''' strings, handle off-timeouts, update gauges, check the link, then run the test state changes.
  ''' </summary>
  Private Sub TmrUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrUpdate.Tick

    Dim rec_status As Integer
    Dim cnt As Short = 0

#Region "Update_Initial_Values"
    GetRealTimeValues()
#End Region

#Region "Estados_Anomalos"
    ' A nonzero result ends the tick right after the values are read, before any strings are
    ' processed or any commands are sent.
    If sp_PortSetMode(-1) Then Exit Sub

    If con_status = COM_STAT.NORETRY Then Exit Sub

#End Region

#Region "Process_String"

    ProcessStrings()
#End Region


#Region "Timeout"

    ' Static, so it keeps across ticks the DateAndTime.Timer value at which the next
    ' once-per-second check is due.
    Static t As Single = 0

#Region "ReiniciaContador_OA_MAS_DATAS"
    rec_status = sp_GetRecCtrl(RC.status)
    ' Any status at or above START clears the off timer, so an active test never meets the
    ' off-timeout.
    If rec_status >= WM.START Then ClearOffTimer()
#End Region

#Region "Traza_cada_segundo"
    If t = 0 Or DateAndTime.Timer > t Then
      t = DateAndTime.Timer + 1
#Region "TimeOut_Off"
      ' While the off-timeout holds and the status is above GAUGES, CMD.RUN is sent once per
      ' second; a failed send marks the link disconnected.
      If GetOffTimeout() Then
        If rec_status > WM.GAUGES Then
          If sp_PortOutput(CMD.RUN) < 0 Then 'Reactiva el motor
            con_status = COM_STAT.DISC
            Call UpdateConStatus()
          End If
        End If
      End If
#End Region
    End If
#End Region

#Region "Update_Gauge_Values"
    UpdateGaugeValues()

#Region "Cancel Test due to timeout"
    ' At GAUGES or below, an off-timeout sends a blank to end the test; otherwise every port type
    ' except FTDI direct is closed on each tick.
    If rec_status <= WM.GAUGES Then
      If GetOffTimeout() Then
        'End an ongoing test by sending a blank
        'space so that the dyno shuts off
        If sp_PortOutput(" ") < 0 Then 'Reactiva el motor
          con_status = COM_STAT.DISC
          Call UpdateConStatus()
        End If
      Else
        If port <> COMM_FTDI_DIRECT Then myClose()
      End If
    End If
#End Region

#End Region

#Region "prints_test_mssage_if_test_is_started"
    Call UpdateConStatus()


#Region "No datas recentes"
    ' No recent roller data means the link is treated as down: TryOpen is called and the test
    ' logic below is skipped for this tick.
    If echo = 0 Then
      Call TryOpen()
      Exit Sub
    End If
#End Region


#Region "comença"
    If rec_status = WM.START_PAUSE Then
      ' Setting the status to RECORD pushes rec_status past START_PAUSE, so this start block
      ' runs only once per test.
      sp_SetRecCtrl(CTRL.running, 1) 'Test is on
      sp_SetRecCtrl(RC.status, WM.RECORD)
      Call ShowMessage(msg(13), False)
    End If
#End Region

#Region "pujant"
    ' The overspeed message is shown again on every tick while the test is past START_PAUSE and
    ' vel is at or above MAX_DYNO_SPEED.
    If rec_status > WM.START_PAUSE And vel >= MAX_DYNO_SPEED Then
      Call ShowMessage(msg(26), False)
    End If
#End Region

#Region "acaba"
    ' The END_NOW status ends the test through the same path as the on-screen stop button.
    If rec_status = WM.END_NOW Then
      Call EndOfTest(0, False)
    End If

#End Region

#Region "En_marxa"

    If sp_GetRecCtrl(CTRL.running) Then

#Region "Comprova_si_l'escala_es_mes_gran_que_un_limit_donat"
      Dim loop_cnt As Integer = 0
      Dim Elapsed As Long
      Dim Escala As Integer

      ' The low-pass scale follows the sample count: 307 / 15 = 20.47 becomes 20 when stored in
      ' the Integer, and it is applied only when it lies strictly between MIN_LPF and HIGH_LPF.
      Elapsed = sp_GetTestInfo(loop_cnt, TD.count, "")
      Escala = Elapsed / 15
      If Escala > MIN_LPF And Escala < HIGH_LPF Then
        sp_SetTestInfo(cnt, TD.LPfilter, Escala, "")
      End If
#End Region

      Call CanalesVisibles(cnt)

      sp_Refresh()

      Call CheckStopTest()

    End If
#End Region

#End Region

#End Region

  End Sub

#Region "Update_Values/Gauges"

  Private Sub GetRealTimeValues()

    'aixo recupera els valors "en temps real"
    rpm = sp_GetChValue(CH.ROLLER_M, 0)
    ' Speed comes from the roller RPM times diameter times RPM_TO_KMH_CT, so a change to the
    ' diameter changes every speed shown.
    vel = rpm * diameter * RPM_TO_KMH_CT
    hp = sp_GetChValue(CH.POWER, 0)
    bat = sp_GetChValue(CH.ANA1, 0)

    'aixo reb el "tiempo" desde que lees el último dato de velocidad
    echo = sp_GetChTimeout(CH.ROLLER_M)

    ' Losing the link resets the battery filter, so the next connection starts again from raw
    ' readings.
    If echo = 0 Then
      bat_filt = 0
      filt_cont = 0
    Else
      ' For the first 50 samples after connecting, the raw voltage is used as is; after that each
      ' sample has weight 1 against 100 for the history, e.g. (12.00 * 100 + 13.01) / 101 = 12.01.
      If bat_filt = 0 Or filt_cont < 50 Then
        bat_filt = bat
      Else
        bat_filt = (bat_filt * 100 + bat) / 101
      End If

      filt_cont = filt_cont + 1

    End If

  End Sub

  ''' <summary>
  ''' Gauge 0 shows speed and gauge 1 shows power; the battery label uses the filtered voltage, and
  ''' the frequency uses its own static filter.
  ''' </summary>
  Private Sub UpdateGaugeValues()

    Static last_gcolor As Long

    Dim Gcolor As Int64

    Dim mostrar_bat As Boolean

    ' Speed above max_velocidad_permitida switches the speed gauge colour to RED.
    Gcolor = IIf(vel > max_velocidad_permitida, RED, BLUE)

    GAUGE_DLL.DD_Set_Value(0, vel, 0)
    GAUGE_DLL.DD_Set_Value(1, hp, 0)

    ' The colour is sent to the gauge only when it changes; last_gcolor starts at 0, so the first
    ' call sets it unless the chosen value is itself 0.
    If Gcolor <> last_gcolor Then
      GAUGE_DLL.DD_Set_Prop(0, GaugeProp.GP_COLOR3, Gcolor)
      last_gcolor = Gcolor
    End If

    mostrar_bat = True

    lblBat.Visible = mostrar_bat
    picBat.Visible = mostrar_bat

    If mostrar_bat Then
      Dim bat_soc As Integer = GetSOC(bat_filt)
      lblBat.Text = CStr(bat_soc)
      lblBat.ForeColor = IIf(bat_soc < LOW_VOLTAGE_LEVEL, Color.Red, Color.PaleGreen)
      ToolTip1.SetToolTip(lblBat, Format(bat_filt, "0.00") & "V " & CStr(bat_soc) & "%")
    End If

    ' Speed and power show "-" while echo is 0; RPM is always shown as a number.
    lblVelocidad.Text = IIf(echo, Format(vel, "0.00"), "-")
    lblPotencia.Text = IIf(echo, Int(hp), "-")
    lblRPM.Text = Int(rpm)

    Static f As Single

    If lblFreq.Visible Then
      ' F1 is rpm / 30, so 1500 rpm gives 50. A reading more than 5% away from f replaces it
      ' outright; otherwise the two are averaged. With f = 50, F1 = 51 and filt_freq 9, this gives
      ' (51 + 450) / 10 = 50.1.
      Dim F1 As Single = rpm / 30
      Dim F2 As Single

      F2 = 0
      ' While f is 10 or less, F2 stays 0, which falls outside the band, so f jumps straight to
      ' F1.
      If f > 10 Then F2 = F1 / f

      If F2 < 0.95 Or F2 > 1.05 Then
        f = F1
      Else
        f = (F1 + f * filt_freq) / (filt_freq + 1)
      End If

      lblFreq.Text = Format(f, "0.00")

    End If

  End Sub

#End Region

#Region "Graphs"
  Private Sub picGraphs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picGraphs.Click
    Call sp_Refresh()
  End Sub

  Private Sub picGraphs_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGraphs.MouseDoubleClick
    Call picGraphs.Refresh()
  End Sub

#End Region

#Region "BLEtool"

  Private Sub mnBLEtool_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnBLEtool.Click
    frmBLE.Show()
  End Sub

#End Region

#Region "Pictures"

  ''' <summary>
  ''' The slot is emptied first; with no test file it stays empty. A cancelled or failed dialog puts
  ''' back the photo it had before.
  ''' </summary>
  Public Sub SetFoto(ByVal picFoto As PictureBox, ByVal num_foto As Integer)

    If port = COMM_BLE_DIRECT And close_often Then
      myClose()
    End If

    Dim shown As Image = picFoto.Image
    picFoto.Image = Nothing

    If _filename = "" Then Exit Sub

    Dim ofd As New OpenFileDialog
    ofd.InitialDirectory = config.ruta_album_camara
    ofd.DefaultExt = "*.jpg"
    ofd.Title = msg(36)
    ofd.Filter = "Archivos de imagen (*.jpg)|*.jpg|Todos los archivos|*.*"
    On Error Resume Next
    Dim dr As DialogResult = ofd.ShowDialog()

    ' A cancelled dialog leaves the slot with the photo it had.
    If dr <> DialogResult.OK Then
      picFoto.Image = shown
      Exit Sub
    End If
    If ofd.FileName = "" Then Exit Sub
    On Error GoTo 0

    ' The copy goes to the path built from the current test file, then every photo box is reloaded
    ' and the test is marked changed.
    Call CopyFoto(ofd.FileName, num_foto)

    Call SetChanged(True)

  End Sub

  Private Sub picFoto1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picFoto1.Click
    Call SetFoto(picFoto1, 1)
  End Sub

  Private Sub picFoto2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picFoto2.Click
    Call SetFoto(picFoto2, 2)
  End Sub

  Private Sub picFoto3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picFoto3.Click
    Call SetFoto(picFoto3, 3)
  End Sub

  Private Sub picFoto4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picFoto4.Click
    Call SetFoto(picFoto4, 4)
  End Sub

#End Region

#Region "Connexio"

  Private Sub picConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picConnection.Click
    Call conectar()
  End Sub

  Private Sub conectar()
    ' Reconnects only while the status is below OK, so an open link is left as it is.
    If con_status < COM_STAT.OK Then
      Call ClearOffTimer()
      Call CheckConnection()
    End If
  End Sub

  ''' <summary>
  ''' Has no Handles clause; it does what conectar does, but without the status check.
  ''' </summary>
  Private Sub picBT_e_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Call ClearOffTimer()
    Call CheckConnection()
  End Sub

#End Region

  Private Sub txtNumInforme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumInforme.Validated
    ' Text that Val cannot read as a number gives 0, and that value is stored in the settings.
    num_informe = Val(txtNumInforme.Text)
    SaveSetting(app_name, "main", "num_informe", num_informe)
  End Sub

  Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
    Call EndOfTest(0, False)
  End Sub


  Private Sub tmrNewTest_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrNewTest.Tick
    ' Disabled first so the timer fires only once; then it creates a new test and starts it at
    ' once.
    tmrNewTest.Enabled = False

    Call NuevoEnsayo()

    Call StartTest()

  End Sub

  Private Sub btnCamara_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCamara.Click

    If _filename = "" Then
      btnCamara.Enabled = False
      Exit Sub
    End If

    Call ShowCamera()

  End Sub

  ''' <summary>
  ''' Opens Windows Camera, picks the first empty photo slot, and blocks the UI thread in sleep
  ''' loops until the camera process is gone. The picture found by the folder watcher is then copied
  ''' into that slot.
  ''' </summary>
  Private Sub ShowCamera()
    ' As in SetFoto: with no test file there is nowhere to put a photo.
    If _filename = "" Then Exit Sub

    Dim proc As Process = Process.Start("explorer.exe", "microsoft.windows.camera:")
    Dim i As Integer
    Dim n As Integer

    ' When every slot is full, the loop leaves i at MAX_FOTOS + 1, which the next check uses to
    ' warn the user and stop.
    For i = 1 To MAX_FOTOS
      If GetFoto(i).Image Is Nothing Then Exit For
    Next

    If i > MAX_FOTOS Then
      MessageBox.Show(msg(55), app_name, MessageBoxButtons.OK, MessageBoxIcon.Warning)
      Exit Sub
    End If
    _phototaken = ""
    ' Wait for Windows Camera to start
    Do

      System.Threading.Thread.Sleep(500)

      ' n is checked before it is incremented, so the wait gives up after 12 sleeps of 500 ms,
      ' that is 6 seconds, without a WindowsCamera process.
      If n > 10 Then
        Exit Sub
      End If
      n = n + 1

    Loop While Process.GetProcessesByName("WindowsCamera").Length = 0

    System.Threading.Thread.Sleep(500)

    Dim watcher As IO.FileSystemWatcher = Nothing
    ' Without the album folder there is no watcher, so _phototaken stays empty and nothing is
    ' copied.
    If IO.Directory.Exists(ruta_album_camara) Then
      watcher = New IO.FileSystemWatcher(ruta_album_camara)
      watcher.Filter = "*.jpg"
      watcher.EnableRaisingEvents = True

      AddHandler watcher.Created, AddressOf OnPhotoTaken
    End If

    ' Ends when the user closes the camera or when OnPhotoTaken kills it.
    Do
      System.Threading.Thread.Sleep(500)
    Loop While Process.GetProcessesByName("WindowsCamera").Length > 0
    ' Each call watches for its own photo only.
    If watcher IsNot Nothing Then watcher.Dispose()
    System.Threading.Thread.Sleep(500)
    If _phototaken <> "" Then
      CopyFoto(_phototaken, i)
      _phototaken = ""
      MsgBox(msg(41), MsgBoxStyle.Information)
    End If

  End Sub

  ''' <summary>
  ''' Runs on the watcher's thread. A repeated Created event for the same path is ignored; otherwise
  ''' the path is stored, and the camera is killed after one second, which ends the wait loop in
  ''' ShowCamera.
  ''' </summary>
  Private Sub OnPhotoTaken(sender As Object, e As IO.FileSystemEventArgs)

    ' Handle new photo taken
    If _phototaken = e.FullPath Then Exit Sub
    _phototaken = e.FullPath
    System.Threading.Thread.Sleep(1000)
    CerrarCamara()

  End Sub

  ''' <summary>
  ''' Kills every WindowsCamera process and waits for each to exit; a failure is shown to the user
  ''' and the loop goes on to the next process.
  ''' </summary>
  Private Sub CerrarCamara()
    Dim targetProcesses As Process() = Process.GetProcessesByName("WindowsCamera")
    If targetProcesses.Length > 0 Then

      For Each targetProcess In targetProcesses
        Try
          targetProcess.Kill()
          targetProcess.WaitForExit()
        Catch ex As Exception
          MessageBox.Show("No se pudo cerrar la cámara: " & ex.Message)
        End Try
      Next
    End If
  End Sub

  ''' <summary>
  ''' Overwrites any earlier photo in that slot; a copy error is shown instead of raised, and the
  ''' photo boxes are reloaded either way.
  ''' </summary>
  Private Sub CopyFoto(ByVal filename As String, ByVal num_foto As Integer)
    Dim pic_path As String = GetPicPath(filename, num_foto)
    On Error Resume Next
    ' Copy the file to the new location if Overwrite = False then error will occur if target file exists 
    System.IO.File.Copy(filename, pic_path, True)
    If Err.Number <> 0 Then
      MsgBox(Err.Description, MsgBoxStyle.Exclamation)
    End If
    On Error GoTo 0
    Call LoadFotos()
  End Sub

  ''' <summary>
  ''' Maps slots 1 to 4 to their picture boxes; any other number returns Nothing.
  ''' </summary>
  Public Function GetFoto(ByVal num_foto As Integer) As PictureBox

    Select Case num_foto
      Case 1
        GetFoto = picFoto1
      Case 2
        GetFoto = picFoto2
      Case 3
        GetFoto = picFoto3
      Case 4
        GetFoto = picFoto4
      Case Else
        GetFoto = Nothing
    End Select

  End Function

  Public Function GetPicPath(ByVal filename As String, ByVal num_foto As Integer) As String
    ' The path comes from _filename, not from the filename parameter. If RemoveExt returns R, slot
    ' 1 is R.jpg and slot 3 is R_3.jpg.
    GetPicPath = RemoveExt(_filename) & IIf(num_foto > 1, "_" & num_foto, "") & ".jpg"
  End Function

  Private Sub cmdDelete1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete1.Click
    Call DeletePic(1)
  End Sub

  Private Sub cmdDelete2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete2.Click
    Call DeletePic(2)
  End Sub

  Private Sub cmdDelete3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete3.Click
    Call DeletePic(3)
  End Sub

  Private Sub cmdDelete4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete4.Click
    Call DeletePic(4)
  End Sub

  ''' <summary>
  ''' Does nothing on an empty slot; after the user confirms, it clears the box and deletes the
  ''' file, without calling SetChanged.
  ''' </summary>
  Private Sub DeletePic(ByVal pic_nr As Integer)

    If GetFoto(pic_nr).Image Is Nothing Then Exit Sub

    If MessageBox.Show("¿Desea eliminar la imagen?", app_name, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
      Exit Sub
    End If

    GetFoto(pic_nr).Image = Nothing

    Dim pic_path As String = GetPicPath(_filename, pic_nr)

    System.IO.File.Delete(pic_path)

  End Sub

  ''' <summary>
  ''' These text fields mark the test as changed on validation without checking cargando.
  ''' </summary>
  Private Sub txtLugar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLugar.Validated
    Call SetChanged(True)
  End Sub

  Private Sub txtDni_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDni.Validated
    Call SetChanged(True)
  End Sub

  Private Sub txtNumSerieVMP_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumSerieVMP.Validated
    Call SetChanged(True)
  End Sub

  Private Sub txtFecha_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFecha.Validated
    Call SetChanged(True)
  End Sub

  Private Sub txtAgente_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAgente.Validated
    Call SetChanged(True)
  End Sub

  Private Sub txtObservaciones_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtObservaciones.Validated
    Call SetChanged(True)
  End Sub

  Private Sub mnDirectorio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnDirectorio.Click
    Dim objdir As New FolderBrowserDialog
    objdir.SelectedPath = work_path

    Dim dr As DialogResult = objdir.ShowDialog

    ' Cancel or Abort keep the current work path; any other result switches to the chosen folder
    ' and saves the config.
    If dr = Windows.Forms.DialogResult.Cancel Or dr = Windows.Forms.DialogResult.Abort Then
      Exit Sub
    End If

    work_path = objdir.SelectedPath

    Call ChangeDir()

    Call SaveConfig()

  End Sub

  Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
    ' Skipped during Load; afterwards every resize redraws the graph and moves its legend.
    If cargando Then Exit Sub

    picGraphs.Refresh()
    UpdateLegendPosition()


  End Sub

End Class
