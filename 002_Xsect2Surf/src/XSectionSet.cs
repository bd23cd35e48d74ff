/*
 * Holds one named set of cross-sections together with its settings and the layer names it uses. It
 * is marked serializable so that a whole collection of sets can be stored in the drawing as binary
 * data. The constructor gives each new set its own Guid, an empty cross-section list, default
 * flags and default layer names. Clone returns a deep copy through a serialization round trip.
 */
using System;
using System.Collections.ObjectModel;

namespace Xsect2Surf
{
    [Serializable()]
    public class XSectionSet : ICloneable
    {

        public Guid xGuid {get;set;}
        public ObservableCollection<XSect> xsections;
        public string name { get; set; }
        public string alignment { get; set; }
        public string surface { get; set; }
        public string description { get; set; }
        public string layer { get; set; }
        public string style { get; set; }
        public bool boundary { get; set; }
        public bool ignoreSta { get; set; }
        public bool lineOnly { get; set; }
        public double increment { get; set; }
        public string Tranlayer { get; set; }
		public string  Boundlayer    {get; set;}
		public string  Featlayer    {get; set;}
		public string  Textlayer    {get; set;}
        public double vertExag { get; set; }


        public XSectionSet()
        {
            xGuid = System.Guid.NewGuid();
            xsections = new ObservableCollection<XSect>();
            boundary = true;
            ignoreSta = true;
            lineOnly = false;
            increment = 0.0;
            vertExag = 5;
            Tranlayer = "XS2SURF_XSECT";
            Boundlayer = "XS2SURF_BND";
            Featlayer = "XS2SURF_BRK";
            Textlayer = "XS2SURF_TXT";
        }


        /// <summary>
        /// Returns name, which stays null until it is assigned.
        /// </summary>
        public override string ToString()
        {
            return name;
        }

        /// <summary>
        /// The copy keeps the same xGuid, so a copy that must be distinct needs a new Guid, which
        /// CopySet assigns.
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


    }

}
