/*
 * Shows two public progress bars and two labels that callers update; Cancel only sets
 * AOConvertMain.gb_cancelpressed and closes nothing.
 */
using System;
using System.Windows.Forms;

namespace AOConvert
{
    public partial class frmProgress : Form
    {
        public frmProgress()
        {
            InitializeComponent();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            AOConvertMain.gb_cancelpressed = true;
        }
    }
}
