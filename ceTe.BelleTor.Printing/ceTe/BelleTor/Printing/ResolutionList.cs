/*
 * Wraps a fixed array of Resolution objects with index access, enumeration in array order and
 * lookup by a packed horizontal and vertical dpi key. The dictionary is built once from the array.
 * Both the dpi indexer and FindByDevMode build keys with Resolution.MakeKey, so they match
 * Resolution.Key.
 */
using System;
using System.Collections.Generic;

namespace ceTe.BelleTor.Printing
{
    /// <summary>
    /// Contains a collection of Resolution objects.
    /// </summary>
    public class ResolutionList : IEnumerable<Resolution>
    {
        private Resolution[] resolutions;
        private Dictionary<Int32, Resolution> resolutionsById;
        
        internal ResolutionList(Resolution[] resolutions)
        {
            this.resolutions = resolutions;
            resolutionsById = new Dictionary<Int32, Resolution>();
            // Assignment rather than Add means a later resolution with the same dpi pair replaces
            // the earlier one in the dictionary, while the array keeps both. For 600 by 600 the
            // key is 600 shifted left 16 bits, which is 39321600, OR 600, giving 39322200.
            foreach (Resolution resolution in resolutions)
            {
                resolutionsById[(Int32)resolution.Key] = resolution;
            }
        }

        ///<summary>
        /// Gets a Resolution based on the horizontal and vertical dpi.
        ///</summary>
        public Resolution this[Int32 horizontalDpi, Int32 verticalDpi]
        {
            get 
            {
                Resolution resolution = null;

                // A missing pair leaves resolution null, so the indexer returns null rather than
                // throwing.
                resolutionsById.TryGetValue((Int32)Resolution.MakeKey(horizontalDpi, verticalDpi), out resolution);

                return resolution;
                 
            }
        }

        /// <summary>
        /// Gets the Resolution at a specified index.
        /// </summary>
        public Resolution this[Int32 index]
        {
            get
            {
                // An index outside 0 to Count-1 throws the array's IndexOutOfRangeException.
                return resolutions[index];
            }
        }

        /// <summary>
        /// Gets the number of resolutions.
        /// </summary>
        public Int32 Count
        {
            get { return resolutions.Length; }
        }

        internal unsafe Resolution FindByDevMode(DevMode* devmode)
        {
            Int32 horz = *(Int16*)&(devmode->printQuality);
            // Only a positive printQuality is looked up as a horizontal dpi. Zero or a negative
            // value returns null without a lookup.
            if (horz > 0)
            {
                Int32 vert = *(Int16*)&(devmode->yResolution);

                Resolution resolution = null;
                resolutionsById.TryGetValue((Int32)Resolution.MakeKey(horz, vert), out resolution);
                return resolution;

            }
            else
            {
                return null;
            }
        }

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.resolutions.GetEnumerator();
        }

        #endregion

        #region IEnumerable<Resolution> Members

        IEnumerator<Resolution> IEnumerable<Resolution>.GetEnumerator()
        {
            return (resolutions as IEnumerable<Resolution>).GetEnumerator();
        }
           
        #endregion
    }
}
