using System.Windows.Forms;

namespace CyvaRex
{
    public class ApplicationPreferencesForm : Form
    {
        public TextBox textBox1 = new TextBox();
        public CheckBox checkBox1 = new CheckBox(), checkBox2 = new CheckBox(), checkBox3 = new CheckBox(), checkBox4 = new CheckBox(), checkBox5 = new CheckBox();
        public RadioButton radioButton1 = new RadioButton(), radioButton2 = new RadioButton(), radioButton3 = new RadioButton(), radioButton4 = new RadioButton(), radioButton5 = new RadioButton();
    }
    public class ImagePropertiesForm : Form
    {
        public TextBox textBox1 = new TextBox(), textBox2 = new TextBox(), textBox3 = new TextBox(), textBox4 = new TextBox(), textBox5 = new TextBox();
    }
}
