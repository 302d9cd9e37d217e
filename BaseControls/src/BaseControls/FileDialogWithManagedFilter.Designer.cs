using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.ComponentModel;

namespace BaseControls {
	/// <summary> Base class for File dialogs where you want managed filter. </summary>
	/// <remarks>
	/// Use this class when you want to show a file dialog, offer the user
	/// a choice of extensions and control the action to be taken once the file
	/// is chosen.<br/>
	/// This save you from figuring out file extentions, managing collections
	/// of extensions and actions.
	/// </remarks>
	public class FileDialogWithManagedFilter : Component
	{
		#region declarations
		/// <summary> a delegate that performs file processing on a chosen file path </summary>
		/// <remarks>
		/// When the user picks a file,
		/// the registered File Processor knowns what to do with it
		/// </remarks>
		protected delegate bool FileProcessor(string fileTypeName, string filePath);
		/// <summary> The dialog to manage </summary>
		private FileDialog _fileDialog = null;
		private readonly FileDialogFilter _filter = new FileDialogFilter();
		private readonly Dictionary<string, FileProcessor> _type2processor = new Dictionary<string, FileProcessor>();
		#endregion

		/// <summary> Required designer variable. </summary>
		private System.ComponentModel.IContainer components = null;

		#region constructor
		/// <summary> Default file dialog without a managed filter. </summary>
		public FileDialogWithManagedFilter()
		{
			InitializeComponent();
		}
		/// <summary> Default file dialog without a managed filter. </summary>
		public FileDialogWithManagedFilter(IContainer container)
		{
			container.Add(this);
			InitializeComponent();
		}
		/// <summary> Set up the control to handle <paramref name="fd"/>. </summary>
		/// <remarks>
		/// This function must be called in the constructor for the control to work properly.
		/// </remarks>
		protected void Manage(FileDialog fd)
		{
			fd.Filter = "";
			_fileDialog = fd;
			_filter.Clear();	// _fileDialog will rebuild it
		}
		/// <summary> Clean up any resources being used. </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		private void InitializeComponent()
		{
		}
		#endregion

		#region public functions

		/// <summary> Show the open/save dialog. </summary>
		/// <remarks>
		/// Returns <c>true</c> if a file was successfully opened/saved.
		/// </remarks>
		protected bool Run(string filePath)
		{
			if (_fileDialog==null) throw new InvalidOperationException("Bug: this file dialog hasn't been set up correctly.");
			if (_fileDialog.Filter.IndexOf('|') <= 0) throw new InvalidOperationException("Bug: this file dialog doesn't have any extensions with actions defined.");

			_fileDialog.FileName = filePath;
			string fileType;
			while (true)
			{
				if (_fileDialog.ShowDialog() != DialogResult.OK) return false;		// Gracefull exit if the user aborts the dialog
				fileType = fileTypeToUse();
				string extension = Path.GetExtension(_fileDialog.FileName);
				extension = (extension.IndexOf('.') == 0) ? extension.Substring(1) : extension;
				if (_filter.ExtensionsForFileType(fileType).Contains(extension) && (!(_fileDialog is SaveFileDialog) || mayOverwriteIfExists())) break;
				_fileDialog.FileName = Path.GetFileNameWithoutExtension(_fileDialog.FileName);
			}

			if (!_type2processor.ContainsKey(fileType)) throw new ArgumentException("Bug: no processor is defined for files of type '"+fileType+"'");
			return _type2processor[fileType](fileType, _fileDialog.FileName);
		}
		/// <summary> Craft an overwrite dialog on the front of the file dialog. </summary>
		private bool mayOverwriteIfExists()
		{
			return (!File.Exists(_fileDialog.FileName)) ||
				(DialogResult.Yes == MessageBox.Show(
					"File "+_fileDialog.FileName+" already exists.\r\nDo you want to replace it?",
					_fileDialog.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Warning));
		}
		#endregion

		#region public properties
		/// <summary> The title to be displayed on the dialog </summary>
		public string Title
		{
			get
			{
				return (_fileDialog != null) ? _fileDialog.Title : "";
			}
			set
			{
				if (_fileDialog != null)
					_fileDialog.Title = value;
			}
		}
		#endregion

		#region private and protected functions
		/// <summary> Register a file processor for a file type </summary>
		/// <param name="fileTypeName"> Human readable text describing the file type </param>
		/// <param name="processor"> A function that processes a file of type <paramref name="fileTypeName"/> and returns whether or not it succeeded </param>
		/// <param name="extensions"> Zero or more file extensions that count as valid for that file type </param>
		/// <remarks>
		/// The first extension given stand out for files saved that way,
		/// while a file with any of the extensions registered for the file type
		/// is valid.
		/// </remarks>
		protected void AddProcessor(string fileTypeName, FileProcessor processor, params string[] extensions)
		{
			_type2processor[fileTypeName] = processor;
			_filter.Add(fileTypeName, extensions);
			_fileDialog.Filter = _filter.ToString();
		}
		/// <summary> The first file extension registered for that file type </summary>
		protected string FirstExtensionFor(string fileTypeName)
		{
			foreach (string e in _filter.ExtensionsForFileType(fileTypeName))
				return e;
			return "";
		}
		private string fileTypeToUse()
		{
			string filterFileType = _filter.FileType(_fileDialog.FilterIndex);
			string extension = Path.GetExtension(_fileDialog.FileName);
			extension = (extension.IndexOf('.') == 0) ? extension.Substring(1) : extension;
			if (_filter.ExtensionsForFileType(filterFileType).Count == 0)
				return _filter.FileTypeForExtension(extension);		// Use the file name to determine file type
			else if (!(_filter.ExtensionsForFileType(filterFileType).Contains(extension)))
				return "";	// Don't save if the file name doesn't indicate the hinted filter
			else
				return filterFileType;	// Save as the hinted filter
		}
		#endregion
	}
}
