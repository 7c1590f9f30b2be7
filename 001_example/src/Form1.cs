/*
 * Drives a native PDF conversion library through P/Invoke from three button handlers, each reading
 * test.pdf beside the executable. The image handlers share one sequence: MLoad returns an id,
 * MSetParam (and in one case MSetWatermark) configures it, each page from 1 to MGetCount is
 * encoded while the progress bar advances, and MFree releases the id. Text extraction is a single
 * call on file paths. Only the -1 and -2 results are turned into error messages.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Runtime.InteropServices;

namespace example
{
    public partial class Form1 : Form
    {
        /// <summary>
        /// The handlers compare only the results of MLoad and MExtractText against -1 and -2, and
        /// check no other result here.
        /// </summary>
        [DllImport("pdftojpeg", EntryPoint = "MLoad", CallingConvention = CallingConvention.StdCall)]
        public static extern int MLoad(string filename, string password);

        [DllImport("pdftojpeg", EntryPoint = "MEncode", CallingConvention = CallingConvention.StdCall)]
        public static extern int MEncode(int id, int pageno);

		[DllImport("pdftojpeg.dll", EntryPoint= "MEncodeEx", CallingConvention = CallingConvention.StdCall)]
        public static extern int MEncodeEx(int id,int pageno, string fname);
		
		[DllImport("pdftojpeg.dll", EntryPoint = "MFree", CallingConvention = CallingConvention.StdCall)]
        public static extern int MFree(int id);

        [DllImport("pdftojpeg.dll", EntryPoint = "MGetCount", CallingConvention = CallingConvention.StdCall)]
        public static extern int MGetCount(int id);

        /// <summary>
        /// The id must come from MLoad, and this runs before any encoding so that its settings
        /// cover every page.
        /// </summary>
        [DllImport("pdftojpeg.dll", EntryPoint = "MSetParam", CallingConvention = CallingConvention.StdCall)]
        public static extern int MSetParam(int id, string outpath, int imagetype, int bitcount, int mode, int quality, int grayscale, int other, int rotate, int width, int height, int xdpi, int ydpi);
	
		[DllImport("pdftojpeg.dll", EntryPoint = "MGetWidth", CallingConvention = CallingConvention.StdCall)]
        public static extern int MGetWidth(int id, int pageno);

        [DllImport("pdftojpeg.dll", EntryPoint = "MGetHeight", CallingConvention = CallingConvention.StdCall)]
        public static extern int MGetHeight(int id, int pageno);
		
		[DllImport("pdftojpeg.dll", EntryPoint = "MSetWatermark", CallingConvention = CallingConvention.StdCall)]
        public static extern int MSetWatermark(int id,string text,string fontname,int fontsize,int fontcolor,int isbold,int isitalic,int isunderline,int position,int xoff,int yoff);

        [DllImport("pdftojpeg", EntryPoint = "MExtractText", CallingConvention = CallingConvention.StdCall)]
        public static extern int MExtractText(string infile,string password,string outfile,int mode,int pagebreak);

        public Form1()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Values for MSetParam's imagetype and mode arguments; button2 passes a literal 0 as mode
        /// rather than one of these.
        /// </summary>
        private const int IMAGE_FORMAT_JPG = 1;
        private const int IMAGE_FORMAT_JP2 = 2;
        private const int IMAGE_FORMAT_JPC = 3;
		private const int JPEG_PROGRESSIVE = 1;
		private const int JPEG_BASELINE = 2;
        private const int JPEG_OPT_BASELINE = 3;

        private void button1_Click(object sender, EventArgs e)
        {
            string localpath = Path.GetDirectoryName(Application.ExecutablePath);
            string path = localpath + "\\test.pdf";
            // The output folder path ends with a backslash and sits under the executable's
            // directory, and this handler does not create it.
            string outpath = localpath + "\\output\\";

			int id = MLoad(path, "");


			if(id == -1)
            {
                MessageBox.Show("PDF file unexist or damaged!");
				return;
            }

            if(id == -2)
            {
                MessageBox.Show("PDF file is restricted!");
                return;
            }

			//set parameter
            MSetParam(id, outpath, IMAGE_FORMAT_JPG, 24, JPEG_PROGRESSIVE, 75, 0, 0, 0, 0, 0, 96, 96);


            //set text watermark...
            string watertext = "Watermark";
            string fontname = "Arial";
			int fontsize=16;
			int fontcolor=0x000000FF;
			int isbold=0;
			int isitalic=1;
			int isunderline=1;
			int position=2;
			int xoff=0;
			int yoff=0;
            MSetWatermark(id, watertext, fontname, fontsize, fontcolor, isbold, isitalic, isunderline, position, xoff, yoff);

			int count = MGetCount(id);
			int i;
            // Pages are numbered 1 through count inclusive, and a zero or negative count skips the
            // loop, so the division below never divides by zero.
            for (i = 1; i <= count; i++)
            {
				int width = MGetWidth(id, i);
				
				int height = MGetHeight(id, i);

				MEncode(id, i);
				
				// Integer arithmetic, so with 3 pages the bar reads 33, 66, then 100.
				progressBar1.Value = i * 100 / count;
            }

            //free resource
            MFree(id);

            MessageBox.Show("Convert finished!");
        }

        private void button2_Click(object sender, EventArgs e)
        {
            string localpath = Path.GetDirectoryName(Application.ExecutablePath);
            string path = localpath + "\\test.pdf";
            string outpath = localpath + "\\output\\";

            int id = MLoad(path, "");

            if (id == -1)
            {
                MessageBox.Show("PDF file unexist or damaged!");
                return;
            }

            if (id == -2)
            {
                MessageBox.Show("PDF file is restricted!");
                return;
            }

            // Arguments: JPEG 2000, mode 0, quality 75, rotate 90, 800 by 600, 120 dpi each way;
            // no watermark is set.
            MSetParam(id, outpath, IMAGE_FORMAT_JP2, 24, 0, 75, 0, 0, 90, 800, 600,120,120);

            int count = MGetCount(id);
			int i;
            for (i = 1; i <= count; i++)
            {
                // Appending the page number gives each page a different output name.
                string fileName = "new_name" + i;
				
				//output file name is new_name1.jp2
				MEncodeEx(id, i,fileName);

                progressBar1.Value = i * 100 / count;
            }

            //free resource
            MFree(id);

            MessageBox.Show("Convert finished!");
        }

        private void button3_Click(object sender, EventArgs e)
        {
            string localpath = Path.GetDirectoryName(Application.ExecutablePath);
            string infile = localpath + "\\test.pdf";
            // Text goes beside the executable rather than into the output folder.
            string outfile = localpath + "\\output.txt";
            int mode = 1;
            int pagebreak = 1;

            // Unlike the image conversions, this needs no id or MFree, because it takes the input
            // path and password directly; it fails with the same -1 and -2 as MLoad.
            int res = MExtractText(infile, "password", outfile, mode, pagebreak);
            if (res == -1)
            {
                MessageBox.Show("PDF file unexist or damaged!");
                return;
            }

            if (res == -2)
            {
                MessageBox.Show("PDF file is restricted!");
                return;
            }

            // Any result other than -1 or -2 is treated as success.
            MessageBox.Show("Convert finished!");
        }
    }
}
