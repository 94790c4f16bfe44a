' Manages the serial link to the dyno. It builds the port list for a combo box and turns a port's
' text back into a port number. It polls the device for its serial number and reacts to it, and it
' opens and closes the connection while updating the main form. The routines share the
' module-level port, con_status and MAC values: myConnect and CheckConnection read port, and
' myClose leaves con_status at NORETRY.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Module comms
    Private Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByVal phkResult As Integer) As Integer
    Private Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
    Private Declare Function RegEnumValue Lib "advapi32.dll" Alias "RegEnumValueA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpValueName As String, ByVal lpcbValueName As Integer, ByVal lpReserved As Integer, ByVal lpType As Integer, ByVal lpData As String, ByVal lpcbData As Integer) As Integer

    'Constants used by API calls
    Public Enum IP_INF
        COM = 1000
        FTDI = 2000
        BLE = 3000
    End Enum

    Private Const READ_CONTROL As Int64 = &H20000
    Private Const HKEY_LOCAL_MACHINE As Int64 = &H80000002
    Private Const KEY_QUERY_VALUE As Int64 = &H1
    Private Const KEY_ENUMERATE_SUB_KEYS As Int64 = &H8
    Private Const KEY_NOTIFY As Int64 = &H10
    Private Const SYNCHRONIZE As Int64 = &H100000
    Private Const STANDARD_RIGHTS_READ As Int64 = (READ_CONTROL)
    Private Const KEY_READ As Int64 = ((STANDARD_RIGHTS_READ Or KEY_QUERY_VALUE Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY) And (Not SYNCHRONIZE))
    Private Const ERROR_SUCCESS As Int64 = 0
    Private Const ERROR_NO_MORE_ITEMS As Int64 = 259
    Private Const MAX_DATA As Integer = 1024
    Private Const REG_DWORD As Int64 = 4
    Public disable_hm10 As Int32 = 0
    Private dyno_type_message As Boolean = True

    '----------------------------------------------------------------------------------
    Public Function GetCOM(ByVal comm_txt As String) As Short
        Dim _COM As Short
        ' Val reads digits from the fourth character on, so "COM7" gives 7. The named entries give
        ' 0 there and are then replaced by their constants. Any other text stays 0, which
        ' LoadCOMcombo skips.
        _COM = Val(VB.Mid(comm_txt, 4))
        If LCase(comm_txt) = "(bluetooth)" Then _COM = COMM_BLE_DIRECT
        If LCase(comm_txt) = "(simulation)" Then _COM = COMM_SIMULATION
        If LCase(comm_txt) = "(ftdi)" Then _COM = COMM_FTDI_DIRECT
        GetCOM = _COM
    End Function

    Public Sub LoadCOMcombo(ByRef cmb As ComboBox, ByVal port As Short, Optional ByVal enable_tcp As Boolean = False, Optional ByVal enable_FTDI As Boolean = False, Optional ByVal enable_simul As Boolean = False)
        ' Remembers the last port list between calls, so the combo is only rebuilt when the list
        ' changes or has been emptied.
        Static last_desc As String = ""
        ' Space-filled buffer that SP_EnumFilter writes the semicolon-separated port list into.
        Dim desc As String = Space(MAX_DATA)
        Dim filter As String
        filter = IIf(config._filter_silabs <> 0, "\Sil", "")
        SP_EnumFilter(IP_INF.COM, desc, filter)
        ' The named pseudo-ports that the caller asks for follow the COM ports.
        desc = desc & IIf(enable_FTDI, ";(FTDI)", "") & IIf(enable_simul, ";(Simulation)", "")
        If cmb.Items.Count = 0 Then last_desc = ""
        If last_desc <> desc Or cmb.Items.Count = 0 Then
            last_desc = desc
            cmb.Items.Clear()
            ' The loop ends only when desc is empty, so it depends on config.parse removing each
            ' item from desc.
            Do While desc <> ""
                Dim comm_txt As String
                Dim com As Short
                comm_txt = config.parse(desc, ";")
                com = GetCOM(comm_txt)
                If com > 0 Then
                    cmb.Items.Add(comm_txt)
                    ' Reselects the entry matching the current port, so rebuilding the list keeps
                    ' the user's choice.
                    If com = port Then
                        cmb.SelectedIndex = cmb.Items.Count - 1
                    End If
                End If
            Loop
        End If
    End Sub
    Public Sub ProcessStrings()
        ' While no serial number is known, sends "N" at most once a second; prox_pregunta holds
        ' the next allowed Timer value in seconds.
        If frmMain.txtNumSerieDyno.Text = "" Then
            Static prox_pregunta As Single
            If DateAndTime.Timer > prox_pregunta Then
                prox_pregunta = DateAndTime.Timer + 1
                SP_PortOutput("N", 1)
            End If
        End If
        Dim buff As String
        buff = New String(" ", 100)
        ' Reads at most eleven strings per call; a reply that starts with a space means nothing
        ' more is waiting.
        For lCount As Integer = 0 To 10
            SP_GetCommsString(buff)
            If Mid(buff, 1, 1) = " " Then Exit For
            If Mid(buff, 1, 5) <> "%SP-0" Then
                If Mid(buff, 1, 4) = "%SN:" Then
                    Dim Index As Int32
                    Dim num_serie As String
                    ' With "%SN:1234X rest", Index is 10 and Mid takes 7 characters from position
                    ' 2, giving "SN:1234". This drops the leading "%" and the character before the
                    ' space.
                    Index = InStr(buff, " ")
                    num_serie = Mid(buff, 2, Index - 3)
                    If num_serie = "SN:040604" Then num_serie = num_serie & "L" '0406042018001 error se equivoca con SN se supone que serial 4 digitos que mes, cuantio amount of years 2018, 001 with 0406042018001
                    frmMain.txtNumSerieDyno.Text = num_serie
                    LoadCertificados(num_serie)
                    If frmBLE_visible Then frmBLE.txtNumSerieDyno.Text = num_serie
                    CheckDynoType(num_serie)
                End If
            End If
        Next
    End Sub
    Private Sub CheckDynoType(ByVal num_serie As String)
        ' The flag starts True and is cleared here, so the type check and its prompt happen only
        ' once per run.
        If dyno_type_message = False Then Exit Sub
        dyno_type_message = False
        Dim new_type As config.DYNO_TYPE
        ' A serial ending in "L", such as the patched "SN:040604L", selects SPEED; anything else
        ' selects POWER.
        If Right(num_serie, 1) = "L" Then
            new_type = config.DYNO_TYPE.SPEED
        Else
            new_type = config.DYNO_TYPE.POWER
        End If
        If _dyno_type <> new_type Then
            ' Only on Yes is the type changed, after which the configuration is reloaded before
            ' the graph and gauges are rebuilt.
            If MsgBox(config.msg(62), MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Dyno type") = MsgBoxResult.Yes Then
                _dyno_type = new_type
                ReadDefaultConfigFile()
                SetupGraph()
                SetupGauges()
            End If
        End If
    End Sub

    Public Sub CheckConnection()
        ' A zero port status forces DISC, so a dropped link triggers myConnect on the next check.
        If SP_PortGetStatus() = 0 Then con_status = COM_STAT.DISC
        If con_status <= COM_STAT.DISC And (port = COMM_BLE_DIRECT Or port < 256) Then
            myConnect()
        End If
    End Sub
    Public Sub myConnect()
        ' A port of 0 falls back to the Bluetooth direct connection.
        If port = 0 Then port = COMM_BLE_DIRECT
        UpdateConStatus()
        If port <= COMM_BLE_DIRECT Then
            frmMain.lblConectando.Visible = True
            frmMain.lblConectando.Refresh()
            UpdatefrmBLE()            'update_ble_form
        End If
        con_status = COM_STAT.DISC       'p/action

        SP_SetRemoteHost(MAC, 0)
        frmMain.Cursor = Cursors.WaitCursor
        con_status = SP_PortOpen(port)   'conect
        ' Ports numbered below COMM_BLE_DIRECT get "AT" and then a connect command with the MAC
        ' appended, 100 ms apart.
        If port < COMM_BLE_DIRECT Then
            SP_PortOutput("AT")
            Sleep(100)
            SP_PortOutput("AT+CON" & MAC)
        End If
        frmMain.Cursor = Cursors.Default

        UpdateConStatus()

        ClearOffTimer()
    End Sub
    Public Sub myClose()
        With frmMain
            .lblConectando.Visible = False
            .picBat.Visible = False
            .lblBat.Visible = False
            .lblVelocidad.Text = "-"
            .lblPotencia.Text = "-"
            .lblRPM.Text = "-"
            .lblFreq.Text = "-"

            ' The serial number and certificates are kept only when a test has changed and tests
            ' are recorded.
            If test.changed = 0 Or SP_GetTestCount() = 0 Then
                .txtNumSerieDyno.Text = ""
                .txtCertRodillo.Text = ""
                .txtCertElectronica.Text = ""
            End If

        End With
        DD_Set_Value(0, 0, 0)
        DD_Set_Value(1, 0, 0)

        ' Ports other than Bluetooth direct get "AT", plus "AT+ROLE0" when disable_hm10 is
        ' nonzero, before closing.
        If port <> COMM_BLE_DIRECT Then
            SP_PortOutput("AT")
            Sleep(100)
            If comms.disable_hm10 Then
                SP_PortOutput("AT+ROLE0")
                Sleep(100)
            End If
        End If
        Try
            SP_PortClose()
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, "BLE CLOSE")
            Exit Sub
        End Try
        con_status = COM_STAT.NORETRY

        UpdateConStatus()
    End Sub


End Module
