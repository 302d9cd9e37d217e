/*
 * Builds the filter string a file dialog takes from named file types, each with its own set of
 * extensions, and maps back from an extension or a 1-based filter position to a type name. Add
 * records each extension twice: under its type as a sorted key, and in a reverse map from
 * extension to type. ToString writes one display/pattern pair per type, in the order the type
 * dictionary enumerates its keys, and then a closing "All Files" entry. FileType indexes that same
 * key order, so its positions line up with the entries ToString produces.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace BaseControls
{
    public class FileDialogFilter
    {
        public override string ToString()
        {
            var filters = new System.Collections.Generic.List<string>();
            foreach (string type_name in type2exts.Keys)
                filters.Add(item2string(type_name, type2exts[type_name].Keys));
            // The All Files entry always comes last; its single "*" becomes "All Files (*.*)|*.*".
            filters.Add(item2string(allFilesName, allFilesExts));
            // Example: type "Text" with {txt, log} gives "Text (*.log,*.txt)|*.log;*.txt|All Files
            // (*.*)|*.*", because the extensions are sorted.
            return string.Join("|", filters.ToArray());
        }

        public void Add(string fileTypeName, ICollection<string> extensions)
        {
            // A repeated Add for the same type merges into the existing set, and duplicate
            // extensions collapse into one key.
            if (!type2exts.ContainsKey(fileTypeName))
                type2exts[fileTypeName] = new SortedDictionary<string,bool>();

            foreach (string ext in extensions)
            {
                // Validation throws partway through the loop, so extensions earlier in the
                // collection have already been stored.
                if (ext.IndexOf('*') >= 0)
                    throw new ArgumentException("An extension must not contain the * character.");
                if (ext.IndexOf('.') == 0)
                    throw new ArgumentException("An extension must not start with the . character.");

                type2exts[fileTypeName][ext] = true;
                // If several types claim the same extension, the type added last wins the reverse
                // lookup, while the extension stays listed under each of those types.
                ext2type[ext] = fileTypeName;
            }
        }

        public void Clear()
        {
            type2exts.Clear();
            ext2type.Clear();
        }

        public ICollection<string> ExtensionsForFileType(string fileTypeName)
        {
            // An unknown type gives an empty array rather than an exception.
            if (!type2exts.ContainsKey(fileTypeName))
                return new string[0];

            return type2exts[fileTypeName].Keys;
        }

        public string FileTypeForExtension(string ext)
        {
            // An unknown extension gives an empty string; the lookup uses the default
            // case-sensitive string comparison.
            if (!ext2type.ContainsKey(ext))
                return "";
            return ext2type[ext];
        }

        public string FileType(int filterIndex)
        {
            // Example with two types: 1 and 2 name those types, 3 gives "All Files", and 0 or 4
            // give "".
            int zeroBased = filterIndex - 1;
            int fileTypeCount = type2exts.Keys.Count;
            if (zeroBased == fileTypeCount)
                return allFilesName;
            else if (zeroBased >= 0 && zeroBased < fileTypeCount)
                return new System.Collections.Generic.List<string>(type2exts.Keys)[zeroBased];

            return "";
        }

        // Module State
        
        private readonly Dictionary<string, SortedDictionary<string, bool>> type2exts = new Dictionary<string, SortedDictionary<string, bool>>();
        /// <summary>
        /// Reverse map from extension to type; type2exts above keeps each type's extensions as
        /// sorted keys whose true values are never read.
        /// </summary>
        private readonly Dictionary<string, string> ext2type = new Dictionary<string, string>();


        // Module Implementation

        private string item2string(string name, ICollection<string> exts)
        {
            // The display part joins with commas and the pattern part with semicolons, and a "|"
            // separates the two.
            return
                name + " (" + extensionJoin(",", exts) + ")|" + extensionJoin(";", exts);
        }

        private static string extensionJoin(string separator, ICollection<string> exts)
        {
            // A type added with no extensions therefore renders as "Name ()|".
            if (exts.Count == 0)
                return "";

            List<string> wildcardExts = new List<string>();
            foreach (string ext in exts)
                wildcardExts.Add("*." + ext);
            return string.Join(separator, wildcardExts.ToArray());
        }

        private static string allFilesName = "All Files";
        private static readonly string[] allFilesExts = new string[] { "*" };
    }
}
