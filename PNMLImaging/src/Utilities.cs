using System;
using System.Collections.Specialized;
using System.Drawing.Imaging;

namespace PNMLImaging
{
	public sealed class Utilities
	{
		public Utilities(){}

		/// <summary>
		/// Guid required to create an instance of an Eps ImageFormat.
		/// </summary>
		private readonly static Guid epsFormatGuid = new Guid("{D047EBA7-DAE8-4fc6-B60A-E672BBA5EE07}");

		/// <summary>
		/// An ImageFormat representation of an eps file format.
		/// </summary>
		public static ImageFormat Eps = new ImageFormat(epsFormatGuid);

		// map a file extension to  ImageCodecInfo
		private static HybridDictionary _extension2encoder;

		// map an encoder/format description to a list of file extensions
		private static HybridDictionary _name2extensions;

		// map an encoder/format description to an ImageFormat
		private static HybridDictionary _name2imageformat;

		/// <summary>
		/// Set up our dictionaries
		/// </summary>
		private static void initialize()
		{
			_extension2encoder	= new HybridDictionary();
			_name2extensions	= new HybridDictionary();
			_name2imageformat	= new HybridDictionary();

			string ext;
			// Each encoder lists extensions as a semicolon list, e.g. "*.JPG;*.JPEG;*.JPE",
			// lowercased so lookups by lowercase extension match.
			foreach (ImageCodecInfo enc in ImageCodecInfo.GetImageEncoders())
			{
				string codecExtensions = enc.FilenameExtension.ToLower();
				foreach (string xt in codecExtensions.Split(new Char[]{';'}))
				{
					ext = xt;

					if (ext.StartsWith("*."))
						ext = ext.Substring(2);
					// When two encoders claim one extension, the first one enumerated keeps it.
					if (!_extension2encoder.Contains(ext))
						_extension2encoder.Add(ext, enc);
					// Keyed per description, so only the first extension of each encoder adds it;
					// later ones find the key already present.
					if (!_name2extensions.Contains(enc.FormatDescription))
					{
						// The raw extension list is kept as is and serves directly as a dialog
						// filter pattern.
						_name2extensions.Add(enc.FormatDescription, enc.FilenameExtension);
						_name2imageformat.Add(enc.FormatDescription, 
											  new ImageFormat(enc.FormatID));
					}
				}
			}
		}

		/// <summary>
		/// Returns the ImageCodecInfo associated with the file extension, or null.
		/// </summary>
		/// <param name="fileExt">File extension, with .</param>
		private static ImageCodecInfo encoderFor(string fileExt)
		{
			// All three dictionaries are built together, so testing one decides whether setup has
			// run.
			if (_extension2encoder == null)
				initialize();

			// A null extension throws on the StartsWith call below; the empty string maps to no
			// encoder.
			if (fileExt == "") return null;
			if (fileExt.StartsWith("."))
				fileExt = fileExt.Substring(1);
			fileExt = fileExt.ToLower();

			if (_extension2encoder.Contains(fileExt))
				return (ImageCodecInfo)_extension2encoder[fileExt];
			return null;
		}

		/// <summary>
		/// Gets the ImageFormat associated with a given file extension, including eps and emf.
		/// </summary>
		public static ImageFormat ImageFormat(string fileExt)
		{
			// The match needs the leading dot, so "eps" falls through to the encoder lookup.
			switch (fileExt.ToLower())
			{
				case ".eps":	return Eps;
				case ".emf":	return System.Drawing.Imaging.ImageFormat.Emf;
			}
			// Returns null when no installed encoder handles the extension.
			return _imageFormat(encoderFor(fileExt));
		}

		/// <summary>
		/// Returns the format list filter for a save dialog.
		/// </summary>
		public static string OutputFormatFilter()
		{
			if (_extension2encoder == null)
				initialize();

			string registryEntries = "";
			string encoder;
			foreach (string enc in _name2extensions.Keys)
			{
				encoder = ((string)_name2extensions[enc]).ToLower();
				// Each entry adds "Description (pattern)|pattern|", e.g. "JPEG
				// (*.jpg;*.jpeg)|*.jpg;*.jpeg|"; the trailing bar is closed by the catch-all entry
				// below.
				registryEntries = registryEntries + enc + " (" + encoder + ")|" + encoder + "|";
			}

			return registryEntries + "All Files|*.*";
		}

		/// <summary>
		/// Get the ImageFormat instance associated with the encoder
		/// </summary>
		private static ImageFormat _imageFormat(ImageCodecInfo enc)
		{
			// Checked before setup, so a null encoder never triggers initialization.
			if (enc == null) 
				return null;
			if (_extension2encoder == null)
				initialize();

			if (_name2imageformat.Contains(enc.FormatDescription))
				return (ImageFormat)_name2imageformat[enc.FormatDescription];
			return null;
		}
	}
}
