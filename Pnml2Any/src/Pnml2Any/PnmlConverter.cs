/*
 * Reads a PNML document from standard input, may apply a named edit operation to the whole net,
 * then hands the document to a format-specific subclass that writes it to standard output.
 * Outputting picks the subclass from a type string and falls back to the bitmap converter for any
 * string it does not list. Each subclass reports the MIME type of what it writes. A read failure
 * stops that conversion with a message on standard error, while a failing operation only warns and
 * conversion goes on.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;

using PNML;
using PNMLIO;
using PNMLManagers;
using PNMLModifiers;
using PNML.Collections;

namespace Pnml2Any
{
	public abstract class PnmlConverter
	{
		/// <summary>
		/// Resolves operation names to edits through Of; each converter instance has its own.
		/// </summary>
		private readonly PNMLRecursiveNetManager editOperations = new PNMLRecursiveNetManager(new PNMLEditor(), false);

		public void ConvertedStdinToStdout(string operation)
		{
			PNMLDocument doc;
			try
			{
				// Console.In is whatever Main set with Console.SetIn, so each input file is read
				// through this same path.
				doc = PNMLIO.PNMLIO.Import(new XmlTextReader(Console.In));
			}
			catch (Exception e)
			{
				Console.Error.WriteLine("Fatal: problems reading the input: " + e.Message);
				return;
			}
			if (operation != null)
			{
				try
				{
					// The operation is applied to all of the net's content as one selection before
					// the document is output.
					editOperations.Of(operation).Apply(((PNMLNet) doc).ContentAsSelection);
				}
				catch (Exception e)
				{
					Console.Error.WriteLine("Warning: problems applying the operation '" + operation + "': " + e.Message);
				}
			}
			if (doc == null)
				return;
			ToStdout(doc);
		}

		/// <summary>
		/// Convert the document to the expected output format
		/// </summary>
		protected abstract void ToStdout(PNMLDocument doc);

		/// <summary>
		/// Return the type of output which is expected by Pnml2Any
		/// </summary>
		public static PnmlConverter Outputting(string ext)
		{
			// Strings must match exactly. Main lowercases the type, so "PNG" arrives as "png" and
			// falls through to the bitmap converter, as does an unknown type such as "xyz".
			switch (ext)
			{
				case "pnml":
					return new Pnml2PnmlConverter();
				case "pim":
					return new Pnml2PimConverter();
				case "cpn":
					return new Pnml2Cpn6Converter();
				case "emf":
					// "emf" yields metafile output instead of a bitmap encoder.
					return new Pnml2MetafileConverter(System.Drawing.Imaging.MetafileType.EmfPlusOnly);
				case "lola":
					return new pnml2lolaConverter();
				default:
					return new Pnml2BitmapConverter(ext);
			}
		}

		public abstract string MimeType { get; }
	}

	public class Pnml2PnmlConverter : PnmlConverter
	{
		protected override void ToStdout(PNMLDocument doc)
		{
			// Writes indented UTF-8 XML straight to the raw standard output stream.
			XmlTextWriter writer = new XmlTextWriter(Console.OpenStandardOutput(), Encoding.UTF8);
			writer.Formatting = Formatting.Indented;
			PNMLIO.PNMLIO.Export(doc, writer);
			writer.Close();
		}
 
		public override string MimeType
		{
			get { return "text/pnml+xml"; }
		}
	}
			
	public class Pnml2Cpn6Converter : PnmlConverter
	{
	  /// <summary>
	  /// The filter is built once and shared by all instances, and its stylesheet path is relative.
	  /// </summary>
	  private static readonly PNMLUtilities.Xslt2AnyFilter ToStdout_pnml2cpn = new PNMLUtilities.Xslt2AnyFilter(@"XSLT\pnml2cpn.xslt");
		protected override void ToStdout(PNMLDocument doc)
		{
			StringBuilder xmlsrc = new StringBuilder();
			// The net is first serialised to an in-memory XML string, which is then read back as
			// the filter's input.
			PNMLIO.PNMLIO.Export(doc, new XmlTextWriter(new StringWriter(xmlsrc)));
			BinaryReader fout = ToStdout_pnml2cpn.Xml2Any(new XmlTextReader(new StringReader(xmlsrc.ToString())));
			BinaryWriter writer = new BinaryWriter(Console.OpenStandardOutput());
			// Copies the transformed output in 2048-byte chunks; ReadBytes returns an empty array
			// only at end of stream.
			while (true)
			{
				byte[] buf = fout.ReadBytes(2048);
				if (buf.Length == 0)
					break;
				writer.Write(buf);
			}
			writer.Close();
		}

		public override string MimeType
		{
			get { return "text/cpn6+xml"; }
		}
	}

	public class Pnml2PimConverter : PnmlConverter
	{
		protected override void ToStdout(PNMLDocument doc)
		{
			// Places and transitions are copied in net order, so the marking columns and matrix
			// columns line up.
			PNMLs<PNMLTransition> ts = new PNMLs<PNMLTransition>();
			ts.AddRange(((PNMLNet) doc).trans);

			// places
			PNMLs<PNMLPlace> ps = new PNMLs<PNMLPlace>();
			ps.AddRange(((PNMLNet) doc).place);

			TextWriter stream = Console.Out;

			// Print PIM file
			stream.WriteLine("PIM 1.0");
			stream.WriteLine("# created with Pnml2Pim, VB.NET version");
			stream.WriteLine();

			stream.WriteLine("# number of places:");
			stream.WriteLine(ps.Count);
			stream.WriteLine();

			stream.WriteLine("# number of transitions:");
			stream.WriteLine(ts.Count);
			stream.WriteLine();

			stream.WriteLine("# initial marking:");
			// One token count per place, in the column order used below. For example, two places
			// holding 1 and 0 tokens print "1 0 ".
			foreach (PNMLPlace p in ps)
				stream.Write(p.Marking.Count + " ");
			stream.WriteLine();
			stream.WriteLine();

			stream.WriteLine("# inputs, one line per transition:");
			foreach (PNMLTransition t in ts)
			{
				// For each place in order, the row gives how often it occurs in the transition's
				// preset bag, which is the arc weight from place to transition.
				var preT = t.PreDerefBag;
				foreach (PNMLPlace p in ps)
				  stream.Write(preT.Count(p) + " ");
				stream.WriteLine();
			}
			stream.WriteLine();

			stream.WriteLine("# outputs, one line per transition:");
			foreach (PNMLTransition t in ts)
			{
				// Same layout as the input rows, taken from the postset bag to give place weights
				// after firing.
				var postT = t.PostDerefBag;
				foreach (PNMLPlace p in ps)
				  stream.Write(postT.Count(p) + " ");
				stream.WriteLine();
			}

			stream.Close();
		}

		public override string MimeType
		{
			get { return "text/pim"; }
		}
	}

	public class pnml2lolaConverter : PnmlConverter
	{
		protected override void ToStdout(PNMLDocument doc)
		{
			TextWriter stream = Console.Out;
			// All formatting is left to ExportToLola.
			PNML2Lola.IO.ExportToLola(doc, stream);
		}

		public override string MimeType
		{
			get { return "text/plain"; }
		}
	}
}
