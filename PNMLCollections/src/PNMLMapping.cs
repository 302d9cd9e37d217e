/*
 * Two mapping types over class references. PNMLMapping keeps its domain as a PNMLs set, which
 * fixes insertion order and serves as the Domain view, next to a Dictionary from element to image;
 * SetOf updates both together. PNMLBijection pairs two such mappings, forward and reverse. Its
 * SetOf clears any pairing either side had before adding the new pair, so each original has one
 * image and each image one original.
 */
using System.Diagnostics.CodeAnalysis;
using System.Collections.Generic;
using PNMLUtilities;
using System;

namespace PNML.Collections
{
    /// <summary>
    /// Correspondence between all <see cref="S"/>s and some <see cref="T"/>s.
    /// </summary>
    public class PNMLMapping<S, T> : IPNMLMapping<S,T> where S : class where T : class
    {
        private readonly PNMLs<S> _orig = new PNMLs<S>();
        private readonly IDictionary<S, T> _orig2image = new Dictionary<S, T>();
        
        #region IPNMLMapping<S,T> Members

        public virtual T Of(S original) 
        {
            // Unknown or null originals give null instead of a missing-key exception from the
            // dictionary.
            return _orig.Contains(original) ? _orig2image[original] : null;
        }

        public virtual void SetOf(S original, T image) 
        {
            // A null original is ignored, and a null image removes the original from both stores,
            // which is how entries are deleted.
            if (original == null)
                return;
                
            if (image == null)
                {
                    if (_orig.Contains(original)) 
                    {
                        _orig.Remove(original);
                        _orig2image.Remove(original);
                    }
                    return; 
                }

            // Rebinding an existing original keeps its place in Domain; a new one is appended.
            if (_orig.Contains(original))
                _orig2image[original] = image;
            else 
                {
                    _orig.Add(original);
                    _orig2image.Add(original, image);
                }
        }

        public IPNMLsRO<S> Domain
        {
            get { return _orig; }
        }

        public IPNMLsRO<T> Range
        {
            get 
            {
                // Built anew on each read; an image shared by several originals appears once,
                // because the result is a set.
                var res = new PNMLs<T>();
                foreach (var s in Domain)
                    res.Add(Of(s));
    
                return res;
            }
        }

        #endregion
    }

    /// <summary>
    /// Correspondence between each <see cref="S"/> and <see cref="T"/>.
    /// </summary>
    public class PNMLBijection<S,T> : IPNMLBijection<S,T> where S : class where T : class
    {
        private readonly PNMLMapping<S, T> _orig2image = new PNMLMapping<S,T>();
        private readonly PNMLMapping<T, S> _image2orig = new PNMLMapping<T,S>();

        #region IPNMLBijectionRO<S,T> Members

        public T Of(S original)
        {
            return _orig2image.Of(original);
        }

        public void SetOf(S original, T image)
        {
            // Order matters: the original's old image and the image's old original are unpaired
            // first. Example: with a↔x and b↔y, SetOf(a, y) drops x, then b, and leaves only a↔y.
            // A null image just unpairs the original, because both mappings ignore a null key.
            _image2orig.SetOf(Of(original), null);
            _orig2image.SetOf(Original(image), null);
            _orig2image.SetOf(original, image);
            _image2orig.SetOf(image, original);
        }

        public S Original(T image)
        {
            return _image2orig.Of(image);
        }

        #region IPNMLBijectionWO<S,T> Members

        public void SetOriginal(T image, S orig)
        {
            SetOf(orig, image);
        }

        #endregion

        public IPNMLsRO<S> Domain
        {
            get { return _orig2image.Domain; }
        }

        public IPNMLsRO<T> Range
        {
            // Range is the reverse mapping's domain, read directly instead of being rebuilt as in
            // PNMLMapping.Range.
            get { return _image2orig.Domain; }
        }

        #endregion
    }
}
