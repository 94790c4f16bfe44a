' Gathers the constants, item codes and DLL declarations through which the program drives the
' native SPVIEW50 library, plus a few managed wrappers over them. Tests are addressed by a Short
' test number and channels by a Short key from the CH and CD codes, all below MAX_CHANNELS. The
' property read or written is picked by an item code from an enum such as TD, CI, CTRL or VO,
' passed to the matching SP_Get and SP_Set pair. Text crosses the boundary three ways: String
' parameters under the Declare default ANSI marshalling, an explicit LPStr for SP_AddCh, and
' UTF-16 byte arrays built by SP_SetXnameC and SP_SetChName. SP_PortOutput and SP_LineInput wrap
' the character-level port calls, the latter draining SP_PortInput until it reports a negative
' value.
Imports System.Threading
Imports System.Text

Module SPVIEW50

    Public Const TGRD As Short = -1
    Public Const TEST_SIMULATION As Short = -2
    ''' <summary>
    ''' Channel keys run 0 to 255, since the highest CH code, CURRENT_GEAR, is 255, so every key
    ''' fits within 256 slots.
    ''' </summary>
    Public Const MAX_CHANNELS As Short = 256
    Public Const MAX_NAME As Short = 40

    ''' <summary>
    ''' Colors use the byte order of a Win32 COLORREF, &amp;H00BBGGRR: RED = 255 = &amp;HFF sits in
    ''' the low byte and BLUE = 16711680 = &amp;HFF0000 in the third, so WHITE is &amp;HFFFFFF and
    ''' MAGENTA, 16711935 = &amp;HFF00FF, is red plus blue.
    ''' </summary>
    Public Const WHITE As Integer = 16777215
    Public Const YELLOW As Integer = 65535
    Public Const RED As Integer = 255
    Public Const GREEN As Integer = 65280
    Public Const BLUE As Integer = 16711680
    ''' <summary>
    ''' 20480 is &amp;H5000, a green byte of &amp;H50 (80) with red and blue at zero.
    ''' </summary>
    Public Const DARK_GREEN As Integer = 20480
    Public Const MAGENTA As Integer = 16711935

    Public Const COMM_SIMULATION As Integer = 1000
    Public Const COMM_WIFI As Integer = 1001
    Public Const COMM_FTDI_DIRECT As Integer = 1002
    Public Const COMM_BLE_DIRECT As Integer = 1003

    ''' <summary>
    ''' Numbered by declaration order from 0 (ON_CONNECTED) to 8 (ON_DATAFRAME); the DLL sees only
    ''' these numbers, so inserting a member in any implicitly numbered enum here shifts every later
    ''' code.
    ''' </summary>
    Public Enum CB
        ON_CONNECTED
        ON_DISCONNECTED
        ON_REC_MODE_CHANGED
        ON_STRING
        ON_COMMAND
        ON_CONFIG_OK
        ON_CONFIG_NOK
        ON_EXT_CONFIG
        ON_DATAFRAME
    End Enum

    Public Enum CFG
        START_OF_FRAME
        END_OF_FRAME_OK
        END_OF_FRAME_NOK
        TEMP_VALUE
        CURR_VALUE
        GET_MIN
        GET_MAX
        GET_DECS
        GET_ACCURACY
        GET_IS_CONFIG
        GET_IS_AVAIL
    End Enum

    Public Enum AVAIL
        NONE
        SW
        HW
    End Enum

    ''' <summary>
    ''' Codes run 0 (ShowLabel) to 28 (ShowPeakValues). CF continues from 29, so a member appended
    ''' here would take the same number as CF.skip_bp.
    ''' </summary>
    Public Enum VO
        ShowLabel
        AutoScale
        BlockScroll
        BlockTracking
        EnableAverageHP
        avRPMini
        avRPMend
        avTimeIni
        avTimeEnd
        OX
        zoomX
        zoom
        font_size
        scrollX
        scrollY
        SecondaryTest
        Charset
        TestSelCur
        TestSelCur2
        offsetY
        ChGroupFilt
        ScalesQueue
        vehicle_dyno
        GroupChColors
        HideNegative
        BackColor
        ForeColor
        GridColor
        ShowPeakValues
    End Enum

    Public Enum VIEW
        MAIN
        REPORT
        BOTTOM
    End Enum

    ''' <summary>
    ''' Item codes for SP_GetCh and SP_SetCh, numbered by position: visible is 0, name is 7 (the one
    ''' SP_SetChName sends), user_type 20, maxv 21 after the blank line, and water 58.
    ''' </summary>
    Public Enum CI
        visible
        changed
        available
        hide
        record
        key
        debug
        name
        unit
        min
        max
        max_wheel
        max_engine
        losses
        alarm_min
        alarm_max
        raw_scale
        raw_offset
        user_scale
        user_offset
        user_type

        maxv
        uppb
        lowb
        minzv
        maxAT
        graph_scale
        graph_offset
        x1
        x2
        y1
        y2
        filter
        decs
        add_calc
        graph_side
        formula
        reserved
        interpolate
        recalculate_after_test
        freq
        linethickness
        chtype
        preset
        size
        pos
        group
        IsInternal
        IsCalculated
        IsPower
        IsTorque
        IsRoller
        IsEngine
        timeoffset
        color
        ref_line
        draw_dot__
        peak
        water
    End Enum

    Public Enum CT
        DCH
        DCC
        DIC
        CHP
        CTQ
        A5V
        ATC
        CAN
        UCC
        OBD
        PWS
        EGA
        IR
        WS
        EXT
    End Enum

    ''' <summary>
    ''' SP1 is pinned to 1 and SP3 to 3, so SP4, SP5 and SP6 follow as 4, 5 and 6 and each value
    ''' matches the number in its name; 2 has no member.
    ''' </summary>
    Public Enum DEVICE
        SP1 = 1
        SP3 = 3
        SP4
        SP5
        SP6
    End Enum

    ''' <summary>
    ''' MAX_DYNO_ENUM is 9, the count of the nine dyno types declared before it, which makes it a
    ''' bound for loops or arrays over them.
    ''' </summary>
    Public Enum DYT
        ENGINE
        MOTORCYCLE
        KART
        CAR_SINGLE_AXLE
        CAR_SINGLE_AXLE_2_SENSOR
        CAR_AWD
        CAR_HUB2
        CAR_AWD_4_SENSORS
        CAR_HUB4
        MAX_DYNO_ENUM
    End Enum

    ''' <summary>
    ''' Members that share a value are the same key: LAMBDA1 and ANA1 at 74, LAMBDA2 and ANA2 at 75,
    ''' CAN_BASE and CAN_PWS1 at 96, OBD_DTC and OBD_ENGINE_RPM at 145, and each other *_BASE with
    ''' its first channel. A Select Case cannot tell such names apart, and ToString returns only one
    ''' of them.
    ''' </summary>
    Public Enum CH
        MIN = 24
        '-----------------
        CALC_HP1 = &H20
        ''' <summary>
        ''' CALC_HP1 is &amp;H20 = 32, so the HP and TQ pairs alternate from here: CALC_TQ1 33,
        ''' CALC_HP2 34, up to CALC_TQ4 39.
        ''' </summary>
        CALC_TQ1
        CALC_HP2
        CALC_TQ2
        CALC_HP3
        CALC_TQ3
        CALC_HP4
        CALC_TQ4
        ''' <summary>
        ''' ROLLER1 to ROLLER4 are 44 to 47, declared before ACCEL1 = 40 though higher in value; 41
        ''' to 43 have no name here.
        ''' </summary>
        ROLLER1 = 44
        ROLLER2
        ROLLER3
        ROLLER4
        ACCEL1 = 40 '   &H28 = 40
        ''' <summary>
        ''' From ROLLER_M = 48 the members count on: ENGINE 49, POWER 50, TORQUE 51, EHP 52,
        ''' CALC_RPM 53, ROLLER_DIF 54, SERVO_OUT 55; 56 has no name.
        ''' </summary>
        ROLLER_M = 48  ' ... &H30 = 48
        ENGINE
        POWER
        TORQUE
        EHP
        CALC_RPM
        ROLLER_DIF
        SERVO_OUT
        ''' <summary>
        ''' IGN_ANGLE 57 and LOSSES_HP 58; key 59 is named only in CD, as energy.
        ''' </summary>
        IGN_ANGLE = 57
        LOSSES_HP
        ''' <summary>
        ''' PID_REF 60, BRAKE1 61, TQ_TARGET 62, BRAKE2 63 and RATIO 64, after which TERMO1 to
        ''' TERMO4 continue as 65 to 68.
        ''' </summary>
        PID_REF = 60
        BRAKE1
        TQ_TARGET
        BRAKE2
        RATIO
        '---------------
        TERMO1
        TERMO2
        TERMO3
        TERMO4
        '---------------
        LCELL1 = 73
        ''' <summary>
        ''' Load cells are not contiguous: LCELL1 is 73, while LCELL2 to LCELL4 are 84 to 86, past
        ''' the analog block 74 to 81 and COUNT1 at 82.
        ''' </summary>
        LCELL2 = 84
        LCELL3 = 85
        LCELL4 = 86
        LAMBDA1 = 74
        LAMBDA2 = 75
        '--------------
        ANA1 = 74
        ANA2 = 75
        ANA3 = 76
        ANA4 = 77
        ANA5 = 78
        ANA6 = 79
        ANA7 = 80
        ANA8 = 81
        BRAKE3 = 87
        BRAKE4 = 88
        COUNT1 = 82
        STATUS_RELAYS = 94
        SAMPLES_COUNT = 95
        '----------------------
        ' CAN bus
        CAN_BASE = 96
        CAN_PWS1 = 96
        '--------------------
        'channels calculated from canbus
        CALC_BASE = &H80
        ''' <summary>
        ''' CALC_BASE is &amp;H80, which is 128, so CALC_0 shares its value.
        ''' </summary>
        CALC_0 = 128
        '----------------------------
        ' OBD II Bus
        OBDII_BASE = 144
        ''' <summary>
        ''' OBD_DTC shares 145 with OBD_ENGINE_RPM, one above OBDII_BASE at 144.
        ''' </summary>
        OBD_DTC = 145
        OBD_ENGINE_RPM = 145
        OBD_ENGINE_TEMP = 146
        OBD_THROTTLE = 147
        OBD_CALC_LOAD = 148
        OBD_INTAKE_AIR_TEMP = 149
        OBD_BATTERY = 150
        OBD_SPEED_KMH = 152
        OBD_MAF = 155
        OBD_ADV_TIME_1 = 156
        OBD_O2_SENSOR_1 = 162
        OBD_O2_SENSOR_2 = 163
        OBD_O2_SENSOR_3 = 164
        OBD_O2_SENSOR_4 = 165
        OBD_SEC_THROTTLE = 166
        OBD_GEAR = 167
        OBD_INTAKE_AIR_PRES = 168
        OBD_OTHER = 169
        ' SP5
        ' PWS MODULE
        PWS_BASE = 192
        PWS_0 = 192
        PWS_1 = 193
        PWS_2 = 194
        PWS_3 = 195
        'SOLUCIONES EGA
        EGA_BASE = 200
        EGA_0 = 200
        EGA_1 = 201
        EGA_2 = 202
        EGA_3 = 203
        'SOLUCIONES IR
        IR_BASE = 208
        IR_0 = 208
        IR_1 = 209
        IR_2 = 210
        IR_3 = 211
        'SOLUCIONES WS
        WS_BASE = 212
        WS_TEMP = 212
        WS_HUM = 213
        WS_PRESS = 214
        'SOLUCIONES EXT ANALOG
        EXT_ANA_BASE = 216
        '-----------------------
        FRONT_LR_DIF = 250
        ''' <summary>
        ''' FRONT_LR_DIF is 250; the run ends at CURRENT_GEAR = 255, the last key below
        ''' MAX_CHANNELS.
        ''' </summary>
        REAR_LR_DIF = 251
        GPS_LON = 252
        GPS_LAT = 253
        CURRENT_RATIO = 254
        CURRENT_GEAR = 255

    End Enum

    ''' <summary>
    ''' Channel keys of the recorded test, the CH keys where one is the other. All stay below
    ''' MAX_CHANNELS.
    ''' </summary>
    Public Enum CD
        ''' <summary>
        ''' accel 40, RPM 48, power 50 and EST_RPM 53 come from CH; energy 59 fills the gap between
        ''' CH.LOSSES_HP and CH.PID_REF.
        ''' </summary>
        accel = CH.ACCEL1
        RPM = CH.ROLLER_M
        power = CH.POWER
        EST_RPM = CH.CALC_RPM
        energy = 59
        ''' <summary>
        ''' Each customN is 224 + N: custom1 225, custom8 232, custom15 239, all above
        ''' CH.EXT_ANA_BASE = 216 and below CH.FRONT_LR_DIF = 250.
        ''' </summary>
        custom1 = 225
        custom2 = 226
        custom8 = 232
        custom15 = 239
    End Enum

    ''' <summary>
    ''' View options of SP_SetViewOpt, continuing the VO codes.
    ''' </summary>
    Public Enum CF
        bkg_color = VO.BackColor
        grid_color = VO.GridColor
        ''' <summary>
        ''' skip_bp is 28 + 1 = 29, so Md_bkg_color, Md_ch_amp and bkg_img follow as 30, 31 and 32,
        ''' clear of every VO code, while bkg_color and grid_color are aliases of VO 25 and 27.
        ''' </summary>
        skip_bp = VO.ShowPeakValues + 1
        Md_bkg_color
        Md_ch_amp
        bkg_img
    End Enum

    Public Enum EVENTS
        SD_START
        START_TEST
        END_TEST
        SD_CLOSE
    End Enum

    ''' <summary>
    ''' Every code is negative, from -1 to -12 in steps of one.
    ''' </summary>
    Public Enum PWS_ERR                             'NEGATIVE
        PWS_TIMEOUT = -1
        BAD_CONFIG = -2
        VOLT_OFF_COND = -3
        OVER_TEMP = -4
        UNDER_VOLTAGE = -5
        OVER_VOLTAGE = -6
        OUT_OF_SYNC = -7
        POS_LEAKAGE = -8
        NEG_LEAKAGE = -9
        SP5_TIMEOUT = -10
        NO_VOLT_ON_COND = -11
        NO_CURR_ON_COND = -12
    End Enum

    ''' <summary>
    ''' PROC_APPLY_CHANGES is pinned at -3, so PROC_RESTORE and PROC_INIT take -2 and -1, NONE is 0,
    ''' and ALL, LOSSES, LOSSES_NEW and CALC_ENDS follow as 1 to 4.
    ''' </summary>
    Public Enum HPC
        PROC_APPLY_CHANGES = -3
        PROC_RESTORE
        PROC_INIT
        NONE
        ALL
        LOSSES
        LOSSES_NEW
        CALC_ENDS
    End Enum

    Public Enum WD
        FRONT
        REAR
        AWD_MODE
        HUB2_FRONT
        HUB2_REAR
        HUB4_AWD
    End Enum

    ''' <summary>
    ''' Passed ByRef to SP_GetCurPos; a VB Structure is laid out sequentially by default, so the
    ''' native side sees an Integer then three Singles, 16 bytes in all, and the field order must
    ''' stay as it is.
    ''' </summary>
    Public Structure CUR_POS
        Public ipos As Integer
        Public time_pos As Single
        Public curValueX As Single
        Public curValueY As Single
    End Structure

    ''' <summary>
    ''' SP_SetCallBack receives a CallBack as a function pointer that the runtime does not track, so
    ''' the delegate instance has to stay referenced from managed code for as long as the DLL may
    ''' call it, or the garbage collector can reclaim it.
    ''' </summary>
    Public Delegate Function CallBack(ByVal param1 As Integer, ByVal param2 As Integer) As Integer

    ''' <summary>
    ''' Item codes of SP_GetTestInfo and SP_SetTestInfo, numbered by position from Test_Name = 0 to
    ''' PID_not_responding_times = 75. The last four members are aliases: count = pos_view (64),
    ''' size = TestSize (72), moi = Inertia1 (10) and PPR = Teeth (24).
    ''' </summary>
    Public Enum TD
        Test_Name
        Full_Path
        Track
        MAC
        Ratio
        Ratio_Mode
        Diameter1
        Diameter2
        Diameter3
        Diameter4
        Inertia1
        Inertia2
        Inertia3
        Inertia4
        Weight
        CorrFactor
        AirDensity
        Version
        TimeOffset
        AverageHP
        AverageTQ
        AvTimeHP
        AvTimeTQ
        Channels
        Teeth
        PreCount
        PostCount
        PosRecord
        RollerFilter
        HFfilter
        LPfilter
        EnhancedFilter
        ClutchFilter
        Visible
        Freq0
        SPx_device
        Test_Mode
        backup_done
        drive_mode
        transmission
        record_accel
        dyno_type
        rollers
        rollers_array
        Recalculable
        Edited
        chk_errors
        HP_recorded
        histo_ch
        pos_negative
        pos_coasting
        Enable_EngInertia
        EngineInertia
        has_corr_channels
        GPS_valid_data
        RecalculateCoast
        UsePolynomCoast
        UsePolynomHP
        Losses_A
        Losses_B
        Static_Loss_Enabled
        disable_cell_coast
        braked_coasting_val
        Slip_Comp
        pos_view
        delay_comp
        Slip_min_power
        Slip_max_power
        Slip_min_value
        Slip_max_value
        WheelDiameter
        Xratio
        TestSize
        pulse_dist
        sampling_freq
        PID_not_responding_times
        count = pos_view
        size = TestSize
        moi = Inertia1
        PPR = Teeth
    End Enum

    Public Enum SI
        TIME
        MINRPM1
        MAXRPM1
        MINRPM2
        MAXRPM2
    End Enum

    Public Enum ET
        EMPTY
        PETROL
        DIESEL
        TURBO_PETROL
        TURBO_DIESEL
        OTHER
    End Enum

    ''' <summary>
    ''' WHATEVER = -1 sits before the three modes, which take 0, 1 and 2.
    ''' </summary>
    Public Enum GM
        WHATEVER = -1
        MODE_TIME
        MODE_SPEED
        MODE_RPM
    End Enum

    Public Enum RM
        USE_CLAMP
        OBDII_XDS
        FIXED_RATIO
        TEST_RATIO
    End Enum

    ''' <summary>
    ''' Only -2, 0 and 2 are named; 1 has no member.
    ''' </summary>
    Public Enum RTU
        NO_CHANGE = -2
        NO_UPDATE = 0
        CONTINUOUS = 2
    End Enum

    Public Enum TQM
        ENGINE
        ROLLER
        THRUST
    End Enum

    ''' <summary>
    ''' INERTIAL to TORQUE are 0 to 7; UNKNOWN is pinned at 9, leaving 8 unnamed.
    ''' </summary>
    Public Enum TM
        INERTIAL
        STEADY
        RAMP
        ROAD_SIMUL
        BRAKE
        SEQUENCER
        STEP_TEST
        TORQUE
        UNKNOWN = 9
    End Enum

    Public Enum CANF
        Word
        ID
        Bus
        Ch_Enabled
        Data_Position
        DataSize
        BigEndian
        Shift
        Scale
    End Enum

    ''' <summary>
    ''' FINISHED = -2 puts ERROR_ at -1 and DISCONNECTED at 0, then CONNECTING 1, CONNECTED 2 and
    ''' CLOSING 3. The trailing underscore keeps the member clear of the Error keyword, as STOP_
    ''' does with Stop in CMD.
    ''' </summary>
    Public Enum BLE_STATUS
        FINISHED = -2
        ERROR_
        DISCONNECTED
        CONNECTING
        CONNECTED
        CLOSING
    End Enum

    Public Enum WM
        IDLE
        MONITOR
        GAUGES
        RATIO
        STEADY
        START
        RED
        GREEN
        START_PAUSE
        RECORD
        COASTING
        END_NOW
    End Enum

    ''' <summary>
    ''' Item codes of SP_EnquiryConfigData and SP_SendEthernetConfig; the values are explicit and
    ''' out of sequence, so they hold regardless of member order.
    ''' </summary>
    Public Enum CONFIG_ID
        CFG_DHCP = 1                        '    Enable or disable, 1 byte
        CFG_PORT = 2                        '    Port, 2 bytes
        CFG_IP = 4                          '    IP address + mask + gateway, 4x3 bytes
        CFG_MAC = 6                         '    MAC address, 6 bytes
        CFG_AUTHEN = 16                     '    Authentication
        CFG_SERIAL = 32                      '   Serial number
        CFG_BRAKE_TABLE_CMD = 33
    End Enum

    ''' <summary>
    ''' Numbered by position from interpolation = 0 to FrameType = 123: AutomaticStart is 11,
    ''' waiting 13, stopmode 15, roller_teeth 22 and LPfilter 118. Adding or moving a member
    ''' renumbers everything after it, including RC.start_chan and the SP_CI constants built on
    ''' these codes.
    ''' </summary>
    Public Enum CTRL
        interpolation
        running
        addLoadCell
        addLosses
        addStaticLosses
        show_int_channels
        enableOBDIIinterp
        simulateRPM
        automode
        datarec
        frmRatio_visible
        AutomaticStart
        AutomaticStop
        waiting
        frmGauge_visible
        stopmode
        sp4_checksum
        vehicle
        spx_device
        last_spx_device
        vFW
        test_mode
        roller_teeth
        roller_prescaler
        RatioMode
        RatioChanged
        pic_cte
        pic_clk
        coef_KMH
        fixed_ratio
        ramp_rpm_mode
        auto_rpm_ini
        auto_rpm_end
        auto_speed_ini
        auto_speed_end
        auto_rol_ini
        auto_rol_end
        steady_rpm_set
        steady_speed_set
        steady_rol_set
        coasting_rol_end
        coasting_pct
        disable_cell_coasting
        braked_coasting_val
        steady_only_cell
        calc_rpm
        echo_cmd_enabled
        LoadPostCount
        brake_not_stall
        rec_pause
        enable_ratio
        ratio_only_on_accel
        get_calc_ratio
        get_ratio_status
        allow_CH30_calculated
        ramp_transition_time
        ramp_change_rpm
        ramp_change_slope
        ramp_OFF_threshold
        ramp_brake_decay
        ramp_map_enabled
        disable_ballpoint
        Overwrite_RPM
        road_A
        road_B
        road_C
        road_Inertia
        road_max_accel
        filter_end_available
        enable_mapped_PID
        enable_brake_map
        enable_brake_time
        enable_airspeed_map
        aux_torque_mode             ' 0-OFF 1-ON
        aux_friction_ch             ' Channel measuring friction
        HP_CAN_ID
        ENABLE_R_MEAS
        RMEAS_VOLT_FILT
        RMEAS_FIFO_SIZE
        NewFrame
        enable_Rmeas
        has_cells
        has_prescaler
        has_LPC
        has_commands
        has_brakes
        StartELMserver
        base_Kp
        base_Brk
        target_gear
        Thermo_Filter
        Analog_Filter
        STP_homing_type
        STP_homing_channel
        STP_do_homing
        STP_min_pos
        STP_pot_target
        Odometer
        Simulation_Type
        CAN_THR_ID
        CAN_THR_index
        CAN_THR_subindex
        CTRL_CAN_THR_scale
        RP_min_rate
        RP_max_rate
        RP_min_pressure
        RP_max_pressure
        RP_turbo_ch
        RP_increase_rate_only
        TD_ENABLE_ADV_TD
        TD_MIN_TD
        TD_MAX_TD
        TD_ATTENUATION
        TD_THRESHOLD
        isRunning
        isConnected
        RollerFilter
        HFfilter
        LPfilter
        GlitchFilter
        ClutchFilter
        EnhancedFilter
        AlgorithmCompatibility
        FrameType

    End Enum

    ''' <summary>
    ''' Record-control items of SP_GetRecCtrl and SP_SetRecCtrl, the CTRL codes where one is the
    ''' other. Item 1 (CTRL.running) is the "test is on" flag; status holds the WM stage.
    ''' </summary>
    Public Enum RC
        autostart = CTRL.AutomaticStart
        stop_type = CTRL.stopmode
        ''' <summary>
        ''' 13 is also CTRL.waiting, so RC.status and CTRL.waiting name one item code.
        ''' </summary>
        status = 13
        ''' <summary>
        ''' FrameType is 123, so start_chan is 124 and start_zv, auto_range and manual_condition
        ''' follow as 125 to 127.
        ''' </summary>
        start_chan = CTRL.FrameType + 1
        start_zv
        auto_range
        manual_condition
    End Enum

    ''' <summary>
    ''' SP_CI_PPR is 22 and SP_CI_LPF_5 is 118, both CTRL codes; SP_CI_rpm_FSC is 127 + 1 = 128, the
    ''' first code past RC.
    ''' </summary>
    Public Const SP_CI_PPR As Short = CTRL.roller_teeth
    Public Const SP_CI_rpm_FSC As Short = RC.manual_condition + 1
    Public Const SP_CI_LPF_5 As Short = CTRL.LPfilter

    ''' <summary>
    ''' Command keys; most continue implicitly from an explicit anchor, and the hex comments are
    ''' checkpoints: AWD_TI_LR counts from BRAKE3 = 160 to 167 = &amp;HA7, and BRAKE_PANIC from
    ''' BRAKE2 = 229 to 239 = &amp;HEF.
    ''' </summary>
    Public Enum CMD
        '  SP Commands
        RUN = &H52
        SAMPLE = &H44
        STOP_ = &H53
        SERIAL_N = &H4E
        FW_VERSION = &H56
        CHANNELS = &H43
        CONFIG = &H26
        OLD_TEETH = 88        'X
        '  Console commands
        CONS_BUTTONS = 128 '   0x80
        ''' <summary>
        ''' CONS_BUTTONS is 128, so CONS_RAMP and CONS_BRAKE1 are 129 and 130; CONS_RELAY and
        ''' CONS_THR1 follow CONS_RPM as 147 and 148.
        ''' </summary>
        CONS_RAMP
        CONS_BRAKE1
        CONS_MODE = 141      ' 0x8d
        CONS_RPM = 146        ' 0x92
        CONS_RELAY
        CONS_THR1

        ''' <summary>
        ''' MIN_KEY and BRAKE3 share 160, the first key of this block.
        ''' </summary>
        MIN_KEY = 160                   '     SP6   Commands
        BRAKE3 = 160
        BRAKE4
        LC3_ZERO
        LC3_SCALE
        LC4_ZERO
        LC4_SCALE
        AWD_KP_LR
        AWD_TI_LR                        '0xA7
        PGA = 175                       '    0xAF
        RPM_INCREMENT                   '    0xB0
        TC1 = 177                       '0xb1
        TC2 = 178                       '0xB2

        ' reserved space
        RAMP_OFF_THRES = 190
        ''' <summary>
        ''' RAMP_OFF_THRES is 190, so VARIABLE_PID is 191 and the CONFIG_ID member lands on 192.
        ''' Inside CMD that name is this member; elsewhere in the module CONFIG_ID is the enum type,
        ''' so this one is reached as CMD.CONFIG_ID.
        ''' </summary>
        VARIABLE_PID
        ' 192
        CONFIG_ID
        RAMP_RATE
        BRAKE1
        THR1_OPR
        TD
        PRESCALER
        RATIO
        MIN_RPM
        MAX_RPM
        TI
        THR1_CLR                        '   0xCA
        ' reserved
        MODE = 205
        ''' <summary>
        ''' MODE is 205, so TEETH is 206 and the run reaches CONSOLE at 220, with THR1_CLR earlier
        ''' at 202 = &amp;HCA and THR2_MIN here at 216 = &amp;HD8.
        ''' </summary>
        TEETH
        BRAKE_OFFSET
        KP
        RDS_KP
        PID_REF
        RELAYS
        THR1
        THR1_MIN
        THR1_MAX
        THR2
        THR2_MIN'   0xD8 = 216
        THR2_MAX
        LC_ZERO
        LC_SCALE
        CONSOLE
        ' reserved
        RDS_TI = 223                '0xDF
        APPROX = 224                '    0xE0
        AIR_SPEED_MIN
        AIR_SPEED_MAX
        DERIV_TIME
        RDS_TD
        'reserved
        BRAKE2 = 229            '  // al quitar SP4 empezar en las reservadas
        RATIO_ROL1_ROL2
        AWD_TD
        RAMP_THRESHOLD
        AWD_TI
        ABS_MAX_ROLLER
        AIR_SPEED_TEST
        ABS_MIN_ROLLER
        DRIVE_MODE
        TEETH2
        BRAKE_PANIC                     '     0xEF

        ''' <summary>
        ''' From AWD_KP 240 the keys run to CONFIG_CRC 253. MAX_KEY is also 253, an alias of
        ''' CONFIG_CRC, so a member inserted before CONFIG_CRC would push it past MAX_KEY.
        ''' </summary>
        AWD_KP = 240                    '  // Integrators
        AWD_ROL_THRES                   '     0xF1
        PID_RATE        ' SP4_padding=0x0f
        AWD_FILT        ' SP4_padding=0x01
        RPM_FILTER      ' SP4_padding=0x1E
        BRAKE_TORQUE    ' SP4_padding = 0x0f
        TQ_KP           ' SP4_padding = 0x0000
        TQ_TI           ' SP4_padding = 0x0000
        TQ_DEMAND       ' SP4_padding=0x0000
        LC_FILTER       ' SP4_padding = 0x1E
        LC2_ZERO        '            // LoadCell Channel 2 calibration values
        LC2_SCALE

        SPX_OPTIONS
        CONFIG_CRC
        MAX_KEY = 253
    End Enum

    ''' <summary>
    ''' Win32 Sleep blocks the calling thread for the given milliseconds; on the UI thread the
    ''' window stops responding for that time.
    ''' </summary>
    Public Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMiliseconds As Integer)

    ''' <summary>
    ''' A Declare with no Ansi, Unicode or Auto modifier marshals String parameters as ANSI, which
    ''' applies to every String parameter below.
    ''' </summary>
    Public Declare Function SP_Init Lib "SPVIEW50.dll" (ByVal hWnd As Integer) As Integer
    Public Declare Function SP_AddTest Lib "SPVIEW50.dll" (ByVal length As Integer) As Integer
    Public Declare Function SP_RemoveTest Lib "SPVIEW50.dll" (ByVal test As Short) As Integer
    Public Declare Function SP_LoadTest Lib "SPVIEW50.dll" (ByRef filename As String, ByRef ChannelStr As String) As Integer
    Public Declare Function SP_SaveTest Lib "SPVIEW50.dll" (ByVal test As Short, ByRef filename As String, ByRef Header As String, ByRef ChannelStr As String) As Integer
    ''' <summary>
    ''' Every test property comes back as a Single, whatever its kind, selected by a TD code.
    ''' </summary>
    Public Declare Function SP_GetTestInfo Lib "SPVIEW50.dll" (ByVal test As Short, ByVal item As TD, Optional ByVal str As String = "") As Single
    Public Declare Function SP_SetTestInfo Lib "SPVIEW50.dll" (ByVal test As Short, ByVal item As TD, ByVal newValue As Single, Optional ByVal str As String = "") As Integer
    Public Declare Function SP_GetTestCount Lib "SPVIEW50.dll" () As Integer
    Public Declare Function SP_GetTestSize Lib "SPVIEW50.dll" (ByVal test As Short) As Integer
    Public Declare Function SP_SetTestSize Lib "SPVIEW50.dll" (ByVal test As Short, ByVal size As Integer) As Integer
    Public Declare Function SP_GetLossesArray Lib "SPVIEW50.dll" (ByVal test As Short, ByVal idx As Short, ByRef rpm As Single, ByRef value As Single) As Short
    Public Declare Function SP_SetLossesArray Lib "SPVIEW50.dll" (ByVal test As Short, ByVal idx As Short, ByVal rpm As Single, ByVal value As Single) As Integer

    Public Declare Function SP_GetHistogram Lib "SPVIEW50.dll" (ByVal idx As Short) As Integer

    ''' <summary>
    ''' The name is marshalled explicitly as a null-terminated ANSI string. The color default of -1
    ''' differs from every color constant above, since their top byte is zero.
    ''' </summary>
    Public Declare Function SP_AddCh Lib "SPVIEW50.dll" (ByVal test As Short, ByVal key As Short, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal name As String, Optional ByVal color As Integer = -1) As Integer
    Public Declare Function SP_RemoveCh Lib "SPVIEW50.dll" (ByVal test As Short, ByVal key As Short) As Integer
    Public Declare Function SP_GetCh Lib "SPVIEW50.dll" (ByVal test As Short, ByVal key As Short, ByVal item As CI, Optional ByVal str As String = "") As Single
    ''' <summary>
    ''' This overload and the SP_SetCh one with a Byte array carry text as raw bytes; SP_SetChName
    ''' fills it with UTF-16, so the name keeps characters that an ANSI string could not hold.
    ''' </summary>
    Public Declare Function SP_GetCh Lib "SPVIEW50.dll" (ByVal test As Short, ByVal key As Short, ByVal item As CI, ByVal str16() As Byte) As Single
    Public Declare Function SP_SetCh Lib "SPVIEW50.dll" (ByVal test As Short, ByVal key As Short, ByVal item As CI, ByVal newvalue As Single) As Integer
    Public Declare Function SP_SetCh Lib "SPVIEW50.dll" (ByVal test As Short, ByVal key As Short, ByVal item As CI, ByVal newvalue As Single, ByVal str16() As Byte) As Integer
    Public Declare Function SP_SetDataMatrix Lib "SPVIEW50.dll" (ByVal test As Short, ByVal pos As Integer, ByVal key As Short, ByVal newValue As Single) As Integer
    Public Declare Function SP_GetDataMatrix Lib "SPVIEW50.dll" (ByVal test As Short, ByVal pos As Integer, ByVal key As Short) As Single

    Public Declare Function SP_SetDataMatrixF Lib "SPVIEW50.dll" (ByVal test As Short, ByVal pos As Integer, ByVal key As Short, ByVal newValue As Single) As Integer
    Public Declare Function SP_GetDataMatrixF Lib "SPVIEW50.dll" (ByVal test As Short, ByVal pos As Integer, ByVal key As Short) As Single

    Public Declare Function SP_SetDataMatrixO Lib "SPVIEW50.dll" (ByVal test As Short, ByVal pos As Integer, ByVal key As Short, ByVal newValue As Single) As Integer
    Public Declare Function SP_GetDataMatrixO Lib "SPVIEW50.dll" (ByVal test As Short, ByVal pos As Integer, ByVal key As Short) As Single
    Public Declare Function SP_SetVoltageArray Lib "SPVIEW50.dll" (ByVal key As Short, ByVal item As Short, ByVal volt As Single, ByVal value As Single) As Integer
    Public Declare Function SP_GetVoltageArray Lib "SPVIEW50.dll" (ByVal key As Short, ByVal item As Short, ByRef volt As Single, ByRef value As Single) As Integer
    Public Declare Function SP_GetChTimeout Lib "SPVIEW50.dll" (ByVal key As Short) As Short

    Public Declare Function SP_ScaleAdjust Lib "SPVIEW50.dll" () As Integer

    Public Declare Function SP_GetSelKey Lib "SPVIEW50.dll" () As Short
    Public Declare Function SP_SetSelKey Lib "SPVIEW50.dll" (ByVal key As Short) As Integer
    Public Declare Function SP_GetMode Lib "SPVIEW50.dll" () As Integer
    Public Declare Function SP_SetMode Lib "SPVIEW50.dll" (ByVal newMode As Short) As Integer

    ''' <summary>
    ''' Takes a Short array, the same 16-bit unit width as the UTF-16 bytes SP_SetXnameC sends.
    ''' </summary>
    Public Declare Function SP_GetXname Lib "SPVIEW50.dll" (ByVal str() As Short) As Integer
    Public Declare Function SP_SetXname Lib "SPVIEW50.dll" (ByVal units() As Byte) As Integer
    ''' <summary>
    ''' Encoding.Unicode gives UTF-16 little-endian with no byte-order mark, two bytes per
    ''' character: rpm becomes the six bytes 114, 0, 112, 0, 109, 0.
    ''' </summary>
    Public Function SP_SetXnameC(ByVal str As String) As Integer
        Return SP_SetXname(Encoding.Unicode.GetBytes(str))
    End Function

    Public Declare Function SP_GetViewOpt Lib "SPVIEW50.dll" (ByVal view As Short, ByVal item As Short, Optional ByRef str As String = "") As Single
    Public Declare Function SP_SetViewOpt Lib "SPVIEW50.dll" (ByVal view As Short, ByVal item As Short, ByVal newValue As Single, Optional ByVal str As String = "") As Integer
    Public Declare Function SP_GetReportOpt Lib "SPVIEW50.dll" (ByVal item As Integer, ByRef str As String) As Integer
    Public Declare Function SP_SetReportOpt Lib "SPVIEW50.dll" (ByVal item As Integer, ByVal newValue As Single, Optional ByRef str As String = "") As Integer
    Public Declare Function SP_GetCurPos Lib "SPVIEW50.dll" (ByRef oPos As CUR_POS) As Integer
    Public Declare Function SP_GetRecCtrl Lib "SPVIEW50.dll" (ByVal item As Short) As Single
    Public Declare Function SP_SetRecCtrl Lib "SPVIEW50.dll" (ByVal item As Short, ByVal newValue As Single) As Integer

    Public Declare Function SP_SetChValue Lib "SPVIEW50.dll" (ByVal key As Short, ByVal newValue As Single, ByVal raw As Short) As Integer
    Public Declare Function SP_GetChValue Lib "SPVIEW50.dll" (ByVal key As Short, Optional ByRef raw As Short = 0) As Single
    Public Declare Function SP_GetConst Lib "SPVIEW50.dll" (ByVal idx As Short) As Single
    Public Declare Function SP_SetConst Lib "SPVIEW50.dll" (ByVal idx As Short, ByVal newValue As Single) As Integer

    Public Declare Function SP_GetChPeekAddr Lib "SPVIEW50.dll" (ByVal key As Short) As Integer
    Public Declare Function SP_SetChPeekAddr Lib "SPVIEW50.dll" (ByVal key As Short, ByRef newValue As Integer) As Integer
    Public Declare Function SP_HPcalculate Lib "SPVIEW50.dll" (ByVal test As Short, ByVal opt As Short) As Integer

    Public Declare Function SP_SetRollerFilter Lib "SPVIEW50.dll" (ByVal newValue As Single) As Single
    Public Declare Function SP_SetLPfilter Lib "SPVIEW50.dll" (ByVal newValue As Single) As Single
    Public Declare Function SP_SetHFfilter Lib "SPVIEW50.dll" (ByVal newValue As Single) As Single

    Public Declare Function SP_GetTestSel Lib "SPVIEW50.dll" () As Integer
    Public Declare Function SP_SetTestSel Lib "SPVIEW50.dll" (ByVal test As Short) As Integer

    Public Declare Function SP_GetCanData Lib "SPVIEW50.dll" (ByVal can_ch As Short, ByVal can_id As Integer, Optional ByVal can_id_ As Short = 0) As Single
    Public Declare Function SP_SetCanData Lib "SPVIEW50.dll" (ByVal can_ch As Short, ByVal can_id As Integer, ByVal can_id_ As Short) As Integer

    Public Declare Function SP_ReadConfig Lib "SPVIEW50.dll" (ByVal item As Short, ByVal key As Short) As Single
    Public Declare Function SP_GetConfig Lib "SPVIEW50.dll" (ByVal item As Short, ByVal key As Short) As Single
    Public Declare Function SP_SetConfig Lib "SPVIEW50.dll" (ByVal item As Short, ByVal key As Short, ByVal newValue As Single) As Integer
    Public Declare Function SP_SendCommand Lib "SPVIEW50.dll" (ByVal key As Short, ByVal value As Single) As Integer
    Public Declare Function SP_GetConfigName Lib "SPVIEW50.dll" (ByVal key As Short, ByRef str As String) As Integer

    Public Declare Function SP_Get_SimulationPosition Lib "SPVIEW50.dll" () As Integer
    Public Declare Function SP_Refresh Lib "SPVIEW50.dll" () As Integer

    Public Declare Function SP_GetRemoteHost Lib "SPVIEW50.dll" (ByRef dst As String) As Integer
    Public Declare Function SP_SetRemoteHost Lib "SPVIEW50.dll" (ByVal host As String, ByVal port As Integer) As Integer

    Public Declare Function SP_PortOpen Lib "SPVIEW50.dll" (ByVal port As Short) As Integer
    Public Declare Function SP_PortOutput Lib "SPVIEW50.dll" (ByVal txt As String, ByVal len As Short) As Integer
    Public Declare Function SP_PortInput Lib "SPVIEW50.dll" () As Integer
    Public Declare Function SP_GetCommsString Lib "SPVIEW50.dll" (ByVal dst As String) As Integer

    Public Declare Function SP_PortSetMode Lib "SPVIEW50.dll" (ByVal raw_mode As Short) As Integer
    Public Declare Function SP_PortClose Lib "SPVIEW50.dll" () As Integer
    Public Declare Function SP_PortGetStatus Lib "SPVIEW50.dll" () As Integer
    Public Declare Function SP_PortGetEvents Lib "SPVIEW50.dll" (ByRef param1 As Integer, ByRef param2 As Integer) As Integer

    Public Declare Function SP_SetCallBack Lib "SPVIEW50.dll" (ByVal callback_type As Integer, ByVal addr As CallBack) As Integer

    Public Sub InitCallbacks()
    End Sub

    Private Function curva_Oncom_Event(ByVal param1 As Integer, ByVal param2 As Integer) As Integer
    End Function

    Public Declare Function SP_SimulationTime Lib "SPVIEW50.dll" (ByVal time As Single) As Integer
    Public Declare Function SP_Process Lib "SPVIEW50.dll" (ByVal test As Short, ByVal pos As Integer) As Integer

    Public Declare Function SP_EnumIPs Lib "SPVIEW50.dll" (ByVal options As Integer, ByVal dst As String) As Integer
    Public Declare Function SP_EnumFilter Lib "SPVIEW50.dll" (ByVal options As Integer, ByVal dst As String, ByVal filter As String) As Integer
    Public Declare Function SP_BroadCast Lib "SPVIEW50.dll" (ByRef IP As String) As Integer

    Public Declare Function SP_EnquiryConfigData Lib "SPVIEW50.dll" (ByVal item As CONFIG_ID) As Integer
    Public Declare Function SP_SendEthernetConfig Lib "SPVIEW50.dll" (ByVal item As CONFIG_ID, ByRef data As String) As Integer

    Public Declare Function SP_Render Lib "SPVIEW50.dll" (ByVal view As Short, ByVal hdc As Integer, ByVal test_nr As Short, _
        ByVal ox As Integer, ByVal oy As Integer, ByVal width As Integer, ByVal height As Integer, _
        ByVal pos As Integer) As Integer

    Public Declare Function SP_GetPosition Lib "SPVIEW50.dll" (ByRef lon As Single, ByRef lat As Single) As Integer

    ''' <summary>
    ''' Len counts UTF-16 characters and gives 0 for Nothing. CShort throws OverflowException above
    ''' 32767, so longer text never reaches the DLL.
    ''' </summary>
    Public Function SP_PortOutput(ByVal txt As String) As Integer
        Return SP_PortOutput(txt, CShort(Len(txt)))
    End Function
    ''' <summary>
    ''' Keeps calling SP_PortInput until it returns a negative value, so the result is everything
    ''' available at that moment, not a single line. LF codes are dropped and CR kept: 79, 75, 13,
    ''' 10, -1 gives OK followed by vbCr, and an immediate negative gives an empty string.
    ''' </summary>
    Public Function SP_LineInput() As String
        Dim C As Short
        Dim str As String = ""
        Do
            ' CShort throws OverflowException if the Integer result lies outside -32768 to 32767.
            C = CShort(SP_PortInput())
            ' Asc(vbLf) is 10; the negative value that ends the loop is never appended.
            If (C >= 0 And C <> Asc(vbLf)) Then
                ' Chr maps 0 to 127 as ASCII and 128 to 255 through the current ANSI code page.
                str = str & (Chr(C))
            End If
        Loop Until C < 0
        Return (str)
    End Function

    ''' <summary>
    ''' Sends CI.name (7), a newvalue of 0 and the UTF-16 bytes of name through the Byte array
    ''' overload of SP_SetCh; the Integer result widens to the Single return.
    ''' </summary>
    Public Function SP_SetChName(ByVal test As Short, ByVal key As Short, ByVal name As String) As Single
        Return SP_SetCh(test, key, CI.name, 0, Encoding.Unicode.GetBytes(name))
    End Function

End Module
