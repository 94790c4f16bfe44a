' A print-preview form that binds the shared print document to a preview control, then lets the
' user zoom, page through, switch orientation and print. Each print run draws the report on page 1
' and the photos on page 2, with the page counter reset at BeginPrint. Orientation comes from
' report_landscape, read on load and before printing. Toggling it sets reloadme and closes the
' form, leaving that flag for whoever opened the form to read.
Option Strict Off
Option Explicit On

Friend Class frmImpresora
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Only the orientation toggle sets this to True; Load clears it.
	''' </summary>
	Public reloadme As Boolean
	
	Dim picTMP As Bitmap
	
	''' <summary>
	''' True when the last button pressed on the preview was the right one, which makes a
	''' double-click zoom out instead of in.
	''' </summary>
	Dim derecho As Boolean
	
	''' <summary>
	''' Page the next PrintPage call draws; BeginPrint resets it to 1 so both preview rendering and
	''' real printing start from the report.
	''' </summary>
	Private page As Integer = 1
	
    Private Sub frmImpresora_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        reloadme = False
        ChangeLanguage(Me)

        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized

        ToolTip1.SetToolTip(Me.cmdImprimir, msg(37))
        ToolTip1.SetToolTip(Me.cmdLandscape, msg(38))
        ''Aspect Ratio
        On Error GoTo doError
        ' CBool turns any nonzero report_landscape into True.
        doc.DefaultPageSettings.Landscape = CBool(report_landscape)
        If Err.Number Then GoTo doError
        Exit Sub

doError:
        MsgBox(Err.Description, MsgBoxStyle.Critical)
    End Sub

    Private Sub frmImpresora_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		
	End Sub
	
	Private Sub frmImpresora_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Teclas(eventArgs.KeyCode)
	End Sub
	
	Private Sub doc_BeginPrint(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles doc.BeginPrint
        page = 1
    End Sub

    Private Sub doc_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles doc.PrintPage
        ' In landscape the paper's sides are swapped so Report gets the rotated area: a 850 by
        ' 1100 paper gives PrinterWidth 1100 and PrinterHeight 850.
        If doc.DefaultPageSettings.Landscape Then
            Report.PrinterHeight = doc.DefaultPageSettings.PaperSize.Width
            Report.PrinterWidth = doc.DefaultPageSettings.PaperSize.Height
        Else
            Report.PrinterWidth = doc.DefaultPageSettings.PaperSize.Width
            Report.PrinterHeight = doc.DefaultPageSettings.PaperSize.Height
        End If
        Select Case page
            Case 1
                ' Only page 1 hands e.HasMorePages to Report; page 2 forces it False, so the photo
                ' page always ends the document.
                Report.PrintReport(e.Graphics, e.HasMorePages)
            Case 2
                Report.PrintFotos(e.Graphics)
                e.HasMorePages = False
        End Select
        ' A third call would match no case and draw nothing.
        page = page + 1
    End Sub

    Private Sub ppv_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ppv.DoubleClick
        ' Right button then double-click zooms out by 0.6; any other button zooms in by 1.5.
        If derecho Then
            ActualizaZoom(0.6!)
        Else
            ActualizaZoom(1.5!)
        End If
    End Sub

    Private Sub ppv_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ppv.MouseDown
        If e.Button = MouseButtons.Right Then
            derecho = True
        Else
            derecho = False
        End If
    End Sub

    Private Sub ppv_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ppv.KeyDown
    End Sub	
	Private Sub cmdImprimir_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImprimir.Click
        If dialog.ShowDialog() <> DialogResult.OK Then Exit Sub
        doc.DocumentName = frmMain.txtNumInforme.Text
        imprimir()
    End Sub
	
	Sub imprimir()
        'Aspect Ratio
        On Error GoTo doError
        doc.DefaultPageSettings.Landscape = CBool(report_landscape)
        If Err.Number Then GoTo doError

        ppv.Document = doc
        ' Mono's preview leaves its own print controller on the document: print through the printer.
        doc.PrintController = New PrintControllerWithStatusDialog(New Printing.StandardPrintController())
        ppv.Document.Print()
        Exit Sub

doError:
        MsgBox(Err.Description, MsgBoxStyle.Critical)
    End Sub
	
	Private Sub cmdZoomMenos_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZoomMenos.Click
		ActualizaZoom(0.6!)
	End Sub
	
	Private Sub cmdZoomMas_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZoomMas.Click
		ActualizaZoom(1.5!)
	End Sub
	
	Private Sub ActualizaZoom(ByVal factor As Single)
		' Zoom multiplies, so steps are not exact inverses: 1.0 times 1.5 is 1.5, then times 0.6
		' is 0.9. The result is clamped to between 0.1 and 10.
		ppv.Zoom = ppv.Zoom * factor
		If ppv.Zoom < 0.1 Then ppv.Zoom = 0.1
		If ppv.Zoom > 10 Then ppv.Zoom = 10
		lblZoom.Text = myFormat(ppv.Zoom * 100, 1) & "%"
	End Sub

    Private Sub ppv_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ppv.MouseMove
    End Sub

    Private Sub ppv_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ppv.KeyPress
        ' KeyChar is a character, not a key code: "+", "-" and Escape stand for their keys.
        Select Case e.KeyChar
            Case "+"c
                Teclas(Keys.Add)
            Case "-"c
                Teclas(Keys.Subtract)
            Case ChrW(27)
                Teclas(Keys.Escape)
        End Select
    End Sub
	
    Private Sub Teclas(ByVal keycode As Integer)
        Select Case keycode
            Case Keys.Add
                ActualizaZoom(1.5!)
            Case Keys.Subtract
                ActualizaZoom(0.6!)
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub

    Private Sub cmdLandscape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLandscape.Click
        'Aspect Ratio
        On Error GoTo doError
        ' Subtracting from 1 flips 0 to 1 and 1 to 0.
        report_landscape = 1 - report_landscape
        doc.DefaultPageSettings.Landscape = CBool(report_landscape)
        reloadme = True
        If Err.Number Then GoTo doError
        Me.Close()
        Exit Sub
doError:
        MsgBox(Err.Description, MsgBoxStyle.Critical)
    End Sub

    Private Sub frmImpresora_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Static keeps this across activations, so the document is bound and the zoom label filled
        ' only the first time the form is activated, not each time it regains focus.
        Static yaentrado As Boolean
        If yaentrado Then
            Exit Sub
        End If
        yaentrado = True
        ppv.Document = doc
        ' A factor of 1 keeps the zoom as is and only fills the label.
        ActualizaZoom(1)
    End Sub
	
	Private Sub cmdPrev_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrev.Click
        ' StartPage is zero-based; the guard keeps it from going below the first page.
        If ppv.StartPage > 0 Then ppv.StartPage = ppv.StartPage - 1
    End Sub
	
	Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
        ppv.StartPage = ppv.StartPage + 1
    End Sub
End Class
