''' <summary>
''' The rules that the dyno jobs rest on.
''' </summary>
Module DynoRuleTests
    ''' <summary>
    ''' Writes count rpm samples into test 0, then sets its sample count, so the checks that follow
    ''' see exactly these samples.
    ''' </summary>
    Private Sub Fill(ByVal rpm As Func(Of Integer, Single), ByVal count As Integer)
        For k As Integer = 0 To count - 1
            SPVIEW50.SP_SetDataMatrix(0, k, CD.RPM, rpm(k))
        Next
        SPVIEW50.SP_SetTestInfo(0, TD.count, count)
    End Sub

    <Test>
    Sub CheckStopTestStopsWhenSpeedNoLongerRises()
        StartProgram()
        test.AddTest()
        ' 200 samples rising by 10 rpm each, from 0 to 1990. The test keeps its full size of 3000
        ' because speed is still climbing.
        Fill(Function(k) 10 * k, 200)
        test.CheckStopTest()
        Check(SPVIEW50.SP_GetTestSize(0) = 3000, "still rising: goes on")
        ' The first 200 samples rise as before, then stay at 1990 up to sample 299. The first call
        ' after the flat stretch only starts the wait.
        Fill(Function(k) 10 * Math.Min(k, 199), 300)
        test.CheckStopTest()
        Check(SPVIEW50.SP_GetTestSize(0) = 3000, "flat: waits")
        ' Sleeping 3.2 s goes past the 3 s of flat speed needed. The call then cuts the test to
        ' its 300 samples and moves the report number on to 2.
        Threading.Thread.Sleep(3200)
        Answer("OK")
        test.CheckStopTest()
        Check(SPVIEW50.SP_GetTestSize(0) = 300 And config.num_informe = 2, "flat for 3 s: ends the test")
    End Sub

    <Test>
    Sub TopSpeedAtTheLimitFails()
        StartProgram()
        test.AddTest(100)
        ' All samples are 1000 rpm except a single 1459 at sample 60, which becomes the peak.
        Fill(Function(k) If(k = 60, 1459, 1000), 100)
        ' The same formula turns peak rpm into speed elsewhere. With diameter 100, 1459 * 100 *
        ' 0.000188496 gives about 27.50.
        Dim top As Single = SPVIEW50.SP_GetCh(0, CD.RPM, CI.peak, "") * config.diameter * 0.000188496F
        config.max_velocidad_permitida = top
        Answer("OK", "OK")
        test.EndOfTest(0)
        Check(Not test._result_bool And test._result_txt = config.msg(21), "at the limit: fail")
        config.max_velocidad_permitida = top + 0.01F
        test.EndOfTest(0)
        Check(test._result_bool And test._result_txt = config.msg(20), "below the limit: pass")
    End Sub

    <Test>
    Sub StableTopSpeedIgnoresSpikes()
        StartProgram()
        config._dyno_type = config.DYNO_TYPE.SPEED
        test.AddTest(300)
        ' Samples 100 to 109 are at 2000 rpm (10 samples), samples 200 to 259 at 1500 (60
        ' samples), and all others at 1000.
        Fill(Function(k) If(k >= 100 And k < 110, 2000, If(k >= 200 And k < 260, 1500, 1000)), 300)
        Dim v As Func(Of Single, Single) = Function(rpm) rpm * config.diameter * 0.000188496F
        Check(Math.Abs(test.calcular_velocidad_maxima_estable(0) - v(1500)) < 0.01, "10 samples at 2000 rpm are slip; 60 at 1500 count")
        Check(Math.Abs(SPVIEW50.SP_GetCh(0, CD.RPM, CI.peak, "") - 1500) < 0.1, "written back as the rpm peak")
        ' Only samples 200 to 239 reach 1500 now, 40 in all. That is too short a stretch, so the
        ' stable maximum falls back to 1000 rpm.
        Fill(Function(k) If(k >= 200 And k < 240, 1500, 1000), 300)
        Check(Math.Abs(test.calcular_velocidad_maxima_estable(0) - v(1000)) < 0.01, "40 samples are not enough")
    End Sub

    <Test>
    Sub BatteryPercentageTables()
        config._bat_type = config.BAT_TYPE.LIPO
        ' Points from the LiPo table, including its ends: 3.27 V and anything lower give 0, and
        ' 4.3 V gives 100.
        Check(config.GetSOC(3.9) = 64 And config.GetSOC(3.0) = 0 And config.GetSOC(3.27) = 0 And config.GetSOC(4.3) = 100 And config.GetSOC(3.71) = 15, "LiPo")
        config._bat_type = config.BAT_TYPE.NIMH
        Check(config.GetSOC(3.9) = 50 And config.GetSOC(2.9) = 0 And config.GetSOC(3.3) = 10 And config.GetSOC(4.4) = 100, "NiMH")
    End Sub

    <Test>
    Sub PortNames()
        Check(comms.GetCOM("COM12") = 12 And comms.GetCOM("COM3") = 3 And comms.GetCOM("xyz") = 0, "COM numbers")
        ' The lower-case "(simulation)" is accepted as well, while the combo box shows
        ' "(Simulation)".
        Check(comms.GetCOM("(Bluetooth)") = 1003 And comms.GetCOM("(simulation)") = 1000 And comms.GetCOM("(FTDI)") = 1002, "named ports")
    End Sub
End Module
