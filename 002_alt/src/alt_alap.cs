/*
 * Provides message-box helpers that share one caption, plus a hex-character check, and builds on
 * them a record pairing a control name with a colour. The colour is stored as a six-digit hex
 * string and, for named colours, also as a Color. Reading the colour falls back to parsing the hex
 * string, and setting it keeps the hex string in step. Invalid hex shows a warning box through the
 * shared caption and yields Color.Empty.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Linq;

namespace alt
{
    public class alt_alap
    {
        /// <summary>
        /// Used as the title of every message box shown by the methods below; defaults to
        /// "Program".
        /// </summary>
        private string caption_p= "Program";

        public string caption
        {
            get
            {
                return caption_p;
            }
            set
            {
                caption_p = value;
            }

        }


        public alt_alap() { }
        public alt_alap(string caption_)
        {
            caption_p = caption_;
        }

        public void hiba_ir(string s)
        {
            System.Windows.Forms.MessageBox.Show(s, caption_p, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

        }

        public void hiba_ir(string s, System.Windows.Forms.MessageBoxIcon icon_)
        {
            System.Windows.Forms.MessageBox.Show(s, caption_p, System.Windows.Forms.MessageBoxButtons.OK, icon_);

        }

        /// <summary>
        /// Shows a Yes/No question box with Yes as the default button; returns true only when Yes
        /// is chosen.
        /// </summary>
        public bool kerdes(string s)
        {
            System.Windows.Forms.DialogResult d = System.Windows.Forms.MessageBox.Show(s,caption_p, System.Windows.Forms.MessageBoxButtons.YesNo, 
                System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1,
                System.Windows.Forms.MessageBoxOptions.RightAlign);

            return d == System.Windows.Forms.DialogResult.Yes;

        }
        /// <summary>
        /// Accepts only ASCII 0-9, a-f and A-F; an empty sequence returns true, because All holds
        /// on no elements.
        /// </summary>
        public bool IsValidHexString(IEnumerable<char> hexString)
        {
            return hexString.Select(currentCharacter => (currentCharacter >= '0' && currentCharacter <= '9')
                                                        || (currentCharacter >= 'a' && currentCharacter <= 'f')
                                                        || (currentCharacter >= 'A' && currentCharacter <= 'F') )
                .All(isHexCharacter => isHexCharacter);
        }
    }
    public class szinek_r : alt_alap
    {
        private string control_nev_p = "";
        private string control_text_name_p = "";
        private string szin_h_p = "000000";
        private System.Drawing.Color szin_s_p=System.Drawing.Color.Empty;
        private System.Drawing.Color szin_s_nev_p = System.Drawing.Color.Empty;
        private bool uj_control_szin_p=true;

        public szinek_r() { }
        /// <summary>
        /// szin_h_p is set before szin_s, so a named or non-empty szins replaces the hex string
        /// given here; only Color.Empty keeps szinh.
        /// </summary>
        public szinek_r(string controlnev, string control_text_name, string szinh, System.Drawing.Color szins)
        {
            control_nev_p = controlnev;
            control_text_name_p = control_text_name;
            szin_h_p = szinh;
            szin_s = szins;
        }
        public string controlnev_nev {
            get
            {
                return control_nev_p;
            }
            set
            {
                control_nev_p = value;
            }
        }
        /// <summary>
        /// Falls back to the control name when no separate text name is set or it is empty.
        /// </summary>
        public string control_text_name
        {
            get
            {
                if (String.IsNullOrEmpty(control_text_name_p))
                {
                    return control_nev_p;
                }
                else return control_text_name_p;
            }
            set
            {
                control_text_name_p = value;
            }

        }
        public string szin_h {
            get
            {
                return szin_h_p;
            }
            set
            {
                szin_h_p = value;
            }

        }
        public bool uj_control_szin
        {
            get
            {
                return uj_control_szin_p;
            }
            set
            {
                uj_control_szin_p = value;
            }

        }
        /// <summary>
        /// Parses szin_h_p on every read unless a named colour is held, so an invalid hex string
        /// shows the warning box on each read.
        /// </summary>
        public System.Drawing.Color szin_s
        {
            get
            {

               

                if (szin_s_p == System.Drawing.Color.Empty) return Szinhex_bont(szin_h_p);
                else return szin_s_p;

            }
            set
            {
                
                // A named colour is kept in both fields and its hex recomputed, e.g. Color.Red
                // gives ToArgb FFFF0000 and hex "FF0000".
                if (value.IsNamedColor == true)
                {
                    szin_s_p = value;
                    szin_s_nev_p = value;
                    szin_h = this.hexto_string(value);
                    
                    
                }
                else{
                    szin_s_p = System.Drawing.Color.Empty;
                    szin_s_nev_p = System.Drawing.Color.Empty;
                    // For an unnamed colour Name is its ARGB hex, e.g. FromArgb(255,18,52,86)
                    // gives "ff123456"; dropping the alpha pair leaves "123456". An empty value
                    // leaves the hex unchanged.
                    if (value.IsEmpty == false) szin_h_p = value.Name.Substring(2);
                    
                   
                }
               

            }
        }

        /// <summary>
        /// Holds a colour only when the last colour set was a named one; otherwise Empty.
        /// </summary>
        public System.Drawing.Color szin_s_nev
        {
            get
            {
              return szin_s_nev_p;  
              
            }

        }
        protected System.Drawing.Color Szinhex_bont( string szin)
        {
            szin = szin.Trim();
            // Needs at least six hex characters after trimming; only the first six are used, so
            // "12345678" gives R=0x12, G=0x34, B=0x56.
            if (String.IsNullOrWhiteSpace(szin) == false && szin.Length >= 6 && IsValidHexString(szin)==true)
            {
                int rint = int.Parse(szin.Substring(0, 2), System.Globalization.NumberStyles.HexNumber);
                int gint = int.Parse(szin.Substring(2, 2), System.Globalization.NumberStyles.HexNumber);
                int bint = int.Parse(szin.Substring(4, 2), System.Globalization.NumberStyles.HexNumber);

                // Alpha is always fully opaque.
                return System.Drawing.Color.FromArgb(255, rint, gint, bint);
            }
            else
            {
                this.hiba_ir("Nem megfeleő szín a xml fileban. > " + szin, System.Windows.Forms.MessageBoxIcon.Warning);
                return System.Drawing.Color.Empty;
            }
        }
        protected string hexto_string(Color cl)
        {
            // "X8" formats the ARGB value as AARRGGBB; removing the first two characters drops
            // alpha, leaving RRGGBB.
            return cl.ToArgb().ToString("X8").Substring(2);
        }

    }
}
