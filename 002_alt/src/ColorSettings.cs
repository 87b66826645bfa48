/*
 * Adds helpers on top of alt_alap: the parameterised constructor picks a storage mode from two
 * flags and creates the xml_kezelo that keeps per-user colours and a database path in an XML file.
 * The other methods stand alone: reopening an open form by window handle, a character XOR
 * transform, TextBox and string checks that parse numbers or dates and report failures through
 * hiba_ir, DataGridView and BindingNavigator helpers, hiding a TreeView node's checkbox,
 * BinaryFormatter round-trips and spelling an integer in Hungarian words.
 */
using FlatTabControl;
using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.Serialization.Formatters.Binary;

namespace alt
{
    public class ColorSettings : alt_alap
    {        
        #region vars
        private string icon_nev_p = "";
        /// <summary>
        /// Together with kell_adatb_path it selects the xml_kezelo mode in the parameterised
        /// constructor; changing it afterwards does not recreate xml_kezelo_.
        /// </summary>
        public bool kell_szin
        {
            get { return kell_szin_p; }
            set { kell_szin_p = value; }
        }
        private bool kell_szin_p = false;
        public string config_file_nev
        {
            get { return config_file_nev_p; }
            set { config_file_nev_p = value; }
        }

        public bool kell_adatb_path
        {
            get { return kell_adatb_path_p; }
            set { kell_adatb_path_p = value; }
        }
        /// <summary>
        /// Stays null after the parameterless constructor and when neither colours nor a path are
        /// requested, so callers have to check it before use.
        /// </summary>
        public xml_kezelo xml_kezelo_;
        private bool kell_adatb_path_p = false;
        /// <summary>
        /// The default is a backslash, the product name and .xml; the parameterised constructor
        /// overwrites it with its argument.
        /// </summary>
        private string config_file_nev_p = "\\" + Application.ProductName+".xml";
        public string icon_nev
        {
            get { return icon_nev_p; }
            set { icon_nev_p = value; }
        }
        #endregion
        public ColorSettings()
        {
            caption = "Program";
        }
        public ColorSettings(bool kell_szin_, bool kell_adatb_path_, string icon_nev_, string adatb_path_, string caption_, string config_file_nev_) 
            : base(caption_)
        {
            kell_szin = kell_szin_;
            kell_adatb_path = kell_adatb_path_;
            icon_nev = icon_nev_;
            config_file_nev_p = config_file_nev_;
            // Both flags give kell_szin_adatb, colours only give kell_szin, a path only gives
            // kell_adatb. The xml_kezelo constructor already reads or creates the file, so caption
            // and icon_nev reach it only after that first pass.
            if (kell_szin_)
            {
                if(kell_adatb_path_)
                    xml_kezelo_ = new xml_kezelo(config_file_nev_p, szin_adatb_e.kell_szin_adatb, adatb_path_);
                else
                    xml_kezelo_ = new xml_kezelo(config_file_nev_p, szin_adatb_e.kell_szin, adatb_path_);

                xml_kezelo_.caption = caption_;

                xml_kezelo_.icon_nev = icon_nev_;
            }
            else
            {
                // Without colours the icon name is not passed on, and with neither flag set no
                // xml_kezelo is created.
                if(kell_adatb_path_)
                {
                    xml_kezelo_ = new xml_kezelo(config_file_nev_p, szin_adatb_e.kell_adatb, adatb_path_);
                    xml_kezelo_.caption = caption_;
                }
            }
        }
        /// <summary>
        /// Brings back an open form whose handle matches. A form that is already visible is shown
        /// again rather than through ShowDialog, which would throw.
        /// </summary>
        public bool CheckOpened(Form name, int f_Handle, bool modal)
        {
            // Matches on the window handle only; a handle belonging to no open form returns false
            // without showing anything.
            FormCollection fc = Application.OpenForms;
            foreach (Form frm in fc)
            {
                //iterate through
                if (frm.Handle.ToInt32() == f_Handle)
                {
                    // ShowDialog blocks until the dialog closes, so Focus and the true result come
                    // only after that.
                    if (modal && !frm.Visible)
                    {
                        frm.WindowState = FormWindowState.Normal;
                        frm.ShowDialog();
                    }
                    else
                    {
                        frm.WindowState = FormWindowState.Normal;
                        frm.Show();
                    }
                    frm.Focus();
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Each character code is XORed with 17, so running a string through twice gives it back:
        /// 'A' (65) becomes 'P' (80) and 'P' becomes 'A' again. An empty string gives an empty
        /// string.
        /// </summary>
        public string jelszo_t(string s)
        {
            string uj_ = "";
            int seg;
            for (int i = 0; s.Length > i; i++)
            {
                seg = Convert.ToInt32(s[i]);
                seg ^= 17;
                uj_ += Convert.ToChar(seg);
            }
            return uj_;
        }

           #region ellenörzési rutinok
        /// <summary>
        /// On failure szam is 0, the message goes to hiba_ir and false is returned; parsing follows
        /// the current culture's decimal separator.
        /// </summary>
        public bool Ok_szam_s(string sender, out double szam)
        {
            szam = 0;
            bool Result = double.TryParse(sender, out szam);
            if (!Result)
            {
                hiba_ir("Csak szám lehet. ");
            }
            return Result;
        }
       /// <summary>
       /// Only whole numbers in Int32 range pass, so "12.0" or "3000000000" fail.
       /// </summary>
       public bool Ok_szam_s(string sender, out int szam)
        {
            szam = 0;
            bool Result = Int32.TryParse(sender, out szam);
            if (!Result)
            {
                hiba_ir("Csak szám lehet. ");
            }
            return Result;
        }
        /// <summary>
        /// sender has to be a TextBox, since the as cast gives null otherwise and reading Text
        /// throws. On failure the box gets focus back for correction; the parsed value is
        /// discarded.
        /// </summary>
        public bool Ok_szam(object sender)
        {
            int szam;
            bool Result = Int32.TryParse((sender as TextBox).Text, out szam);
            if (!Result)
            {
                hiba_ir("Csak szám lehet. ");
                (sender as TextBox).Focus();
            }
            return Result;
        }
        /// <summary>
        /// On success the box text is rewritten in formatstr, so "5" with "000" becomes "005"; on
        /// failure the typed text stays and the box is focused.
        /// </summary>
        public bool Ok_szam(object sender,string formatstr,out int szam)
        {
            szam = 0;
            bool Result = Int32.TryParse((sender as TextBox).Text, out szam);
            if (!Result)
            {
                hiba_ir("Csak szám lehet. ");
                (sender as TextBox).Focus();
            }
            else
                (sender as TextBox).Text = szam.ToString(formatstr);

            return Result;
        }
        /// <summary>
        /// With a culture using a dot as separator, "2.5" and format "0.00" turn the box text into
        /// "2.50".
        /// </summary>
        public bool Ok_szam(object sender, string formatstr, out double szam)
        {
            szam = 0;
            bool Result;
            Result = double.TryParse((sender as TextBox).Text, out szam);
            if (!Result)
            {
                hiba_ir("Csak szám lehet. ");
                (sender as TextBox).Focus();
            }
            else
                (sender as TextBox).Text = szam.ToString(formatstr);

            return Result;
        }
        /// <summary>
        /// DateTime.TryParse leaves date_t at DateTime.MinValue on failure, so the result has to be
        /// checked before the date is used.
        /// </summary>
        public bool Ok_dat(string sender, out DateTime date_t)
        {
            if (!DateTime.TryParse(sender, out date_t))
            {
                hiba_ir("Csak érvényes dátum lehet. ");
                DateTime dt = DateTime.Now;
                dt = dt.Date;
                sender = dt.ToShortDateString();
                return false;
            }
            return true;
        }
        #endregion
        #region alapmuk
        /// <summary>
        /// Itt a mező adatai kimetszése
        /// </summary>
        public string Replace_char_ures(string be_s)
        {
            // Removes every whitespace character, inner ones included: " 12 34 " gives "1234". The
            // trimmed length is only a capacity hint; a null argument throws on Trim.
            StringBuilder sb = new StringBuilder(be_s.Trim().Length);
            for (int i = 0; i < be_s.Length; i++)
            {
                char c = be_s[i];
                if (!char.IsWhiteSpace(c))
                    sb.Append(c);
            }
            return sb.ToString();
        }
        #endregion
        #region Grid
        /// <summary>
        /// Sizes the item toolStripL_space so the navigator items reach the grid's right edge minus
        /// 20 pixels. Row headers 40, columns summing to 300 and Left 10 give 350; items totalling
        /// 250 with a 50 pixel spacer leave 200, so the spacer becomes 350 - 200 - 20 = 130. A
        /// result that is not positive sets it to 0.
        /// </summary>
        public void tool_ossz_poz(DataGridView dataGridView1, BindingNavigator bindingNav)
        {
            int width_g = 0;
            int width_e = 0;
            int i_ind = 0;
            //Determine gridview's width
            width_g = dataGridView1.RowHeadersWidth;
            // Add all columns width
            for (i_ind = 0; dataGridView1.Columns.Count > i_ind; i_ind += 1)
            {
                width_g += dataGridView1.Columns[i_ind].Width;
            }
            width_g += dataGridView1.Left;
            //Determine BindingNavigator Size--a controlok összegölése
            for (i_ind = 0; bindingNav.Items.Count > i_ind; i_ind += 1)
                width_e += bindingNav.Items[i_ind].Size.Width;
            // The spacer's own width is taken out so the result does not depend on its earlier
            // size; without an item of this name the indexer gives null and the access throws.
            width_e -= bindingNav.Items["toolStripL_space"].Width;
            if (width_g - width_e - 20 > 0)
                bindingNav.Items["toolStripL_space"].Width = width_g - width_e - 20;
            else
                bindingNav.Items["toolStripL_space"].Width = 0;
        }
        /// <summary>
        /// ez a teszt sor, ahova küldtel 0 duplikátumot, 1 érdemes-e kitenni
        /// </summary>
        public int grid_mezo_ertek_dupla(DataGridView dataGridView1, string hibamsg, int _row, int _col)
        {
            // Counts rows whose cell in column _col equals the value at (_row, _col), that row
            // included, so a unique value gives 1 and a duplicate 2 or more; a null cell returns 0
            // at once.
            int ertek = 0;
            int i = 0;
            int db = 0;
            if (dataGridView1.Rows[_row].Cells[_col].Value != null)
            {
                // The cast needs a boxed int in the cell; any other type throws
                // InvalidCastException.
                ertek = (int)dataGridView1.Rows[_row].Cells[_col].Value;

                // The last row is skipped, since the grid's new-row line has no value; an empty
                // cell matches nothing.
                for (i = 0; dataGridView1.Rows.Count - 1 > i; i++)
                {
                    // int.Equals(object) is true only for a boxed int of the same value, so a long
                    // or string with the same number is not counted.
                    if (ertek.Equals(dataGridView1.Rows[i].Cells[_col].Value))
                    {
                        db++;
                    }
                }
                if (db > 1)
                {
                    hiba_ir(hibamsg, MessageBoxIcon.Warning);
                }
            }
            return db;
        }
        /// <summary>
        /// ASC ill. DESC  forditott lista
        /// indexek,sortolandó mező, sortolt lista mező
        /// a LIST sortártolása
        /// </summary>
        public DataGridView rendez_grid(DataGridView dataGridView1, int source_field, int dest_field)
        {
            // The column at source_field gets the sort glyph, the one at dest_field is sorted. The
            // direction flips the grid's current order: after an ascending sort the next call
            // sorts descending, otherwise ascending.
            DataGridViewColumn oldColumn = dataGridView1.Columns[source_field];
            ListSortDirection direction;
            //Sort the selected column.
            DataGridViewColumn newColumn = dataGridView1.Columns[dest_field];
            if (oldColumn != null)
            {
                //// Sort the same column again, reversing the SortOrder.
                if (dataGridView1.SortOrder == SortOrder.Ascending)
                {
                    direction = ListSortDirection.Descending;
                }
                else
                {
                    // Sort a new column and remove the old SortGlyph.
                    direction = ListSortDirection.Ascending;
                }
            }
            else
            {
                direction = ListSortDirection.Ascending;
            }
            if (newColumn != null)
            {
                dataGridView1.Sort(newColumn, direction);
                // ListSortDirection.Ascending is 0, so the glyph shows the direction just used;
                // the grid is sorted in place and the same instance is returned.
                if (oldColumn != null)
                    oldColumn.HeaderCell.SortGlyphDirection =
                    (int)direction == 0 ? SortOrder.Ascending :
                    SortOrder.Descending;
            }
            return dataGridView1;
        }
        #endregion
        #region TVW
        /// <summary>
        /// Checkbox elrejtése
        /// </summary>
        /// <param name="tvw">TreeView</param>
        /// <param name="node">Node</param>
        public void HideCheckBox(TreeView tvw, TreeNode node)
        {
            // A node's checkbox is drawn from its state image, whose index lives in the bits of
            // TVIS_STATEIMAGEMASK; TVM_SETITEM with TVIF_STATE and state 0 sets that index to
            // none, so only this node loses its box while the tree keeps checkboxes on.
            const int TVIF_STATE = 0x8;
            const int TVIS_STATEIMAGEMASK = 0xF000;
            const int TVM_SETITEM = 0x113F;
            Win32.TVITEM tvi = new Win32.TVITEM();
            tvi.hItem = node.Handle;
            tvi.mask = TVIF_STATE;
            tvi.stateMask = TVIS_STATEIMAGEMASK;
            tvi.state = 0;
            Win32.SendMessage(tvw.Handle, TVM_SETITEM, IntPtr.Zero, ref tvi);
        }
        #endregion
        #region félsorositott fájl

        /// <summary>
        /// Converts an object to a byte array.
        /// </summary>
        /// <param name="obj_s">The object to convert.</param>
        /// <returns>The object as a byte array.</returns>
        public byte[] ToBinary(object obj_s)
        {
            // Serializes the whole object graph into memory with BinaryFormatter; each type in the
            // graph has to be serializable or Serialize throws. The catch only rethrows, so the
            // caller gets the exception while finally still closes the stream.
            MemoryStream ms = null;
            byte[] objectDataAsStream = null;
            try
            {
                // Create a BinaryFormatter object to perform the serialization.
                BinaryFormatter bf = new BinaryFormatter();
                ms = new MemoryStream();

                // Use the BinaryFormatter object to serialize the data to the stream.
                bf.Serialize(ms, obj_s);
                objectDataAsStream = ms.ToArray();
            }
            catch (Exception)
            {

                throw;
            }
            finally
            {
                // Close the stream.
                if (ms != null)
                    ms.Close();
            }
            return objectDataAsStream;
        }

        /// <summary>
        /// Converts a byte array to an object.
        /// </summary>
        /// <param name="buffer">The buffer to convert.</param>
        /// <returns>The buffer as an object.</returns>
        public object FromBinary(byte[] buffer)
        {
            // Reverses ToBinary, returning an object the caller casts. A null buffer throws on
            // Length and bytes not written by BinaryFormatter make Deserialize throw; the stream
            // is closed either way.
            MemoryStream ms = null;
            object obj = null;
            try
            {
                // Create a BinaryFormatter object to perform the de-serialization.
                BinaryFormatter bf = new BinaryFormatter();
                ms = new MemoryStream();

                // Use the BinaryFormatter object to deserialize the data from the stream.
                ms.Write(buffer, 0,  buffer.Length);
                // Write leaves the position at the end of the data; without rewinding, Deserialize
                // would start there and find nothing to read.
                ms.Position = 0;
                obj = bf.Deserialize(ms);
                return obj;

            }
            finally
            {
                // Close the stream.
                if(ms!=null)
                ms.Close();
            }
        }
        #endregion
        /// <summary>
        /// Spells an integer in Hungarian words: zero gives NULLA, a negative gets a " MINUSZ  "
        /// prefix and its absolute value is converted, so 25 gives HUSZONÖT and -7 gives " MINUSZ
        /// HÉT". Math.Abs throws OverflowException for int.MinValue.
        /// </summary>
        public string ALTU_Szambetu(int szam)
        {
            int dind = 0;
            int szam_seg;
            string eredm = "";
            szam_seg = szam;
            szam = Math.Abs(szam);
            if (szam > 0)
                eredm = CreateNumberString(szam, dind);
            // From 1000 up the text can end in the separator "EZER-"; a final dash is cut, so 2000
            // gives KETTŐEZER, while in 1500, EGYEZER-ÖTSZÁZ, the dash is inside and stays.
            if (!(szam < 1000))
            {
                dind = eredm.LastIndexOf('-');
                if (dind == (eredm.Length - 1))
                {
                    eredm = eredm.Substring(0, dind);
                }
            }
            if (szam_seg < 0)
            {
                eredm = " MINUSZ  " + eredm;
            }
            else if (szam_seg == 0)
                eredm = "NULLA";
            return eredm;
        }
        /// <summary>
        /// Creates a number string of abitrary length.  Uses recursion
        /// to add all the necessary label () text for the appropriate
        /// level of magnitude.  ForRecursCall must always be passed
        /// in as zero when calling this method.
        /// </summary>
        private string CreateNumberString(int n, int ForRecursCall)
        {
            // Digits are read from the right; track is the 1-based position of the current digit
            // and the switch on it picks the table and suffix. ones holds a digit alone, tens a
            // round ten and twos a ten followed by a non-zero unit; nullaVan records whether the
            // digit below was zero and so picks between those forms.
            ArrayList ones = new ArrayList();
            ArrayList tens = new ArrayList();
            ArrayList twos = new ArrayList();
            string tempString = "", tempString2 = "",
             recurscallstr = "", returnstr = "";
            int mod_int, track;
            bool nullaVan = false, recursNullaVan = false;

            // Add the string for one ('1') whether it's egy or nolla
            ones.Add("");
            ones.Add("egy");
            ones.Add("kettő");
            ones.Add("három");
            ones.Add("négy");
            ones.Add("öt");
            ones.Add("hat");
            ones.Add("hét");
            ones.Add("nyolc");
            ones.Add("kilenc");

            // Add the strings for the twenty second and properly
            // concatenate if necessary
            tens.Add("");
            tens.Add("tiz");
            tens.Add("husz");
            tens.Add("harminc");
            tens.Add("negyven");
            tens.Add("ötven");
            tens.Add("hatvan");
            tens.Add("hetven");
            tens.Add("nyolcvan");
            tens.Add("kilencven");

            twos.Add("");
            twos.Add("tizen");
            twos.Add("huszon");
            twos.Add("harminc");
            twos.Add("negyven");
            twos.Add("ötven");
            twos.Add("hatvan");
            twos.Add("hetven");
            twos.Add("nyolcvan");
            twos.Add("kilencven");

            returnstr = "";
            track = 0;

            while (n > 0)
            {
                track++;
                mod_int = n % 10;

                switch (track)
                {
                    case 1:
                        {
                            // A zero unit adds nothing and sets nullaVan, so 20 gives HUSZ from
                            // tens while 25 takes the joining form and gives HUSZONÖT.
                            if (mod_int == 0)
                                nullaVan = true;
                            else
                                nullaVan = false;
                            returnstr = ones[mod_int] + returnstr;
                            break;
                        }
                    case 2:
                        {
                            if (nullaVan)
                            {
                                returnstr = tens[mod_int] + returnstr;
                            }
                            else
                            {
                                returnstr = twos[mod_int] + returnstr;
                            }
                            break;
                        }
                    case 3:
                        {
                            // A non-zero hundreds digit prepends the digit word and SZÁZ; a zero
                            // adds nothing and sets nullaVan for the thousands digit.
                            if (mod_int > 0)
                            {
                                returnstr = ones[mod_int] + "SZÁZ" + returnstr;
                                nullaVan = false;
                            }
                            else
                            {
                                nullaVan = true;
                            }
                            break;
                        }
                    case 4:
                        {
                            // In both branches a non-zero thousands digit prepends its word and
                            // "EZER-", so 1500 becomes EGYEZER-ÖTSZÁZ; a zero adds nothing and
                            // sets nullaVan.
                            if (nullaVan)
                            {
                                if (mod_int > 0)
                                {
                                    returnstr = ones[mod_int] + "EZER-" + returnstr;
                                    nullaVan = false;
                                }
                                else
                                {
                                    nullaVan = true;
                                }
                            }
                            else
                            {
                                if (mod_int > 0)
                                {
                                    returnstr = ones[mod_int] + "EZER-" + returnstr;
                                    nullaVan = false;
                                }
                                else
                                {
                                    nullaVan = true;
                                }
                            }
                            recursNullaVan = nullaVan; // To aid case 6 we save this for later
                            break;
                        }
                    case 5:
                        {
                            // After a zero thousands digit the round ten carries EZER- itself:
                            // 30000 gives HARMINCEZER-, trimmed to HARMINCEZER. After a non-zero
                            // one the joining form goes before the existing EZER-, so 25000 gives
                            // HUSZONÖTEZER.
                            if (nullaVan)
                            {
                                if (mod_int > 0)
                                {
                                    returnstr = tens[mod_int] + "EZER-" + returnstr;
                                    nullaVan = false;
                                }
                                else
                                {
                                    nullaVan = true;
                                }
                            }
                            else
                            {
                                if (mod_int > 0)
                                {
                                    returnstr = twos[mod_int] + returnstr;
                                    nullaVan = false;
                                }
                                else
                                {
                                    nullaVan = true;
                                }
                            }
                            break;
                        }
                    case 6:
                        {
                            // We need to know if there's a zero in the thousands from case 4
                            // so we can drop the thousand-separator.
                            if (nullaVan)
                            {
                                // For 100000 both lower thousand digits are zero, so EGYSZÁZEZER-
                                // is added; for 120000 the ten-thousands digit already wrote EZER-
                                // and only EGYSZÁZ goes in front.
                                if (mod_int > 0)
                                {
                                    if (recursNullaVan)
                                        returnstr = ones[mod_int] + "SZÁZEZER-" + returnstr;
                                    else
                                        returnstr = ones[mod_int] + "SZÁZ" + returnstr;
                                }
                            }
                            else
                            {
                                if (mod_int > 0)
                                {
                                    returnstr = ones[mod_int] + "SZÁZ" + returnstr;
                                }
                            }
                            break;
                        }
                    case 7:
                        {
                            // Here n still holds every digit from the millions up; a recursive
                            // call with ForRecursCall raised to 1 converts it and MILLIÓ- joins it
                            // to the lower six digits, so 2000000 gives KETTŐMILLIÓ- and then
                            // KETTŐMILLIÓ after trimming. Later digits match no case and add
                            // nothing more.
                            ForRecursCall++;

                            switch (ForRecursCall)
                            {
                                case 1:
                                    {
                                        tempString = returnstr;
                                        returnstr = CreateNumberString(n, ForRecursCall) + "MILLIÓ-" + tempString;
                                        break;
                                    }
                                case 2:
                                    {
                                        recurscallstr = returnstr + "MILLIÓ-" + tempString2 + "EZER-" + tempString;
                                        returnstr = CreateNumberString(n, ForRecursCall) + "MILLIÁRD-" + tempString2;
                                        break;
                                    }
                            }


                            break;
                        }
                }

                // The integer division drops the digit just handled.
                n /= 10;
            }
            return returnstr.ToUpper();
        }
    }
}
