/*
 * Log window whose multiline text box is exposed as m_txtOutputBox so other code can write log
 * text to it.
 */
using System;
using System.Windows.Forms;

namespace GALRIRIX.WBI.Base
{
    public partial class LogWindow : Form
    {
        public TextBox m_txtOutputBox;

        public LogWindow()
        {
            InitializeComponent();
            m_txtOutputBox = txtlogOutput;
        }

        private void txtlogOutput_TextChanged(object sender, EventArgs e)
        {
        }
    }
}
