using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using System.Diagnostics;
using System.IO;
using System.Reflection;
namespace NBmEps
{
    /// <summary>
    /// Raised for both bad arguments and any failure while running the converter; the latter wraps
    /// the original exception.
    /// </summary>
    public class BitmapExporterException : Exception
    {
        internal BitmapExporterException(String message)
            : base(message)
        {
        }
        internal BitmapExporterException(String message, Exception innerException) 
            : base(message,innerException)
        {
            
        }
    }
    

	/// <summary>
	/// Exports the Bitmap losslessly to EPS where the pixels are 
	/// vectorized.
	/// </summary>
    public class BitmapExporter
    {
        /// <remarks>
        /// Not constructed.  Only uses its function exports.
        /// </remarks>
        private BitmapExporter() { }


	    /// <param name="useColor"> color or grey scale</param>
        public static void ToEPS(Bitmap bmp, Stream outputStream, Boolean useColor)
        {
            if (bmp == null)
            {
                throw new BitmapExporterException("no bitmap supplied to export function");
            }
            if (outputStream == null || !outputStream.CanWrite)
            {
                throw new BitmapExporterException("no output supplied to export function");
            }
            StreamWriter wtr = new StreamWriter(outputStream) ;

            // GetBuffer returns the whole internal array, which can be longer than the written
            // PNG, so trailing zero bytes may follow the image data.
            MemoryStream pngOutput = new MemoryStream();
            bmp.Save(pngOutput, ImageFormat.Png);
            byte[] pngBytes = pngOutput.GetBuffer();

            ProcessStartInfo psi = new ProcessStartInfo();
            psi.FileName = pathToBmEpsExe();
            // The converter reads PNG data from standard input and writes EPS text to standard
            // output; -c selects color and -g greyscale.
            psi.Arguments = "-p 2 -e r8 -t png "+(useColor?"-c": "-g");
            
            psi.UseShellExecute = false;
            psi.RedirectStandardInput = true;
            psi.RedirectStandardOutput = true;
            psi.CreateNoWindow = true;
            psi.ErrorDialog = true;

            using (Process proc = new Process())
            {
                try
                {
                    proc.StartInfo = psi;
                    proc.EnableRaisingEvents = true;
                    // Each line of converter output is written to the caller's stream as it
                    // arrives; the line breaks of the EPS text come from WriteLine.
                    proc.OutputDataReceived
                        += new DataReceivedEventHandler(
                            delegate(Object sender, DataReceivedEventArgs e)
                            {
                                wtr.WriteLine(e.Data);
                            }
                    );
                    proc.Start();
                    proc.BeginOutputReadLine();
                    BinaryWriter writer = new BinaryWriter(
                        proc.StandardInput.BaseStream);
                    try
                    {
                        // An IOException here is ignored so the process is still awaited and its
                        // output collected.
                        writer.Write(pngBytes);
                        writer.Flush();
                    }
                    catch (IOException) { }

                    // Input is closed before the wait, so the converter sees the end of its input.
                    proc.StandardInput.Close();
                    proc.WaitForExit();
                    // The writer is flushed but not disposed, so the caller's stream stays open.
                    wtr.Flush();
                }
                catch (Exception x) { throw new BitmapExporterException("Failed call to converter", x); };
            }
        }



        /// <summary>
        /// Returns null when no bmeps.exe is found, and Process.Start then fails inside the
        /// export's try block.
        /// </summary>
        static private String pathToBmEpsExe()
        {
            // to find bmeps executable, walk up from the directory
            // in which this dll is.  A typical installation is
            // in a sister directory to NBmEps directory from which
            // it reads its solution files.
            String dllName = System.Reflection.Assembly.GetExecutingAssembly().Location;
            for (DirectoryInfo di = Directory.GetParent(dllName);
                    di != null; di = di.Parent)
            {
                // descend to NBmEps directory, if exists
                // this prevents it from finding a bmeps.exe that might
                // be in a large dev tree
                DirectoryInfo[] diNb = di.GetDirectories("NBmEps");
                // When an NBmEps directory exists at this level, its dll-bin is searched instead;
                // the walk up goes on from this level.
                DirectoryInfo dir = di;
                if (diNb.Length > 0)
                    dir = diNb[0];

                DirectoryInfo[] dirs = dir.GetDirectories("dll-bin");
                if (dirs.Length > 0)
                {
                    FileInfo[] fileInfos = dirs[0].GetFiles("bmeps.exe");
                    if (fileInfos.Length > 0)
                        return fileInfos[0].FullName;
                }
            }
            return null;
        }
    }
}
