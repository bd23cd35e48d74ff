/*
 * Modal WPF dialog for entering a set name, prefilled from the constructor argument; OK copies
 * non-empty text into setName and closes with DialogResult true, while Cancel closes with false
 * and leaves setName unchanged.
 */
using System.Windows;
using System.Windows.Controls;
namespace Xsect2Surf
{
    /// <summary>
    /// Interaction logic for NewSet.xaml
    /// </summary>
    public partial class NewSet : Window
    {
        public string setName { get; set; }

        public NewSet(string tsetname)
        {
            InitializeComponent();
            setName = tsetname;
            this.textBox1.Text = this.setName;
        }

        private void button1_Click(object sender, RoutedEventArgs e)
        {
            if (string.IsNullOrEmpty(this.textBox1.Text))
            {
                MessageBox.Show("Invalid Name", "Warning", MessageBoxButton.OK, 
                    MessageBoxImage.Exclamation);
                // Returning without setting DialogResult keeps the dialog open for another try.
                return;
            }
            else
            {
                this.setName = this.textBox1.Text;
                this.DialogResult = true;
            }
        }

        private void button2_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
        }
    }
}
