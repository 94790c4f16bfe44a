Imports System.IO

''' <summary>
''' The jobs on file: synthetic test, F9, new, open, save as, photos, log, working folder,
''' report number and exit, each through the main window as a person uses it.
''' </summary>
Module FileTests
    Private Function Samples(ByVal csv As String) As String()()
        Dim lines As String() = File.ReadAllLines(csv)
        ' Samples start on the line after the "t;Vel;Power;Accel;" header. If the header were
        ' missing, IndexOf would give -1 and every line would be taken.
        Return lines.Skip(Array.IndexOf(lines, "t;Vel;Power;Accel;") + 1).Select(Function(l) l.Split(";"c)).ToArray()
    End Function

    Private Function Header(ByVal csv As String, ByVal name As String) As String
        ' First throws if no header line carries the name. The value is what follows "name=;".
        Return File.ReadAllLines(csv).First(Function(l) l.StartsWith(name & "=;")).Substring(name.Length + 2)
    End Function

    ''' <summary>
    ''' A JPEG whose EXIF orientation (little-endian) says "turn 90 degrees clockwise".
    ''' </summary>
    Public Sub MakeTurnedJpeg(ByVal path As String, ByVal width As Integer, ByVal height As Integer)
        Dim ms As New MemoryStream()
        Using bmp As New Bitmap(width, height)
            bmp.Save(ms, Imaging.ImageFormat.Jpeg)
        End Using
        Dim jpg As Byte() = ms.ToArray()
        Dim exif As Byte() = {&HFF, &HE1, 0, 34, &H45, &H78, &H69, &H66, 0, 0, &H49, &H49, &H2A, 0, 8, 0, 0, 0,
                              1, 0, &H12, 1, 3, 0, 1, 0, 0, 0, 6, 0, 0, 0, 0, 0, 0, 0}
        ' Bytes 4 and 5 hold the big-endian length of the first segment, a length that includes
        ' its own two length bytes. Adding the 2-byte start marker and the 2-byte segment marker
        ' gives the offset just past it: a length of 16 gives 20. The EXIF segment is inserted
        ' there.
        Dim at As Integer = 4 + jpg(4) * 256 + jpg(5)   ' after SOI and the JFIF segment
        File.WriteAllBytes(path, jpg.Take(at).Concat(exif).Concat(jpg.Skip(at)).ToArray())
    End Sub

    <Test>
    Sub SyntheticTestIsComputedAndSaved()
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        Dim csv As String = Synthetic(f)
        Check(File.Exists(csv) And csv.EndsWith("Test_000001.csv"), "saved in the working folder: " & csv)
        Check(Shown.Last().Contains(config.msg(27)), "told it is saved")
        Dim rows As String()() = Samples(csv)
        ' The speed formula is inverted back to rpm, then rpm * 2π / 60 gives angular speed in
        ' rad/s.
        Dim w As Func(Of Integer, Double) = Function(i) Val(rows(i)(1)) / (config.diameter * 0.000188496) * 2 * Math.PI / 60
        For Each i As Integer In {100, 400, 750}
            ' Power is inertia times angular speed times its rate of change. The rate is a central
            ' difference over samples i-1 and i+1, and the 0.04 divisor treats samples as 0.02 s
            ' apart. The tolerance is 1% plus 0.01, so it still holds near zero power.
            Dim expected As Double = config.moi * w(i) * (w(i + 1) - w(i - 1)) / 0.04
            Check(Math.Abs(Val(rows(i)(2)) - expected) < 0.01 * Math.Abs(expected) + 0.01, "power at sample " & i & ": " & rows(i)(2) & " expected " & expected)
        Next
        Dim top As Double = rows.Max(Function(r) Val(r(2)))
        ' The legend shows the highest power in the CSV rounded to whole watts, and the highest
        ' speed with one decimal.
        Check(f.txtLegend.Visible And f.txtLegend.Text.Contains("Potencia: " & Format(top, "0") & " W"), "legend power: " & f.txtLegend.Text)
        Check(f.txtLegend.Text.Contains("Velocidad: " & Format(rows.Max(Function(r) Val(r(1))), "0.0")), "legend speed: " & f.txtLegend.Text)
    End Sub

    <Test>
    Sub F9RecalculatesPower()
        Dim f As frmMain = StartProgram()
        Synthetic(f)
        Dim before As Single = test._max_power
        ' Power is proportional to inertia, so doubling it in the test info must double the
        ' maximum power that F9 recalculates, within 1 W.
        SPVIEW50.SP_SetTestInfo(0, TD.moi, config.moi * 2)
        Press(f, Keys.F9)
        Check(Math.Abs(test._max_power - 2 * before) < 1, "power doubles with the inertia: " & before & " -> " & test._max_power)
        Check(f.txtLegend.Text.Contains("Potencia: " & Format(test._max_power, "0") & " W"), "legend updated: " & f.txtLegend.Text)
    End Sub

    <Test>
    Sub NewTestAsksToSaveChanges()
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        Dim csv As String = Synthetic(f)
        f.txtDni.Text = "X1"
        Raise(f, "txtDni_Validated")
        Dim top As Single = test._max_speed
        Answer("Cancel")
        Press(f, Keys.F2)
        ' Cancel must leave everything as it was: the test, the unsaved ID and the maxima. The
        ' question names the file Test_000001.csv.
        Check(Shown.Last().Contains("Test_000001.csv") And SPVIEW50.SP_GetTestCount() = 1 And f.txtDni.Text = "X1" And test._max_speed = top And top > 0, "Cancel keeps the test and its maxima")
        Answer("No")
        f.cmdNew.PerformClick()
        ' ID X1 was never saved, so the CSV's ID header is still empty after "No".
        Check(SPVIEW50.SP_GetTestCount() = 0 And f.txtDni.Text = "" And Header(csv, "ID") = "", "No drops the changes")
        Synthetic(f)
        f.txtDni.Text = "X2"
        Raise(f, "txtDni_Validated")
        Dim speed As String = Format(test._max_speed, "0.0"), power As String = Format(test._max_power, "0")
        Answer("Yes", "OK")
        f.mnNuevo.PerformClick()
        Check(SPVIEW50.SP_GetTestCount() = 0 And Header(csv, "ID") = "X2", "Yes saves first")
        ' The saved maxima must be the test's own, formatted as the legend formats them, and not
        ' zero.
        Check(Header(csv, "Max_speed") = speed And Header(csv, "Max_power") = power And speed <> "0.0", "with the test's maxima: " & Header(csv, "Max_speed") & " " & Header(csv, "Max_power"))
        Synthetic(f)
        Press(f, Keys.Control Or Keys.N)
        ' The test was just saved by Synthetic, so Ctrl+N clears the form without asking. A date
        ' is filled in again.
        Check(SPVIEW50.SP_GetTestCount() = 0 And Not f.txtLegend.Visible And f.txtFecha.Text <> "", "Ctrl+N clears the form")
    End Sub

    <Test>
    Sub OpenLoadsTestAndPhotos()
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        f.cmbMarca.Text = "Xiaomi"
        f.txtObservaciones.Text = "frena bien"
        Dim csv As String = Synthetic(f)
        Dim speed As Single = test._max_speed
        MakeTurnedJpeg(test.RemoveExt(csv) & ".jpg", 40, 20)
        f.txtDni.Text = "X4"
        Raise(f, "txtDni_Validated")
        Answer("file:" & csv, "Cancel")
        f.mnAbrir.PerformClick()
        ' Cancel at the save question stops the open, so the unsaved ID X4 and the changed flag
        ' remain.
        Check(f.txtDni.Text = "X4" And SPVIEW50.SP_GetTestCount() = 1 And test.changed, "Cancel to the save question keeps the unsaved test")
        Answer("No")
        Press(f, Keys.F2)
        Check(f.cmbMarca.Text = "" And Not f.txtLegend.Visible, "cleared before opening")
        Answer("file:" & csv)
        f.mnAbrir.PerformClick()
        Check(f.cmbMarca.Text = "Xiaomi" And f.txtObservaciones.Text = "frena bien" And f.txtNumInforme.Text = "000001", "fields loaded")
        Check(Math.Abs(test._max_speed - speed) < 0.05 And f.txtLegend.Text.Contains(config.msg(20)), "curve and legend: " & f.txtLegend.Text)
        Check(f.picFoto1.Image IsNot Nothing AndAlso f.picFoto1.Image.Height = 40, "photo loaded, turned by its EXIF orientation")
        ' With ZIP files on, a .zip is expanded through 7z first.
        config._create_zip_files = 1
        Answer("OK")
        test.SaveTest(0, csv)
        ' Only the .zip written by SaveTest is left, so the test can only be opened from the zip.
        File.Delete(csv)
        Press(f, Keys.F2)
        Answer("file:" & test.RemoveExt(csv) & ".zip")
        f.cmdAbrir.PerformClick()
        Check(f.cmbMarca.Text = "Xiaomi" And SPVIEW50.SP_GetTestSize(0) > 800, "zip opened")
    End Sub

    <Test>
    Sub SaveAsMovesPhotosAndWritesPreviewAndZip()
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        config._create_zip_files = 1
        config._create_preview_file = 1
        Dim old As String = Synthetic(f)
        MakeTurnedJpeg(test.RemoveExt(old) & "_3.jpg", 40, 20)
        ' The new name goes in the parent of main_path, with backslashes turned into slashes
        ' first, so Path can split it on this system.
        Dim target As String = Path.Combine(Path.GetDirectoryName(test.main_path.Replace("\", "/")), "Prueba.csv")
        Answer("file:" & target, "OK")
        f.msGuardar.PerformClick()
        Dim dir As String = Path.GetDirectoryName(target)
        Check(File.Exists(target) And File.Exists(Path.Combine(dir, "Prueba_3.jpg")), "CSV and photo under the new name")
        ' The preview is named after the full CSV name, as in Prueba.csv_preview.png, and sits
        ' next to the new zip.
        Check(File.Exists(target & "_preview.png") And File.Exists(Path.Combine(dir, "Prueba.zip")), "preview and zip")
        ' Save As moves the CSV and its numbered photo to the new name, but leaves the old zip in
        ' place.
        Check(Not File.Exists(old) And Not File.Exists(test.RemoveExt(old) & "_3.jpg") And File.Exists(test.RemoveExt(old) & ".zip"), "old files removed, old zip kept")
        Dim listing As String = Run("7z", "l " & Path.Combine(dir, "Prueba.zip"))
        Check(listing.Contains("Prueba.csv") And listing.Contains("Prueba_3.jpg") And listing.Contains("Prueba.csv_preview.png"), "zip holds the test: " & listing)
        Dim other As String = Directory.CreateDirectory(Path.Combine(dir, "otra")).FullName
        ' A second Save As, with the same name in another folder, must carry the photo along
        ' again, this time from Prueba_3.jpg.
        Answer("file:" & Path.Combine(other, "Prueba.csv"), "OK")
        f.msGuardar.PerformClick()
        listing = Run("7z", "l " & Path.Combine(other, "Prueba.zip"))
        Check(listing.Contains("Prueba_3.jpg"), "the same name in another folder takes the photo along: " & listing)
    End Sub

    <Test>
    Sub PhotosAreAddedAndDeleted()
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        Dim csv As String = Synthetic(f)
        Dim jpg As String = Path.Combine(Path.GetTempPath(), "foto.jpg")
        MakeTurnedJpeg(jpg, 40, 20)
        Answer("file:" & jpg)
        ' The photo is copied next to the test as its base name plus "_2.jpg". Turned, the 40x20
        ' image is 20 wide.
        Raise(f, "picFoto2_Click")
        Dim copy As String = test.RemoveExt(csv) & "_2.jpg"
        Check(File.Exists(copy) AndAlso f.picFoto2.Image IsNot Nothing AndAlso f.picFoto2.Image.Width = 20, "photo 2 copied and shown turned")
        Answer("No")
        f.cmdDelete2.PerformClick()
        Check(File.Exists(copy) And f.picFoto2.Image IsNot Nothing, "No keeps it")
        Answer("Yes")
        f.cmdDelete2.PerformClick()
        Check(Not File.Exists(copy) And f.picFoto2.Image Is Nothing, "Yes deletes it")
    End Sub

    <Test>
    Sub CtrlF8WritesLogLineAndCounters()
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        Synthetic(f)
        Press(f, Keys.Control Or Keys.F8)
        Dim log As String = test.main_path & "\log\tests.log.csv"
        Dim last As String = Run("tail", "-n 1 " & log.Replace("\", "/")).Trim()   ' the program holds the log open
        ' The log line starts with the report number and carries the maximum speed with one
        ' decimal.
        Check(last.StartsWith("000001;") And last.Contains(";" & Format(test._max_speed, "0.0") & ";"), "log line: " & last)
        Check(GetSetting(config.app_name, "log", "number_of_tests", "") = "1", "runs over MIN_SPEED are counted")
        ' A speed equal to MIN_SPEED is not counted, so a run is counted only when its speed is
        ' strictly above it. Neither counter moves.
        test._max_speed = config.MIN_SPEED
        test._result_bool = False
        Press(f, Keys.Control Or Keys.F8)
        Check(GetSetting(config.app_name, "log", "number_of_tests", "") = "1" And GetSetting(config.app_name, "log", "tests_no_pass", "") = "", "a run at MIN_SPEED is not")
    End Sub

    <Test>
    Sub WorkingFolderIsPickedAndSaved()
        Dim f As frmMain = StartProgram()
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "trabajo")
        Directory.CreateDirectory(folder)
        Answer("folder:trabajo")
        f.mnDirectorio.PerformClick()
        ' The chosen folder is stored with a trailing backslash, both in work_path and in the
        ' saved setting.
        Check(test.work_path = folder & "\" And GetSetting(config.app_name, "main", "work_path", "") = test.work_path, "work_path: " & test.work_path)
        Check(f.Text.EndsWith(test.work_path), "title shows it")
        Press(f, Keys.F2)
        Synthetic(f)
        Check(File.Exists(Path.Combine(folder, "Test_000001.csv")), "tests go there")
    End Sub

    <Test>
    Sub ReportNumberIsStored()
        Dim f As frmMain = StartProgram()
        f.txtNumInforme.Text = "42"
        Raise(f, "txtNumInforme_Validated")
        Check(GetSetting(config.app_name, "main", "num_informe", "") = "42", "stored")
        Press(f, Keys.F2)
        ' The stored 42 is padded to six digits for the next test.
        Check(f.txtNumInforme.Text = "000042", "used by the next test")
    End Sub

    <Test>
    Sub ExitSavesSettingsAndAsks()
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        Synthetic(f)
        config.idioma = "English"
        f.txtDni.Text = "X3"
        Raise(f, "txtDni_Validated")
        Answer("Cancel")
        f.mnSalir.PerformClick()
        Check(f.Visible And SPVIEW50.SP_GetTestCount() = 1, "Cancel keeps the program open")
        Check(SPVIEW50.SP_PortGetStatus() = 2 And config.con_status <> config.COM_STAT.NORETRY, "and the link with the dyno")
        Check(GetSetting(config.app_name, "main", "idioma", "") = "English", "settings saved")
        Answer("No")
        ' With no test running, Escape goes the exit way. "No" drops the changes, the window
        ' closes and the port is closed.
        Press(f, Keys.Escape)
        Check(Not f.Visible And SPVIEW50.SP_PortGetStatus() = 0, "Escape when idle closes it")
    End Sub
End Module
