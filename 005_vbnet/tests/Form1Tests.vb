Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports Xunit

Public Class Form1Tests
    ' Where Form1 reads test.pdf and writes its output.
    Private Shared ReadOnly Folder As String = Application.StartupPath
    Private Shared ReadOnly Output As String = Path.Combine(Folder, "output")

    ' Puts the named PDF of data/ in place as test.pdf (none when Nothing) and clears earlier output.
    Private Shared Sub Prepare(pdf As String)
        Dim test As String = Path.Combine(Folder, "test.pdf")
        ' File.Delete does nothing when the file is absent, so Prepare(Nothing) simply leaves no
        ' test.pdf behind, which is the missing-PDF case.
        File.Delete(test)
        If pdf IsNot Nothing Then File.Copy(Path.Combine(Folder, "data", pdf), test)
        ' Each test counts or checks the output folder, so files left by an earlier test must not
        ' survive into the next one.
        If Directory.Exists(Output) Then Directory.Delete(Output, True)
        File.Delete(Path.Combine(Folder, "output.txt"))
    End Sub

    ' Clicks the button with this text on a new Form1, closes the message box that the click
    ' shows and returns what it said.
    Private Shared Function Click(button As String) As String
        Dim said As String = Nothing
        ' PerformClick returns only after the box is closed. The timer closes it from inside the
        ' click, so the test cannot hang. If no box appears, said stays Nothing.
        Using form As New Global.vbnet.Form1(), timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub(sender, e)
                    ' Any open form other than this Form1 is taken to be the message box. Ticks
                    ' before it appears return and wait for the next tick, 50 ms later.
                    Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot form)
                    If box Is Nothing Then Return
                    ' Reads the box's non-public msgbox_text field through reflection, and throws
                    ' if no such instance field exists.
                    said = CStr(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box))
                    box.Close()
                End Sub
            form.Show()
            timer.Start()
            ' Single throws unless exactly one button carries this text.
            form.Controls.OfType(Of Button)().Single(Function(b) b.Text = button).PerformClick()
        End Using
        Return said
    End Function

    <Fact>
    Public Sub ConvertToJpegWritesAWatermarkedJpegForEachPage()
        Prepare("test.pdf")
        Assert.Equal("Convert finished!", Click("Convert to JPEG file"))
        ' Sorting the names makes the check independent of GetFiles order. Two pages give exactly
        ' test1.jpg and test2.jpg.
        Assert.Equal({"test1.jpg", "test2.jpg"}, Directory.GetFiles(Output).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        Using page As New Bitmap(Path.Combine(Output, "test1.jpg"))
            Dim red As Boolean = False
            For y As Integer = 0 To page.Height - 1
                For x As Integer = 0 To page.Width - 1
                    Dim c As Color = page.GetPixel(x, y)
                    ' A pixel counts as red when R is above 180 and both G and B are below 90. For
                    ' example, (200, 40, 40) passes and (200, 100, 40) does not.
                    red = red OrElse (c.R > 180 AndAlso c.G < 90 AndAlso c.B < 90)
                Next
            Next
            Assert.True(red, "the watermark's red is not on the page")
        End Using
    End Sub

    <Fact>
    Public Sub ConvertToJpeg2000WritesANamedJpeg2000FileForEachPage()
        Prepare("test.pdf")
        Assert.Equal("Convert finished!", Click("Convert to JPEG 2000 file"))
        Dim signature As Byte() = {0, 0, 0, &HC, &H6A, &H50, &H20, &H20, &HD, &HA, &H87, &HA}
        For Each name As String In {"new_name 1.jp2", "new_name 2.jp2"}
            ' Only the first 12 bytes of each file are compared with the signature.
            Assert.Equal(signature, File.ReadAllBytes(Path.Combine(Output, name)).Take(12))
        Next
        ' Rules out any files beyond the two named ones.
        Assert.Equal(2, Directory.GetFiles(Output).Length)
    End Sub

    <Fact>
    Public Sub ExtractTextWritesEveryPageWithAPageBreak()
        Prepare("test.pdf")
        Assert.Equal("Convert finished!", Click("Extract Text"))
        Dim text As String = File.ReadAllText(Path.Combine(Folder, "output.txt"), Encoding.UTF8)
        ' \f is the form feed expected between the two pages, and \s* allows whitespace or line
        ' breaks around each page's text.
        Assert.Matches("^\s*This is page one\.\s*\f\s*This is page two\.\s*$", text)
    End Sub

    <Fact>
    Public Sub ConversionsStopOnAMissingOrRestrictedPdf()
        Prepare(Nothing)
        Assert.Equal("PDF file unexist or damaged!", Click("Convert to JPEG file"))
        ' A failed conversion must not even create the output folder.
        Assert.False(Directory.Exists(Output))
        Prepare("restricted.pdf")
        Assert.Equal("PDF file is restricted!", Click("Convert to JPEG 2000 file"))
        Assert.False(Directory.Exists(Output))
    End Sub
End Class
