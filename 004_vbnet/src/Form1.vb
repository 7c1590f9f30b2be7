Public Class Form1
    Const IMAGE_FORMAT_JPG = 1
    Const IMAGE_FORMAT_JP2 = 2
    Const IMAGE_FORMAT_JPC = 3

    Const JPEG_PROGRESSIVE = 1
    Const JPEG_BASELINE = 2
    Const JPEG_OPT_BASELINE = 3

    ''' <summary>
    ''' Writes one watermarked JPEG per page of test.pdf into the output folder.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim width As Integer, height As Integer, fontcolor As Integer, isbold As Integer, isitalic As Integer
        Dim c, pages, id As Integer
        Dim pdf As String = Application.StartupPath & "\test.pdf" 'The path of PDF file
        Dim outputPath As String = Application.StartupPath & "\output\" 'The path of output files

        ' The return value is the document handle used by every later call; only -1 and -2 are
        ' treated as failure here.
        id = AxPdftojpeg.XLoad(pdf, "")     'Load the PDF file
        Select Case id
            Case -1
                MsgBox("PDF file unexist or damaged!")
                Exit Sub
            Case -2
                MsgBox("PDF file is restricted!")
                Exit Sub
        End Select

        'Set the convert parameters
        'XSetParam(mDocument As Integer, xPath As String, imageFormat As Integer, colorType As Integer, JpegColor As Integer, 
        'XQuality As Integer, Transparent As Integer,JpegBgColor As Integer, IsRotate As Integer, ImageWidth As Integer, 
        'ImageHeight As Integer,xDpi As Integer, yDpi As Integer)
        AxPdftojpeg.XSetParam(id, outputPath, IMAGE_FORMAT_JPG, 24, JPEG_PROGRESSIVE, 75, 0, 0, 0, 0, 0, 96, 96)

        'Set the watermark
        fontcolor = 255
        isbold = 0
        isitalic = 1
        Dim str As String = "Watermark"
        Dim font As String = "Arial"
        Dim fontsize As Integer = 16
        Dim position As Integer = 2
        ' Applied to the same handle before any page is encoded.
        AxPdftojpeg.XSetWatermark(id, str, font, fontsize, fontcolor, isbold, isitalic, 1, position, 0, 0)

        'Set progressbar
        pages = AxPdftojpeg.XGetCount(id)

        'Convert process
        For c = 1 To pages
            width = AxPdftojpeg.XGetWidth(id, c)
            height = AxPdftojpeg.XGetHeight(id, c)
            AxPdftojpeg.XEncode(id, c)  'Convert
            ' Percent of pages done, e.g. page 3 of 7 gives 300 / 7 = 42.86, rounded to 43; the
            ' last page always gives 100. With zero pages the loop body never runs, so there is no
            ' division by zero.
            ProgressBar1.Value = Math.Round(c * 100 / pages)
        Next

        ' Released only after the loop, since every call above uses this handle.
        AxPdftojpeg.XFree(id)
        MsgBox("Convert finished!")
    End Sub

    ''' <summary>
    ''' Writes one JPEG 2000 file per page, each given its own name through XEncodeEx.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim id As Integer, i As Integer, j As Integer
        Dim pdf As String = Application.StartupPath & "\test.pdf"           'The path of PDF file
        Dim outputPath As String = Application.StartupPath & "\output\"     'The path of output files
        Dim filename As String

        id = AxPdftojpeg.XLoad(pdf, "")     'Load the PDF file
        Select Case id
            Case -1
                MsgBox("PDF file unexist or damaged!")
                Exit Sub
            Case -2
                MsgBox("PDF file is restricted!")
                Exit Sub
        End Select

        'Set the convert parameters
        'XSetParam(mDocument As Integer, xPath As String, imageFormat As Integer, colorType As Integer, JpegColor As Integer, 
        'XQuality As Integer, Transparent As Integer,JpegBgColor As Integer, IsRotate As Integer, ImageWidth As Integer, 
        'ImageHeight As Integer,xDpi As Integer, yDpi As Integer)
        AxPdftojpeg.XSetParam(id, outputPath, IMAGE_FORMAT_JP2, 24, 0, 75, 0, 0, 90, 800, 600, 120, 120)

        'Set progressbar
        j = AxPdftojpeg.XGetCount(id)

        'Convert process
        For i = 1 To j
            ' Str adds a leading space for positive numbers, so page 3 becomes "new_name 3".
            filename = "new_name" & Str(i)
            AxPdftojpeg.XEncodeEx(id, i, filename)
            ProgressBar1.Value = Math.Round(i * 100 / j)
        Next

        AxPdftojpeg.XFree(id)
        MsgBox("Convert finished!")
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim pdf As String = Application.StartupPath & "\test.pdf"           'The path of input PDF file
        Dim txtfile As String = Application.StartupPath & "\output.txt"     '指定输出文件目录 / The path of output text file

        ' Takes the file path directly instead of a handle from XLoad.
        Select Case AxPdftojpeg.XExtractText(pdf, "password", txtfile, 1, 1)
            Case -1
                MsgBox("PDF file unexist or damaged!")
                Exit Sub
            Case -2
                MsgBox("PDF file is restricted!")
                Exit Sub
        End Select

        MsgBox("Convert finished!")
    End Sub
End Class
