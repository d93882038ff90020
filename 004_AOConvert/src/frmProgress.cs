using System;
using System.Windows.Forms;

namespace AOConvert
{
    /// <summary>
    /// Progress window that AOConvertMain shows during StartConversion: the table bar, the record
    /// bar, the table being upgraded and the record count. Cancel raises
    /// AOConvertMain.gb_cancelpressed, which the transfer loops read.
    /// </summary>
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
