/*
 * Loads a Visio XML template once, then turns a PNML document into a new Visio document by running
 * the visitor over it, and writes that result as UTF-8 XML. Load must run before Export. System
 * I/O failures while reading the template or creating the output file are rethrown as this
 * namespace's IOException.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;

namespace PNML2VDX
{
    public class VDXExporter
    {
        private readonly XmlDocument _template = new XmlDocument();
        private XmlDocument _result;
		public VDXExporter(String templateVDXFilename) {
            try {
                var fileStream = new FileStream(templateVDXFilename, FileMode.Open);
                var fromStream = new XmlTextReader(fileStream);
                fromStream.Namespaces = true;
                _template.Load(fromStream);
                fromStream.Close();
                fileStream.Close();
            } catch (System.IO.FileLoadException e) {
                throw new IOException(e, "Cannot load Visio template document");
            } catch (System.IO.IOException e) {
                throw new IOException(e, "Cannot load Visio template document");
            }
        }

        public void Load( PNML.PNMLDocument doc) {
            // Each Load builds a fresh visitor, which clones the template, so repeated loads start
            // from the unchanged template.
            var pnml2VDX = new VisitAndCreateVDXFile(_template);
            doc.Accept(pnml2VDX);
            _result = pnml2VDX.Result;
        }
        public void Export(String fileName) {
            // Before any Load the result is null, so the call does nothing and creates no file.
            if (_result == null) {
                return;
            }
            XmlTextWriter writer;
            try {
                writer = new XmlTextWriter(fileName, Encoding.UTF8);
            } catch (System.IO.IOException e) { throw new IOException(e, "Cannot write resulting Visio document");
            }
            writer.Formatting = Formatting.Indented;
            // Indented output with zero indentation puts each element on its own line without
            // leading spaces.
            writer.Indentation = 0;
            writer.QuoteChar = '\'';      // to make Visio happy!
            _result.WriteContentTo(writer);
            writer.Flush();
            writer.Close();
        }

    }	
}
