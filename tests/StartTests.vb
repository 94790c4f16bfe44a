''' <summary>
''' Starts the main window and checks what start-up leaves in place: the version in the title, the
''' logo, Castellano messages and tooltips, the default power profile name, the graph's power
''' channel value, a speed gauge range of 40, a running 50 ms update timer, and the opened log file.
''' </summary>
Module StartTests
    <Test>
    Sub ProgramStarts()
        Dim f As frmMain = StartProgram()
        Check(f.Text.StartsWith(config.version_txt), "version in the title")
        Check(f.picLogo.Image IsNot Nothing, "logo")
        Check(config.msg(22) = "N. Informe" And config.msg(62) <> "", "Castellano.lan read")
        Check(f.ToolTip1.GetToolTip(f.cmdNew) = "Nuevo ensayo (F2)", "tooltip from the language file")
        Check(f.lblDynoName.Text = "Dinamometro potencia", "power profile of default_config.ini")
        Check(SPVIEW50.SP_GetCh(-1, CD.power, CI.color) = 255, "SetupGraph's power channel")
        Check(GAUGE_DLL.DD_Get_Prop(0, DialProp.DP_RANGE) = 40, "SetupGauges' speed gauge")
        Check(f.tmrUpdate.Enabled And f.tmrUpdate.Interval = 50, "update timer running")
        Check(IO.File.Exists(test.main_path & "\log\tests.log.csv"), "log opened")
    End Sub
End Module
