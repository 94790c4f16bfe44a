Imports System.IO

''' <summary>
''' The rules that the jobs on file rest on.
''' </summary>
Module FileRuleTests
    <Test>
    Sub CsvRoundTripKeepsFieldsAndSamples()
        Dim f As frmMain = StartProgram()
        Press(f, Keys.F2)
        Dim csv As String = Synthetic(f)
        ' The comment mixes quotes, the ";" field separator, CR LF, a lone CR and a lone LF. All
        ' of these must be escaped so that Comments= stays on a single line and reads back
        ' exactly.
        f.txtObservaciones.Text = "dijo ""vale""; luego" & vbCrLf & "otra" & vbCr & "y" & vbLf & "fin"
        f.txtLugar.Text = "C/ Mayor; 3"
        ' The rpm of all 900 samples is kept before saving, to compare three of them after
        ' reloading within 0.1%.
        Dim rpm As Single() = Enumerable.Range(0, 900).Select(Function(i) SPVIEW50.SP_GetDataMatrix(0, i, CD.RPM)).ToArray()
        Answer("OK")
        test.SaveTest(0, csv)
        Check(File.ReadAllLines(csv).Count(Function(l) l.StartsWith("Comments=;")) = 1, "the comment stays on one line")
        Press(f, Keys.F2)
        test.LoadTest(csv)
        Check(f.txtObservaciones.Text = "dijo ""vale""; luego" & vbCrLf & "otra" & vbCr & "y" & vbLf & "fin" And f.txtLugar.Text = "C/ Mayor; 3", "escaped fields come back")
        Check(SPVIEW50.SP_GetTestSize(0) = 900, "test length")
        For Each i As Integer In {0, 450, 899}
            Check(Math.Abs(SPVIEW50.SP_GetDataMatrix(0, i, CD.RPM) - rpm(i)) < 0.001 * rpm(i), "sample " & i)
        Next
    End Sub

    <Test>
    Sub ExtensionRules()
        ' Extensions come back in lower case. "a.b" with a one-letter extension and ".csv" with no
        ' name before the dot both give "".
        Check(test.GetExt("a\Test.CSV") = ".csv" And test.GetExt("x.jpeg") = ".jpeg" And test.GetExt("a.b") = "" And test.GetExt(".csv") = "", "GetExt")
        ' .zip and .CSV are stripped, but .jpg is left in place.
        Check(test.RemoveExt("d\Test_000012.zip") = "d\Test_000012" And test.RemoveExt("Test.CSV") = "Test" And test.RemoveExt("foto.jpg") = "foto.jpg", "RemoveExt")
    End Sub

    Private Function Repaired(ByVal counter As Integer()) As Integer
        ' Builds a test with one sample per counter value, rpm 100 * k, and the frame counter in
        ' custom15. The result is the number of frames RepairTest filled in.
        test.AddTest(counter.Length)
        For k As Integer = 0 To counter.Length - 1
            SPVIEW50.SP_SetDataMatrix(0, k, CD.RPM, 100 * k)
            SPVIEW50.SP_SetDataMatrix(0, k, CD.custom15, counter(k))
        Next
        Return test.RepairTest(0)
    End Function

    <Test>
    Sub RepairTestFillsLostFrames()
        StartProgram()
        Check(Repaired({0, 1, 2, 3, 4, 5, 6}) = 0, "no frame lost")
        ' The counter jumps from 5 to 8, so frames 6 and 7 are missing. Sample 6 (600 rpm) moves
        ' to index 8, and the test grows to 9 samples.
        Check(Repaired({0, 1, 2, 3, 4, 5, 8}) = 2, "two frames lost")
        ' The gap is filled on a straight line from 500 to 600: 500 + 100/3 = 533.333 at index 6.
        ' Filled frames have counter 0.
        Check(Math.Abs(SPVIEW50.SP_GetDataMatrix(0, 6, CD.RPM) - 533.333) < 0.01 And SPVIEW50.SP_GetDataMatrix(0, 6, CD.custom15) = 0, "filled on a straight line and marked")
        Check(SPVIEW50.SP_GetTestSize(0) = 9 And SPVIEW50.SP_GetDataMatrix(0, 8, CD.RPM) = 600 And SPVIEW50.SP_GetDataMatrix(0, 8, CD.custom15) = 8, "the frame after the gap kept, two places on")
        ' 255 followed by 1 is a step of 256 + 1 - 255 = 2, so one frame is lost. It is filled
        ' halfway between 500 and 600, at 550.
        Check(Repaired({250, 251, 252, 253, 254, 255, 1}) = 1, "the counter wraps at 256")
        Check(Math.Abs(SPVIEW50.SP_GetDataMatrix(0, 6, CD.RPM) - 550) < 0.01, "wrapped gap filled")
    End Sub

    <Test>
    Sub CheckChangesBranches()
        Dim f As frmMain = StartProgram()
        Check(test.CheckChanges() And Shown.Count = 0, "no test: nothing to ask")
        Press(f, Keys.F2)
        Synthetic(f)
        ' Synthetic saves the test and shows one message, so the message count is 1 although
        ' CheckChanges asked nothing.
        Check(test.CheckChanges() And Shown.Count = 1, "saved test: nothing to ask")
        config._create_zip_files = 1
        Answer("Cancel")
        ' With ZIP files on, a saved CSV that has no .zip beside it counts as a change. Cancel
        ' makes CheckChanges return False.
        Check(Not test.CheckChanges() And Shown.Count = 2, "ZIP files on and the CSV has no zip: asked, and Cancel says no")
        Answer("Yes", "OK")
        Check(test.CheckChanges() And File.Exists(test.RemoveExt(test._filename) & ".zip"), "Yes writes the zip")
        ' Once the zip exists, nothing is asked and the message count stays at 4.
        Check(test.CheckChanges() And Shown.Count = 4, "zipped: nothing to ask")
    End Sub
End Module
