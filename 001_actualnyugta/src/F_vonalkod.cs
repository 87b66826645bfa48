using System;
using System.Data;
using System.Windows.Forms;

namespace actual_nyugta
{
    /// <summary>
    /// Lists the articles that share a scanned barcode (article number, name, barcode, price);
    /// dt_micra.get_nyugta_cikk shows it and treats the barcode as not found.
    /// </summary>
    public partial class F_vonalkod : Form
    {
        public F_vonalkod(DataTable dt)
        {
            InitializeComponent();
            foreach (DataRow r in dt.Rows)
                dataGridView1.Rows.Add(r.ItemArray[1], r.ItemArray[2], r.ItemArray[3], r.ItemArray[6]);
        }
    }
}
