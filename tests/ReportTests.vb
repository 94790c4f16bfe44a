Imports System.IO

''' <summary>
''' Report and print preview, languages, brand and model lists, camera.
''' </summary>
Module ReportTests
    ''' <summary>
    ''' Saves a 40x30 JPEG filled with one color in the temp folder and returns its path. The tests
    ''' read pixels back through Near, because JPEG does not keep the exact fill color.
    ''' </summary>
    Private Function Photo(ByVal name As String, ByVal c As Color) As String
        Dim file As String = Path.Combine(Path.GetTempPath(), name)
        Using bmp As New Bitmap(40, 30)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(c)
            End Using
            bmp.Save(file, Imaging.ImageFormat.Jpeg)
        End Using
        Return file
    End Function

    ''' <summary>
    ''' Two colors match when each channel differs by less than 40. For example, a decoded
    ''' (250,3,252) is near Magenta (255,0,255). CInt widens each Byte before subtracting, so
    ''' negative differences stay within Integer range.
    ''' </summary>
    Private Function Near(ByVal a As Color, ByVal b As Color) As Boolean
        Return Math.Abs(CInt(a.R) - b.R) < 40 And Math.Abs(CInt(a.G) - b.G) < 40 And Math.Abs(CInt(a.B) - b.B) < 40
    End Function

    <Test>
    Sub ReportPageAndPreview()
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        Synthetic(f)
        f.picFoto1.Image = Image.FromFile(Photo("magenta.jpg", Color.Magenta))
        test.CreatePreview(test.RemoveExt(test._filename))
        Using page As New Bitmap((test.RemoveExt(test._filename) & "_preview.png").Replace("\", "/"))
            ' Skips two margins of 3% each and a 45% data column, plus 20 px. For a page 1000 px
            ' wide: 30*2 + 450 + 20 = 530, where photo 1 is expected at row 380.
            Dim x As Integer = CInt(page.Width * 0.03) * 2 + CInt(page.Width * 0.45) + 20
            Check(Near(page.GetPixel(x, 380), Color.Magenta), "photo 1 beside the data: " & page.GetPixel(x, 380).ToString())
        End Using
        Dim more As Boolean = False
        Using bmp As New Bitmap(800, 1100), g As Graphics = Graphics.FromImage(bmp)
            ' PrintReport draws into an 800x1100 bitmap and sets more to True when it wants
            ' another page.
            Report.PrinterWidth = 800
            Report.PrinterHeight = 1100
            Report.PrintReport(g, more)
            Check(Not more, "one page without photo 2")
            f.picFoto2.Image = Image.FromFile(Photo("cyan.jpg", Color.Cyan))
            Report.PrintReport(g, more)
            Check(more, "photo 2 asks for the photo page")
        End Using
        ' F11 opens the preview; zoom; the landscape button closes it and the preview comes back.
        Answer("click:cmdZoomMas", "click:cmdLandscape", "close")
        ' The dialog timer takes the queued answers in order: zoom and landscape go to the first
        ' preview, and "close" goes to the one that reopens.
        Press(f, Keys.F11)
        ' Dialogs holds each modal form answered, so two frmImpresora entries show that the
        ' preview came back after landscape.
        Dim previews As frmImpresora() = Dialogs.OfType(Of frmImpresora)().ToArray()
        Check(previews.Length = 2, "the preview, then again: " & previews.Length)
        Check(previews(0).lblZoom.Text <> previews(1).lblZoom.Text, "zoomed in: " & previews(0).lblZoom.Text)
        Check(config.report_landscape = 1 And previews(1).doc.DefaultPageSettings.Landscape, "landscape")
    End Sub

    <Test>
    Sub EveryLanguageSwitchesTheTexts()
        Dim f As frmMain = StartProgram()
        ' Reads a .lan file from appdir and keeps the first ";" field of each line. Comparing
        ' these fields with Castellano's requires the same message numbers in the same order.
        Dim numbers As Func(Of String, String()) = Function(lan) File.ReadAllLines(Path.Combine(config.appdir, lan & ".lan")).Select(Function(l) l.Split(";"c)(0)).ToArray()
        ' Each menu item maps to its language file and the text Label5 should show. mnCatala uses
        ' the Valencia file, so both items expect the same texts.
        Dim items As New Dictionary(Of MenuItem, String()) From {
            {f.mnEnglish, {"English", "Speed"}}, {f.mnValencia, {"Valencia", "Velocitat"}}, {f.mnCatala, {"Valencia", "Velocitat"}},
            {f.mnGalego, {"Galego", "Velocidade"}}, {f.mnEuskara, {"Euskara", "Abiadura"}}, {f.mnItaliano, {"Italiano", "Velocità"}},
            {f.mnPolski, {"Polski", "Prędkość"}}, {f.mnCastellano, {"Castellano", "Velocidad"}}}
        For Each item As KeyValuePair(Of MenuItem, String()) In items
            Check(numbers(item.Value(0)).SequenceEqual(numbers("Castellano")), item.Value(0) & ".lan has every message")
            item.Key.PerformClick()
            ' msg(7) must equal Label5's text, which ties the label to message 7 of the file just
            ' loaded.
            Check(f.Label5.Text = item.Value(1) And config.msg(7) = item.Value(1), item.Key.Text & ": " & f.Label5.Text)
            Check(GetSetting(config.app_name, "main", "idioma", "") = config.idioma, "saved")
        Next
        ' Ends on English so the following checks can compare English menu, tooltip and message
        ' texts.
        f.mnEnglish.PerformClick()
        Check(f.MenuItem1.Text = "File" And f.mnNuevo.Text = "New" And f.ToolTip1.GetToolTip(f.cmdNew) = "New test (F2)", "menus and tooltips")
        Check(config.msg(30) = "The power control did not respond" & vbCrLf & "Check the dyno", "\r is a line break")
    End Sub

    <Test>
    Sub BrandChoosesItsModels()
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        Check(f.cmbMarca.Items.Cast(Of String)().SequenceEqual({"Xiaomi", "Segway", "Cecotec"}), "brands of vehicles.csv: " & String.Join("|", f.cmbMarca.Items.Cast(Of String)()))
        f.cmbMarca.SelectedIndex = 0
        Check(f.cmbModelo.Items.Cast(Of String)().SequenceEqual({"M365", "M365 Pro", "Mi 3"}), "Xiaomi's models")
        ' Setting Text alone does not change the selection. Raise calls the Validated handler
        ' directly, and lowercase "segway" must still find Segway's models.
        f.cmbMarca.Text = "segway"
        Raise(f, "cmbMarca_Validated")
        Check(f.cmbModelo.Items.Cast(Of String)().SequenceEqual({"Ninebot ES2", "Ninebot Max G30"}), "typed brand, any case")
        f.cmbMarca.SelectedIndex = 0
        f.cmbModelo.SelectedIndex = 1
        ' Synthetic saves a test and returns its CSV file, whose lines must carry the chosen brand
        ' and model.
        Dim lines As String() = File.ReadAllLines(Synthetic(f))
        Check(lines.Contains("Marca=;Xiaomi") And lines.Contains("Modelo=;M365 Pro"), "in the test's CSV")
    End Sub

    <Test>
    Sub CameraRollFromShellFolders()
        Dim roll As String = Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Fotos")).FullName
        ' CreateSubKey opens the key or creates it under HKCU. The value must be written before
        ' StartProgram, which reads it at start-up.
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\User Shell Folders")
            key.SetValue("{767E6811-49CB-4273-87C2-20F355E1085B}", roll)
        End Using
        StartProgram()
        Check(config.ruta_album_camara = roll And GetSetting(config.app_name, "main", "camera_path", "") = roll, "the second shell folder when the first is not set: " & config.ruta_album_camara)
    End Sub

    <Test>
    Sub CameraPhotoGoesToFirstEmptyBox()
        Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyPictures), "Camera Roll"))
        Environment.SetEnvironmentVariable("CAMERA_PHOTO", Photo("camara.jpg", Color.Yellow))
        ' Puts the tests' camera folder ahead of the existing PATH.
        Environment.SetEnvironmentVariable("PATH", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "camera") & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        ' The test's photos are named from this base: name.jpg, then name_2.jpg and onward.
        Dim name As String = test.RemoveExt(Synthetic(f))
        ' Queued for the message box shown after the photo is taken, whose text becomes
        ' Shown.Last().
        Answer("OK")
        ' The blue copy fills box 1, so after LoadFotos box 2 is the first empty one.
        File.Copy(Photo("blue.jpg", Color.Blue), name & ".jpg")
        test.LoadFotos()
        f.btnCamara.PerformClick()
        Check(Shown.Last() = config.msg(41) And Process.GetProcessesByName("WindowsCamera").Length = 0, "photo taken, camera closed")
        ' (20,15) is the center of the 40x30 yellow photo.
        Check(f.picFoto2.Image IsNot Nothing AndAlso Near(CType(f.picFoto2.Image, Bitmap).GetPixel(20, 15), Color.Yellow), "in box 2")
        Check(File.Exists(name & "_2.jpg"), "copied as _2.jpg")
        ' With _2 already present, adding _3 and _4 fills all four boxes.
        File.Copy(name & ".jpg", name & "_3.jpg")
        File.Copy(name & ".jpg", name & "_4.jpg")
        test.LoadFotos()
        Answer("OK")
        Press(f, Keys.F6)
        Check(Shown.Last() = config.msg(55), "four boxes full: " & String.Join("|", Shown))
        ' Ends any WindowsCamera process still running, so none outlives this test.
        For Each p As Process In Process.GetProcessesByName("WindowsCamera")
            p.Kill()
        Next
    End Sub
End Module
