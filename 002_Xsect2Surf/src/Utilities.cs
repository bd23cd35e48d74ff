/*
 * Supplies helpers for turning cross-section polylines drawn in a section view into points for a
 * TIN surface. They list the active drawing's alignments, layers and surface styles, resolve
 * stored handles and names to ObjectIds, highlight and zoom to entities, create the surface and
 * its layer, and format station text. Data flows from an XSect's stored polyline handles through
 * getPointsfromPolyline to 2D vertex lists. GetPointsXsections then maps each vertex to a plan
 * position along the alignment at the section's station and to an elevation scaled by the vertical
 * exaggeration, and GetFeaPoints applies the same mapping to named feature points. Each call works
 * on whatever drawing is active at that moment, and most open their own short transaction.
 */
using System;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using System.Collections.Generic;
using Autodesk.Civil;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.Settings;
using System.Text;
using System.Globalization; 
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;
using DBObject = Autodesk.AutoCAD.DatabaseServices.DBObject;


namespace Xsect2Surf
{
    class Utilities
    {
        // get a list of all Alignment names in the active drawing
        public List<string> getHorizontals()
        {
            // Names come back in the order the civil document lists alignment IDs and, unlike
            // layers and styles, are not sorted.
            List<string> retList = new List<string>();
            DocumentCollection doc = Application.DocumentManager;
            // The drawing's database and civil document stay open with the drawing: they are used,
            // not disposed, here and below.
            Database db = doc.MdiActiveDocument.Database;
            Editor ed = doc.MdiActiveDocument.Editor;
            CivilDocument civDoc = CivilApplication.ActiveDocument;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                ObjectIdCollection alnids = civDoc.GetAlignmentIds();
                foreach (ObjectId id in alnids)
                {
                    // Erased objects are not opened, and the as-test below skips any ID that does
                    // not open as an Alignment.
                    DBObject dbObj = tr.GetObject(id, OpenMode.ForRead, false, false);
                    if ((dbObj as Alignment) != null)
                    {
                        retList.Add((dbObj as Alignment).Name);
                    }
                }
                tr.Commit();
            }
            return retList;
        }
        // get a list of all layer names in the drawing
        public List<string> getLayers()
        {
            List<string> retList = new List<string>();
            DocumentCollection doc = Application.DocumentManager;
            Database db = doc.MdiActiveDocument.Database;
            CivilDocument civDoc = CivilApplication.ActiveDocument;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                // ObjectId.GetObject opens through the top transaction, which is the one started
                // just above, so the table closes when that transaction ends.
                using (LayerTable lt = (LayerTable)db.LayerTableId.GetObject(OpenMode.ForRead))
                {
                    foreach (ObjectId id in lt)
                    {
                        LayerTableRecord ltr = (LayerTableRecord)tr.GetObject(id, OpenMode.ForRead);
                        // Xref-dependent layers are left out. createSurface uses this list only to
                        // test membership, so such a name is passed on to CreateLayer instead.
                        if(!ltr.IsDependent)
                            retList.Add(ltr.Name);
                    }
                    // Sorted with the default string comparer so pick lists read alphabetically.
                    retList.Sort();
                }
                tr.Commit();
            }
            return retList;
        }
        public List<string> getStyles()
        {
            List<string> retList = new List<string>();
            DocumentCollection doc = Application.DocumentManager;
            Database db = doc.MdiActiveDocument.Database;
            CivilDocument civDoc = CivilApplication.ActiveDocument;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                foreach(ObjectId styleId in civDoc.Styles.SurfaceStyles)
                {
                    // The cast throws if an ID in the surface style collection opens as anything
                    // other than a SurfaceStyle.
                    SurfaceStyle surStyl = (SurfaceStyle)tr.GetObject(styleId, OpenMode.ForRead, false, false);
                    retList.Add(surStyl.Name);
                }
                retList.Sort();
                tr.Commit();
            }
            return retList;
        }
        // convert a handle value to an ObjectId
        public ObjectId getIdfromHandle(long handle)
        {
            // Handles arrive as longs, as stored in XSect.pline. GetObjectId is asked not to
            // create an ID, so an unknown handle throws and comes back as ObjectId.Null, which
            // callers catch with IsValid.
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            try
            {
                Handle h = new Handle(handle);
                return db.GetObjectId(false, h, 0);
            }
            catch (System.Exception)
            {
                return ObjectId.Null;
            }
        }
        public void HighlightEntities(ObjectIdCollection objIds)
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            // Regenerates the display, then highlights each ID that opens as an Entity. Non-entity
            // IDs are skipped, while an erased ID makes GetObject throw.
            Transaction tr = doc.TransactionManager.StartTransaction();
            doc.Editor.Regen();
            using (tr)
            {
                foreach (ObjectId id in objIds)
                {
                    Entity ent = tr.GetObject(id, OpenMode.ForRead) as Entity;
                    if(ent!=null)
                        ent.Highlight();
                }
                tr.Commit();
            }
        }
        public void unHighlightEntities(ObjectIdCollection objIds)
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            // Mirrors HighlightEntities and clears the highlight from each entity in the
            // collection.
            Transaction tr = doc.TransactionManager.StartTransaction();
            doc.Editor.Regen();
            using (tr)
            {
                foreach (ObjectId id in objIds)
                {
                    Entity ent = tr.GetObject(id, OpenMode.ForRead) as Entity;
                    if (ent != null)
                        ent.Unhighlight();
                }
                tr.Commit();
            }
        }
        public void ZoomToEntity(ObjectId objId)
        {

            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Editor ed = doc.Editor;

            Extents3d ext;

            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                // The cast throws if the ID is not an Entity. GeometricExtents are in world
                // coordinates.
                Entity ent = (Entity)tr.GetObject(objId, OpenMode.ForRead);
                ext = ent.GeometricExtents;
                tr.Commit();
            }
            // Converts the world extents into the current UCS before ZoomWin builds the view from
            // them.
            ext.TransformBy(ed.CurrentUserCoordinateSystem.Inverse());
            ZoomWin(ed, ext.MinPoint, ext.MaxPoint);
        }
        public void ZoomToEntitys(ObjectIdCollection objIdc)
        {

            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Editor ed = doc.Editor;
            // For an empty collection ext keeps its default value, so ZoomWin receives a
            // zero-sized window.
            Extents3d ext=new Extents3d();
            bool first = true;

            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                foreach (ObjectId objId in objIdc)
                {
                    Entity ent = (Entity)tr.GetObject(objId, OpenMode.ForRead);
                    // A new Extents3d is the box at the origin, so it starts from the first
                    // entity's extents rather than growing from the origin.
                    if (first)
                        ext = ent.GeometricExtents;
                    else
                        ext.AddExtents(ent.GeometricExtents);
                    first = false;
                }
                tr.Commit();
            }
            ext.TransformBy(ed.CurrentUserCoordinateSystem.Inverse());
            ZoomWin(ed, ext.MinPoint, ext.MaxPoint);
        }
        private void ZoomWin(Editor ed, Point3d min, Point3d max)
        {
            // Only X and Y are used: the view centre is the midpoint and its size is the box size.
            // For example, min (0,0) and max (100,40) give centre (50,20), width 100 and height
            // 40.
            Point2d p0 = new Point2d(min.X, min.Y);
            Point2d p1 = new Point2d(max.X, max.Y);
            ViewTableRecord vr = new ViewTableRecord();
            vr.CenterPoint = p0 + ((p1 - p0) / 2.0);
            vr.Height = p1.Y - p0.Y;
            vr.Width = p1.X - p0.X;
            ed.SetCurrentView(vr);
        }
        public static ObjectId GetStyleId(string styleName)
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            // Returns the first style whose name matches exactly, with case counting, or
            // ObjectId.Null when none does. styleId.GetObject opens through this transaction.
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                CivilDocument civilDocument = CivilApplication.ActiveDocument;
                SurfaceStyleCollection styles = civilDocument.Styles.SurfaceStyles;
                foreach (ObjectId styleId in styles)
                {
                    SurfaceStyle surstyl = styleId.GetObject(OpenMode.ForRead) as SurfaceStyle;
                    if (styleName == surstyl.Name)
                    {
                        tr.Commit();
                        return styleId;
                    }
                }
                tr.Commit();
            }
            return ObjectId.Null;
        }
        /// <summary>
        /// Create a Civil Surface TIN with a name, style and layer Name. 
        /// Also can set description. 
        /// </summary>
        /// <param name="name">Name of Surface</param>
        /// <param name="style">Style Name of Surface</param>
        /// <param name="layer">Layer Name. Created if it doesn't exist</param>
        /// <param name="description">Description of the Surface</param>
        /// <returns></returns>
        public ObjectId createSurface(string name, string style, string layer, string description)
        {

            ObjectId id = ObjectId.Null;
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;

            // Without a name nothing is created and ObjectId.Null is returned.
            if (string.IsNullOrEmpty(name))
                return id;                
            using(Transaction tr=db.TransactionManager.StartTransaction())
            {
                 // The new surface is added to the database here. The settings below are applied
                 // through this transaction and kept only when it commits.
                 id = TinSurface.Create(db, name);
                TinSurface tinSurf = id.GetObject(OpenMode.ForWrite) as TinSurface;

                //set style of the surface
                if (!string.IsNullOrEmpty(style))
                {
                    // GetStyleId starts its own transaction nested in this one. An unknown style
                    // name leaves the surface with the style it was created with.
                    ObjectId surfaceStyleID = Utilities.GetStyleId(style);
                    if (surfaceStyleID != ObjectId.Null)
                    {
                        tinSurf.StyleId = surfaceStyleID;
                    }
                }
                // set Layer                
                if (!string.IsNullOrEmpty(layer))
                {
                    // cre starts true, so a layer already in the list is assigned directly.
                    // CreateLayer returns false for a name it cannot validate or add, and the
                    // surface then stays on its current layer.
                    bool cre = true;
                    if (!getLayers().Contains(layer))
                        cre = CreateLayer(layer, db);
                    if (cre)
                        tinSurf.Layer = layer;
                    }
                // set description
                if (!string.IsNullOrEmpty(description))
                {
                    tinSurf.Description = description;
                }

                tr.Commit();
            }
            
            return id;

        }
        public ObjectId GetHorzId(string horzName)
        {
            // Returns the first alignment whose name matches exactly, or ObjectId.Null.
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                CivilDocument civilDocument = CivilApplication.ActiveDocument;
                ObjectIdCollection horzIds = civilDocument.GetAlignmentIds();
                foreach (ObjectId horzId in horzIds)
                {
                    Alignment horz = tr.GetObject(horzId, OpenMode.ForRead, false, false) as Alignment;
                    if (horz != null && horz.Name == horzName)
                    {
                        tr.Commit();
                        return horzId;
                    }
                }
                tr.Commit();
            }

            return ObjectId.Null;
        }
        /// <summary>
        /// Convert a polyline entity to a collection of 2d points to control the offset. 
        /// This acts as the target polyline for the offset. 
        /// </summary>
        /// <param name="oSect"></param>
        /// <returns></returns>
        private List<Point2dCollection> getPointsfromPolyline(XSect oSect)
        {
            // Yields one 2D vertex collection per usable polyline. Lightweight, 2D and 3D
            // polylines are read, and 3D vertices lose their Z.
            List<Point2dCollection> pts = new List<Point2dCollection>();
            // Null rather than an empty list is the failure signal, and GetPointsXsections checks
            // for it.
            if (oSect.pline.Count < 1)
                return null;
            ObjectIdCollection idc = new ObjectIdCollection();
            foreach(long i in oSect.pline)
            {
                ObjectId objId = this.getIdfromHandle(i);
                // A single unresolvable or erased handle rejects the whole section rather than
                // returning the other polylines.
                if (!objId.IsValid || objId.IsErased)
                    return null;
                idc.Add(objId);
            }
            if (idc == null || idc.Count < 1)
                return null;
            DocumentCollection docs = Application.DocumentManager;
            Database db = docs.MdiActiveDocument.Database;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                foreach(ObjectId objId in idc)
                {
                    Point2dCollection ptc = new Point2dCollection();
                    DBObject obj = tr.GetObject(objId, OpenMode.ForRead);
                    Polyline ent = obj as Polyline;
                    if(ent!=null)
                    {
                        int numverts = ent.NumberOfVertices;
                        for(int i=0;i<numverts;i++)
                        {
                            ptc.Add(ent.GetPoint2dAt(i));
                        }
                    }
                    else
                    {
                        Polyline2d ent2d = obj as Polyline2d;
                        if(ent2d!=null)
                        {
                            foreach (ObjectId vertId in ent2d)
                            {
                                // Polyline2d and Polyline3d are enumerated as vertex IDs, and each
                                // vertex is opened to read its position.
                                Vertex2d vert = (Vertex2d)tr.GetObject(vertId, OpenMode.ForRead);
                                ptc.Add(new Point2d(vert.Position.X, vert.Position.Y));
                            }
                        }
                        else
                        {
                            Polyline3d entity = obj as Polyline3d;
                            if(entity!=null)
                            {
                                foreach (ObjectId vertId in entity)
                                {
                                    PolylineVertex3d vert = (PolylineVertex3d)tr.GetObject(vertId, OpenMode.ForRead);
                                    ptc.Add(new Point2d(vert.Position.X, vert.Position.Y));
                                }
                            }
                        }
                    }
                    // Objects of other types, and polylines with fewer than two vertices, leave
                    // ptc with under two points and are dropped.
                    if(ptc.Count>1)
                        pts.Add(ptc);
                }
            }
            // Null also when no polyline survived the filtering.
            if (pts.Count == 0)
                return null;
            return pts;
        }
        /// <summary>
        /// Get points to control the Surface Flatshot 
        /// </summary>
        /// <param name="alignment"></param>
        /// <param name="oSect"></param>
        /// <returns>Collection for each polyline, of points for that polyline</returns>
        public List<Point3dCollection> GetPointsXsections(ObjectId alignment, XSect oSect)
        {
            List<Point2dCollection> target = null;
            List <Point3dCollection> lst = new List<Point3dCollection>();
            DocumentCollection docs = Application.DocumentManager;
            Database db = docs.MdiActiveDocument.Database;
            CivilDocument doc = CivilApplication.ActiveDocument;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                // A missing or non-alignment ID returns null. The transaction is only read from,
                // so leaving without Commit loses nothing.
                Alignment horiz = tr.GetObject(alignment, OpenMode.ForRead, false, false) as Alignment;
                if (horiz == null)
                    return null;
                target = getPointsfromPolyline(oSect);
                if (target == null)
                    return null;
                double minPt = 0;
                double maxPt = 0;
                Point3d minPoint=new Point3d();
                Point3d maxPoint = new Point3d();
                double PlOff = 0;
                // The running minimum and maximum offsets start from the first vertex of the first
                // polyline. A section lying wholly on one side of the centre line still records
                // its true extremes.
                if (target[0].Count > 0)
                {
                    minPt = target[0][0].X - oSect.clPt.X;
                    maxPt = minPt;
                }
                // for each polyline, get its vertices and convert to points on the horizontal
                foreach(Point2dCollection ptc in target)
                {
                    Point3dCollection innerLst = new Point3dCollection();
                    double PoNor = 0.0;
                    double PoEas = 0.0;
                    double pline_z = 0.0;
                    foreach(Point2d pt2 in ptc)
                    {
                        // Offset from the section's centre-line point, e.g. pt2.X 985 with clPt.X
                        // 1000 gives -15.
                        PlOff = pt2.X - oSect.clPt.X;
                        // PoNor and PoEas receive the plan position PointLocation reports for the
                        // station and that offset, and they become X and Y of the point.
                        horiz.PointLocation(oSect.station, pt2.X - oSect.clPt.X, ref PoNor, ref PoEas);
                        // Vertical distance from the elevation reference point is divided by the
                        // exaggeration and added to its elevation. For example, elev 100, elevPt.Y
                        // 500, vExag 10 and pt2.Y 530 give 100 + 30/10 = 103. A vExag of zero
                        // yields infinite or NaN elevations.
                        pline_z = oSect.elev + ((pt2.Y - oSect.elevPt.Y) / oSect.vExag);
                        innerLst.Add(new Point3d(PoNor, PoEas, pline_z));
                        // With <= and >=, a later vertex at the same extreme offset replaces the
                        // earlier one. The seeded first vertex matches both tests and so sets both
                        // points.
                        if(PlOff<=minPt)
                        {
                            minPoint = innerLst[innerLst.Count - 1];
                            minPt = PlOff;
                        }
                        if(PlOff >= maxPt)
                        {
                            maxPoint = innerLst[innerLst.Count - 1];
                            maxPt = PlOff;
                        }
                    }
                    if(innerLst.Count>1)
                        lst.Add(innerLst);
                }
                // The last element is a two-point collection holding the points at the smallest
                // and largest offsets. It is added only when at least one polyline produced
                // points, so callers must treat it apart from the polylines.
                if (lst.Count > 0)
                {
                    // send the max and min points
                    lst.Add(new Point3dCollection(new Point3d[] { minPoint, maxPoint }));
                }
                tr.Commit();
            }
            return lst;
        }
        /// <summary>
        /// Get points to control surface breakline option
        /// </summary>
        /// <param name="alignment"></param>
        /// <param name="oSect"></param>
        /// <returns></returns>
        public Dictionary<string, Point3d> GetFeaPoints(ObjectId alignment, XSect oSect)
        {
            Dictionary<string, Point3d> dict = new Dictionary<string, Point3d>();
            DocumentCollection docs = Application.DocumentManager;
            Database db = docs.MdiActiveDocument.Database;
            CivilDocument doc = CivilApplication.ActiveDocument;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                Alignment horiz = tr.GetObject(alignment, OpenMode.ForRead, false, false) as Alignment;
                if (horiz == null)
                    return null;
                double PoNor = 0.0;
                double PoEas = 0.0;
                double pline_z = 0.0;
                // Uses the same offset and elevation mapping as GetPointsXsections, keyed by each
                // feature point's name. A repeated name makes Dictionary.Add throw, and an empty
                // featurePoints list yields an empty dictionary.
                foreach (pointSerial pi in oSect.featurePoints)
                {
                    horiz.PointLocation(oSect.station, pi.X - oSect.clPt.X, ref PoNor, ref PoEas);
                    pline_z = oSect.elev + ((pi.Y - oSect.elevPt.Y) / oSect.vExag);
                    dict.Add(pi.name, new Point3d(PoNor, PoEas, pline_z));
                }
                tr.Commit();
            }
            return dict;
        }
        /// <summary>
        /// Create a new Layer
        /// </summary>
        /// <param name="layname"></param>
        /// <param name="db"></param>
        /// <returns></returns>
        public bool CreateLayer(string layname, Database db)
        {
            // Returns true when the layer already exists or was added, and false for an empty
            // name, a null database or any exception.
            if (string.IsNullOrEmpty(layname) || db == null)
                return false;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                LayerTable lt = (LayerTable)tr.GetObject(db.LayerTableId, OpenMode.ForRead);
                try
                {
                    // Throws for a name that is not a valid symbol name, with a vertical bar
                    // refused. The catch below turns that into false.
                    SymbolUtilityServices.ValidateSymbolName(layname, false);
                    if (lt.Has(layname))
                    {
                        tr.Commit();
                        return true;
                    }
                    LayerTableRecord lr = new LayerTableRecord();
                    lr.Name = layname;
                    // The table was opened for read, so it must be upgraded before a record can be
                    // added.
                    lt.UpgradeOpen();
                    lt.Add(lr);
                    // Hands the new record to the transaction so it is kept on commit. The layer
                    // takes default properties apart from its name.
                    tr.AddNewlyCreatedDBObject(lr, true);
                    tr.Commit();
                }
                catch 
                {
                    tr.Commit();
                    return false;
                }
            return true;
            }
        }
        public static string GetStationString(double station)
        {
            // Builds station text from the drawing's alignment settings for delimiter character,
            // station format, precision and delimiter position.
            CivilDocument doc = CivilApplication.ActiveDocument;
            SettingsAlignment alignSett = doc.Settings.GetSettings<SettingsAlignment>();
            string stationString = null;

            string delimiter = null;
            // Both ampersand variants reduce to their sign character, and any unlisted type falls
            // back to "+".
            switch (alignSett.Station.StationDelimiterCharacter.Value)
            {
                case StationDelimiterCharacterType.AmpersandAndPlus:
                    delimiter = "+";
                    break;
                case StationDelimiterCharacterType.AmpersandAndMinus:
                    delimiter = "-";
                    break;
                case StationDelimiterCharacterType.Plus:
                    delimiter = "+";
                    break;
                case StationDelimiterCharacterType.Underscore:
                    delimiter = "_";
                    break;
                case StationDelimiterCharacterType.WhiteSpace:
                    delimiter = " ";
                    break;
                default:
                    delimiter = "+";
                    break;
            }
            bool isHughesFormat = false;
            if (alignSett.Station.Format.Value == StationFormatType.Hughes)
            {
                isHughesFormat = true;
            }
            // The index increment is used only by the Hughes branch, to split the station into
            // whole increments and a remainder.
            double stationIncrement = alignSett.StationIndexing.DefaultStationIndexIncrement.Value;
            int precision = (int)alignSett.Station.Precision.Value;
            StationDelimiterPositionType delimiterPositionType = alignSett.Station.StationDelimiterPosition.Value;
            bool dropDecimalForWholeNumber = false;
            if (alignSett.Station.DropDecimalForWholeNumbers.Value == true)
            {
                dropDecimalForWholeNumber = false;
            }

            // The delimiter goes this many characters left of the decimal separator, counted from
            // the position enum's distance to TwoDigitsAfter.
            int delimiterPlaceholderLength = (int)delimiterPositionType - (int)StationDelimiterPositionType.TwoDigitsAfter;
            string format = null;
            if (dropDecimalForWholeNumber)
            {
                format = "{0:F0}";
            }
            else
            {
                // The doubled braces escape to literal braces, so a precision of 2 yields the
                // format "{0:F2}".
                format = string.Format("{{0:F{0}}}", precision);
            }
            string strStation = string.Format(format, station);
            // F formatting follows the current culture, so the separator is looked up from that
            // culture instead of assuming a period.
            string decimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            int decimalSeparatorPosition = strStation.IndexOf(decimalSeparator);
            if (decimalSeparatorPosition < 0)
            {
                // With no separator, such as at precision 0, the end of the string stands in for
                // its position.
                decimalSeparatorPosition = strStation.Length;
            }
            if (isHughesFormat)
            {
                StringBuilder sb = new StringBuilder();
                // With an increment of 100, station 1234.56 gives Floor(12.3456) = 12, the
                // delimiter and Floor(34.56) = 34, i.e. "12+34". The fraction from the formatted
                // text is then appended, giving "12+34.56".
                sb.AppendFormat("{0}{1}{2}", Math.Floor(station / stationIncrement), delimiter, Math.Floor(station % stationIncrement));
                if (decimalSeparatorPosition > 0)
                {
                    strStation = strStation.Substring(decimalSeparatorPosition);
                    sb.Append(strStation);
                }
                stationString = sb.ToString();
            }
            else
            {
                // A negative index means there are fewer integer digits than the delimiter needs.
                // With a placeholder length of 2, "5.25" gives index -1 and is padded to
                // "0+05.25".
                int index = decimalSeparatorPosition - delimiterPlaceholderLength;
                if (index < 0)
                {
                    StringBuilder processedStation = new StringBuilder();
                    processedStation.AppendFormat("0{0}", delimiter);
                    for (int i = -index; i > 0; i--)
                    {
                        processedStation.Append("0");
                    }
                    processedStation.Append(strStation);
                    strStation = processedStation.ToString();
                }
                else
                {
                    // With a placeholder length of 2, "1234.50" has its separator at 4, so the
                    // delimiter goes in at 2, giving "12+34.50".
                    strStation = strStation.Insert(index, delimiter);
                }
                stationString = strStation;
            }
            // A result that starts with the delimiter, such as "+34.50" when the index is 0, is
            // given a leading zero, as in "0+34.50".
            if (!string.IsNullOrEmpty(stationString) && stationString[0] == delimiter[0])
            {
                stationString = stationString.Insert(0, "0");
            }
            return stationString;
        }
    }
}
