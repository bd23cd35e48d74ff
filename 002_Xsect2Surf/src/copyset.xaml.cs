/*
 * Duplicates an existing cross-section set under a new name. The constructor lists the caller's
 * collection in a combo box and may preselect one set. The OK handler deep-copies the chosen set,
 * gives it a new Guid and name, and adds it to that same collection, so the caller sees the new
 * set through its own reference.
 */
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;


namespace Xsect2Surf
{
    /// <summary>
    /// Interaction logic for copyset.xaml
    /// </summary>
    public partial class CopySet : Window
    {

        ObservableCollection<XSectionSet> xSectSets;


        public CopySet(ObservableCollection<XSectionSet> tSets, int index)
        {
            InitializeComponent();

            xSectSets = tSets;

            comboBox1.ItemsSource = xSectSets;

            // An index of -1 clears the selection, while lower values leave the combo box as it
            // is.
            if (xSectSets.Count >= index && index > -2)
            {
                comboBox1.SelectedIndex = index;
            }


        }

        private void button1_Click(object sender, RoutedEventArgs e)
        {
            if (comboBox1.SelectedIndex < 0)
            {
                MessageBox.Show("No Set Selected", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            if (string.IsNullOrEmpty(textBox1.Text))
            {
                MessageBox.Show("No Set name specified", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            XSectionSet tSet = xSectSets[comboBox1.SelectedIndex].Clone() as XSectionSet;

            // Clone copies the Guid too, so the copy gets a fresh one here to keep it distinct
            // from its source.
            tSet.xGuid = System.Guid.NewGuid();
            tSet.name = textBox1.Text;


            xSectSets.Add(tSet);


            DialogResult = true;

        }

        private void button2_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
        }
    }
}
