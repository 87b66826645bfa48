using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace alt
{
    /// <summary>
    /// One grid column of UserControl_view: caption, bound field, colours, format, alignment,
    /// width, kind ("CheckBox" or text) and visibility.
    /// </summary>
    public class Fejlec
    {
        public string megnev = "";
        public string adatbazisnev = "";
        public Color forecolor = Color.Empty;
        public Color backcolor = Color.Empty;
        public string formazas = "";
        public DataGridViewContentAlignment igazitas = DataGridViewContentAlignment.NotSet;
        public int meret = 0;
        public string adattip = "";
        public bool lathato = true;
    }

    /// <summary>
    /// A detail table of UserControl_view: its share of the width, its query (select, where part,
    /// detail relation field), the main table's relation column, its caption and its columns.
    /// </summary>
    public class Sql_par_detail
    {
        public byte Arany = 0;
        public string Dt_sql_script_datail1 = "";
        public string Dt_sql_script_w_datail1 = "";
        public string Dt_sql_script_d_relation1 = "";
        public string Dt_sql_script_m_relation1 = "";
        public string Dt_header_string = "";
        public List<Fejlec> Fejlec_v = new List<Fejlec>();
    }
}
