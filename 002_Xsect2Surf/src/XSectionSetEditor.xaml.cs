/*
 * Edits named sets of cross sections and turns a set into 3D polylines, feature lines, a boundary
 * and, optionally, a TIN surface in the active drawing. The constructor reads the whole collection
 * of sets through XRecordAccess and binds it to the set combo. While a set is selected, oSectSet
 * refers to that item of the collection: editSet copies its values into the controls and createSet
 * copies them back. The fields clPt, elevPt and poly hold the picks for the section being entered,
 * and feaPt holds the point for a feature label. The OK button writes the whole collection back
 * under the same dictionary id.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Shapes;
using System.Collections.ObjectModel;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;

using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil;


using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace Xsect2Surf
{
    /// <summary>
    /// Interaction logic for XSectionSetEditor.xaml
    /// </summary>
    public partial class XSectionSetEditor : Window
    {
        /// <summary>
        /// Id of the dictionary the collection of sets is read from in the constructor and written
        /// to by saveSets; it is obtained once and reused.
        /// </summary>
        ObjectId xsectDictId;
        public XRecordAccess myXrecordaccess;
        /// <summary>
        /// Sets listed in cboSetName. Edits made through oSectSet change an item of this collection
        /// in place, so saveSets stores them along with every other set.
        /// </summary>
        public ObservableCollection<XSectionSet> xSectSets;

        /// <summary>
        /// Set being edited. After editSet it is the same object as the selected item of xSectSets;
        /// with no selection it is a new set that belongs to no collection.
        /// </summary>
        XSectionSet oSectSet;
        Utilities myUtilities;
        /// <summary>
        /// Alignment, style and layer names are read once in the constructor. layerList is also
        /// checked before output is placed on a layer, to decide whether that layer must be created
        /// first.
        /// </summary>
        List<string> horzList;
        List<string> styleList;
        List<string> layerList;
        /// <summary>
        /// Handle values of the polylines picked for the section being entered; ObjectIds are
        /// rebuilt from them with getIdfromHandle whenever the entities are needed.
        /// </summary>
        List<long> poly;

        /// <summary>
        /// clPt and elevPt are the centerline and elevation reference picks for the section being
        /// entered; feaPt is the point for the feature label being added or updated.
        /// </summary>
        pointSerial clPt, elevPt, feaPt;

        public XSectionSetEditor()
        {
            InitializeComponent();
            myUtilities = new Utilities();

            Document autoCadDoc = Application.DocumentManager.MdiActiveDocument;
            Database autoCadDb = autoCadDoc.Database;
            myXrecordaccess = new XRecordAccess();

            // The dictionary id is fetched first because both the read and the write below need
            // it.
            xsectDictId = myXrecordaccess.GetLinkDictionaryId(autoCadDb,true);
            xSectSets = myXrecordaccess.getObjectfromXRecord(xsectDictId, autoCadDb);
            // When nothing can be read, an empty collection is stored and read back, so the list
            // bound to the combo is the one that was stored.
            if (xSectSets == null)
            {
                ObservableCollection<XSectionSet> newColl = new ObservableCollection<XSectionSet>();
                myXrecordaccess.StoreObjectInExtensionDictionary(xsectDictId, autoCadDb, newColl);
                xSectSets = myXrecordaccess.getObjectfromXRecord(xsectDictId, autoCadDb);
                if (xSectSets == null)
                {
                    // A dialog result can only be set once the window is shown, so it closes then.
                    Loaded += (sender, e) => this.DialogResult = false;
                    return;
                }
            }
            // The set combo is bound before any selection is made, because selecting an index
            // fires cboSetName_SelectionChanged, which loads that set into the controls.
            cboSetName.ItemsSource = xSectSets;

            horzList = myUtilities.getHorizontals();
            styleList = myUtilities.getStyles();
            layerList = myUtilities.getLayers();

            // The three option combos must have their items before editSet tries to select a
            // stored alignment, style or layer among them.
            refreshlists();

            // Placeholder set used until a set is selected; its empty section list keeps listBox1
            // bound to something.
            oSectSet = new XSectionSet();
            listBox1.ItemsSource = oSectSet.xsections;

            if (xSectSets.Count > 0)
            {
                // Selecting the first set runs cboSetName_SelectionChanged. Its createSet writes
                // the still-empty controls into the placeholder, and then editSet loads the real
                // set.
                cboSetName.SelectedIndex = 0;
            }

            // poly starts empty, so the highlight and zoom handlers return early until polylines
            // are picked or a section is loaded.
            poly = new List<long>();
        }

        /// <summary>
        /// Each source is set to null before the list is assigned again, so the combo rebinds even
        /// when it gets back the same list instance.
        /// </summary>
        private void refreshlists()
        {
            cboHorz.ItemsSource = null;
            cboHorz.ItemsSource = horzList;

            cboStyle.ItemsSource = null;
            cboStyle.ItemsSource = styleList;

            cboLayer.ItemsSource = null;
            cboLayer.ItemsSource = layerList;
        }

        /// <summary>
        /// Copies oSectSet into the controls, and ends by rebinding listBox1 and comboBox1 to its
        /// sections. Called after the selection in cboSetName changes, so oSectSet becomes the
        /// selected item itself, or a blank set when nothing is selected.
        /// </summary>
        private void editSet()
        {
            if (cboSetName.SelectedIndex > -1)
            {
                oSectSet = cboSetName.SelectedItem as XSectionSet;
            }
            else
            {
                oSectSet = new XSectionSet();
            }

            // A layer name that is not among the combo items is put in the combo's text instead of
            // being dropped; createSet later reads that text back.
            if (!string.IsNullOrEmpty(oSectSet.layer))
            {
                if (cboLayer.Items.Contains(oSectSet.layer))
                {
                    cboLayer.SelectedItem = oSectSet.layer;
                }
                else
                {
                    cboLayer.Text = oSectSet.layer;
                }
            }
            else
            {
                cboLayer.SelectedIndex = -1;
            }

            // Unlike the layer, a stored style or alignment that is not in its list leaves nothing
            // selected. createSet then keeps the stored name, because it only writes a selected
            // item.
            if (!string.IsNullOrEmpty(oSectSet.style))
            {
                if (styleList.Contains(oSectSet.style))
                {
                    cboStyle.SelectedItem = oSectSet.style;
                }
                else
                {
                    cboStyle.SelectedIndex = -1;
                }
            }
            else
            {
                cboStyle.SelectedIndex = -1;
            }

            if (!string.IsNullOrEmpty(oSectSet.alignment))
            {
                if (horzList.Contains(oSectSet.alignment))
                {
                    cboHorz.SelectedItem = oSectSet.alignment;
                }
                else
                {
                    cboHorz.SelectedIndex = -1;
                }
            }
            else
            {
                cboHorz.SelectedIndex = -1;
            }

            if (!string.IsNullOrEmpty(oSectSet.surface))
            {
                surfName.Text = oSectSet.surface;
            }
            else
            {
                surfName.Text = "";
            }

            if (!string.IsNullOrEmpty(oSectSet.description))
            {
                surfDesc.Text = oSectSet.description;
            }
            else
            {
                surfDesc.Text = "";
            }

            if (oSectSet.boundary)
            {
                chkBnd.IsChecked = true;
            }
            else
            {
                chkBnd.IsChecked = false;
            }

            if (oSectSet.ignoreSta)
            {
                chkIgnore.IsChecked = true;
            }
            else
            {
                chkIgnore.IsChecked = false;
            }

            if (oSectSet.lineOnly)
            {
                chkLineOnly.IsChecked = true;
            }
            else
            {
                chkLineOnly.IsChecked = false;
            }

            // Numbers are shown with their default ToString form; createSet parses them back and
            // falls back on 0 and 5 when that fails.
            textInc.Text = oSectSet.increment.ToString();
            vertEx.Text = oSectSet.vertExag.ToString();

            listBox1.ItemsSource = null;
            listBox1.ItemsSource = oSectSet.xsections;

            comboBox1.ItemsSource = null;
            comboBox1.ItemsSource = oSectSet.xsections;
        }

        /// <summary>
        /// Defaults for a newly created set: boundary and ignore-station on, lines-only off,
        /// increment 0, vertical exaggeration 5. These are the same 0 and 5 that createSet uses for
        /// unreadable text.
        /// </summary>
        private void setDefaults()
        {
            cboLayer.SelectedIndex = -1;
            cboStyle.SelectedIndex = -1;
            cboHorz.SelectedIndex = -1;
            surfName.Text = "";
            surfDesc.Text = "";
            chkBnd.IsChecked = true;
            chkIgnore.IsChecked = true;
            chkLineOnly.IsChecked = false;
            textInc.Text = "0";
            vertEx.Text = "5";
        }

        /// <summary>
        /// OK button. The controls are saved into the selected set first, so the values on screen
        /// are part of what saveSets writes. The dialog then closes with a true result.
        /// </summary>
        private void button11_Click(object sender, RoutedEventArgs e)
        {
            if (cboSetName.SelectedIndex > -1)
            {
                createSet();
            }
            if (xSectSets != null)
            {
                saveSets();
            }
            this.DialogResult = true;
        }

        /// <summary>
        /// Stores the entire collection of sets, not just oSectSet, under the dictionary id
        /// obtained in the constructor.
        /// </summary>
        private void saveSets()
        {
            Document autoCadDoc = Application.DocumentManager.MdiActiveDocument; 
            Database autoCadDb = autoCadDoc.Database;

            myXrecordaccess.StoreObjectInExtensionDictionary(xsectDictId, autoCadDb, xSectSets);
        }

        //saves current set section
        private void createSet()
        {
            if (cboHorz.SelectedIndex > -1)
            {
                oSectSet.alignment = cboHorz.SelectedItem as string;
            }
            if (cboStyle.SelectedIndex > -1)
            {
                oSectSet.style = cboStyle.SelectedItem as string;
            }
            if (!string.IsNullOrEmpty(cboLayer.Text))
            {
                oSectSet.layer = cboLayer.Text;
            }
            if (!string.IsNullOrEmpty(surfName.Text))
            {
                oSectSet.surface = surfName.Text;
            }
            if (!string.IsNullOrEmpty(surfDesc.Text))
            {
                oSectSet.description = surfDesc.Text;
            }

            double tempDouble;

            if ((bool)chkBnd.IsChecked)
            {
                oSectSet.boundary = true;
            }
            else
            {
                oSectSet.boundary = false;
            }

            if ((bool)chkIgnore.IsChecked)
            {
                oSectSet.ignoreSta = true;
            }
            else
            {
                oSectSet.ignoreSta = false;
            }

            if ((bool)chkLineOnly.IsChecked)
            {
                oSectSet.lineOnly = true;
            }
            else
            {
                oSectSet.lineOnly = false;
            }

            // Unreadable increment text is reset to 0 both on screen and in the set. For example
            // "abc" becomes 0, and "2.5" is stored as 2.5.
            if (double.TryParse(textInc.Text, out tempDouble))
            {
                oSectSet.increment = tempDouble;
            }
            else
            {
                textInc.Text = "0";
                oSectSet.increment = 0;
            }

            if (double.TryParse(vertEx.Text, out tempDouble))
            {
                oSectSet.vertExag = tempDouble;
            }
            else
            {
                vertEx.Text = "5";
                oSectSet.vertExag = 5;
            }


            // Sorting here also replaces oSectSet.xsections with a new collection, so anything
            // holding the old instance must rebind; SortSections rebinds the two lists itself.
            SortSections();
        }

        /// <summary>
        /// Add-section button. A section is added only when updateXSect accepts every input.
        /// Afterwards the picks are cleared and the station moves on by the set's increment, ready
        /// for the next section.
        /// </summary>
        private void button1_Click(object sender, RoutedEventArgs e)
        {
            XSect newxsect = createXsect();
            if (newxsect == null)
            {
                return;
            }
            oSectSet.xsections.Add(newxsect);
            SortSections();

            // New instances are assigned instead of clearing the old ones, because the section
            // just added keeps the same point objects and polyline list.
            elevPt = null;
            clPt = null;
            poly = new List<long>();

            double tempDouble, tempDouble2;
            // Station text may be typed with a plus sign. For example "1+00" parses as 100; with
            // an increment of 25 the box then shows GetStationString(125).
            if (double.TryParse(textStation.Text.Replace("+", ""), out tempDouble))
            {
                if (double.TryParse(textInc.Text, out tempDouble2))
                {
                    tempDouble = tempDouble + tempDouble2;
                    textStation.Text = Utilities.GetStationString(tempDouble);
                }
                else
                {
                    // With unreadable increment text the station stays as it is, and the increment
                    // box is reset to 0.
                    textInc.Text = "0";
                }                
            }
            // The per-section exaggeration box is reset from the set's default for the next entry.
            if (double.TryParse(vertEx.Text, out tempDouble2))
            {
                textvert.Text = tempDouble2.ToString();
            }
            else
            {
                textvert.Text = "5";
            }
            checkBox1.IsChecked = false;
        }

        /// <summary>
        /// Sorts a copy with XSect's default comparison and installs it as a new
        /// ObservableCollection. Both lists are set to null and then rebound because their old
        /// source is no longer the set's collection.
        /// </summary>
        private void SortSections()
        {
            List<XSect> slist = new List<XSect>(oSectSet.xsections);

            slist.Sort();
 
            oSectSet.xsections = new ObservableCollection<XSect>(slist);
                
            listBox1.ItemsSource = null;
            listBox1.ItemsSource = oSectSet.xsections;

            comboBox1.ItemsSource = null;
            comboBox1.ItemsSource = oSectSet.xsections;
        }

        //creates an xsection bases on entered station and reference points and polyline and 
        private XSect createXsect()
        {
            XSect myXsect = new XSect();

            if (!updateXSect(myXsect))
            {
                return null;
            }

            return myXsect;
        }

        /// <summary>
        /// Validates the entry fields in a fixed order, showing one warning and returning false at
        /// the first failure: station, elevation pick, centerline pick, polylines, elevation
        /// number, vertical exaggeration. The fields of oSect are assigned only after every check
        /// passes, so a rejected update leaves an existing section unchanged.
        /// </summary>
        private bool updateXSect(XSect oSect)
        {
            string tempString;
            double tempDouble;

            // The plus sign is removed before parsing. For example "12+50" becomes 1250, which is
            // then shown again in station form.
            tempString = textStation.Text.Replace("+", "");
            if (textStation.Text == string.Empty || !double.TryParse(tempString, out tempDouble))
            {
                MessageBox.Show("Invalid Station", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return false;
            }
            textStation.Text = Utilities.GetStationString(tempDouble);

            if (elevPt == null)
            {
                MessageBox.Show("No Elevation Reference Point", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return false;
            }
            if (clPt == null)
            {
                MessageBox.Show("No Centerline Reference Point", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return false;
            }
            if (poly.Count < 1)
            {
                MessageBox.Show("No Polyline selected", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return false;
            }

            double tElev;
            if (!double.TryParse(textElev.Text, out tElev))
            {
                MessageBox.Show("Invalid Elevation Reference", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return false;
            }

            double tvert;
            // An empty box and an unreadable number give the same warning.
            if (textvert.Text == "")
            {
                MessageBox.Show("No Vertical Exaggeration", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return false;
            }
            if (!double.TryParse(textvert.Text, out tvert))
            {
                MessageBox.Show("No Vertical Exaggeration", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return false;
            }
            // The section keeps references to the current point objects and to the poly list. The
            // callers later replace these fields with new instances rather than changing them.
            oSect.station = tempDouble;
            oSect.elev = tElev;
            oSect.vExag = tvert;
            oSect.clPt = clPt;
            oSect.elevPt = elevPt;
            oSect.pline = poly;

            return true;
        }

        //remove the selected xsection
        private void button2_Click(object sender, RoutedEventArgs e)
        {
            if (listBox1.SelectedIndex > -1)
            {
                oSectSet.xsections.RemoveAt(listBox1.SelectedIndex);
            }
            SortSections();
            checkBox1.IsChecked = false;
        }

        //update the selected xsection
        private void button3_Click(object sender, RoutedEventArgs e)
        {
            if (listBox1.SelectedIndex < 0)
            {
                return;
            }
            updateXSect(oSectSet.xsections[listBox1.SelectedIndex]);
            SortSections();
            checkBox1.IsChecked = false;
        }

        //clear the xsection window
        private void clearXsectWindow()
        {
            textStation.Text = null;
            clPt = null;
            elevPt = null;
            textElev.Text = "";
            textvert.Text = "";
            poly = new List<long>();
            checkBox1.IsChecked = false;
        }

        //populate the xsection window with the selected xsection data
        private void listBox1_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (listBox1.SelectedIndex < 0)
            {
                return;
            }

            // The station text comes from XSect's ToString; updateXSect parses it back after
            // removing any plus sign.
            textStation.Text = oSectSet.xsections[listBox1.SelectedIndex].ToString();

            if (oSectSet.xsections[listBox1.SelectedIndex].clPt != null)
            {
                clPt = oSectSet.xsections[listBox1.SelectedIndex].clPt;
            }
            else
            {
                clPt = null;
            }

            if (oSectSet.xsections[listBox1.SelectedIndex].elevPt != null)
            {
                elevPt = oSectSet.xsections[listBox1.SelectedIndex].elevPt;
            }
            else
            {
                elevPt = null;
            }

            // An exaggeration of zero or less is shown as an empty box, which updateXSect rejects
            // until a value is entered.
            if (oSectSet.xsections[listBox1.SelectedIndex].vExag > 0)
            {
                textvert.Text = oSectSet.xsections[listBox1.SelectedIndex].vExag.ToString();
            }
            else
            {
                textvert.Text = "";
            }

            // The reference elevation goes with the elevation point and may be zero or below.
            if (oSectSet.xsections[listBox1.SelectedIndex].elevPt != null)
            {
                textElev.Text = oSectSet.xsections[listBox1.SelectedIndex].elev.ToString();
            }
            else
            {
                textElev.Text = "";
            }

            // poly refers to the section's own list. Picking new polylines gives poly a new list,
            // so the section's list is left alone.
            if (oSectSet.xsections[listBox1.SelectedIndex].pline.Count > 0)
            {
                poly = oSectSet.xsections[listBox1.SelectedIndex].pline;
            }
            else
            {
                poly = new List<long>();
            }

            // Both handlers run directly against the handles just loaded into poly, while the box
            // itself stays checked.
            if ((bool)checkBox1.IsChecked)//polyline is already highlighted
            {
                checkBox1_Unchecked(this, null);
                checkBox1_Checked(this, null);
            }

            // Keeps the feature-point section in step with this list; the change fires
            // comboBox1_SelectionChanged, which fills the feature lists.
            comboBox1.SelectedIndex = listBox1.SelectedIndex;
        }


        //sets the vertical xref point
        private void button6_Click(object sender, RoutedEventArgs e)
        {
            Document autoCadDoc = Application.DocumentManager.MdiActiveDocument;
            Editor ed = autoCadDoc.Editor;

            PromptPointOptions ppr;
            if (clPt != null)
            {
                ppr = new PromptPointOptions("\nPick Elevation point: [Use Centerline point]: ", "Use");
            }
            else
            {
                ppr = new PromptPointOptions("\nPick Elevation point: ");
            }
            
            // AllowNone lets a bare Enter end the prompt; it then falls to the non-OK branch below
            // and clears the point.
            ppr.AllowNone = true;

            PromptPointResult pprRes = ed.GetPoint(ppr);
            if (pprRes.Status == Autodesk.AutoCAD.EditorInput.PromptStatus.Keyword)
            {
                // A new object is made so that the two reference points never share one instance.
                elevPt = new pointSerial(clPt.X, clPt.Y);
                return;
            }
            
            if (pprRes.Status != Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
            {
                elevPt = null;
                return;
            }
            
            Point3d ptWorld1 = pprRes.Value;
            elevPt = new pointSerial(ptWorld1.X, ptWorld1.Y);
        }

        //sets the horizontal xref point
        private void button5_Click(object sender, RoutedEventArgs e)
        {
            Document autoCadDoc = Application.DocumentManager.MdiActiveDocument;
            Editor ed = autoCadDoc.Editor;

            PromptPointOptions ppr;
            if (elevPt != null)
            {
                ppr = new PromptPointOptions("\nPick Centerline point: [Use elev point]: ", "Use");
            }
            else
            {
                ppr = new PromptPointOptions("\nPick Centerline point: ");
            }
            
            ppr.AllowNone = true;

            PromptPointResult pprRes = ed.GetPoint(ppr);
            if (pprRes.Status == Autodesk.AutoCAD.EditorInput.PromptStatus.Keyword)
            {
                clPt = new pointSerial(elevPt.X, elevPt.Y);
                return;
            }
            
            if (pprRes.Status != Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
            {
                clPt = null;
                return;
            }
            
            Point3d ptWorld1 = pprRes.Value;
            clPt = new pointSerial(ptWorld1.X, ptWorld1.Y);
        }

        //selects the xsection polylines
        private void button7_Click(object sender, RoutedEventArgs e)
        {
            checkBox1.IsChecked = false;

            Document autoCadDoc = Application.DocumentManager.MdiActiveDocument;
            Editor ed = autoCadDoc.Editor;
            Database autoCadDb = Application.DocumentManager.MdiActiveDocument.Database;

            PromptSelectionOptions pso = new PromptSelectionOptions();
            pso.MessageForAdding = "\nSelect polyline: ";
            pso.MessageForRemoval = "\nSelect polyline: ";

            TypedValue[] acTypValAr = new TypedValue[] {
                new TypedValue((int)DxfCode.Operator, "<or"),
                new TypedValue((int)DxfCode.Start, "POLYLINE"),
                new TypedValue((int)DxfCode.Start, "LWPOLYLINE"),
                new TypedValue((int)DxfCode.Operator, "or>")
                };

            SelectionFilter filter = new SelectionFilter(acTypValAr);

            PromptSelectionResult selRes = ed.GetSelection(pso, filter);
            if (selRes.Status != PromptStatus.OK || selRes.Value.Count < 1)
            {
                return;
            }

            // The previous list is replaced, not cleared, because a stored section may refer to
            // it.
            poly = new List<long>();

            // The transaction only opens the entities for reading and is disposed without a
            // commit.
            Transaction tr = autoCadDb.TransactionManager.StartTransaction();
            try
            {
                foreach (SelectedObject selObj in selRes.Value)
                {
                    Autodesk.AutoCAD.DatabaseServices.Entity ent = tr.GetObject(selObj.ObjectId, OpenMode.ForRead) as Autodesk.AutoCAD.DatabaseServices.Entity;

                    // Exact type matches are used, so only Polyline, Polyline2d and Polyline3d
                    // entities add a handle; any other selected entity is skipped.
                    if (ent.GetType() == typeof(Autodesk.AutoCAD.DatabaseServices.Polyline))
                    {

                        Autodesk.AutoCAD.DatabaseServices.Polyline temp = (Autodesk.AutoCAD.DatabaseServices.Polyline)ent;

                        poly.Add(temp.Handle.Value);
                    }


                    if (ent.GetType() == typeof(Polyline2d))
                    {
                        Polyline2d temp = (Polyline2d)ent;
                        poly.Add(temp.Handle.Value);
                    }
                    if (ent.GetType() == typeof(Polyline3d))
                    {
                        Polyline3d temp = (Polyline3d)ent;
                        poly.Add(temp.Handle.Value);
                    }

                }
            }
            finally
            {
                if (tr != null)
                {
                    tr.Dispose();
                }
            }
        }

        //checkbox to highlight the polyline
        private void checkBox1_Checked(object sender, RoutedEventArgs e)
        {
            if (poly.Count < 1)
            {
                return;
            }

            ObjectIdCollection poly1 = new ObjectIdCollection();
            foreach (long entHandle in poly)
            {
                ObjectId tempId = myUtilities.getIdfromHandle(entHandle);
                if (!tempId.IsValid)
                {
                    MessageBox.Show("Invalid Polyline", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                    // The box is set back without running its other handler, which would find
                    // the same polyline and set it back again.
                    checkBox1.Unchecked -= checkBox1_Unchecked;
                    checkBox1.IsChecked = !checkBox1.IsChecked;
                    checkBox1.Unchecked += checkBox1_Unchecked;
                    return;
                }
                poly1.Add(tempId);
            }
            myUtilities.HighlightEntities(poly1);
        }

        //unchecked box to unselect polylinet
        private void checkBox1_Unchecked(object sender, RoutedEventArgs e)
        {
            if (poly.Count < 1)
            {
                return;
            }

            ObjectIdCollection poly1 = new ObjectIdCollection();
            foreach (long entHandle in poly)
            {
                ObjectId tempId = myUtilities.getIdfromHandle(entHandle);
                if (!tempId.IsValid)
                {
                    MessageBox.Show("Invalid Polyline", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                    // The box is set back without running its other handler, which would find
                    // the same polyline and set it back again.
                    checkBox1.Checked -= checkBox1_Checked;
                    checkBox1.IsChecked = !checkBox1.IsChecked;
                    checkBox1.Checked += checkBox1_Checked;
                    return;
                }
                poly1.Add(tempId);
            }
            myUtilities.unHighlightEntities(poly1);
        }

        //button to zoom to the selected polyline
        private void button9_Click(object sender, RoutedEventArgs e)
        {
            zoomToSection(poly);
        }

        /// <summary>
        /// Zooms to the entities behind the given handles. Besides invalid ids, erased ones are
        /// rejected here too, and then no zoom happens at all.
        /// </summary>
        private void zoomToSection(List<long>pline)
        {
            if (pline == null || pline.Count < 1)
            {
                return;
            }

            ObjectIdCollection poly1 = new ObjectIdCollection();
            foreach (long entHandle in pline)
            {
                ObjectId tempId = myUtilities.getIdfromHandle(entHandle);
                if (!tempId.IsValid || tempId.IsErased)
                {
                    MessageBox.Show("Invalid Polyline", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                    checkBox1.IsChecked = !checkBox1.IsChecked;
                    return;
                }
                poly1.Add(tempId);
            }
            myUtilities.ZoomToEntitys(poly1);
        }

        //Create the surface
        private void button10_Click(object sender, RoutedEventArgs e)
        {
            if (oSectSet.xsections.Count < 1)
            {
                MessageBox.Show("No X-Sections", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            if (cboHorz.SelectedIndex < 0)
            {
                MessageBox.Show("No Alignment Selected", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            // A surface name is only needed when a surface will be made; in lines-only mode it may
            // be empty.
            if ((string.IsNullOrEmpty(surfName.Text)) && (bool)!chkLineOnly.IsChecked)
            {
                MessageBox.Show("No Surface Name", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            ObjectId horzId = myUtilities.GetHorzId(cboHorz.SelectedItem as string);
            if (horzId == ObjectId.Null)
            {
                MessageBox.Show("Invalid Horizontal Alignment", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }
            
            // Saves the controls into the set and sorts it, so the loop below uses the values on
            // screen and visits the sections in sorted order.
            createSet();
            //keep list of points to create boundary
            Point3dCollection bndLeft = new Point3dCollection();
            Point3dCollection bndRight = new Point3dCollection();

            ObjectIdCollection idcoll = new ObjectIdCollection();
            ObjectId bouId = ObjectId.Null;
            ObjectId tinId = ObjectId.Null;
            Database autoCadDb = HostApplicationServices.WorkingDatabase;

            // Everything is created in this one transaction; if a return happens before the
            // commit, Dispose in the finally block throws the new entities away.
            Transaction tr = autoCadDb.TransactionManager.StartTransaction();
            // existing holds feature chains that may still be extended by the next section;
            // current holds finished chains that have at least two points.
            List<featurePoints> existing = new List<featurePoints>();
            List<featurePoints> current = new List<featurePoints>();

            // Feature-line ids grouped by upper-case feature name, so each name becomes one
            // breakline group even when its line is split into pieces.
            Dictionary<string, ObjectIdCollection> featDict = new Dictionary<string, ObjectIdCollection>();

            bool createBnd = (bool)chkBnd.IsChecked;
            string tsurfName = "";

            try
            {
                BlockTable autoCadBt = (BlockTable)tr.GetObject(autoCadDb.BlockTableId, OpenMode.ForRead);
                BlockTableRecord autoCadMs = (BlockTableRecord)tr.GetObject(autoCadBt[BlockTableRecord.ModelSpace], OpenMode.ForWrite);

                List<Point3dCollection> startSect = null;//Points for the first X-Section
                List<Point3dCollection> endSect = null;//points for last X-Section
                for (int i = 0; i < oSectSet.xsections.Count; i++)//for each xsection
                {
                    try
                    {
                        // The last collection returned is the left and right boundary pair; any
                        // before it are polyline vertex lists. With fewer than two there is
                        // nothing to draw. For example, three collections give two polylines plus
                        // the pair.
                        List<Point3dCollection> points = myUtilities.GetPointsXsections(horzId, oSectSet.xsections[i]);
                        if (points == null || points.Count < 2)//no datta for this xsection
                        {
                            continue;
                        }

                        bndLeft.Add(points[points.Count - 1][0]);//add to boundary points
                        bndRight.Add(points[points.Count - 1][1]);
                        // The pair is removed so that only vertex lists are turned into polylines,
                        // and so that startSect and endSect below hold only those lists.
                        points.RemoveAt(points.Count - 1);

                        foreach (Point3dCollection output in points)//create the polylines
                        {

                            Polyline3d oPline = new Polyline3d(Poly3dType.SimplePoly, output, false);

                            // A layer missing from layerList is created first. If that fails, the
                            // polyline stays on the default layer.
                            if (!string.IsNullOrEmpty(oSectSet.Tranlayer))//set the layer for the section lines
                            {
                                bool createSectLayer = true;
                                if (!layerList.Contains(oSectSet.Tranlayer))
                                {
                                    createSectLayer = myUtilities.CreateLayer(oSectSet.Tranlayer, autoCadDb);
                                }
                                if (createSectLayer)
                                {
                                    oPline.Layer = oSectSet.Tranlayer;
                                }
                            }

                            // idcoll collects every section polyline for the "X-Sections"
                            // breakline group, and its count decides below whether anything was
                            // made.
                            idcoll.Add(autoCadMs.AppendEntity(oPline));
                            tr.AddNewlyCreatedDBObject(oPline, true);
                        }

                        // Each named point is added to the chain of the same name (compared
                        // without case) or starts a new one. The chain is stamped with this
                        // section's station, which the closing loop below checks.
                        Dictionary<string, Point3d> oFeaPoint = myUtilities.GetFeaPoints(horzId, oSectSet.xsections[i]);
                        if (oFeaPoint != null && oFeaPoint.Count > 0)
                        {
                            foreach (KeyValuePair<string, Point3d> kp in oFeaPoint)
                            {
                                featurePoints temp = findNameFeaPts(kp.Key, existing);
                                if (temp == null)
                                {
                                    temp = new featurePoints(kp.Key);
                                    temp.station = oSectSet.xsections[i].station;
                                    temp.points.Add(kp.Value);
                                    existing.Add(temp);
                                }
                                else
                                {
                                    temp.station = oSectSet.xsections[i].station;
                                    temp.points.Add(kp.Value);
                                }
                            }
                        }

                        // Because of the else, the first index only fills startSect. With a single
                        // section endSect stays null, and the boundary branch then drops the
                        // boundary. A skipped first or last section also leaves its slot null.
                        if (i == 0)//store first xsection
                        {
                            startSect = points;
                        }
                        else if (i == oSectSet.xsections.Count - 1)//store last xsection
                        {
                            endSect = points;
                        }
                    }
                    catch (Autodesk.Civil.PointNotOnEntityException)//station not on alignment range
                    {
                        // A section off the alignment is skipped when the ignore box is checked;
                        // otherwise the whole run is aborted and nothing is kept.
                        if ((bool)chkIgnore.IsChecked)//silently skip xsection
                        {
                            continue;
                        }
                        else
                        {
                            MessageBox.Show("Invalid Station", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                            tr.Abort();
                            return;
                        }
                    }

                    // A chain whose station is not this section's got no point here, so it ends.
                    // It is kept if it has at least two points and dropped otherwise. For example,
                    // "EP" at sections 1 and 2 but not 3 is closed after section 3, and "EP" at
                    // section 4 starts a new chain.
                    for (int j = 0; j < existing.Count; j++)
                    {
                        if (existing[j].station != oSectSet.xsections[i].station)
                        {
                            if (existing[j].points.Count > 1)
                            {
                                current.Add(existing[j]);
                            }
                            existing.RemoveAt(j);
                            // Stepping back after RemoveAt keeps the index on the item that moved
                            // into this slot.
                            j--;
                        }
                    }
                }

                // With no section polylines at all, the transaction is committed and the method
                // returns without a surface, a boundary or a message.
                if (idcoll.Count < 1)
                {
                    tr.Commit();
                    return;
                }

                //add what's left
                foreach (featurePoints kpt in existing)
                {
                    if (kpt.points.Count > 1)
                    {
                        current.Add(kpt);
                    }
                }

                foreach (featurePoints kpt in current)
                {
                    // The feature line runs through the chain's points in section order.
                    Polyline3d featLine = new Polyline3d(Poly3dType.SimplePoly, kpt.points, false);

                    if (!string.IsNullOrEmpty(oSectSet.Featlayer))//set the layer for the section lines
                    {
                        bool createfeatLayer = true;
                        if (!layerList.Contains(oSectSet.Featlayer))
                        {
                            createfeatLayer = myUtilities.CreateLayer(oSectSet.Featlayer, autoCadDb);
                        }
                        if (createfeatLayer)
                        {
                            featLine.Layer = oSectSet.Featlayer;
                        }
                    }

                    ObjectId temp = autoCadMs.AppendEntity(featLine);
                    tr.AddNewlyCreatedDBObject(featLine, true);

                    ObjectIdCollection refId;
                    // Pieces that share a name share one id collection, so a feature with gaps
                    // still forms a single breakline group.
                    if (featDict.ContainsKey(kpt.name.ToUpper()))
                    {
                        featDict.TryGetValue(kpt.name.ToUpper(), out refId);
                    }
                    else
                    {
                        refId = new ObjectIdCollection();
                        featDict.Add(kpt.name.ToUpper(), refId);
                    }
                    refId.Add(temp);
                }

                Polyline3d boundary = null;
                // The boundary runs along the left edge points. The joined first section and the
                // joined last section are then added, and the right edge points close it. It needs
                // at least two section polylines. Any exception here is caught below: the surface
                // is then built without a boundary.
                if (createBnd && idcoll.Count > 1)//create boundary
                {
                    try
                    {
                        boundary = new Polyline3d(Poly3dType.SimplePoly, bndLeft, false);
                        Polyline3d boundary1 = new Polyline3d(Poly3dType.SimplePoly, bndRight, false);

                        if (startSect != null && startSect.Count > 0 && endSect != null && endSect.Count > 0)
                        {
                            // The pieces of the first section are joined into one polyline, and
                            // the same is done for the last section, before they are joined to the
                            // edges.
                            Polyline3d starter = new Polyline3d(Poly3dType.SimplePoly, startSect[0], false);
                            List<Polyline3d> teng = new List<Polyline3d>();
                            for (int i = 1; i < startSect.Count; i++)
                            {
                                teng.Add(new Polyline3d(Poly3dType.SimplePoly, startSect[i], false));
                            }
                            if (teng.Count > 0)
                            {
                                starter.JoinEntities(teng.ToArray());
                            }
                            // The pieces are disposed after joining because they are never added
                            // to the drawing.
                            teng.ForEach(t => t.Dispose());

                            Polyline3d ender = new Polyline3d(Poly3dType.SimplePoly, endSect[0], false);
                            teng = new List<Polyline3d>();
                            for (int i = 1; i < endSect.Count; i++)
                            {
                                teng.Add(new Polyline3d(Poly3dType.SimplePoly, endSect[i], false));
                            }
                            if (teng.Count > 0)
                            {
                                ender.JoinEntities(teng.ToArray());
                            }
                            teng.ForEach(t => t.Dispose());

                            boundary.JoinEntity(starter);
                            boundary.JoinEntity(ender);

                            boundary.JoinEntity(boundary1);
                            // The joined pieces never go into the drawing, so they are freed here.
                            starter.Dispose();
                            ender.Dispose();

                            // Closing the polyline is what lets it be used below as the outer
                            // boundary of the surface.
                            boundary.Closed = true;

                            if (!string.IsNullOrEmpty(oSectSet.Boundlayer))//set the layer for the boundary
                            {
                                bool createBoundLayer = true;
                                if (!layerList.Contains(oSectSet.Boundlayer))
                                {
                                    createBoundLayer = myUtilities.CreateLayer(oSectSet.Boundlayer, autoCadDb);
                                }
                                if (createBoundLayer)
                                {
                                    boundary.Layer = oSectSet.Boundlayer;
                                }
                            }

                            bouId = autoCadMs.AppendEntity(boundary);
                            tr.AddNewlyCreatedDBObject(boundary, true);
                        }
                        else
                        {
                            // Without the first and last sections the boundary cannot be closed, so
                            // the surface is made without one.
                            boundary.Dispose();
                            boundary = null;
                        }
                        // The right edge was only used as a join source and is never added to the
                        // drawing.
                        boundary1.Dispose();
                    }
                    catch (Exception)
                    {
                        boundary = null;
                        MessageBox.Show("Unable to create Boundary", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                    }
                }

                // flag turns false when the surface cannot be created. That skips the breakline
                // step and changes the success message, but the polylines are still committed.
                bool flag = true;
                if ((bool)!chkLineOnly.IsChecked)//create the tinsurface
                {
                    try
                    {
                        // The surface gets the name, style, layer text and description from the
                        // controls; its id is then opened for writing inside this transaction.
                        tinId = myUtilities.createSurface(surfName.Text, cboStyle.SelectedItem as string, cboLayer.Text, surfDesc.Text);
                    }
                    catch (Exception)
                    {
                        MessageBox.Show("Unable to create Surface", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                        flag = false;
                    }

                    if (flag)
                    {
                        TinSurface CivilTinSurface;

                        CivilTinSurface = tr.GetObject(tinId, OpenMode.ForWrite) as TinSurface;
                        tsurfName = CivilTinSurface.Name;

                        // Every section polyline goes into one breakline group. The description is
                        // set on the last group, which is the one just added.
                        CivilTinSurface.BreaklinesDefinition.AddStandardBreaklines(idcoll, 100.0, 0, 0, 0);
                        CivilTinSurface.BreaklinesDefinition[CivilTinSurface.BreaklinesDefinition.Count - 1].Description = "X-Sections";

                        foreach (KeyValuePair<string, ObjectIdCollection> kpair in featDict)
                        {
                            // One breakline group is added for each upper-case feature name, and
                            // each is described by that name.
                            CivilTinSurface.BreaklinesDefinition.AddStandardBreaklines(kpair.Value, 100.0, 0, 0, 0);
                            CivilTinSurface.BreaklinesDefinition[CivilTinSurface.BreaklinesDefinition.Count - 1].Description = kpair.Key;
                        }

                        if (boundary != null)
                        {
                            // The closed boundary is added only if it was built and placed in the
                            // drawing, which is when bouId was set.
                            CivilTinSurface.BoundariesDefinition.AddBoundaries(new ObjectIdCollection(new ObjectId[] { bouId }), 100.0, SurfaceBoundaryType.Outer, true);
                        }
                        // The surface is rebuilt so that it reflects the breaklines and boundary
                        // just added.
                        CivilTinSurface.Rebuild();
                    }
                }

                // The commit keeps the polylines even when surface creation failed, and the
                // message says which outcome happened.
                tr.Commit();
                string message;
                if ((bool)!chkLineOnly.IsChecked && flag)
                {
                    message = "Polylines and Surface: " + tsurfName + " created sucessfully";
                }
                else
                {
                    message = "Polylines created sucessfully";
                }

                MessageBox.Show(message, "Success", MessageBoxButton.OK, MessageBoxImage.Information);
            }
            finally
            {
                if (tr != null)
                {
                    tr.Dispose();
                }
            }
        }

        //make the selected set current
        private void cboSetName_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            bool enabled = false;
            if (cboSetName.SelectedIndex > -1)
            {
                enabled = true;
                createSet();
            }
            editSet();

            groupBox1.IsEnabled = enabled;
            groupBox2.IsEnabled = enabled;
            groupBox3.IsEnabled = enabled;
            groupBox4.IsEnabled = enabled;
            groupBox6.IsEnabled = enabled;
            groupBox7.IsEnabled = enabled;
            groupBox8.IsEnabled = enabled;
            listBox1.IsEnabled = enabled;

            // The entry fields are cleared so that picks from the previous set cannot be added to
            // the new one.
            clearXsectWindow();
        }

        //button to create new set
        private void button8_Click(object sender, RoutedEventArgs e)
        {
            if (cboSetName.SelectedIndex > -1)
            {
                createSet();
            }

            string tname = "";
            NewSet myUI = new NewSet(tname);
            // A cancelled name dialog leaves the collection unchanged.
            if ((bool)!Application.ShowModalWindow(myUI))
            {
                return;
            }
            tname = myUI.setName;

            oSectSet = new XSectionSet();
            oSectSet.name = tname;

            xSectSets.Add(oSectSet);

            setDefaults();

            cboSetName.SelectedIndex = xSectSets.Count - 1;
        }

        //button to rename a set
        private void button14_Click(object sender, RoutedEventArgs e)
        {
            if (cboSetName.SelectedIndex < 0)
            {
                return;
            }

            string tname = xSectSets[cboSetName.SelectedIndex].name;
            NewSet myUI = new NewSet(tname);
            myUI.button1.Content = "Rename";

            int current, current1;

            if ((bool)!Application.ShowModalWindow(myUI))
            {
                return;
            }

            tname = myUI.setName;
            xSectSets[cboSetName.SelectedIndex].name = tname;
            createSet();
            current = cboSetName.SelectedIndex;
            // The section selection is read from comboBox1 and restored in listBox1, whose handler
            // sets comboBox1 to the same index again.
            current1 = comboBox1.SelectedIndex;
            cboSetName.ItemsSource = null;
            cboSetName.ItemsSource = xSectSets;
            cboSetName.SelectedIndex = current;
            listBox1.SelectedIndex = current1;
        }

        //delete the currrent set
        private void button12_Click(object sender, RoutedEventArgs e)
        {
            if (cboSetName.SelectedIndex < 0)
            {
                return;
            }

            xSectSets.RemoveAt(cboSetName.SelectedIndex);

            cboSetName.SelectedIndex = -1;
        }

        //copy the selected set
        private void button15_Click(object sender, RoutedEventArgs e)
        {
            if (cboSetName.SelectedIndex < 0)
            {
                return;
            }
            createSet();

            CopySet myUI = new CopySet(xSectSets, cboSetName.SelectedIndex);
            if ((bool)!Application.ShowModalWindow(myUI))
            {
                return;
            }

            cboSetName.SelectedIndex = xSectSets.Count - 1;
        }

        //cross section point features

        private void comboBox1_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (comboBox1.SelectedIndex < 0)
            {
                listBox2.ItemsSource = null;
                listBox3.ItemsSource = null;
                return;
            }
            if (comboBox1.SelectedIndex == 0)
            {
                listBox2.ItemsSource = null;
            }
            else
            {
                listBox2.ItemsSource = oSectSet.xsections[comboBox1.SelectedIndex - 1].featurePoints;
            }
            listBox3.ItemsSource = oSectSet.xsections[comboBox1.SelectedIndex].featurePoints;

            // The pending point and name are cleared so that they cannot be added to a different
            // section.
            feaPt = null;
            textFeaName.Text = "";
        }


        //add point feature
        private void button17_Click(object sender, RoutedEventArgs e)
        {
            if (comboBox1.SelectedIndex < 0)
            {
                return;
            }

            if (string.IsNullOrEmpty(textFeaName.Text))
            {
                MessageBox.Show("Invalid Name", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            if (oSectSet.xsections[comboBox1.SelectedIndex].containsFeaturePoint(textFeaName.Text))
            {
                MessageBox.Show("Name in use", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            if (feaPt == null)
            {
                MessageBox.Show("No Point Specified", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            // A point taken from the list is copied, so the listed point keeps its name and label.
            feaPt = new pointSerial(feaPt.X, feaPt.Y);
            // The name typed in the box becomes the feature name; feature lines later join points
            // from different sections that share this name, regardless of case.
            feaPt.name = textFeaName.Text;

            oSectSet.xsections[comboBox1.SelectedIndex].featurePoints.Add(feaPt);

            Document autoCadDoc = Application.DocumentManager.MdiActiveDocument;
            Database autoCadDb = autoCadDoc.Database ;
            Transaction tr = autoCadDb.TransactionManager.StartTransaction();
            try
            {
                MText tempMtext = new MText();
                ObjectId bobId = ObjectId.Null;
                tempMtext.Contents = feaPt.name.ToUpper();
                Point3d ins = new Point3d(feaPt.X, feaPt.Y, 0);
                tempMtext.Location = ins;
                tempMtext.Attachment = Autodesk.AutoCAD.DatabaseServices.AttachmentPoint.MiddleCenter;
                
                

                BlockTable autoCadBt = (BlockTable)tr.GetObject(autoCadDb.BlockTableId, OpenMode.ForRead);
                BlockTableRecord autoCadMs = (BlockTableRecord)tr.GetObject(autoCadBt[BlockTableRecord.ModelSpace], OpenMode.ForWrite);

                if (!string.IsNullOrEmpty(oSectSet.Textlayer))//set the layer for the text
                {
                    bool createTextLayer = true;
                    if (!layerList.Contains(oSectSet.Textlayer))
                    {
                        createTextLayer = myUtilities.CreateLayer(oSectSet.Textlayer, autoCadDb);
                    }
                    if (createTextLayer)
                    {
                        tempMtext.Layer = oSectSet.Textlayer;
                    }
                }

                autoCadMs.AppendEntity(tempMtext);
                tr.AddNewlyCreatedDBObject(tempMtext, true);

                // The label's handle is stored with the point, so that the update and delete
                // buttons can find the label again.
                feaPt.handle = tempMtext.Handle.Value;

                tr.Commit();
            }
            finally
            {
                if (tr != null)
                {
                    tr.Dispose();
                }
            }
            feaPt = null;
            textFeaName.Text = "";
            // The regen makes the new label visible while the dialog is still open.
            autoCadDoc.Editor.Regen();
        }



        //set the point feature location
        private void button16_Click(object sender, RoutedEventArgs e)
        {
            Document autoCadDoc = Application.DocumentManager.MdiActiveDocument;
            Editor ed = autoCadDoc.Editor;

            PromptPointOptions ppr = new PromptPointOptions("\nPick Feature point: ");

            PromptPointResult pprRes = ed.GetPoint(ppr);
            if (pprRes.Status != Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
            {
                feaPt = null;
                return;
            }

            Point3d ptWorld1 = pprRes.Value;
            feaPt = new pointSerial(ptWorld1.X, ptWorld1.Y); 
        }

        //update the point feature
        private void button19_Click(object sender, RoutedEventArgs e)
        {
            if (comboBox1.SelectedIndex < 0)
            {
                return;
            }

            if (listBox3.SelectedIndex < 0)
            {
                return;
            }

            if (string.IsNullOrEmpty(textFeaName.Text))
            {
                MessageBox.Show("Invalid Name", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            if (oSectSet.xsections[comboBox1.SelectedIndex].containsFeaturePoint(textFeaName.Text))
            {
                if (oSectSet.xsections[comboBox1.SelectedIndex].featurePointPosition(textFeaName.Text) != listBox3.SelectedIndex)
                {
                    MessageBox.Show("Name in use", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }
            }

            if (feaPt == null)
            {
                MessageBox.Show("No Point Specified", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            feaPt.name = textFeaName.Text;
            Document autoCadDoc = Application.DocumentManager.MdiActiveDocument;
            Database autoCadDb = autoCadDoc.Database;

            Transaction tr = autoCadDb.TransactionManager.StartTransaction();
            try
            {
                // A label whose handle no longer resolves, or that has been erased, is recreated
                // rather than edited.
                ObjectId mtextId = myUtilities.getIdfromHandle(oSectSet.xsections[comboBox1.SelectedIndex].featurePoints[listBox3.SelectedIndex].handle);
                if (mtextId == ObjectId.Null || !mtextId.IsValid || mtextId.IsErased || mtextId.IsEffectivelyErased)
                {
                    MText tempMtext = new MText();
                    tempMtext.Contents = feaPt.name.ToUpper();
                    Point3d ins = new Point3d(feaPt.X, feaPt.Y, 0);
                    tempMtext.Location = ins;
                    tempMtext.Attachment = Autodesk.AutoCAD.DatabaseServices.AttachmentPoint.MiddleCenter;

                    BlockTable autoCadBt = (BlockTable)tr.GetObject(autoCadDb.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord autoCadMs = (BlockTableRecord)tr.GetObject(autoCadBt[BlockTableRecord.ModelSpace], OpenMode.ForWrite);

                    if (!string.IsNullOrEmpty(oSectSet.Textlayer))//set the layer for the text
                    {
                        bool createTextLayer = true;
                        if (!layerList.Contains(oSectSet.Textlayer))
                        {
                            createTextLayer = myUtilities.CreateLayer(oSectSet.Textlayer, autoCadDb);
                        }
                        if (createTextLayer)
                        {
                            tempMtext.Layer = oSectSet.Textlayer;
                        }
                    }

                    mtextId = autoCadMs.AppendEntity(tempMtext);
                    tr.AddNewlyCreatedDBObject(tempMtext, true);

                    feaPt.handle = tempMtext.Handle.Value;
                }
                else
                {
                    // Only properties that differ are written to the existing label.
                    MText tempMtext = tr.GetObject(mtextId, OpenMode.ForWrite) as MText;
                    if (tempMtext.Contents != feaPt.name.ToUpper())
                    {
                        tempMtext.Contents = feaPt.name.ToUpper();
                    }
                    if (tempMtext.Location != new Point3d(feaPt.X, feaPt.Y, 0))
                    {
                        tempMtext.Location = new Point3d(feaPt.X, feaPt.Y, 0);
                    }
                    if (tempMtext.Attachment != Autodesk.AutoCAD.DatabaseServices.AttachmentPoint.MiddleCenter)
                    {
                        tempMtext.Attachment = Autodesk.AutoCAD.DatabaseServices.AttachmentPoint.MiddleCenter;
                    }
                    // feaPt may be a newly picked point with no handle, so it takes the handle of
                    // the entry it replaces.
                    feaPt.handle = oSectSet.xsections[comboBox1.SelectedIndex].featurePoints[listBox3.SelectedIndex].handle;
                }

                tr.Commit();
            }
            finally
            {
                if (tr != null)
                {
                    tr.Dispose();
                }
            }
            // The entry is replaced and listBox3 is rebound so that the list shows the new name.
            oSectSet.xsections[comboBox1.SelectedIndex].featurePoints[listBox3.SelectedIndex] = feaPt;
            listBox3.ItemsSource = null;
            listBox3.ItemsSource = oSectSet.xsections[comboBox1.SelectedIndex].featurePoints;
            autoCadDoc.Editor.Regen();
        }

        //delete the point feature
        private void button18_Click(object sender, RoutedEventArgs e)
        {
            if (comboBox1.SelectedIndex < 0)
            {
                return;
            }

            if (listBox3.SelectedIndex < 0)
            {
                return;
            }

            Document autoCadDoc = Application.DocumentManager.MdiActiveDocument;
            Database autoCadDb = autoCadDoc.Database;
            Transaction tr = autoCadDb.TransactionManager.StartTransaction();

            try
            {
                ObjectId mtextId = myUtilities.getIdfromHandle(oSectSet.xsections[comboBox1.SelectedIndex].featurePoints[listBox3.SelectedIndex].handle);
                if (mtextId != ObjectId.Null && mtextId.IsValid && !mtextId.IsErased && !mtextId.IsEffectivelyErased)
                {
                    MText tempMtext = tr.GetObject(mtextId, OpenMode.ForWrite) as MText;
                    tempMtext.Erase();
                }

                tr.Commit();
            }
            finally
            {
                if (tr != null)
                {
                    tr.Dispose();
                }
            }
            oSectSet.xsections[comboBox1.SelectedIndex].featurePoints.RemoveAt(listBox3.SelectedIndex);

            feaPt = null;
            textFeaName.Text = "";
            autoCadDoc.Editor.Regen();
        }

        /// <summary>
        /// feaPt becomes the listed point itself, not a copy. The update button then edits it in
        /// place, and the add button copies it first.
        /// </summary>
        private void listBox3_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (comboBox1.SelectedIndex < 0)
            {
                return;
            }

            if (listBox3.SelectedIndex < 0)
            {
                return;
            }

            feaPt = listBox3.SelectedItem as pointSerial;

            textFeaName.Text = (listBox3.SelectedItem as pointSerial).name;
        }

        /// <summary>
        /// Only the name is taken from the previous section's list, so the same feature can be
        /// named on this section with its own pick; the shared name links the two points into one
        /// feature line.
        /// </summary>
        private void listBox2_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if(listBox2.SelectedIndex < 0)
            {
                return;
            }

            textFeaName.Text = (listBox2.SelectedItem as pointSerial).name;
        }

        //finds a specific feapts in a list
        private featurePoints findNameFeaPts(string tname, List<featurePoints> search)
        {
            foreach (featurePoints fpt in search)
            {
                if (tname.ToUpper() == fpt.name.ToUpper())
                {
                    return fpt;
                }
            }

            return null;
        }

        /// <summary>
        /// Removes the highlight from any polylines still in poly before the window closes.
        /// </summary>
        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            checkBox1_Unchecked(this, null);
        }

        //cancel window
        private void button4_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }

        /// <summary>
        /// Layer button. The layer dialog gets the drawing's layers and the set's four output
        /// layers. On confirmation it sets the layers used for section polylines, the boundary,
        /// feature lines and labels; each is created when the output is made if it is not among the
        /// listed layers.
        /// </summary>
        private void button13_Click(object sender, RoutedEventArgs e)
        {
           
            Layers myUI = new Layers(layerList, new List<string>(new string[] { oSectSet.Tranlayer, oSectSet.Boundlayer, oSectSet.Featlayer, oSectSet.Textlayer }));
            
            if ((bool)!Application.ShowModalWindow(myUI))
            {
                return;
            }

            oSectSet.Tranlayer = myUI.sectLayer;
            oSectSet.Boundlayer = myUI.bndLayer;
            oSectSet.Featlayer = myUI.brkLayer;
            oSectSet.Textlayer = myUI.txtLayer;
            
        }

        private void tabControl1_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // SelectionChanged is a routed event that also bubbles up from the lists and combos
            // inside the tabs, so only changes raised by the tab control itself are handled.
            if (e.Source is TabControl)//ignore tab panels
            { 
                if(tabControl1.SelectedIndex == 1)//add station window
                {
                    // With no section selected, the exaggeration box is filled from the set's
                    // default; an unreadable default gives 5.
                    if (listBox1.SelectedIndex == -1)//only do this if we have a new entry, not an edit
                    {
                        double tempdouble;
                        if (double.TryParse(vertEx.Text, out tempdouble))
                        {
                            textvert.Text = tempdouble.ToString();
                        }
                        else
                        {
                            textvert.Text = "5";
                        }
                    }
                }
            }
        }

        //zoom top selected xsection polylines
        private void button21_Click(object sender, RoutedEventArgs e)
        {
            XSect selSect = comboBox1.SelectedItem as XSect;
            if (selSect == null)
            {
                return;
            }
            zoomToSection(selSect.pline);
        }

        //automatic data input
        private void button20_Click(object sender, RoutedEventArgs e)
        {
            // Hiding the window frees the drawing for the point and selection prompts.
            this.Hide();

            Document autoCadDoc = Application.DocumentManager.MdiActiveDocument;
            Editor ed = autoCadDoc.Editor;
            
            string station;
            double elev, verts;

            PromptStringOptions pStrr = new PromptStringOptions("\nEnter Station: ");
            // The current box values are offered as prompt defaults; unreadable numeric text gives
            // a default of 0.
            if (!string.IsNullOrEmpty(textStation.Text))
            {
                pStrr.DefaultValue = textStation.Text;
            }

            PromptResult pRes = ed.GetString(pStrr);
            if (pRes.Status == Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
            {
                station = pRes.StringResult;
            }
            else
            {
                // A cancelled prompt brings the hidden window back, with the set as it was.
                this.ShowDialog();
                return;
            }

            // The pick handlers are called directly and do not use their arguments. A cancelled
            // pick leaves the point null, which updateXSect then reports when the section is
            // added.
            this.button5_Click(this, null);

            PromptDoubleOptions pDblo = new PromptDoubleOptions("\nEnter Elevation: ");
            if (!string.IsNullOrEmpty(textElev.Text))
            {
                double tElev;
                double.TryParse(textElev.Text, out tElev);
                pDblo.DefaultValue = tElev;
            }

            PromptDoubleResult pDblRes = ed.GetDouble(pDblo);
            if (pDblRes.Status == Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
            {
                elev = pDblRes.Value;
            }
            else
            {
                this.ShowDialog();
                return;
            }

            this.button6_Click(this, null);

            pDblo = new PromptDoubleOptions("\nEnter Vertical Exaggeration: ");
            if (!string.IsNullOrEmpty(textvert.Text))
            {
                double tverts;
                double.TryParse(textvert.Text, out tverts);
                pDblo.DefaultValue = tverts;
            }

            pDblRes = ed.GetDouble(pDblo);
            if (pDblRes.Status == Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
            {
                verts = pDblRes.Value;
            }
            else
            {
                this.ShowDialog();
                return;
            }

            this.button7_Click(this, null);

            // The typed values reach the text boxes only after every prompt succeeds, so a cancel
            // part way through leaves the boxes as they were, although picks already made are
            // kept.
            textStation.Text = station;
            textElev.Text = elev.ToString();
            textvert.Text = verts.ToString();

            // Adding goes through the same validation as the add button, so a missing pick shows
            // its warning and adds nothing.
            this.button1_Click(this, null);
            this.ShowDialog();
        }
    }
}
