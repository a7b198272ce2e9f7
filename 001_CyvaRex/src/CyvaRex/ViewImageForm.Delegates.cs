/*
 * Adds a private delegate type to the form, taking one object argument and returning nothing.
 */
using System;
using System.Windows.Forms;

using CyvaRex.Properties;

namespace CyvaRex
{
    public partial class ViewImageForm : Form
    {
        private delegate void GeneralDelegate(Object state);
    }
}
