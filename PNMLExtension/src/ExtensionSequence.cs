using System;
using System.Collections.Generic;
using System.Xml;

using PNML;
using PNMLIO;
using PNMLExtension;

namespace PNMLExtension {
	/// <summary>
	/// Manage extensions.
	/// </summary>
	public class ExtensionSequence : Extension {

        protected Extension[] Members { get { return _members; } }
		
		Extension[] _members;
		static ExtensionSequence _empty;

		/// <summary>
		/// Constructor.
		/// </summary>
        public ExtensionSequence() {
            // Starts with no members, so reading, writing and editor lookup do nothing for this
            // instance.
            _members = new ExtensionSequence[0];
        }
		
		/// <summary>
		/// Constructor.
		/// </summary>
        /// <param name="exts">list of extensions to load.</param>
        public ExtensionSequence(Extension[] exts) {
            // The array is kept, not copied; a null array throws on Length below.
            _members = exts;
            for (int i = 0; i <= _members.Length - 1; i++) {
                if ((_members[i] == null)) {
                    // Null entries are swapped in place for the shared empty sequence, which
                    // changes the caller's array too.
                    _members[i] = Empty();
                }
            }
        }

		/// <summary>
		/// xml read an object.
		/// </summary>
        protected override void readXml(XmlNode node, PNMLObject obj) {
            // Members are read in array order, each reading its own data from the same node.
            foreach (IPNMLExtensionSerializer ext in Members) {
                ext.ReadXml(node, obj);
            }
        }
		/// <summary>
		/// Xml write an object.
		/// </summary>
        protected override void writeXml(XmlWriter wtr, PNMLObject obj) {
            foreach (IPNMLExtensionSerializer ext in Members) {
                ext.WriteXml(wtr, obj);
            }
        }

		/// <summary>
		/// Label Editor specific to an instance.
		/// </summary>
		/// <param name="obj">instance object.</param>
        /// <returns>list of label editors.</returns>
        public override LabelEditor[] GetLabelEditors(PNMLObject obj) {
            System.Collections.ArrayList l = new System.Collections.ArrayList();
            foreach (Extension ext in Members) {
                l.AddRange(ext.GetLabelEditors(obj));
            }
            // Sized from the collected count, so zero editors across all members gives an empty
            // array, not null.
            LabelEditor[] editors = new LabelEditor[l.Count - 1 + 1];
            l.CopyTo(editors);
            return editors;
        }

		/// <summary>
		/// Builds empty extension.
		/// </summary>
        public static ExtensionSequence Empty() {
            // One shared empty instance is created even when called from several threads at once.
            lock (typeof(ExtensionSequence)) {
                if ((_empty == null)) {
                    _empty = new ExtensionSequence();
                }
                return _empty;
            }
        }

		///<inheritdoc/>
        public override Uri ToolNamespace {
            get {
                return null;
            }
        }



    }

}
