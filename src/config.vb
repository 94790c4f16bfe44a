' Keeps the program's settings in the per-user settings store under app_name and loads the roller
' profile, vehicle list, certificates and language texts from files. LoadConfig is the startup
' path: it fills the public fields, sends diameter, inertia and pulses per revolution to the SP_
' routines, makes sure the folders and logos exist, and opens the test log that Datalog_do appends
' to. Translated texts sit in msg and are indexed by each control's numeric Tag; LoadLanguage
' fills msg, and ChangeLanguage and ChangeLanguageMenu apply it. TryOpen and UpdateConStatus move
' con_status between DISC, CONN and DATA and show it on frmMain, and on frmBLE when that form is
' visible.
Imports System.Text
Imports System.IO
Module config
    ''' <summary>
    ''' The values are ordered so that comparisons work: NORETRY is -1, DISC 0, CONN 1 and DATA 2.
    ''' OK has the same value as CONN, so a test of "&gt;= CONN" also accepts DATA.
    ''' </summary>
    Public Enum COM_STAT
        NORETRY = -1
        DISC
        CONN
        DATA
        OK = CONN
    End Enum

    ''' <summary>
    ''' NIMH is 0 and LIPO is 1. The number is what gets saved, and GetSOC uses it to pick a voltage
    ''' table.
    ''' </summary>
    Public Enum BAT_TYPE
        NIMH
        LIPO
    End Enum

    ''' <summary>
    ''' POWER is 0 and SPEED is 1. ReadDefaultConfigFile uses this number as the index of the
    ''' non-comment line it takes from default_config.ini.
    ''' </summary>
    Public Enum DYNO_TYPE
        POWER
        SPEED
    End Enum

    Public Const RPM_TO_KMH_CT As Single = 0.000188496F
    Public Const MAX_DYNO_SPEED As Single = 80
    Public Const MIN_SPEED As Single = 10
    Public Const START_RPM = 300
    Public Const MIN_SPEED_GRD = 25
    Public Const MIN_POWER = 250
    Public Const MAX_ROLLER_GRD = 4000
    Public Const MAX_SPEED_GRD = 40
    Public Const MAX_POT_GRD = 750
    Public Const MIN_LPF = 12
    Public Const HIGH_LPF = 50
    Public Const LOW_VOLTAGE_LEVEL = 20
    Public Const VERY_LOW_VOLTAGE_LEVEL = 0

    Public Const MAX_FOTOS = 4

    Public app_name As String = "SD_LITE"
    ''' <summary>
    ''' test_counter goes back to 0 once it reaches this value.
    ''' </summary>
    Private Const MAXINT32 As Long = Integer.MaxValue
    ''' <summary>
    ''' OpenLog leaves the log open on this file number for the whole run. The other readers here
    ''' use file number 1, so they do not collide with it.
    ''' </summary>
    Private Const LOG_NUMBER As Integer = 9
    Public appdir As String
    Public version_txt As String = "SD-LITE V1.18 (2/OCT/2026). "
    Public port As Integer
    Public dyno_profile_name As String
    Public moi As Single
    Public diameter As Single
    ''' <summary>
    ''' LoadConfig gives moi a default only when PPR is still 2 and no inertia was found.
    ''' </summary>
    Public PPR As Integer = 2
    Public num_informe As Long
    Public idioma As String
    Public ruta_album_camara As String
    Public _filter_silabs As Integer = 1
    Public _show_freq As Integer = 1
    Public filt_freq As Single = 10
    Public BLE_DLL As Integer = 0
    Public time_to_off As Integer
    Public max_velocidad_permitida As Single
    Public _ultimo_sn As String = ""
    Public _show_missing_frames As Integer
    Public _certificado_rodillo As String = ""
    Public _certificado_electronica As String = ""
    Public MAC As String = ""
    Public con_status As COM_STAT
    Public _dyno_type As DYNO_TYPE = DYNO_TYPE.POWER
    Public _bat_type As BAT_TYPE = BAT_TYPE.LIPO

    ''' <summary>
    ''' Entry n holds line n of the .lan file, counted from 1, with everything up to the first ';'
    ''' removed. Controls and menu items select an entry through their Tag.
    ''' </summary>
    Public msg(100) As String
    ''' <summary>
    ''' LoadVehicles fills both collections. models holds every raw line, and brands holds each
    ''' distinct first field, keyed by itself.
    ''' </summary>
    Public brands As Collection
    Public models As Collection
    Public report_landscape As Integer
    Public frmBLE_visible As Boolean
    Public _create_zip_files As Integer
    Public _create_preview_file As Integer

    Public test_counter As Long = 0
    Public tests_no_pass As Long = 0
    Public close_often As Boolean = False
    Public Sub LoadConfig()
        Dim s As String

        appdir = Application.StartupPath
        num_informe = Val(GetSetting(app_name, "main", "num_informe", "1"))
        idioma = GetSetting(app_name, "main", "idioma", "Castellano")
        port = Val(GetSetting(app_name, "main", "port", "25"))

        _ultimo_sn = GetSetting(app_name, "main", "SN", "")
        MAC = GetSetting(app_name, "main", "MAC", "20C38FE38D28")
        time_to_off = Val(GetSetting(app_name, "main", "time_to_off", "120"))
        ' Values under 15 are treated as invalid. For example, a stored 10 becomes 120.
        If (time_to_off < 15) Then time_to_off = 120

        ' Both enums are stored as numbers, and Val turns the stored text back into the enum
        ' value.
        _bat_type = Val(GetSetting(app_name, "main", "battery_type", BAT_TYPE.LIPO))
        _dyno_type = Val(GetSetting(app_name, "main", "dyno_type", DYNO_TYPE.POWER))

        SP_SetRemoteHost(MAC, 0)

        ' This call must follow the read of _dyno_type, because that value picks the profile line.
        ' The clamp after it raises any diameter below 39, for example 30, to 39.
        ReadDefaultConfigFile()
        If (diameter < 39.0) Then diameter = 39.0
        If (PPR = 2 And moi = 0) Then moi = 0.025

        _filter_silabs = Val(GetSetting(app_name, "main", "filter_silabs", 1))
        _show_freq = Val(GetSetting(app_name, "main", "show_freq", 1))
        filt_freq = Val(GetSetting(app_name, "main", "filt_freq", "10"))

        max_velocidad_permitida = Val(GetSetting(app_name, "main", "max_velocidad_permitida", "27.5"))

        _show_missing_frames = Val(GetSetting(app_name, "main", "show_missing_frames", "0"))

        _create_zip_files = Val(GetSetting(app_name, "main", "create_zip_files", "0"))
        _create_preview_file = Val(GetSetting(app_name, "main", "create_preview_file", "0"))

        ' By default main_path is the user's Documents folder plus \DYNOTESTS\, and work_path
        ' defaults to main_path.
        test.main_path = GetSetting(app_name, "main", "main_path", Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\DYNOTESTS\")
        test.work_path = GetSetting(app_name, "main", "work_path", test.main_path)

        comms.disable_hm10 = Val(GetSetting(app_name, "main", "disable_hm10", "0"))
        ' Errors from MkDir, for example when the folder already exists, and from ChDir are
        ' ignored. On Error GoTo 0 then restores normal error handling for the file copies that
        ' follow.
        On Error Resume Next
        MkDir(test.main_path)
        ChDir(test.main_path)
        On Error GoTo 0

        ' Dir returns "" only when the file is missing. The logo shipped in the program folder is
        ' copied only in that case, so a logo the user has replaced is kept.
        s = Dir(test.main_path & "\logo-main.png")
        If (s = "") Then File.Copy(appdir & "\logo-main.png", test.main_path & "\logo-main.png")

        s = Dir(test.main_path & "\logo-print.png")
        If (s = "") Then File.Copy(appdir & "\logo-print.png", test.main_path & "\logo-print.png")

        With frmMain
            UpdateMainTittle()
            ' The file is read fully into memory first, so the picture box keeps no handle open on
            ' logo-main.png.
            .picLogo.Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(test.main_path & "\logo-main.png")))
        End With

        ObtenerRutaAlbumDeCamara()
        If (ruta_album_camara <> "") Then
            ' Saving the folder that was found makes it the first candidate that
            ' ObtenerRutaAlbumDeCamara checks on the next start.
            SaveSetting(app_name, "main", "camera_path", ruta_album_camara)
        End If

        LoadCertificados(_ultimo_sn)

        ' The log is opened last, because it needs main_path and work_path to be set already.
        OpenLog()
    End Sub

    ''' <summary>
    ''' Settings values are read first, each using the field's current value as its default. Then
    ''' the profile line from the file replaces all four values.
    ''' </summary>
    Public Sub ReadDefaultConfigFile()
        diameter = Val(GetSetting(app_name, "main", "diameter", Str(diameter)))
        PPR = Val(GetSetting(app_name, "main", "PPR", PPR))
        moi = Val(GetSetting(app_name, "main", "MOI", Str(moi)))

        Dim fn As String = appdir & "\default_config.ini"

        Dim i = 0
        Dim s As String
        ' Input reads one field, up to the next comma or the end of the line. Profile fields
        ' within a line are therefore separated with ';'.
        FileOpen(1, fn, OpenMode.Input, OpenAccess.Read, OpenShare.Default)
        Do Until EOF(1)
            s = ""
            Input(1, s)
            ' Lines starting with '/' are comments and do not count toward the index. Example: the
            ' lines "//x", "P;0.02;2;40" and "S;0.03;4;50" with _dyno_type SPEED (1) select S,
            ' giving moi 0.03, PPR 4 and diameter 50.
            If Left(s, 1) <> "/" Then
                If (i = _dyno_type) Then
                    dyno_profile_name = parse(s, ";")
                    moi = Val(parse(s, ";"))
                    PPR = Val(parse(s, ";"))
                    diameter = Val(parse(s, ";"))
                End If
                i = i + 1
            End If
        Loop
        FileClose(1)

        ' The values are sent only after the file may have replaced them, so measurement uses the
        ' selected profile.
        SP_SetTestInfo(TGRD, TD.Diameter1, diameter, "")
        SP_SetTestInfo(TGRD, TD.moi, moi, "")
        SP_SetTestInfo(TGRD, TD.PPR, PPR, "")

        SP_SetRecCtrl(SP_CI_PPR, PPR)
        SP_SetRecCtrl(SP_CI_rpm_FSC, 1)
        SP_SetRecCtrl(SP_CI_LPF_5, 5)

    End Sub

    ''' <summary>
    ''' The whole file is read with one InputString and closed before parsing. Each line is added to
    ''' models, and its first ';' field is treated as the brand. Example: the lines "AA;m1", "AA;m2"
    ''' and "BB;m3" add AA and BB to the combo box and all three lines to models. Any exception
    ''' shows the not-found message and leaves the collections partly filled.
    ''' </summary>
    Public Sub LoadVehicles(ByVal cmb As ComboBox)

        Dim s As String
        Dim marca, modelo, t As String
        Dim fn As String = appdir & "\vehicles.csv"
        Try
            FileOpen(1, fn, OpenMode.Input, OpenAccess.Read, OpenShare.Default)
            brands = New Collection
            models = New Collection
            marca = ""
            s = InputString(1, LOF(1))
            FileClose(1)
            Do While s <> ""
                t = parse(s, vbCrLf)
                ' parse skips only one character after the match. With the two-character CRLF
                ' separator, the LF stays at the start of the next piece, and this line removes
                ' it.
                t = Replace(t, Chr(10), "")
                models.Add(t)

                modelo = parse(t, ";")
                ' marca skips runs of lines with the same brand. Contains catches a brand that
                ' appears again further down the file.
                If modelo <> marca Then
                    If Not brands.Contains(modelo) Then
                        brands.Add(modelo, modelo)
                        cmb.Items.Add(modelo)
                    End If
                    marca = modelo
                End If
            Loop
        Catch ex As Exception
            MsgBox(Replace("File '%s' not found!", "%s", "VEHICLES.CSV"), MsgBoxStyle.Exclamation)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' certificados.dat is a series of "key: value" lines. A serial-number line opens a block, and
    ''' the block is used only when its serial equals target. With an empty target, the first
    ''' block's certificates are taken, because enable_write starts True. Any error, such as a
    ''' missing file, leaves both certificate fields empty.
    ''' </summary>
    Public Sub LoadCertificados(ByVal target As String)
        Dim s0 As String
        Dim s1 As String
        Dim s2 As String
        Dim enable_write As Boolean
        Dim fn As String = test.main_path & "\certificados.dat"

        s1 = ""

        enable_write = False
        If target = "" Then enable_write = True

        _certificado_rodillo = ""
        _certificado_electronica = ""
        Try
            FileOpen(1, fn, OpenMode.Input, OpenAccess.Read, OpenShare.Default)
            Do Until EOF(1)
                s2 = ""
                Input(1, s2)
                ' parse removes the key up to the first ':' and leaves only the value in s2. LCase
                ' makes the key match regardless of case.
                s0 = parse(s2, ":")
                Select Case LCase(s0)
                    Case "numero de serie dinamometro"
                        s1 = Trim(s2)
                        If s1 = target Then
                            enable_write = True
                            _ultimo_sn = s1
                        End If
                    Case "certificado rodillo"
                        If (enable_write) Then
                            _certificado_rodillo = Trim(s2)
                        End If
                    Case "certificado electronica"
                        If (enable_write) Then
                            _certificado_electronica = Trim(s2)
                            test.CheckDefaults()
                            ' The electronics certificate closes the block. Later blocks are then
                            ' ignored unless their serial matches target again.
                            enable_write = False
                        End If
                End Select
            Loop
            FileClose(1)

        Catch ex As Exception
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Splits s0 at the first c. s0 keeps the text before it and s1 gets the text after it. If c is
    ''' absent, s0 is left unchanged and s1 is empty. Example: "Speed~Help" with "~" gives s0
    ''' "Speed" and s1 "Help". Only one character after the match is skipped.
    ''' </summary>
    Public Sub parse(ByRef s0 As String, ByRef s1 As String, ByRef c As String)
        Dim ind As Int16

        s1 = ""
        ind = InStr(s0, c)
        If ind > 0 Then
            s1 = Mid(s0, ind + 1)
            s0 = Left(s0, ind - 1)
        End If
    End Sub

    ''' <summary>
    ''' Returns the text before the first c and removes that text plus one character from cadena. If
    ''' there is no match, it returns all of cadena and empties it, which ends the loops that call
    ''' it. Example: "a;b;c" returns "a" and leaves "b;c".
    ''' </summary>
    Public Function parse(ByRef cadena As String, ByVal c As String) As String
        Dim ind As Integer
        Dim ss As String
        ind = InStr(cadena, c)
        If ind > 0 Then
            ss = Left(cadena, ind - 1)
            cadena = Mid(cadena, ind + 1)
        Else
            ss = cadena
            cadena = ""
        End If
        parse = ss
    End Function

    Public Sub LoadLanguage()
        Dim s As String
        Dim ind As Int16
        Dim idi As String = idioma
        Dim fn As String
        If idi = "" Then idi = "Castellano"
        ' Catala uses the Valencia language file.
        If idi = "Catala" Then idi = "Valencia"
        fn = appdir & "\" & idi & ".lan"
        Try
            Dim ChosenEncoding As Encoding = Encoding.Default
            ' Only the Polski and Arabic files are read as UTF-8. All others use the system's
            ' default code page.
            If idi = "Polski" Or idi = "Arabic" Then ChosenEncoding = Encoding.UTF8
            Using tr As StreamReader = New StreamReader(fn, ChosenEncoding)
                Dim i As Integer
                Do While Not tr.EndOfStream
                    s = tr.ReadLine
                    ' When a line has no ';', ind is 0 and Mid keeps the whole line. The two
                    ' characters \r in a text become a real line break. Because msg(i) follows the
                    ' line number, removing a line from a .lan file shifts every entry after it.
                    ind = InStr(s, ";")
                    i = i + 1
                    s = Replace(s, "\r", vbCrLf)
                    msg(i) = Mid(s, ind + 1)
                Loop
            End Using
            UpdateToolTips()
        Catch ex As Exception
            ' On an error the message shows the file path. Entries for lines that were not read
            ' keep their earlier text.
            MsgBox(fn & vbCrLf & Err.Description, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the form breadth-first, using the Collection as a queue: the first item is processed
    ''' and then removed, and any control that has children is queued. Each Tag is used as an index
    ''' into msg. The entry is split at "~" into the display text and the tooltip.
    ''' </summary>
    Public Sub ChangeLanguage(ByRef f As Form)
        Dim s As String
        Dim m As String
        Dim parent As Control
        Dim aControl As Control
        Dim c As New Collection()

        f.Icon = frmMain.Icon
        s = ""
        m = ""
        If f.Tag <> "" Then
            f.Text = msg(f.Tag)
        End If

        c.Add(f)

        Do While c.Count > 0
            parent = c.Item(1)

            For Each aControl In parent.Controls

                s = aControl.Tag
                ' A Tag of "*" marks a control that is never translated.
                If s <> "" And s <> "*" Then
                    s = msg(s)
                    parse(s, m, "~")
                    Dim changeText As Boolean = True

                    If TypeOf aControl Is Button Then
                        ' Buttons that show an image keep their text. They can still receive a
                        ' tooltip.
                        If Not CType(aControl, Button).Image Is Nothing Then
                            changeText = False
                        End If
                    End If


                    ' An entry such as "~Help" has empty text, so it only sets the tooltip.
                    If changeText AndAlso (s <> "") Then aControl.Text = s
                    If m <> "" Then frmMain.ToolTip1.SetToolTip(aControl, m)
                    On Error GoTo 0
                End If

                If Not aControl.Controls Is Nothing AndAlso aControl.Controls.Count > 0 Then c.Add(aControl)

            Next
            c.Remove(1)

        Loop

    End Sub

    ''' <summary>
    ''' Translates only top-level menu items and their direct subitems; any deeper level keeps its
    ''' text. The tooltip part after "~" is discarded.
    ''' </summary>
    Public Sub ChangeLanguageMenu(ByRef m As MainMenu)
        Dim s As String
        Dim x As String
        Dim aControl As MenuItem

        s = ""
        x = ""
        For Each aControl In m.MenuItems
            s = aControl.Tag
            If s <> "" And s <> "*" Then
                s = msg(s)
                parse(s, x, "~")
                If s <> "" Then aControl.Text = s
                On Error GoTo 0
            End If

            If Not aControl.MenuItems Is Nothing Then
                Dim bControl As MenuItem
                For Each bControl In aControl.MenuItems
                    s = bControl.Tag
                    If s <> "" And s <> "*" Then
                        s = msg(s)
                        parse(s, x, "~")
                        If s <> "" Then bControl.Text = s
                    End If
                Next
            End If

        Next

    End Sub

    ''' <summary>
    ''' Numbers written with Str get a leading space when positive. Val ignores that space when
    ''' LoadConfig reads them back.
    ''' </summary>
    Public Sub SaveConfig()
        SaveSetting(app_name, "main", "port", Str(port))
        SaveSetting(app_name, "main", "diameter", Str(diameter))
        SaveSetting(app_name, "main", "MOI", Str(moi))
        SaveSetting(app_name, "main", "PPR", Str(PPR))
        SaveSetting(app_name, "main", "idioma", idioma)

        SaveSetting(app_name, "main", "time_to_off", time_to_off)
        SaveSetting(app_name, "main", "battery_type", _bat_type)

        SaveSetting(app_name, "main", "dyno_type", _dyno_type)
        SaveSetting(app_name, "main", "main_path", test.main_path)
        SaveSetting(app_name, "main", "work_path", test.work_path)
        SaveSetting(app_name, "main", "show_missing_frames", _show_missing_frames)
        SaveSetting(app_name, "main", "create_zip_files", _create_zip_files)
        SaveSetting(app_name, "main", "create_preview_file", _create_preview_file)
        SaveSetting(app_name, "main", "disable_hm10", disable_hm10)
    End Sub

    ''' <summary>
    ''' msg must be reloaded before it is applied to the main form, menu and gauges. SaveConfig
    ''' stores the newly chosen idioma.
    ''' </summary>
    Public Sub ReloadLanguage()
        LoadLanguage()
        ChangeLanguage(frmMain)
        ChangeLanguageMenu(frmMain.MainMenu)
        SaveConfig()
        test.UpdateMaxs()
        UpdateGaugesNames()
    End Sub

    ''' <summary>
    ''' Builds the pattern "0" followed by "." and one zero per decimal. Example: 3.14159 with 2
    ''' uses "0.00" and gives "3.14". Commas are replaced with points, so the output uses '.'
    ''' whatever the locale. A value of 0 or below gives "0".
    ''' </summary>
    Public Function myFormat(ByVal numero As Object, ByVal decimales As Integer) As String
        Dim ss As String

        ss = "0"
        If decimales > 0 Then ss = "0."
        Do While decimales > 0
            ss = ss & "0"
            decimales = decimales - 1
        Loop
        myFormat = Replace(Format(numero, ss), ",", ".")
    End Function

    Public Sub UpdateGaugesNames()
        ' Gauge 0 shows speed in km/h and gauge 1 shows power in W. Each is skipped while its text
        ' is still empty.
        If msg(7) <> "" Then DD_Set_Text(0, msg(7), "km/h")
        If msg(5) <> "" Then DD_Set_Text(1, msg(5), "W")
    End Sub

    ''' <summary>
    ''' If the port is COMM_BLE_DIRECT or disable_hm10 is set, and test.GetOffTimeout returns 0, the
    ''' link is closed and marked DISC. Otherwise a DISC link is connected and promoted to CONN when
    ''' the port status is 2. If an error occurs while the link is still DISC, the routine returns
    ''' at once.
    ''' </summary>
    Public Sub TryOpen()

        Dim ncon As Single
        Dim s As String

        If ((port = COMM_BLE_DIRECT) Or disable_hm10) AndAlso (test.GetOffTimeout = 0) Then
            If ((port = COMM_BLE_DIRECT) Or disable_hm10) Then comms.myClose()
            con_status = COM_STAT.DISC
            UpdateConStatus()
        Else
            If con_status = COM_STAT.DISC Then
                Try
                    If SP_PortGetStatus() < 1 Then comms.myConnect()
                    If SP_PortGetStatus() = 2 Then con_status = COM_STAT.CONN
                Catch ex As Exception
                    If con_status = COM_STAT.DISC Then Exit Sub
                End Try
            End If
            If SP_PortSetMode(-1) = 0 Then 'ping device
                ' This runs only when there is a non-zero off-timeout and the port number is below
                ' COMM_BLE_DIRECT. It switches to mode 1 for AT commands, and mode 0 is restored
                ' afterwards.
                If (test.GetOffTimeout And (port < COMM_BLE_DIRECT)) Then
                    SP_PortOutput("AT")
                    SP_PortSetMode(1) 'bluetooth mode
                    Sleep(100)
                    If disable_hm10 Then
                        SP_PortOutput("AT+ROLE1")
                        Sleep(100)
                    End If
                    ' Waits up to 4 seconds for a line starting with "OK+CONN:" or "%WAKE" and
                    ' answers it with a space. DoEvents keeps the interface responding during the
                    ' wait.
                    ncon = DateAndTime.Timer + 4
                    Do While DateAndTime.Timer < ncon
                        Sleep(100)
                        Application.DoEvents()
                        s = SP_LineInput()
                        If Left(s, 8) = "OK+CONN:" Or Left(s, 5) = "%WAKE" Then
                            SP_PortOutput(" ")
                            Exit Do
                        End If

                    Loop
                End If
                SP_PortSetMode(0)
                UpdateConStatus()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Promotes con_status to CONN when the port status is above 1, and to DATA when the roller
    ''' channel's timeout value is non-zero. The icon name is built from "bt_" or "usb_" plus
    ''' "blue", "on" or "err". For example, a direct BLE link that is receiving data shows "bt_blue"
    ''' with the tooltip msg(23).
    ''' </summary>
    Public Sub UpdateConStatus()
        Dim ss As String
        Dim s As String
        Dim chT As Long

        With frmMain
            If con_status = COM_STAT.NORETRY Then
                .lblConectando.Visible = False
            ElseIf SP_PortGetStatus() > 1 And con_status < COM_STAT.CONN Then
                con_status = COM_STAT.CONN
                .lblConectando.Visible = False
            End If

            chT = SP_GetChTimeout(CH.ROLLER_M)
            ss = IIf(port = COMM_BLE_DIRECT, "bt_", "usb_")
            If con_status > COM_STAT.DISC Then
                If (chT <> 0) Then
                    con_status = COM_STAT.DATA
                    .lblConectando.Visible = False
                End If
                .picConnection.Image = .im.Images(ss & IIf(chT <> 0, "blue", "on"))
                s = IIf(chT <> 0, msg(23), msg(25))
                .ToolTip1.SetToolTip(.picConnection, s)
            Else
                .picConnection.Image = .im.Images(ss & "err")
                s = msg(24)
                .ToolTip1.SetToolTip(.picConnection, msg(24))
            End If
            .picConnection.Visible = True

            ' The battery text is reset to "-" when there is no link or no roller data, so an old
            ' reading is not left on screen.
            If (con_status <= COM_STAT.DISC) Or (chT = 0) Then
                .lblBat.Text = "-"
            End If

            UpdatefrmBLE()
        End With
    End Sub

    ''' <summary>
    ''' Copies the connection and battery display of frmMain onto frmBLE, and only while
    ''' frmBLE_visible is set.
    ''' </summary>
    Public Sub UpdatefrmBLE()
        If frmBLE_visible Then
            With frmMain
                frmBLE.lblConectando.Visible = .lblConectando.Visible
                frmBLE.picConnection.Visible = .picConnection.Visible
                frmBLE.picConnection.Image = .picConnection.Image

                frmBLE.picBat.Visible = .picBat.Visible
                frmBLE.lblBat.Visible = .lblBat.Visible
                frmBLE.lblBat.ForeColor = .lblBat.ForeColor
                frmBLE.lblBat.Text = .lblBat.Text
            End With
        End If
    End Sub

    ''' <summary>
    ''' Converts a voltage to a percentage by linear interpolation between the points of the chosen
    ''' table. LiPo example at 3.9 V: the first point above it is 3.95, so (3.9-3.84)/0.11*25+50
    ''' gives about 63.6, stored as 64. A voltage below the first point returns 0, and one at or
    ''' above the last point stays 100.
    ''' </summary>
    Public Function GetSOC(ByVal volt As Single) As Integer

        Dim volt_lipo() As Single = {3.27, 3.71, 3.84, 3.95, 4.2}
        Dim level_lipo() As Single = {0, 15, 50, 75, 100}
        Dim volt_nimh() As Single = {3.0, 3.6, 3.9, 4.3}
        Dim level_nimh() As Single = {0, 20, 50, 75, 100}
        Dim ss, y1, x1 As Single
        Dim out As Integer = 100
        Dim refer_volt(), refer_level() As Single
        Dim i As Int16

        Select Case _bat_type
            Case BAT_TYPE.LIPO
                refer_volt = volt_lipo
                refer_level = level_lipo
            Case Else
                refer_volt = volt_nimh
                refer_level = level_nimh
        End Select

        For i = 0 To refer_volt.GetLength(0) - 1
            If volt < refer_volt(i) Then
                If i < 1 Then
                    GetSOC = 0
                    Exit Function
                End If
                ss = volt - refer_volt(i - 1)
                x1 = refer_volt(i) - refer_volt(i - 1)
                y1 = refer_level(i) - refer_level(i - 1)
                out = ss / x1 * y1 + refer_level(i - 1)
                Exit For
            End If
        Next
        Static numcounts As Integer
        If out < 0 Then
            If numcounts < 10 Then
                numcounts += 1
            Else
                If con_status >= COM_STAT.CONN Then
                    test.ShowMessage(43, True)
                    comms.myClose()
                    UpdateConStatus()
                Else
                    test.HideMessage()
                End If
                numcounts = 0
            End If
        Else
            numcounts = 0
        End If

        GetSOC = out
    End Function

    Public Function ValC(ByVal txt As String) As Single
        'Converte text a valor numeric independentment de la coma
        txt = Replace(txt, ",", ".")
        ValC = Val(txt)
    End Function

    Public Sub UpdateToolTips()
        With frmMain
            .ToolTip1.SetToolTip(.picFoto1, msg(44))
            .ToolTip1.SetToolTip(.picLogo, "Logo")
        End With
    End Sub

    ''' <summary>
    ''' Counts only other processes that run the same executable path. A copy of the program with
    ''' the same name started from another folder does not count.
    ''' </summary>
    Public Function IsPreviousInstanceRunning() As Boolean
        Dim current As System.Diagnostics.Process = System.Diagnostics.Process.GetCurrentProcess()

        ' Obtiene todas las instancias del proceso con el mismo nombre
        Dim instances() As System.Diagnostics.Process = _
            System.Diagnostics.Process.GetProcessesByName(current.ProcessName)

        ' Compara cada instancia con el proceso actual
        For Each process As System.Diagnostics.Process In instances
            ' Si la ruta del ejecutable es la misma, verdadero
            If (process.Id <> current.Id) AndAlso _
               (process.MainModule.FileName = current.MainModule.FileName) Then _
                   Return True
        Next
        ' Si llegó hasta aquí, quiere decir que no esta 
        Return False
    End Function


    ''' <summary>
    ''' Candidates are tried in order: the saved camera_path, then Camera Roll under Pictures, then
    ''' two User Shell Folders registry values with environment variables expanded. Each candidate
    ''' is accepted only if the folder exists, and "" means none was found.
    ''' </summary>
    Private Sub ObtenerRutaAlbumDeCamara()
        'Inicializa la variable con el valor guardado en el registro
        ruta_album_camara = GetSetting(app_name, "main", "camera_path", "")
        If (ruta_album_camara <> "" And System.IO.Directory.Exists(ruta_album_camara)) Then Exit Sub

        'Si la ruta ya existen es que el usuario no ha cambiado la ubicación
        ruta_album_camara = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyPictures), "Camera Roll")
        If System.IO.Directory.Exists(ruta_album_camara) Then Exit Sub

        'Si hemos llegado hasta aquí quiere decir que la ruta no existe, el motivo
        'es que el usuario ha cambiado la ubicación del albúm de camara.
        'Buscamos la ruta actual
        Try
            Dim key As Microsoft.Win32.RegistryKey = _
                Microsoft.Win32.Registry.CurrentUser.OpenSubKey( _
                    "Software\Microsoft\Windows\CurrentVersion\Explorer\User Shell Folders")

            If Not key Is Nothing Then
                Dim folder As String = ""
                'Intenta leer con WindosMobile Device Center
                folder = key.GetValue("{AB5FB87B-7CE2-4F83-915D-550846C9537B}", "").ToString
                If folder <> "" Then
                    ruta_album_camara = System.Environment.ExpandEnvironmentVariables(folder)
                    If Not System.IO.Directory.Exists(ruta_album_camara) Then ruta_album_camara = ""
                End If
                ' Directory.Exists("") is false, so the second value is also tried when the first
                ' was empty or missing.
                If Not System.IO.Directory.Exists(ruta_album_camara) Then
                    'Intenta leer con Windows 7 Phone
                    folder = key.GetValue("{767E6811-49CB-4273-87C2-20F355E1085B}", "").ToString()
                    If folder <> "" Then
                        ruta_album_camara = System.Environment.ExpandEnvironmentVariables(folder)
                        If Not System.IO.Directory.Exists(ruta_album_camara) Then ruta_album_camara = ""
                    End If
                End If
                key.Close()
            End If
        Catch ex As Exception
            Exit Sub
        End Try

        If ruta_album_camara = "" Or Not System.IO.Directory.Exists(ruta_album_camara) Then ruta_album_camara = ""

    End Sub

    ''' <summary>
    ''' Val("") is 0, so both counters start at zero on the first run. The header is written only
    ''' when the log file is new; otherwise the file is opened for appending. In both cases it stays
    ''' open under LOG_NUMBER for later rows.
    ''' </summary>
    Private Sub OpenLog()
        Dim path_log As String
        Dim filename As String
        test_counter = Val(GetSetting(app_name, "log", "number_of_tests", ""))
        tests_no_pass = Val(GetSetting(app_name, "log", "tests_no_pass", ""))
        Try
            test.CheckCurDir(test.main_path)
            test.CheckCurDir(test.work_path)

            path_log = test.main_path & "\log\"
            If Not System.IO.Directory.Exists(path_log) Then System.IO.Directory.CreateDirectory(path_log)
            filename = path_log & "tests.log.csv"

            If Dir(filename) = "" Then
                FileOpen(LOG_NUMBER, filename, OpenMode.Output)
                Print(LOG_NUMBER, "Informe;Fecha;Lugar;DNI;Marca;Modelo;Num_Serie_VMP;Observaciones;Velocidad_Max;Potencia_Max;Result;Num_Serie_Dyno;Certificado_Rodillo;Certificado_Electronica;" & vbCrLf)
            Else
                FileOpen(LOG_NUMBER, filename, OpenMode.Append)
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "LOG")
        End Try

    End Sub

    ''' <summary>
    ''' Writes one row whose 14 fields follow the header order written by OpenLog. A failed write is
    ''' silently ignored.
    ''' </summary>
    Public Sub Datalog_do()
        Try
            With frmMain
                Print(LOG_NUMBER, _
                  GetText(.txtNumInforme.Text) & ";" & _
                  GetText(.txtFecha.Text) & ";" & _
                  GetText(.txtLugar.Text) & ";" & _
                  GetText(.txtDni.Text) & ";" & _
                  GetText(.cmbMarca.Text) & ";" & _
                  GetText(.cmbModelo.Text) & ";" & _
                  GetText(.txtNumSerieVMP.Text) & ";" & _
                  GetText(.txtObservaciones.Text) & ";" & _
                  GetText(Format(test._max_speed, "0.0")) & ";" & _
                  GetText(Format(test._max_power, "0")) & ";" & _
                  GetText(test._result_txt) & ";" & _
                  GetText(.txtNumSerieDyno.Text) & ";" & _
                  GetText(.txtCertRodillo.Text) & ";" & _
                  GetText(.txtCertElectronica.Text) & ";" & _
                  vbCrLf)

            End With
        Catch ex As Exception
        End Try

        ' Only tests whose top speed is above MIN_SPEED (10) are counted. When the counter reaches
        ' Integer.MaxValue it wraps to 0 and is then incremented to 1.
        If (test._max_speed > MIN_SPEED) Then
            If (test_counter >= MAXINT32) Then test_counter = 0
            test_counter = test_counter + 1
            SaveSetting(app_name, "log", "number_of_tests", test_counter)
            If (test._result_bool = False) Then
                tests_no_pass = tests_no_pass + 1
                SaveSetting(app_name, "log", "tests_no_pass", tests_no_pass)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Both folders are checked before ChDir switches to work_path. The window title is then
    ''' rebuilt to show the new path.
    ''' </summary>
    Public Sub ChangeDir()
        test.CheckCurDir(test.main_path)
        test.CheckCurDir(test.work_path)
        ChDir(test.work_path)
        UpdateMainTittle()
    End Sub

    Public Sub UpdateMainTittle()
        ' A saved "titulo" replaces the whole default text, including the work path. version_txt
        ' is always put in front.
        frmMain.Text = version_txt & GetSetting(app_name, "main", "titulo", "PrilaVik. Dinamómetro VMPs. " & test.work_path)
    End Sub

    Public Sub ShowCoordinates()
        Dim x0 As Single
        Dim y0 As Single

        ' The two values are shown one per line in a message box.
        SP_GetPosition(x0, y0)
        MsgBox(x0 & vbCrLf & y0)
    End Sub
End Module
