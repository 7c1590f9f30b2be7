' Three button handlers drive the native pdftojpeg.dll through Declare functions to turn test.pdf,
' found beside the executable, into images or text. Both image handlers use the same call order:
' MLoad returns a handle (or -1/-2), MSetParam and optionally MSetWatermark configure it,
' MGetCount bounds a 1-based page loop of MEncode or MEncodeEx calls, and MFree releases the
' handle. Text extraction is a single MExtractText call on the file path with no handle.
' ProgressBar1 is shared by both image handlers and is set to a percentage after each page.
Imports System.Runtime.InteropServices

Public Class Form1
    ''' <summary>
    ''' Format codes passed as MSetParam's imagetype argument.
    ''' </summary>
    Const IMAGE_FORMAT_JPG = 1
    Const IMAGE_FORMAT_JP2 = 2
    Const IMAGE_FORMAT_JPC = 3

    ''' <summary>
    ''' Encoding-mode codes passed as MSetParam's mode argument; Button1 uses JPEG_PROGRESSIVE while
    ''' Button2 passes a literal 0.
    ''' </summary>
    Const JPEG_PROGRESSIVE = 1
    Const JPEG_BASELINE = 2
    Const JPEG_OPT_BASELINE = 3

    ''' <summary>
    ''' Declare without an Ansi or Unicode modifier marshals these String arguments as ANSI.
    ''' </summary>
    Private Declare Function MLoad Lib "pdftojpeg.dll" Alias "MLoad" (ByVal filename As String, ByVal password As String) As Integer
    Private Declare Function MEncode Lib "pdftojpeg.dll" Alias "MEncode" (ByVal id As Integer, ByVal pageno As Integer) As Integer
    Private Declare Function MEncodeEx Lib "pdftojpeg.dll" Alias "MEncodeEx" (ByVal id As Integer, ByVal pageno As Integer, ByVal fname As String) As Integer
    Private Declare Function MFree Lib "pdftojpeg.dll" Alias "MFree" (ByVal id As Integer) As Integer
    Private Declare Function MGetCount Lib "pdftojpeg.dll" Alias "MGetCount" (ByVal id As Integer) As Integer
    ''' <summary>
    ''' The arguments are positional, so their order here must match the native export exactly.
    ''' </summary>
    Private Declare Function MSetParam Lib "pdftojpeg.dll" Alias "MSetParam" ( _
        ByVal id As Integer, _
        ByVal outpath As String, _
        ByVal imagetype As Integer, _
        ByVal bitcount As Integer, _
        ByVal mode As Integer, _
        ByVal quality As Integer, _
        ByVal grayscale As Integer, _
        ByVal other As Integer, _
        ByVal rotate As Integer, _
        ByVal width As Integer, _
        ByVal height As Integer, _
        ByVal xdpi As Integer, _
        ByVal ydpi As Integer) As Integer
    Private Declare Function MGetWidth Lib "pdftojpeg.dll" Alias "MGetWidth" (ByVal id As Integer, ByVal pageno As Integer) As Integer
    Private Declare Function MGetHeight Lib "pdftojpeg.dll" Alias "MGetHeight" (ByVal id As Integer, ByVal pageno As Integer) As Integer
    Private Declare Function MSetWatermark Lib "pdftojpeg.dll" Alias "MSetWatermark" (ByVal id As Integer, ByVal text As String, ByVal fontname As String, ByVal fontsize As Integer, ByVal fontcolor As Integer, ByVal isbold As Integer, ByVal isitalic As Integer, ByVal isunderline As Integer, ByVal position As Integer, ByVal xoff As Integer, ByVal yoff As Integer) As Integer
    Private Declare Function MExtractText Lib "pdftojpeg.dll" Alias "MExtractText" (ByVal infile As String, ByVal password As String, ByVal outfile As String, ByVal mode As Integer, ByVal pagebreak As Integer) As Integer


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i, ret As Integer

        'well get the curent path of application and the current path like this:
        Dim sInputFile As String = Application.StartupPath + "\test.pdf"
        Dim sOutputPath As String = Application.StartupPath + "\output\"

        Dim numberPages As Integer
        Dim pageHeight, pageWidth As Integer

        Dim thePassword As String = ""

        ' A non-negative result is the document handle that every later call in this handler
        ' takes.
        ret = MLoad(sInputFile, thePassword)

        Select Case ret
            Case -1
                MsgBox("PDF file unexist or damaged!")
                Return
            Case -2
                MsgBox("PDF file is restricted!")
                Return
            ' Any value other than -1 or -2 is treated as a handle. The settings are JPG, 24 bits,
            ' progressive, quality 75, grayscale 0, other 0, rotate 0, width and height 0, and
            ' 96x96 dpi.
            Case Else
                'save
                MSetParam(ret, sOutputPath, IMAGE_FORMAT_JPG, 24, JPEG_PROGRESSIVE, 75, 0, 0, 0, 0, 0, 96, 96)
        End Select

        'add watermark
        Dim fontsize, fontcolor, isbold, isitalic, isunderline, position As Integer
        fontsize = 16
        fontcolor = &HFF
        isbold = 0
        isitalic = 1
        isunderline = 1
        position = 2
        ' The watermark is attached to the handle after MSetParam and before the encode loop, so
        ' it is in place for every page. The colour &HFF is 255.
        MSetWatermark(ret, "Watermark", "Arial", fontsize, fontcolor, isbold, isitalic, isunderline, position, 0, 0)

        'encode all pages
        numberPages = MGetCount(ret)
        ' Pages are numbered from 1. If MGetCount returns 0 or less, the loop does not run, but
        ' MFree still releases the handle.
        For i = 1 To numberPages
            pageWidth = MGetWidth(ret, i)
            pageHeight = MGetHeight(ret, i)

            MEncode(ret, i)

            ' The / operator divides in floating point, and the result is rounded when stored as
            ' an Integer. With 3 pages the bar reads 33, 67, then 100, so the last page always
            ' shows 100.
            ProgressBar1.Value = i * 100 / numberPages
        Next i

        ' The earlier Returns leave before any handle exists, so only this path needs to call
        ' MFree.
        MFree(ret)

        MsgBox("Convert finished!")
        Return

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim i, ret As Integer

        'well get the curent path of application and the current path like this:
        Dim sInputFile As String = Application.StartupPath + "\test.pdf"
        Dim sOutputPath As String = Application.StartupPath + "\output\"

        Dim numberPages As Integer
        Dim sFileName As String

        Dim thePassword As String = ""

        ret = MLoad(sInputFile, thePassword)

        Select Case ret
            Case -1
                MsgBox("PDF file unexist or damaged!")
                Return
            Case -2
                MsgBox("PDF file is restricted!")
                Return
            ' JP2 output with mode 0, quality 75, rotated 90, sized 800x600, at 120x120 dpi.
            Case Else
                'save
                MSetParam(ret, sOutputPath, IMAGE_FORMAT_JP2, 24, 0, 75, 0, 0, 90, 800, 600, 120, 120)
        End Select

        'encode all pages
        numberPages = MGetCount(ret)
        For i = 1 To numberPages
            ' Str adds a leading space for a non-negative number, so page 1 becomes "new_name 1".
            sFileName = "new_name" + Str(i)
            MEncodeEx(ret, i, sFileName)

            ProgressBar1.Value = i * 100 / numberPages
        Next i

        MFree(ret)

        MsgBox("Convert finished!")
        Return

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim infile As String = Application.StartupPath + "\test.pdf"
        Dim outfile As String = Application.StartupPath + "\output.txt"
        ' This password differs from the empty string the image handlers pass to MLoad.
        Dim password As String = "password"
        Dim mode As Integer = 1
        Dim pagebreak As Integer = 1

        ' Only -1 and -2 are handled as failures; any other return value falls through to the
        ' success message.
        Select Case MExtractText(infile, password, outfile, mode, pagebreak)
            Case -1
                MsgBox("PDF file unexist or damaged!")
                Return
            Case -2
                MsgBox("PDF file is restricted!")
                Return
        End Select

        MsgBox("Convert finished!")
    End Sub
End Class
