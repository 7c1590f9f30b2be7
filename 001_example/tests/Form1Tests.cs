/*
 * Drives Form1 end to end through its buttons and checks the files it writes and the message it
 * shows. Each test calls Prepare to stage test.pdf beside the executable and remove earlier
 * output. It then calls Click to press one button and capture the message box text, and finally
 * inspects the output folder or output.txt. The tests share these paths on disk, so each one
 * relies on Prepare running before its Click.
 */
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Xunit;

namespace example.Tests
{
    public class Form1Tests
    {
        // Where Form1 reads test.pdf and writes its output.
        static readonly string Folder = Path.GetDirectoryName(Application.ExecutablePath);
        static readonly string Output = Path.Combine(Folder, "output");

        // Puts the named PDF of data/ in place as test.pdf (none when null) and clears earlier output.
        static void Prepare(string pdf)
        {
            string test = Path.Combine(Folder, "test.pdf");
            File.Delete(test);
            if (pdf != null)
                File.Copy(Path.Combine(Folder, "data", pdf), test);
            // Guarded because Directory.Delete throws on a missing folder, whereas File.Delete
            // above and below accepts a missing file.
            if (Directory.Exists(Output))
                Directory.Delete(Output, true);
            File.Delete(Path.Combine(Folder, "output.txt"));
        }

        // Clicks the button with this text on a new Form1, closes the message box that the click
        // shows and returns what it said.
        static string Click(string button)
        {
            string said = null;
            using (var form = new Form1())
            using (var timer = new Timer { Interval = 50 })
            {
                // This is the Windows Forms timer, so it ticks on the UI thread and keeps firing
                // while PerformClick blocks inside the modal message box loop; a tick that finds
                // only the form open does nothing.
                timer.Tick += (sender, e) =>
                {
                    Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f != form);
                    if (box == null)
                        return;
                    // Reads the box's private msgbox_text field by reflection; if no box ever
                    // appears, said stays null.
                    said = (string)box.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(box);
                    box.Close();
                };
                form.Show();
                timer.Start();
                // Single throws unless exactly one button has this text.
                form.Controls.OfType<Button>().Single(b => b.Text == button).PerformClick();
            }
            return said;
        }

        [Fact]
        public void ConvertToJpegWritesAWatermarkedJpegForEachPage()
        {
            Prepare("test.pdf");
            Assert.Equal("Convert finished!", Click("Convert to JPEG file"));
            Assert.Equal(new[] { "test1.jpg", "test2.jpg" }, Directory.GetFiles(Output).Select(Path.GetFileName).OrderBy(n => n));
            using (var page = new Bitmap(Path.Combine(Output, "test1.jpg")))
            {
                bool red = false;
                // Stops at the first strongly red pixel; for example (200, 40, 40) passes, while
                // (180, 40, 40) does not because R must exceed 180.
                for (int y = 0; y < page.Height && !red; y++)
                    for (int x = 0; x < page.Width && !red; x++)
                    {
                        Color c = page.GetPixel(x, y);
                        red = c.R > 180 && c.G < 90 && c.B < 90;
                    }
                Assert.True(red, "the watermark's red is not on the page");
            }
        }

        [Fact]
        public void ConvertToJpeg2000WritesANamedJpeg2000FileForEachPage()
        {
            Prepare("test.pdf");
            Assert.Equal("Convert finished!", Click("Convert to JPEG 2000 file"));
            // Expected first 12 bytes of each written file.
            byte[] signature = { 0, 0, 0, 0x0C, 0x6A, 0x50, 0x20, 0x20, 0x0D, 0x0A, 0x87, 0x0A };
            foreach (string name in new[] { "new_name1.jp2", "new_name2.jp2" })
                Assert.Equal(signature, File.ReadAllBytes(Path.Combine(Output, name)).Take(12));
            // Ensures nothing beyond the two named pages was written.
            Assert.Equal(2, Directory.GetFiles(Output).Length);
        }

        [Fact]
        public void ExtractTextWritesEveryPageWithAPageBreak()
        {
            Prepare("test.pdf");
            Assert.Equal("Convert finished!", Click("Extract Text"));
            string text = File.ReadAllText(Path.Combine(Folder, "output.txt"), Encoding.UTF8);
            // Pages must appear in order, separated by a form feed, with any whitespace allowed
            // around each.
            Assert.Matches(@"^\s*This is page one\.\s*\f\s*This is page two\.\s*$", text);
        }

        [Fact]
        public void ConversionsStopOnAMissingOrRestrictedPdf()
        {
            // Leaves no test.pdf at all, so the missing-file message is expected.
            Prepare(null);
            Assert.Equal("PDF file unexist or damaged!", Click("Convert to JPEG file"));
            Assert.False(Directory.Exists(Output));
            Prepare("restricted.pdf");
            Assert.Equal("PDF file is restricted!", Click("Convert to JPEG 2000 file"));
            Assert.False(Directory.Exists(Output));
        }
    }
}
