/*
 * Pairs a name with a station and a collection of 3D points; the constructor starts that
 * collection empty.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;


namespace Xsect2Surf
{
    public class featurePoints
    {
        public string name { get; set; }
        public Point3dCollection points { get; set; }
        public double station { get; set; }

        public featurePoints(string tname)
        {
            name = tname;
            points = new Point3dCollection();

        }

    }
}
