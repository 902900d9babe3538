/*
 * Keeps bounding boxes in a dictionary keyed by the last colon-separated segment of each box's
 * SRS, so a box in "EPSG:4326" is stored under "4326". Lookups by that code or by position return
 * null when nothing matches, and Remove on an absent code does nothing.
 */
using System;
using System.Collections.Generic;

namespace OgcConnector
{
    /// <summary>
    /// This class is used to manage one or more bounding boxes defined in various SRS.
    /// </summary>
    public class BoundingBoxes
    {
        private Dictionary<string, BoundingBox> ColBoxes;

        public BoundingBoxes()
        {
            this.ColBoxes = new Dictionary<string, BoundingBox>();
        }

        public void Add(BoundingBox BBox)
        {
            // The key is the last non-empty segment ("CRS:84" gives "84"); adding a second box
            // with the same code throws from Dictionary.Add, and a null SRS throws as well.
            ColBoxes.Add(BBox.SRS.Split(new string[] { ":" }, StringSplitOptions.RemoveEmptyEntries)[BBox.SRS.Split(new string[] { ":" }, StringSplitOptions.RemoveEmptyEntries).GetUpperBound(0)], BBox);
        }

        /// <summary>
        /// Counts through the keys in enumeration order; a negative Index or one at or beyond Count
        /// returns null.
        /// </summary>
        public BoundingBox GetByIndex(int Index)
        {
            int i = 0;
            foreach (string SRID in ColBoxes.Keys)
            {
                if (i == Index)
                    return ColBoxes[SRID];
                i++;
            }
            return null;
        }

        public BoundingBox GetBySRID(string SRID)
        {
            if (ColBoxes.ContainsKey(SRID))
                return ColBoxes[SRID];

            return null;
        }

        public void Remove(string SRID)
        {
            ColBoxes.Remove(SRID);
        }

        public int Count
        {
            get { return this.ColBoxes.Count; }
        }
    }
}
