using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Schema;

using PNML;

namespace PNMLIO
{
    public static class PNMLIO
    {
        /// <summary>
        /// Cancels only on schema errors; warnings leave Cancel untouched so loading continues.
        /// </summary>
        public static void CancelOnError(object sender, PNMLValidationEventArgs e)
        {
            if (e.SchemaValidationEvent.Severity == XmlSeverityType.Error)
            {
                e.Cancel = true;
            }
        }

        public static PNMLDocument ImportFile(string filename)
        {
            // Empty strings are rejected too, though the exception type names only null.
            if (string.IsNullOrEmpty(filename))
                throw new ArgumentNullException(@"no filename specified");
            if (!File.Exists(filename))
                throw new FileNotFoundException(@"file not found: " + filename);
            // Initial whitespace is skipped because leading whitespace before an XML declaration
            // makes the reader fail.
            var xmlrdr = XmlFileReader(filename, true);
            var pnmldoc = Import(xmlrdr, null);
            // Document may be null when reading yields none, so the path is set only on a real
            // result.
            if (pnmldoc != null)
            {
                pnmldoc.FilePath = filename;
            }
            return pnmldoc;
        }
        /// <summary>
        /// Uses CancelOnError, so the first schema error stops the load.
        /// </summary>
        public static PNMLDocument Import(XmlReader reader, IPNMLExtensionSerializer extSerializer = null)
        {
            return Import2(reader, CancelOnError, extSerializer);
        }
        public static PNMLDocument Import2(XmlReader reader, PNMLValidationEventHandler errorHandler,
            IPNMLExtensionSerializer extSerializer)
        {
            var pdr = new PNMLDocumentSerializer(errorHandler, extSerializer);
            try
            {
                pdr.ReadXml(reader);
            }
            finally
            {
                // The reader is closed here, also after a failed read, even though the caller
                // created it; do not reuse it afterwards.
                reader.Close();
            }
            return pdr.Document;
        }
        public static void Export(PNMLDocument doc, XmlWriter writer, IPNMLExtensionSerializer extSerializer = null)
        {
            // No validation handler is passed because writing does not validate.
            var pwr = new PNMLDocumentSerializer(null, extSerializer);
            pwr.Document = doc;
            pwr.WriteXml(writer);
            // Closes the caller's writer, which flushes output to the file or StringBuilder.
            writer.Close();
        }
        public static bool ConsistsOfPages(PNMLDocument doc)
        {
            // True when every top-level node is a page, e.g. 3 pages among 3 nodes.
            return doc.page.Count == doc.Nodes.Count;
        }

        /// <summary>
        /// This utility keeps reading until it reaches the first
        /// printable character.
        /// </summary>
        /// <param name="rdr">An initialized TextReader.</param>
        static void skipInitialWhitespace(TextReader rdr)
        {
            while (true)
            {
                // Peek returns -1 at end of input, which ends the loop on empty or all-whitespace
                // text.
                int nextChar = rdr.Peek();
                if (nextChar == -1) break;
                if (!Char.IsWhiteSpace(Convert.ToChar(nextChar)))
                    break;
                rdr.Read();
            }
        }
        /// <summary>
        /// Utility for reading an XML string which may or may not have an initial hunk of whitespace.
        /// </summary>
        /// <param name="content">A string of XML content.</param>
        /// <param name="skipAnyInitialWhitespace">If true then skip any initial whitespace in the string.</param>
        /// <returns>An initialized XmlTextReader.</returns>
        public static XmlTextReader XmlStringReader(string content, bool skipAnyInitialWhitespace)
        {
            var sr = new StringReader(content);
            if (skipAnyInitialWhitespace)
            {
                skipInitialWhitespace(sr);
            }
            var reader = new XmlTextReader(sr);
            // A null resolver keeps the reader from fetching external DTDs or entities.
            reader.XmlResolver = null;
            return reader;
        }

        /// <summary>
        /// Utility for creating an XmlTextReader for a file.
        /// </summary>
        /// <param name="filePath">The path to a file to be read.</param>
        /// <param name="skipAnyInitialWhitespace">If true then skip any initial whitespace characters when preparing the reader.</param>
        /// <returns>An initialized XmlTextReader for the file named.</returns>
        public static XmlTextReader XmlFileReader(string filePath, bool skipAnyInitialWhitespace)
        {
            // Stream stays open until the returned reader is closed.
            FileStream sr = new FileStream(filePath, FileMode.Open, FileAccess.Read);
            if (!skipAnyInitialWhitespace)
            {
                var streamReader = new XmlTextReader(sr);
                streamReader.XmlResolver = null;
                return streamReader;
            }
            // Whitespace skipping needs a text reader, so this path decodes through a StreamReader
            // instead of letting XmlTextReader detect the encoding itself.
            var str = new StreamReader(sr);
            skipInitialWhitespace(str);
            var textReader = new XmlTextReader(str);
            textReader.XmlResolver = null;
            return textReader;
        }

        /// <summary>
        /// Utility for creating an XmlTextWriter for a file.
        /// </summary>
        /// <param name="filePath">The path to a file to be written.</param>
        /// <returns>An initialized XmlTextWriter for the file named.</returns>
        public static XmlTextWriter XmlFileWriter(string filePath)
        {
            XmlTextWriter writer = new XmlTextWriter(filePath, XmlFileWriter_utf8WoBom);
            writer.Formatting = Formatting.Indented;
            return writer;
        }
        /// <summary>
        /// An UTF8 encoding with no byte-order mark is needed for this file stream.
        /// </summary>
        private static readonly UTF8Encoding XmlFileWriter_utf8WoBom = new UTF8Encoding(false);

        /// <summary>
        /// Utility for creating an XmlTextWriter that writes to the end of a StringBuilder.
        /// </summary>
        /// <param name="content">The StringBuilder to which the xml output should be written.</param>
        /// <returns>An XmlTextWriter initialized for the StringBuilder.</returns>
        public static XmlTextWriter XmlStringWriter(StringBuilder content)
        {
            // No indentation is set here, unlike the file writer, so string output is unformatted.
            return new XmlTextWriter(new StringWriter(content));
        }
    }
}
