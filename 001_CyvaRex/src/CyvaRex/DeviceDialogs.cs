using System;
using System.Windows.Forms;

namespace CyvaRex
{
    public class ConfigureVideoForm : Form
    {
        public Button button2 = new Button(), button4 = new Button(), button5 = new Button(), button6 = new Button();
        public CheckBox checkBox1 = new CheckBox(), checkBox2 = new CheckBox(), checkBox3 = new CheckBox(), checkBox4 = new CheckBox();
        public ComboBox comboBox1 = new ComboBox(), comboBox2 = new ComboBox();
        public GroupBox groupBox1 = new GroupBox();
        public NumericUpDown numericUpDown1 = new NumericUpDown();
        public TrackBar trackBar1 = new TrackBar();
        public void UpdateQuality() { throw new NotImplementedException(); }
    }
    public class ConfigureTimeForm : Form
    {
        public Button button4 = new Button(), button6 = new Button();
        public CheckBox checkBox1 = new CheckBox();
        public ComboBox comboBox1 = new ComboBox();
        public NumericUpDown numericUpDown1 = new NumericUpDown(), numericUpDown2 = new NumericUpDown(), numericUpDown3 = new NumericUpDown(), numericUpDown4 = new NumericUpDown(), numericUpDown5 = new NumericUpDown(), numericUpDown6 = new NumericUpDown();
        public RadioButton radioButton1 = new RadioButton(), radioButton2 = new RadioButton();
        public void SetTimeFormat() { throw new NotImplementedException(); }
        public void SetTime(int hour, int minute, int second, int year, int month, int day) { throw new NotImplementedException(); }
        public void checkBox1_CheckedChanged(object sender, EventArgs e) { throw new NotImplementedException(); }
    }
    public class ConfigureVideo2Form : Form
    {
        public CheckBox checkBox1 = new CheckBox(), checkBox2 = new CheckBox(), checkBox3 = new CheckBox(), checkBox4 = new CheckBox(), checkBox5 = new CheckBox(), checkBox6 = new CheckBox(), checkBox7 = new CheckBox(), checkBox8 = new CheckBox(), checkBox9 = new CheckBox(), checkBox10 = new CheckBox(), checkBox11 = new CheckBox();
        public NumericUpDown numericUpDown1 = new NumericUpDown(), numericUpDown2 = new NumericUpDown(), numericUpDown3 = new NumericUpDown(), numericUpDown4 = new NumericUpDown(), numericUpDown5 = new NumericUpDown(), numericUpDown6 = new NumericUpDown(), numericUpDown7 = new NumericUpDown(), numericUpDown8 = new NumericUpDown(), numericUpDown9 = new NumericUpDown(), numericUpDown10 = new NumericUpDown();
        public GroupBox groupBox5 = new GroupBox();
        public void checkBox1_CheckedChanged(object sender, EventArgs e) { throw new NotImplementedException(); }
        public void checkBox2_CheckedChanged(object sender, EventArgs e) { throw new NotImplementedException(); }
        public void checkBox3_CheckedChanged(object sender, EventArgs e) { throw new NotImplementedException(); }
        public void checkBox4_CheckedChanged(object sender, EventArgs e) { throw new NotImplementedException(); }
        public void checkBox5_CheckedChanged(object sender, EventArgs e) { throw new NotImplementedException(); }
        public void checkBox6_CheckedChanged(object sender, EventArgs e) { throw new NotImplementedException(); }
        public void checkBox7_CheckedChanged(object sender, EventArgs e) { throw new NotImplementedException(); }
        public void checkBox8_CheckedChanged(object sender, EventArgs e) { throw new NotImplementedException(); }
        public void checkBox9_CheckedChanged(object sender, EventArgs e) { throw new NotImplementedException(); }
    }
}
