/*
 * Shows a database table in a main grid and, below it, up to three detail grids that are refilled
 * through OLE DB whenever the selected main row changes. The host sets the connection string, the
 * main query, the column list in Fejlec_m and the three Sql_par_detail objects, then calls Frissit
 * with eloszor true once to build the columns and load, and with false later to reload while
 * keeping the selection. Row clicks, key releases, sorting and Keres all lead to
 * Sql_detail_osszerak, which reads the relation value from the chosen row and hands per-detail
 * queries to Frissit_d. Layout is kept as percentages: Arany is the main panel's share of the
 * height and each detail's Arany its share of the width, and Meretez turns them into pixels on
 * resize and after every splitter drag.
 */
using System;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Data.OleDb;
using System.Collections.Generic;

namespace alt
{
    public partial class UserControl_view : UserControl
    {

        #region Property
        /// <summary>
        /// The value is copied into oleDbConnection1 only in the constructor and in Load, so it has
        /// to be set before the control loads to take effect.
        /// </summary>
        string dt_connection_string_m;
        public string dt_connection_string
        {
            set { dt_connection_string_m = value; }
            get { return dt_connection_string_m; }
        }
        /// <summary>
        /// Main query text, read again on every Frissit call; the column layout, however, is
        /// rebuilt only when Frissit runs with eloszor true.
        /// </summary>
        string dt_sql_script_m;
        public string Dt_sql_script_m
        {
            set { dt_sql_script_m = value; }
            get { return dt_sql_script_m; }
        }

        /// <summary>
        /// Percentage of the control's height given to the main panel. Meretez reads it, the
        /// splitter1 handlers rewrite it, and the value 100 stops Sql_detail_osszerak from loading
        /// any detail.
        /// </summary>
        byte arany=1;
        /// <summary>
        /// Főtábla százalékos aránya a teljes aljával szemben!
        /// </summary>
        public byte Arany
        {
            get { return arany; }
            set { arany = value; }
        }

        /// <summary>
        /// Besides showing or hiding the footer panel, this flag tells Meretez whether to leave
        /// room for that footer under the main grid.
        /// </summary>
        bool kiemeles=false;
        public bool Kiemeles
        {
            get { return kiemeles; }
            set { kiemeles = value; panel1_also.Visible=value; }
        }

        /// <summary>
        /// The initial value is not pushed to l_kiemel; the label keeps its designer text until the
        /// property is set.
        /// </summary>
        string kiemeles_label="Kiemelés:";
        public string Kiemeles_label
        {
            get { return kiemeles_label; }
            set { kiemeles_label = value; l_kiemel.Text = value; }
        }

        string kiemeles_textbox = "";
        public string Kiemeles_textbox
        {
            get { return kiemeles_textbox; }
            set { kiemeles_textbox = value; textBox_kiemel.Text= value; }
        }

        /// <summary>
        /// Name of a main-grid column whose value Sql_detail_osszerak copies into textBox_kiemel on
        /// each row change; an empty string turns that copy off.
        /// </summary>
        string kiemeles_mezonev = "";
        public string Kiemeles_mezonev
        {
            get { return kiemeles_mezonev; }
            set { kiemeles_mezonev = value; }
        }

        #endregion

        #region Változó
        /// <summary>
        /// Column definitions for the main grid. Fill this before calling Frissit(…, true), because
        /// that call rebuilds the columns from this list only and automatic column generation is
        /// turned off.
        /// </summary>
        public List<Fejlec> Fejlec_m = new List<Fejlec>();
        ColorSettings alt_c;
        private OleDbConnection oleDbConnection1;
        private OleDbDataAdapter ad_t;
        private OleDbDataAdapter ad_tf;
        private OleDbDataAdapter ad_eloref;
        private OleDbDataAdapter ad_rendelt;
        private DataTable dt;
        private DataTable dt_tf;
        private DataTable dt_eloref;
        private DataTable dt_rendelt;
        /// <summary>
        /// Settings for the three detail grids: 1 feeds dataGridView_termekf, 2
        /// dataGridView_elorefoglalt and 3 dataGridView_rendelt. Each object's Arany is its width
        /// percentage, and 0 switches that detail off.
        /// </summary>
        public Sql_par_detail sql_par_detail1;
        public Sql_par_detail sql_par_detail2;
        public Sql_par_detail sql_par_detail3;
        /// <summary>
        /// Relation values last read from the main row. They keep their value between calls and are
        /// bound as the query parameter in Frissit_d.
        /// </summary>
        private object rele_dt1;
        private object rele_dt2;
        private object rele_dt3;
        #endregion

        #region Konstruktor
        public UserControl_view(ColorSettings alt_c_)
        {
            alt_c = alt_c_;
            InitializeComponent();
            // Runs after InitializeComponent, so the child controls already exist when the colour
            // settings are applied to this control.
            alt_c.xml_kezelo_.Control_szinek_bealit(this);
            oleDbConnection1 = new System.Data.OleDb.OleDbConnection();
            dt = new System.Data.DataTable();
            dt_tf = new System.Data.DataTable();
            dt_eloref = new System.Data.DataTable();
            dt_rendelt = new System.Data.DataTable();
            ad_t= new System.Data.OleDb.OleDbDataAdapter();
            ad_tf = new System.Data.OleDb.OleDbDataAdapter();
            ad_eloref = new System.Data.OleDb.OleDbDataAdapter();
            ad_rendelt = new System.Data.OleDb.OleDbDataAdapter();
            sql_par_detail1 = new Sql_par_detail();
            sql_par_detail2 = new Sql_par_detail();
            sql_par_detail3 = new Sql_par_detail();
            // At this point the field has not been assigned yet; the string set through the
            // property is copied in again in Load.
            oleDbConnection1.ConnectionString = dt_connection_string_m;
        }
        #endregion

        private void UserControl_view_Load(object sender, EventArgs e)
        {
            oleDbConnection1.ConnectionString = dt_connection_string_m;
        }

        #region Sql műveletek
        /// <summary>
        /// Each non-empty query text refills its own table and grid; an empty text leaves that grid
        /// showing its previous rows. An exception in one query skips the remaining ones and is
        /// reported through hiba_ir.
        /// </summary>
        void Frissit_d(string id, string ssql_dt1, string ssql_dt2, string ssql_dt3)
        {
            // The connection is opened only when closed and is left open for later calls. This
            // line is outside the try, so an open failure is not caught here and goes to the
            // caller.
            if (oleDbConnection1.State == ConnectionState.Closed) oleDbConnection1.Open();
            try
            {
                ///Termékfajta
                if (ssql_dt1 != "")
                {
                    // A new command per call keeps the parameter collection at exactly one value;
                    // reusing the old command would add one more parameter on every refresh.
                    OleDbCommand ccommand_tf = new System.Data.OleDb.OleDbCommand();
                    ad_tf.SelectCommand = ccommand_tf;
                    ad_tf.SelectCommand.CommandText = ssql_dt1;
                    // OLE DB binds parameters by position, so this single value fills the one "?"
                    // that Sql_detail_osszerak appends to the query text. A null relation value is
                    // sent as DBNull.
                    ad_tf.SelectCommand.Parameters.AddWithValue("@rele", rele_dt1 ?? DBNull.Value);
                    ad_tf.SelectCommand.Connection = oleDbConnection1;
                    // Fill adds to any rows already in the table, so clearing first leaves only
                    // the current main row's details.
                    dt_tf.Clear();
                    ad_tf.Fill(dt_tf);
                    dataGridView_termekf.DataSource = dt_tf.DefaultView;
                }
                ///Előrefoglalt
                if (ssql_dt2 != "")
                {
                    OleDbCommand ccommand_eloref = new System.Data.OleDb.OleDbCommand();
                    ad_eloref.SelectCommand = ccommand_eloref;
                    ad_eloref.SelectCommand.CommandText = ssql_dt2;
                    ad_eloref.SelectCommand.Parameters.AddWithValue("@rele", rele_dt2 ?? DBNull.Value);
                    ad_eloref.SelectCommand.Connection = oleDbConnection1;
                    dt_eloref.Clear();
                    ad_eloref.Fill(dt_eloref);
                    dataGridView_elorefoglalt.DataSource = dt_eloref.DefaultView;
                }
                ///Rendelt
                if (ssql_dt3 != "")
                {
                    OleDbCommand ccommand_rendelt = new System.Data.OleDb.OleDbCommand();
                    ad_rendelt.SelectCommand = ccommand_rendelt;
                    ad_rendelt.SelectCommand.CommandText = ssql_dt3;
                    ad_rendelt.SelectCommand.Parameters.AddWithValue("@rele", rele_dt3 ?? DBNull.Value);
                    ad_rendelt.SelectCommand.Connection = oleDbConnection1;
                    dt_rendelt.Clear();
                    ad_rendelt.Fill(dt_rendelt);
                    dataGridView_rendelt.DataSource = dt_rendelt.DefaultView;
                }
            }
            catch (Exception ez)
            {
                alt_c.hiba_ir("Hiba az adatbázis tábla frissitése során! " + ez.Message);
            }
        }

        /// <summary>
        /// Rebuilds the detail queries for main-grid row id and refreshes the grids. Nothing
        /// happens when the main grid is empty or Arany is 100. A detail whose Arany is 0 keeps an
        /// empty query text, so Frissit_d skips it.
        /// </summary>
        private void Sql_detail_osszerak(int id)
        {
            string ssql_dt1 = "";
            string ssql_dt2 = "";
            string ssql_dt3 = "";
            if (dataGridView_mt.Rows.Count > 0)
            {
                if (arany != 100)
                {
                    if (sql_par_detail1.Arany > 0)
                    {
                        // The cell is looked up by column name. This works because the column
                        // builders set Name to the database field name, so the relation field must
                        // be one of the Fejlec_m columns (it may be hidden).
                        rele_dt1 = dataGridView_mt.Rows[id].Cells[sql_par_detail1.Dt_sql_script_m_relation1].Value;
                        // The three text pieces are joined and followed by "=?", so the relation
                        // field is compared with the single positional parameter that Frissit_d
                        // binds.
                        ssql_dt1 = sql_par_detail1.Dt_sql_script_datail1 + sql_par_detail1.Dt_sql_script_w_datail1 + sql_par_detail1.Dt_sql_script_d_relation1 + "=?";
                    };
                    if (sql_par_detail3.Arany > 0)
                    {
                        rele_dt3 = dataGridView_mt.Rows[id].Cells[sql_par_detail3.Dt_sql_script_m_relation1].Value;
                        ssql_dt3 = sql_par_detail3.Dt_sql_script_datail1 + sql_par_detail3.Dt_sql_script_w_datail1 + sql_par_detail3.Dt_sql_script_d_relation1 + "=?";
                    };
                    if (sql_par_detail2.Arany > 0)
                    {
                        rele_dt2 = dataGridView_mt.Rows[id].Cells[sql_par_detail2.Dt_sql_script_m_relation1].Value;
                        ssql_dt2 = sql_par_detail2.Dt_sql_script_datail1 + sql_par_detail2.Dt_sql_script_w_datail1 + sql_par_detail2.Dt_sql_script_d_relation1 + "=?";
                    };
                    if (kiemeles_mezonev != "")
                        textBox_kiemel.Text = dataGridView_mt.Rows[id].Cells[kiemeles_mezonev].Value.ToString();
                    Frissit_d(id.ToString(), ssql_dt1, ssql_dt2, ssql_dt3);
                };
            };
        }

        /// <summary>
        /// With eloszor true, this builds every column, loads the table and shows details for the
        /// first row. With false, it reloads the same query and restores the previously selected
        /// cell. The record count label is updated in both cases.
        /// </summary>
        public void Frissit(int id, bool eloszor)
        {
            // The invariant culture keeps formatting and comparisons in the table independent of
            // the machine's regional settings.
            dt.Locale = System.Globalization.CultureInfo.InvariantCulture;
            OleDbCommand ccommand_t = new System.Data.OleDb.OleDbCommand();
            // When the grid has no current cell, the fallback selection is the first row, second
            // column.
            int sor_index = 0;
            int oszlop_index = 1;
            try
            {
                if (oleDbConnection1.State == ConnectionState.Closed) oleDbConnection1.Open();
                ad_t.SelectCommand = ccommand_t;
                ad_t.SelectCommand.CommandText = dt_sql_script_m;
                ad_t.SelectCommand.Connection = oleDbConnection1;
                try
                {
                    if (eloszor)
                    {
                        dt.Clear();
                        // With automatic generation off, only the columns built from Fejlec_m
                        // appear, bound by DataPropertyName.
                        dataGridView_mt.AutoGenerateColumns = false;
                        ad_t.Fill(dt);
                        // Whatever id the caller passed, a first load shows details for row 0.
                        id = 0;
                        dataGridView_mt.DataSource = dt.DefaultView;
                        dataGridView_mt.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None;
                        dataGridView_mt.AllowUserToResizeColumns = true;
                        // Undocking leaves the grid's size entirely to Meretez.
                        dataGridView_mt.Dock = DockStyle.None;
                        dataGridView_termekf.AutoGenerateColumns = false;
                        // The columns are sized to their contents once, then switched back to
                        // manual sizing so the user can resize them.
                        dataGridView_termekf.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells;
                        dataGridView_termekf.AutoResizeColumns();
                        dataGridView_termekf.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None;
                        dataGridView_termekf.AllowUserToResizeColumns = true;
                        dataGridView_elorefoglalt.AutoGenerateColumns = false;
                        dataGridView_rendelt.AutoGenerateColumns = false;
                        label1.Text = sql_par_detail1.Dt_header_string;
                        label2.Text = sql_par_detail2.Dt_header_string;
                        label3.Text = sql_par_detail3.Dt_header_string;
                        // Swaps the count label's fore and back colours to highlight it. This runs
                        // only on the first-load path, so a second first load swaps them back.
                        Color szin = l_osszrekszam.ForeColor;
                        l_osszrekszam.ForeColor = l_osszrekszam.BackColor;
                        l_osszrekszam.BackColor = szin;
                        // This order matters. The main columns must exist before
                        // Sql_detail_osszerak reads cells by name, and the detail columns are built
                        // after it.
                        Fejlec_megnev_dt(true);
                        Sql_detail_osszerak(id);
                        Fejlec_megnev_dt(false);
                        dataGridView_mt.AutoResizeColumnHeadersHeight();
                        dataGridView_elorefoglalt.AutoResizeColumnHeadersHeight();
                        dataGridView_rendelt.AutoResizeColumnHeadersHeight();
                        dataGridView_termekf.AutoResizeColumnHeadersHeight();
                        dataGridView_mt.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders);
                        Meretez();
                    }
                    else
                    {
                        // The selection is read before the reload, because Fill rebinds the rows
                        // and the grid's current cell may move.
                        if (dataGridView_mt.CurrentCell != null)
                        {
                            oszlop_index = dataGridView_mt.CurrentCell.ColumnIndex;
                            sor_index = dataGridView_mt.Rows.IndexOf(dataGridView_mt.CurrentRow);
                        }
                        else
                        {
                            sor_index = 0;
                            oszlop_index = 1;
                        };
                        dt.Clear();
                        ad_t.Fill(dt);
                        // If the reloaded table has fewer rows than the saved index, selection
                        // falls back to the first row.
                        if (dataGridView_mt.Rows.Count <= sor_index) sor_index = 0;
                        dataGridView_mt.Rows[sor_index].Cells[oszlop_index].Selected = true;
                        Sql_detail_osszerak(sor_index);
                    };
                    l_osszrekszam.Text = dataGridView_mt.RowCount.ToString();
                }
                catch (Exception ez)
                {
                    // The inner handler reports failures while filling or updating the grids; the
                    // outer one below reports failures while opening the connection.
                    alt_c.hiba_ir("Hiba a adatbázis tábla frisitése során! " + ez.Message);
                }
            }
            catch (Exception ex)
            {
                alt_c.hiba_ir("Hiba az adatbázis megnyitása során! " + ex.Message);
            }
        }
        #endregion

        #region Fejléc

        /// <summary>
        /// Configures a text column from one Fejlec entry. Name and DataPropertyName are both set
        /// to the database field name, so cells can be addressed by that name and bound to the same
        /// field.
        /// </summary>
        private DataGridViewTextBoxColumn Fejlec_megnev_tipTXB(Fejlec Fejl, DataGridViewTextBoxColumn column_dtg)
        {
            column_dtg.HeaderText = Fejl.megnev;
            column_dtg.Name = Fejl.adatbazisnev;
            column_dtg.DataPropertyName = Fejl.adatbazisnev;
            // The back colour is applied only together with a non-empty fore colour; a Fejlec with
            // only a back colour gets neither.
            if (!Fejl.forecolor.IsEmpty)
            {
                column_dtg.DefaultCellStyle.ForeColor = Fejl.forecolor;
                column_dtg.DefaultCellStyle.BackColor = Fejl.backcolor;
            };
            // A format string also forces right alignment, and the next line then ignores
            // igazitas, so the format always decides alignment.
            if (Fejl.formazas != "")
            {
                column_dtg.DefaultCellStyle.Format =  Fejl.formazas;
                column_dtg.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            };
            if ((Fejl.igazitas != DataGridViewContentAlignment.NotSet) && (Fejl.formazas == ""))  column_dtg.DefaultCellStyle.Alignment = Fejl.igazitas;
            // A width of 0 keeps the grid's default column width.
            if (Fejl.meret != 0)                column_dtg.Width = Fejl.meret;
            return (column_dtg);
        }

        /// <summary>
        /// Same rules as Fejlec_megnev_tipTXB, applied to a check box column.
        /// </summary>
        private DataGridViewCheckBoxColumn Fejlec_megnev_tipBIT(Fejlec Fejl, DataGridViewCheckBoxColumn column_dtg)
        {
            column_dtg.HeaderText = Fejl.megnev;
            column_dtg.Name = Fejl.adatbazisnev;
            column_dtg.DataPropertyName = Fejl.adatbazisnev;
            if (!Fejl.forecolor.IsEmpty)
            {
                column_dtg.DefaultCellStyle.ForeColor = Fejl.forecolor;
                column_dtg.DefaultCellStyle.BackColor = Fejl.backcolor;
            };
            if (Fejl.formazas != "")
            {
                column_dtg.DefaultCellStyle.Format =  Fejl.formazas;
                column_dtg.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            };
            if ((Fejl.igazitas != DataGridViewContentAlignment.NotSet) && (Fejl.formazas == "")) column_dtg.DefaultCellStyle.Alignment = Fejl.igazitas;
            if (Fejl.meret != 0)                column_dtg.Width = Fejl.meret;
            return (column_dtg);
        }

        /// <summary>
        /// With foal true, rebuilds the main grid's columns from Fejlec_m. Otherwise it rebuilds
        /// each active detail grid from its own Fejlec_v list and disables splitters next to
        /// switched-off details. Existing columns are cleared first, so repeated calls do not
        /// duplicate them.
        /// </summary>
        void Fejlec_megnev_dt(bool foal)
        {
            string adattip = "";
            if (foal)
            {
                dataGridView_mt.Columns.Clear();
                for (int j = 0; Fejlec_m.Count() > j; j++)
                {
                    adattip = Fejlec_m[j].adattip;
                    // Only the exact text "CheckBox" gives a check box column; any other adattip,
                    // including empty, gives a text column.
                    if (adattip == "CheckBox")
                    {
                        DataGridViewCheckBoxColumn column_dtg = new DataGridViewCheckBoxColumn();
                        dataGridView_mt.Columns.Add(Fejlec_megnev_tipBIT(Fejlec_m[j] , column_dtg));
                    }
                    else
                    {
                        DataGridViewTextBoxColumn NCol = new DataGridViewTextBoxColumn();
                        dataGridView_mt.Columns.Add(Fejlec_megnev_tipTXB(Fejlec_m[j] , NCol));
                    };
                    // Visibility is set by name here, but by position in the detail loops below,
                    // where column j is the one just added.
                    dataGridView_mt.Columns[Fejlec_m[j].adatbazisnev].Visible = Fejlec_m[j].lathato;
                };
            }
            else
            {
                if (arany > 0)
                {
                    if (sql_par_detail1.Arany > 0)
                    {
                        dataGridView_termekf.Columns.Clear();
                        for (int j = 0; sql_par_detail1.Fejlec_v.Count() > j; j++)
                        {
                            adattip = sql_par_detail1.Fejlec_v[j].adattip;
                            if (adattip == "CheckBox")
                            {
                                DataGridViewCheckBoxColumn column_dtg = new DataGridViewCheckBoxColumn();
                                dataGridView_termekf.Columns.Add(Fejlec_megnev_tipBIT(sql_par_detail1.Fejlec_v[j] , column_dtg));
                            }
                            else
                            {
                                DataGridViewTextBoxColumn NCol = new DataGridViewTextBoxColumn();
                                dataGridView_termekf.Columns.Add(Fejlec_megnev_tipTXB(sql_par_detail1.Fejlec_v[j] , NCol));
                            };
                            dataGridView_termekf.Columns[j].Visible = sql_par_detail1.Fejlec_v[j].lathato;
                        };
                    }
                    else { splitter_tf.Enabled = false; };
                    if (sql_par_detail3.Arany > 0)
                    {
                        dataGridView_rendelt.Columns.Clear();
                        for (int j = 0; sql_par_detail3.Fejlec_v.Count() > j; j++)
                        {
                            adattip = sql_par_detail3.Fejlec_v[j].adattip;
                            if (adattip == "CheckBox")
                            {
                                DataGridViewCheckBoxColumn column_dtg = new DataGridViewCheckBoxColumn();
                                dataGridView_rendelt.Columns.Add(Fejlec_megnev_tipBIT(sql_par_detail3.Fejlec_v[j] , column_dtg));
                            }
                            else
                            {
                                DataGridViewTextBoxColumn NCol = new DataGridViewTextBoxColumn();
                                dataGridView_rendelt.Columns.Add(Fejlec_megnev_tipTXB(sql_par_detail3.Fejlec_v[j] , NCol));
                            };
                            dataGridView_rendelt.Columns[j].Visible = sql_par_detail3.Fejlec_v[j].lathato;
                        };
                    };
                    if (sql_par_detail2.Arany > 0)
                    {
                        dataGridView_elorefoglalt.Columns.Clear();
                        for (int j = 0; sql_par_detail2.Fejlec_v.Count() > j; j++)
                        {
                            adattip = sql_par_detail2.Fejlec_v[j].adattip;
                            if (adattip == "CheckBox")
                            {
                                DataGridViewCheckBoxColumn column_dtg = new DataGridViewCheckBoxColumn();
                                dataGridView_elorefoglalt.Columns.Add(Fejlec_megnev_tipBIT(sql_par_detail2.Fejlec_v[j] , column_dtg));
                            }
                            else
                            {
                                DataGridViewTextBoxColumn NCol = new DataGridViewTextBoxColumn();
                                dataGridView_elorefoglalt.Columns.Add(Fejlec_megnev_tipTXB(sql_par_detail2.Fejlec_v[j] , NCol));
                            };
                            dataGridView_elorefoglalt.Columns[j].Visible = sql_par_detail2.Fejlec_v[j].lathato;
                        };
                    }
                    else {if (sql_par_detail1.Arany == 0 & sql_par_detail2.Arany ==0) splitter_eleref.Enabled = false; };

                };
            };
        }
        #endregion

        #region Keresés, események
        /// <summary>
        /// Finds the first row whose value in the currently sorted column contains s, ignoring
        /// case, then scrolls to it, selects it and loads its details. For example, s "ab" matches
        /// a cell "XABY". Without a sorted column, a message is written instead.
        /// </summary>
        public void Keres(string s)
        {
            string cella = "";
            if (dataGridView_mt.SortedColumn != null)
            {
                for (int j = 0; dataGridView_mt.RowCount > j; j++)
                {
                    cella = dataGridView_mt.Rows[j].Cells[dataGridView_mt.SortedColumn.Index].Value.ToString().ToUpper();
                    s = s.ToUpper();
                    if (cella.Contains(s))
                    {
                        // When the sorted column is hidden, this test fails for every row, so
                        // nothing is selected and no message appears.
                        if (dataGridView_mt.Columns[dataGridView_mt.SortedColumn.Index].Visible)
                        {
                            dataGridView_mt.FirstDisplayedCell = dataGridView_mt[dataGridView_mt.SortedColumn.Index, j];
                            dataGridView_mt.Rows[j].Cells[dataGridView_mt.SortedColumn.Index].Selected = true;
                            // Calling the click handler directly reloads the detail grids for the
                            // found row, as a mouse click would.
                            DataGridViewCellEventArgs cell_e = new DataGridViewCellEventArgs(dataGridView_mt.SortedColumn.Index, j);
                            dataGridView_mt_CellClick(this, cell_e);
                            break;
                        };
                    };
                };
            }
            else alt_c.hiba_ir("Nincs rendezettség kijelőlve. Az oszlop fejlécre kattintva lehet rendezni a táblát!");
        }

        private void dataGridView_mt_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // A negative row index means the header row was clicked, which has no details.
            if (!(e.RowIndex < 0)) Sql_detail_osszerak(e.RowIndex);
        }

        /// <summary>
        /// The designer wires this to KeyUp, so by the time the key is released the grid has
        /// already moved its current row, for example after an arrow key.
        /// </summary>
        private void dataGridView_mt_KeyDown(object sender, KeyEventArgs e)
        {
            if (dataGridView_mt.CurrentRow == null) return;
            int sor = dataGridView_mt.CurrentRow.Index;
            if (!(sor < 0)) Sql_detail_osszerak(sor);
        }

        /// <summary>
        /// Sorting reorders the rows under the selection, so the details are reloaded for whichever
        /// row is current afterwards.
        /// </summary>
        private void dataGridView_mt_Sorted(object sender, EventArgs e)
        {
            if (dataGridView_mt.CurrentCell != null && dataGridView_mt.CurrentCell.RowIndex >= 0)
            {
                Sql_detail_osszerak(dataGridView_mt.CurrentCell.RowIndex);
            };
        }
        #endregion

        #region Méretezés
        /// <summary>
        /// Converts the percentages into pixel sizes. With the designer size 991×620 and Arany 75,
        /// panel1 is 465 high and panel_also 155. Details at 20, 35 and 45 percent get widths 198,
        /// 347 and 446, placed at left 0, 198 and 545.
        /// </summary>
        public void Meretez()
        {
            panel1.Width = this.Width - this.Location.X;
            panel_also.Width = this.Width - this.Location.X;
            dataGridView_mt.Width = panel1.Width;
            textBox_kiemel.Width = panel1_also.Width - textBox_kiemel.Location.X;
            double meret = Math.Round((double)this.Height * (double)Arany / 100d);
            panel1.Height = (int)meret;
            panel_also.Height = this.Height - panel1.Height;
            panel_eloref.Height = panel_also.Height;
            panel_tf.Height = panel_also.Height;
            panel_rendelt.Height = panel_also.Height;
            // Below the main grid's top offset (label top 7 plus height 16 at designer size) and,
            // when Kiemeles is set, the 53-pixel footer: 465 − 53 − 16 − 7 = 389.
            if (kiemeles) dataGridView_mt.Height = panel1.Height - panel1_also.Height - l_osszrekszam.Height - l_osszrekszam.Location.Y;
            else dataGridView_mt.Height = panel1.Height - l_osszrekszam.Height - l_osszrekszam.Location.Y;
            meret = Math.Round((double)this.Width * (double)sql_par_detail1.Arany / 100d);
            panel_tf.Width = (int)meret;
            meret = Math.Round((double)this.Width * (double)sql_par_detail2.Arany / 100d);
            panel_eloref.Width = (int)meret;
            panel_eloref.Left = panel_tf.Width;
            meret = Math.Round((double)this.Width * (double)sql_par_detail3.Arany / 100d);
            panel_rendelt.Width = (int)meret;
            panel_rendelt.Left = panel_tf.Width + panel_eloref.Width;
            // The 15 pixels cover the gap above and below each detail grid; at panel height 155
            // and label height 16 a detail grid is 124 high.
            dataGridView_termekf.Height = panel_eloref.Height - label1.Height - 15;
            dataGridView_elorefoglalt.Height = panel_eloref.Height - label2.Height - 15;
            dataGridView_elorefoglalt.Width = panel_eloref.Width - 6;
            dataGridView_rendelt.Height = panel_rendelt.Height - label3.Height - 15;
            dataGridView_rendelt.Width = panel_rendelt.Width - 6;
        }

        private void UserControl_view_Resize(object sender, EventArgs e)
        {
            Meretez();
        }

        /// <summary>
        /// e.Y is the mouse offset within the splitter, so the boundary moves by that many pixels.
        /// The new height is then turned back into a percentage: 485 of 620 gives 78. Meretez
        /// reapplies it.
        /// </summary>
        private void splitter1_MouseUp(object sender, MouseEventArgs e)
        {
            double arany_d = 0d;
            panel_also.Height = panel_also.Height - e.Y;
            panel1.Height = panel1.Height + e.Y;
            arany_d = Math.Round(panel1.Height * 100d / this.Height);
            arany = (byte)arany_d;
            // A share of 100 or more would leave no room for the details, so it is cut back to 95.
            if (!(arany < 100)) arany = 95;
            Meretez();
        }

        private void splitter1_MouseDown(object sender, MouseEventArgs e)
        {
            double arany_d = 0d;
            panel_also.Height = panel_also.Height + e.Y;
            panel1.Height = panel1.Height - e.Y;
            arany_d = Math.Round(panel1.Height * 100d / this.Height);
            arany = (byte)arany_d;
            if (!(arany < 100)) arany = 95;
            Meretez();
        }

        /// <summary>
        /// After a bottom splitter drag, this turns the dragged panel widths into new detail
        /// percentages that still add up to 100. A change that would leave any panel at 3 percent
        /// or less is ignored, so Meretez snaps the panels back to their old sizes.
        /// </summary>
        private void also_panel_arany(object sender)
        {
            double arany_d = 0d;
            if (sender == splitter_tf)
            {
                if (sql_par_detail2.Arany == 0) panel_rendelt.Left = panel_tf.Width; else panel_eloref.Left = panel_tf.Width;
                if (sql_par_detail3.Arany == 0)
                {
                    arany_d = Math.Round(panel_tf.Width * 100d / panel_also.Width);
                    if (arany_d > 3d && arany_d < 97d)
                    {
                        sql_par_detail1.Arany = (byte)arany_d;
                        sql_par_detail2.Arany = (byte)(100 - (sql_par_detail1.Arany + sql_par_detail3.Arany));
                    };
                }
                else
                {
                    // For example, panel_tf 250 wide in 991 gives 25; with detail 3 at 45, detail
                    // 2 becomes 30, and the check 100 − (25 + 45) = 30 > 3 passes.
                    arany_d = Math.Round(panel_tf.Width * 100d / panel_also.Width);
                    if (arany_d > 3d && 100 - (arany_d + sql_par_detail3.Arany) > 3)
                    {
                        sql_par_detail1.Arany = (byte)arany_d;
                        sql_par_detail2.Arany = (byte)(100 - (sql_par_detail1.Arany + sql_par_detail3.Arany));
                    };
                };
            }
            else
            {
                // This branch runs for splitter_eleref, the boundary between the middle and right
                // panels.
                panel_rendelt.Left = panel_eloref.Width + panel_tf.Width;
                if (sql_par_detail2.Arany == 0)
                {
                    arany_d = Math.Round(panel_tf.Width * 100d / panel_also.Width);
                    if (arany_d > 3d && arany_d < 97d)
                    {
                        sql_par_detail1.Arany = (byte)arany_d;
                        sql_par_detail3.Arany = (byte)(100 - (sql_par_detail1.Arany + sql_par_detail2.Arany));
                    };
                }
                else
                {
                    // When detail 2 is active, its own width sets its share, and detail 3 takes
                    // whatever remains after details 1 and 2.
                    arany_d = Math.Round(panel_eloref.Width * 100d / panel_also.Width);
                    if (arany_d + sql_par_detail1.Arany < 97d && arany_d > 3d)
                    {
                        sql_par_detail2.Arany = (byte)arany_d;
                        sql_par_detail3.Arany = (byte)(100 - (sql_par_detail1.Arany + sql_par_detail2.Arany));
                    };
                };
            };
            // The pixel widths set by the splitter handlers are replaced here by widths recomputed
            // from the stored percentages.
            Meretez();
        }

        /// <summary>
        /// The boundary width moves to panel_eloref when detail 1 is active, otherwise to
        /// panel_rendelt; also_panel_arany then turns the widths into percentages.
        /// </summary>
        private void splitter_tf_MouseDown(object sender, MouseEventArgs e)
        {
            panel_tf.Width = panel_tf.Width - e.X;
            if (sql_par_detail1.Arany != 0) panel_eloref.Width = panel_eloref.Width + e.X; else panel_rendelt.Width = panel_rendelt.Width + e.X;
            also_panel_arany(sender);
        }

        private void splitter_tf_MouseUp(object sender, MouseEventArgs e)
        {
            panel_tf.Width = panel_tf.Width + e.X;
            if (sql_par_detail1.Arany != 0) panel_eloref.Width = panel_eloref.Width - e.X; else panel_rendelt.Width = panel_rendelt.Width - e.X;
            also_panel_arany(sender);
        }

        /// <summary>
        /// Width taken from the right panel goes to panel_eloref when detail 2 is active, otherwise
        /// to panel_tf.
        /// </summary>
        private void splitter_eleref_MouseDown(object sender, MouseEventArgs e)
        {
            if (sql_par_detail2.Arany != 0) panel_eloref.Width = panel_eloref.Width - e.X; else panel_tf.Width = panel_tf.Width - e.X;
            panel_rendelt.Width = panel_rendelt.Width + e.X;
            also_panel_arany(sender);
        }

        private void splitter_eleref_MouseUp(object sender, MouseEventArgs e)
        {
            if (sql_par_detail2.Arany != 0) panel_eloref.Width = panel_eloref.Width + e.X; else panel_tf.Width = panel_tf.Width + e.X;
            panel_rendelt.Width = panel_rendelt.Width - e.X;
            also_panel_arany(sender);
        }
        #endregion

        #region Kshet rendezések
        /// <summary>
        /// Shows the clicked column's header in bold and every other header in regular type, so the
        /// active sort column stands out. Each call creates new styles and fonts from the grid's
        /// own font.
        /// </summary>
        void kiemel_rendezettseg(DataGridView dt_grid, int index)
        {
            DataGridViewCellStyle columnHeaderStyle1 = new DataGridViewCellStyle();
            columnHeaderStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft;
            DataGridViewCellStyle columnHeaderStyle2 = new DataGridViewCellStyle();
            columnHeaderStyle2.Alignment = DataGridViewContentAlignment.MiddleLeft;

            Font f1 = new Font(dt_grid.Font, FontStyle.Bold);
            Font f2 = new Font(dt_grid.Font, FontStyle.Regular);
            columnHeaderStyle1.Font = f1;
            columnHeaderStyle2.Font = f2;
            for (int i = 0; dt_grid.Columns.Count > i; i++)
            {
                if (i == index) { dt_grid.Columns[i].HeaderCell.Style = columnHeaderStyle1; }
                else dt_grid.Columns[i].HeaderCell.Style = columnHeaderStyle2;
            };
        }

        /// <summary>
        /// All four grids share this handler; the sender decides which grid's headers are restyled.
        /// </summary>
        private void dataGridView_mt_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            kiemel_rendezettseg((DataGridView)sender, e.ColumnIndex);
        }

        #endregion
    };
}
