/*
 * Lets the user choose four layer names from one shared list of layers. The constructor fills four
 * combo boxes from that list and may preselect them from a defaults list. The OK handler copies
 * the chosen texts into four public fields and closes with a true result. Callers should read
 * those fields only after the dialog reports true, because the cancel handler leaves them unset.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;


namespace Xsect2Surf
{
    /// <summary>
    /// Interaction logic for Layers.xaml
    /// </summary>
    public partial class Layers : Window
    {

        List<string> layerList;
        List<string> defaults;
        public string sectLayer;
        public string bndLayer;
        public string brkLayer;
        public string txtLayer;

        public Layers(List<string> tList, List<string> tDefault)
        {
            InitializeComponent();
            defaults = tDefault;
            layerList = tList;

            // All four combo boxes use the same list instance as their items source.
            cboTransLayer.ItemsSource = cboBoundLayer.ItemsSource = cboFeatLayer.ItemsSource = cboTextLayer.ItemsSource = layerList;

            // Defaults apply only when at least four entries exist, in the order section,
            // boundary, feature, text; a null or empty entry clears that box's selection instead.
            if (defaults != null && defaults.Count > 3)
            {
                if (!string.IsNullOrEmpty(defaults[0]))
                {
                    cboTransLayer.Text = defaults[0];
                    
                }
                else {cboTransLayer.SelectedIndex = -1;}
                if (!string.IsNullOrEmpty(defaults[1]))
                {
                    cboBoundLayer.Text = defaults[1];
                    
                }
                else {cboBoundLayer.SelectedIndex = -1;}
                if (!string.IsNullOrEmpty(defaults[2]))
                {
                    cboFeatLayer.Text = defaults[2];
                   
                }
                else {cboFeatLayer.SelectedIndex = -1;}
                if (!string.IsNullOrEmpty(defaults[3]))
                {
                    cboTextLayer.Text = defaults[3];

                }
                else { cboTextLayer.SelectedIndex = -1; }





            }


        }

        private void button1_Click(object sender, RoutedEventArgs e)
        {
            // Each field takes the box's Text rather than its selected item, so it holds whatever
            // the box shows.
            sectLayer = cboTransLayer.Text;
            bndLayer = cboBoundLayer.Text;
            brkLayer = cboFeatLayer.Text;
            txtLayer = cboTextLayer.Text;


            DialogResult = true;
        }

        private void button2_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
        }
    }
}
