' Draws a printed report onto a Graphics surface, taking its values from the main form's controls
' and its label texts from config.msg. PrintReport lays out the page from top to bottom: the
' header logo, a labelled data block with the first photo beside it, then the legend and
' certificate lines, and finally a chart rendered through SPVIEW50 into the remaining height.
' PrintFotos draws a further page of stacked photos. Both move down the page through the shared
' currentY field. PrintFotos does not set ox, so it relies on an earlier PrintReport call having
' set it. PrintHeader runs first on each page and advances currentY past the logo.
Option Strict Off
Option Explicit On

Module Report
    Public PrinterHeight As Integer 'la altura del papel
    Public PrinterWidth As Integer 'el ancho del papel
    ''' <summary>
    ''' Left and top margin, 3% of PrinterWidth, assigned only in PrintReport; for example, a width
    ''' of 800 gives 24.
    ''' </summary>
    Private ox As Long 'offset para imprimir en X
    Private currentY As Integer 'seguimiento de la línea actual que está imprimiendo
    ''' <summary>
    ''' Vertical step between printed rows, in the Graphics drawing units.
    ''' </summary>
    Private incy As Integer = 16

    Public Sub PrintReport(ByVal gr As Drawing.Graphics, ByRef has_more_pages As Boolean)
        Dim brush As Drawing.Brush
        Dim fnt As Drawing.Font
        Dim fntb As Drawing.Font
        Dim pen As Drawing.Pen
        Dim w, h As Integer, y1, x1, rigth_limit As Long
        Dim imprimir_cabecera, imprimir_datos, imprimir_grafflow As Boolean
        Dim linea As Long

        ox = CInt(PrinterWidth * 0.03)
        ' currentY starts at the margin and PrintHeader then adds the logo height, although the
        ' logo itself is drawn at y 0.
        currentY = ox
        rigth_limit = CInt(PrinterWidth * 0.97)

        imprimir_cabecera = True
        imprimir_datos = True
        imprimir_grafflow = True

        If imprimir_cabecera = True Then
            PrintHeader(gr)
        End If

        'impresión de los datos
        fnt = New System.Drawing.Font("Times", 10, System.Drawing.FontStyle.Regular)
        fntb = New System.Drawing.Font("Times", 10, System.Drawing.FontStyle.Bold)
        ' With Option Strict Off, IIf returns Object and is converted late. Red is used when the
        ' test result is false. Both objects are shared system pens and brushes, so only the two
        ' fonts are disposed at the end.
        pen = IIf(Test._result_bool = True, Drawing.Pens.Black, Drawing.Pens.Red)
        brush = IIf(Test._result_bool = True, Drawing.Brushes.DarkGreen, Drawing.Brushes.Red)

        Dim legend As String

        If imprimir_datos = True Then

            'establece la posición y la altura de inicio para imprimir los datos
            y1 = currentY
            x1 = ox + 10
            linea = 200 'donde escribir los datos a la derecha

            With My.Forms.frmMain
                gr.drawstring(config.msg(22), fntb, System.Drawing.Brushes.Black, x1, currentY)
                gr.drawstring(.txtNumInforme.Text, fnt, System.Drawing.Brushes.Black, linea, currentY)
                currentY = currentY + incy
                gr.DrawString(config.msg(1), fntb, System.Drawing.Brushes.Black, x1, currentY)
                gr.DrawString(.txtFecha.Text, fnt, System.Drawing.Brushes.Black, linea, currentY)
                currentY = currentY + incy
                gr.DrawString(config.msg(31), fntb, System.Drawing.Brushes.Black, x1, currentY)
                gr.DrawString(.txtLugar.Text, fnt, System.Drawing.Brushes.Black, linea, currentY)
                currentY = currentY + incy
                gr.DrawString(config.msg(2), fntb, System.Drawing.Brushes.Black, x1, currentY)
                gr.DrawString(.txtDni.Text, fnt, System.Drawing.Brushes.Black, linea, currentY)
                currentY = currentY + incy
                gr.DrawString(config.msg(3), fntb, System.Drawing.Brushes.Black, x1, currentY)
                gr.DrawString(.cmbMarca.Text, fnt, System.Drawing.Brushes.Black, linea, currentY)
                currentY = currentY + incy
                gr.DrawString(config.msg(4), fntb, System.Drawing.Brushes.Black, x1, currentY)
                gr.DrawString(.cmbModelo.Text, fnt, System.Drawing.Brushes.Black, linea, currentY)
                currentY = currentY + incy
                gr.DrawString(config.msg(32), fntb, System.Drawing.Brushes.Black, x1, currentY)
                gr.DrawString(.txtNumSerieVMP.Text, fnt, System.Drawing.Brushes.Black, linea, currentY)
                currentY = currentY + incy
                gr.DrawString(config.msg(58), fntb, System.Drawing.Brushes.Black, x1, currentY)
                gr.DrawString(.txtAgente.Text, fnt, System.Drawing.Brushes.Black, linea, currentY)
                currentY = currentY + incy
            End With

            With My.Forms.frmMain
                'líneas de legends
                legend = .txtLegend.Text
                ' A two-row gap is added and the title is drawn one row above it. The legend then
                ' starts a row lower and is boxed using the on-screen text box width, four rows
                ' high, offset 10 units up and left.
                currentY = currentY + (2 * incy)
                gr.DrawString(config.msg(19), fntb, brush, x1, currentY - incy)
                currentY = currentY + incy
                x1 = ox * 2
                gr.drawstring(legend, fntb, brush, x1, currentY)
                gr.DrawRectangle(pen, x1 - 10, currentY - 10, .txtLegend.Width, incy * 4)
                currentY = currentY + (incy * 4)

                ' PrintCertificados does not move currentY, so its three rows are stepped over
                ' here with four incy, leaving one row spare.
                PrintCertificados(gr, ox + 10, currentY, fnt, fntb)
                currentY = currentY + (incy * 4)
            End With

            'imprimir las fotos
            w = PrinterWidth * 0.45
            ' The photo takes the data block's height. For example, with width 800: ox is 24 and w
            ' is 360, so the frame sits at x 24 and the photo at x 408, ending at 768.
            h = currentY - y1

            gr.DrawRectangle(Drawing.Pens.Black, ox, y1, w, h)
            currentY = currentY + incy

            x1 = ox * 2 + w
            If My.Forms.frmMain.picFoto1.Image IsNot Nothing Then
                gr.drawimage(My.Forms.frmMain.picFoto1.Image, x1, y1, w, h)
            End If
            gr.DrawRectangle(Drawing.Pens.Black, x1, y1, w, h)

        End If

        'imprimir el gráfico
        If imprimir_grafflow = True Then
            ' Scales layout values to device pixels for the handle-based render, assuming 100
            ' units per inch. For example, 600 DPI gives 6, so a 24 margin becomes 144 pixels;
            ' below 100 DPI the factor is held at 1.
            Dim scale As Single = gr.DpiX / 100.0F
            If scale < 1.0F Then
                scale = 1
            End If
            w = PrinterWidth - ox * 2
            ' The chart fills from the current line down to 95% of the page height.
            h = PrinterHeight * 0.95 - currentY
            SPVIEW50.SP_SetViewOpt(VIEW.REPORT, VO.zoom, scale, "") 'no rellenemos ni rotamos para nada el gráfico
            SPVIEW50.SP_SetViewOpt(VIEW.REPORT, VO.font_size, 18, "")

            ' The Graphics object cannot be drawn on while its handle is held, so ReleaseHdc must
            ' follow the render.
            Dim hdc As IntPtr = gr.GetHdc()
            SPVIEW50.SP_Render(VIEW.REPORT, hdc.ToInt32, 0, ox * scale, currentY * scale, w * scale, h * scale, 0)
            gr.ReleaseHdc(hdc)
        End If

        ' has_more_pages is only ever set to True here, so the caller's value stands when there is
        ' no second photo.
        If My.Forms.frmMain.picFoto2.Image IsNot Nothing Then
            has_more_pages = True
        End If
        fnt.Dispose()
        fntb.Dispose()

    End Sub

    ''' <summary>
    ''' Draws three label and value rows, with values at x + 150. The first label uses currentY
    ''' instead of y; these hold the same value when called from PrintReport.
    ''' </summary>
    Private Sub PrintCertificados(ByVal gr As Drawing.Graphics, ByVal x As Long, ByVal y As Long, ByVal fnt As Drawing.Font, ByVal fntb As Drawing.Font)
        Dim lx As Integer = 150

        gr.DrawString(config.msg(29), fntb, Drawing.Brushes.Black, x, currentY)
        gr.DrawString(My.Forms.frmMain.txtNumSerieDyno.Text, fnt, Drawing.Brushes.Black, x + lx, y)
        y = y + incy

        gr.DrawString(config.msg(56) + ": ", fntb, Drawing.Brushes.Black, x, y)
        gr.DrawString(My.Forms.frmMain.txtCertRodillo.Text, fnt, Drawing.Brushes.Black, x + lx, y)
        y = y + incy

        gr.DrawString(config.msg(57) + ": ", fntb, Drawing.Brushes.Black, x, y)
        gr.DrawString(My.Forms.frmMain.txtCertElectronica.Text, fnt, Drawing.Brushes.Black, x + lx, y)
    End Sub

    ''' <summary>
    ''' Restarts at the top margin, prints the header, then stacks photos 2 to MAX_FOTOS centred,
    ''' framing each one even when it is empty. For example, with width 800 and ox 24: w is 360, h
    ''' is (800 - 48) / 3 = 250.67 stored as 251, and x is 220; each photo advances by h + ox.
    ''' </summary>
    Public Sub PrintFotos(ByVal gr As Drawing.Graphics)

        Dim w, h As Integer
        Dim x As Long

        currentY = ox
        PrintHeader(gr)

        w = PrinterWidth * 0.45
        h = (PrinterWidth - (ox * 2)) / 3

        x = (PrinterWidth - w) / 2
        Dim pic As PictureBox = Nothing
        For i = 2 To MAX_FOTOS
            pic = My.Forms.frmMain.GetFoto(i)
            If pic.Image IsNot Nothing Then

                gr.DrawImage(pic.Image, x, currentY, w, h)
            End If
            gr.DrawRectangle(System.Drawing.Pens.Black, x, CInt(currentY), w, h)
            currentY = currentY + h + ox
        Next
    End Sub

    Private Sub PrintHeader(ByVal gr As Drawing.Graphics)
        'imprimir cabecalho
        On Error Resume Next
        Dim w, h As Integer
        ' The image is decoded from a memory copy of the file's bytes, so the Image does not keep
        ' the file open.
        Dim logo As Drawing.Image = Drawing.Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(main_path & "\logo-print.png")))
        ' On a load failure a message is shown and the later lines fail silently under On Error
        ' Resume Next, so h stays 0 and the header takes no height.
        If Err.Number <> 0 Then
            MsgBox(config.msg(34) & Err.Description, MsgBoxStyle.Exclamation)
        End If
        On Error Resume Next
        w = PrinterWidth - ox * 2
        ' Keeps the logo's aspect ratio across the printable width; for example, a 1000 by 200
        ' logo on width 800 gives w 752 and h 150.
        h = (logo.Height * w) / logo.Width
        gr.DrawImage(logo, ox, 0, w, h)
        logo.Dispose()
        logo = Nothing
        currentY = currentY + h
    End Sub
End Module
