/*
 * Describes a serializable cross-section at a station, with optional point references, an
 * elevation, feature points and a list of long values. pointSerial is the serializable
 * two-coordinate point it uses. Cross-sections are ordered by station, cloned through a
 * serialization round trip, and searched for feature points by name without regard to letter case.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;


namespace Xsect2Surf
{
    [Serializable()]
    public  class XSect : IComparable, ICloneable
    {
        public double station { get; set; }
        public pointSerial clPt { get; set; }
        public pointSerial elevPt { get; set; }
        public double elev { get; set; }
        public ObservableCollection<pointSerial> featurePoints;
        public double vExag { get; set; }
        public List<long> pline { get; set; }
        public override string ToString()
        {
            return Utilities.GetStationString(station);
        }
        public XSect()
        {
            elev = -500;
            vExag = -1;
            pline = new List<long>();
            clPt = null;
            elevPt = null;
            featurePoints = new ObservableCollection<pointSerial>();

        }

        #region IComparable Members

        /// <summary>
        /// Orders by station alone, so sorting a list of cross-sections puts stations in ascending
        /// order, and equal stations compare as 0.
        /// </summary>
        int IComparable.CompareTo(object obj)
        {
            double left = station;
            double right = (obj as XSect).station;
            if (left > right)
                return 1;
            if (left < right)
                return -1;
            return 0;


        }

        #endregion
        #region ICloneable Members

        /// <summary>
        /// Makes a deep copy: the feature points, the long list and the points are duplicated
        /// rather than shared with the original.
        /// </summary>
        public object Clone()
        {
            System.IO.MemoryStream stream = new System.IO.MemoryStream();
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            formatter.Serialize(stream, this);
            stream.Position = 0;
            object returnObj = formatter.Deserialize(stream);
            stream.Close();
            return returnObj;
        }

        #endregion


        /// <summary>
        /// Both names are upper-cased before comparing, so "Ditch" matches "DITCH".
        /// </summary>
        public bool containsFeaturePoint(string tName)
        {
            foreach (pointSerial c in featurePoints)
            {
                if (tName.ToUpper() == c.name.ToUpper())
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the zero-based index of the first case-insensitive name match, or -1 when no
        /// name matches.
        /// </summary>
        public int featurePointPosition(string tName)
        {
            int pos = 0;
            foreach (pointSerial ps in featurePoints)
            {
                if (tName.ToUpper() == ps.name.ToUpper())
                    return pos;
                pos++;
            }

            return -1;
        }

    }


    [Serializable()]
    public class pointSerial
    {
        /// <summary>
        /// A new point starts with an empty name and a handle of -1.
        /// </summary>
        public pointSerial(double tX, double tY)
        {
            X = tX;
            Y = tY;
            name = "";
            handle = -1;
        }
        public double X { get; set; }
        public double Y { get; set; }

        public string name { get; set; }

        public Int64 handle { get; set; }

        public override string ToString()
        {
            return name;
        }
    }
}
