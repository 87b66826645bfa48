/*
 * Keeps per-user settings in an XML file: root Felhasznalo, one Felhaszn element per upper-cased
 * user name in its Felhasz attribute, an optional Path child first, then one element per Contr
 * entry named after the control with hex and nev children. The szin_adat mode decides whether
 * path, colours or both are read and written. The constructor prepares defaults, makes sure the
 * user System exists through xml_create1 and reads or writes it through xmlFelhaszn_path_szin. The
 * uj_control_szin flag of each Contr entry is shared state: inserts write only flagged entries,
 * reads and updates clear the flag.
 */
using System;
using System.IO;
using System.Collections;
using System.Linq;
using System.Xml;
using System.Windows.Forms;
using System.Drawing;
using FlatTabControl;
namespace alt
{
#region XML
    public class xml_kezelo : szin_adatb_path
    {
        #region vars

        /// <summary>
        /// Filled by xml_user_get; the getter hands out the live list, which is cleared and
        /// refilled on each call.
        /// </summary>
        public ArrayList node_felhaszn
        {
            get
            {
                return node_felhaszn_p;
            }
        }
        public string config_file_nev
        {
            get { return config_file_nev_p; }
            set { config_file_nev_p = value; }
        }
        public szin_adatb_e szin_adat
        {
            get { return szin_adat_p; }
            set { szin_adat_p = value; }
        }
        public string UserName 
        {
            get { return felhaszn_p; }
            set { felhaszn_p = value; }
        }
        public string adatbazis_path
        {
            get { return adatbazis_path_p; }
            set { adatbazis_path_p = value; }
        }
        private szin_adatb_e szin_adat_p;

        /// <summary>
        /// The executable's folder, replaced only when the constructor receives a full config path.
        /// </summary>
        string config_file_dir = Application.StartupPath;
        string config_file_nev_p = "";
        string adatbazis_path_p = "";
        string felhaszn_p = "";
        ArrayList node_felhaszn_p = new ArrayList();

        #endregion
        public xml_kezelo()
        {
            caption = "Program";
        }
        /// <summary>
        /// An empty config_file_alap_ gives the executable's name with .xml in the startup folder;
        /// otherwise the path is split into folder and file name, which every later file operation
        /// combines again.
        /// </summary>
        public xml_kezelo(string config_file_alap_, szin_adatb_e szin_adat_, string adatbazis_path_)
        {
            string config_file_nev_itt = "";
            config_file_nev_p = config_file_alap_;
            szin_adat_p = szin_adat_;
            adatbazis_path_p = adatbazis_path_;
            if (config_file_alap_ == "")
            {
                config_file_nev_itt = Path.GetFileNameWithoutExtension(Application.ExecutablePath) + ".xml";
                config_file_nev_p = config_file_nev_itt;
            }
            else
            {
                config_file_dir = Path.GetDirectoryName(config_file_alap_);
                config_file_nev_p = Path.GetFileName(config_file_alap_);
            }
            config_file_nev_itt = System.IO.Path.Combine(config_file_dir, config_file_nev_p);
            // For an existing file the user "System" is added when absent and then read;
            // xml_create1 returns true only when that user was already there. Defaults are
            // prepared first, as for a new file, for the colours the file does not hold yet.
            if (File.Exists(config_file_nev_itt))
            {
                default_ment_tools();
                if (xml_create1(adatbazis_path_p, "System"))
                {
                    xmlFelhaszn_path_szin("System", adatbazis_path_p, false);
                    // xmlFelhaszn_path_szin has just stored the path read from the file in
                    // adatbazis_path_p, so this tests the stored value and writes the argument
                    // when the file held none.
                    if (szin_adat_ == szin_adatb_e.kell_szin_adatb && adatbazis_path_p == "")
                        xmlFelhaszn_path_szin("System", adatbazis_path_, true);
                }
            }
            else
            {
                // For a new file xml_create1 writes System with every colour and returns false, so
                // the write pass follows here.
                default_ment_tools();
                if (!xml_create1(adatbazis_path_p, "System"))//felhasznalok letrehozasa
                    xmlFelhaszn_path_szin("System", adatbazis_path_p, true);
            }
        }
        /// <summary>
        /// Builds a ToolStripProfessionalRenderer on a TanColorTable with its colours initialised
        /// and hands it to ToolStript_beallit three times, with color_Tabla_Azon set to 0, 100 and
        /// 101 and Contr passed by reference each time.
        /// </summary>
        private void default_ment_tools()
        {
            ToolStripProfessionalRenderer tool = new ToolStripProfessionalRenderer(new TanColorTable());
            ((TanColorTable)tool.ColorTable).InitTanLunaColors(ref ((TanColorTable)tool.ColorTable).tanRGB);
            ((TanColorTable)tool.ColorTable).color_Tabla_Azon = 0;
            ToolStript_beallit(tool, ref Contr, false);
            ((TanColorTable)tool.ColorTable).color_Tabla_Azon = 100;
            ToolStript_beallit(tool, ref Contr, false);
            ((TanColorTable)tool.ColorTable).color_Tabla_Azon = 101;
            ToolStript_beallit(tool, ref Contr, false);
        }
        /// <summary>
        /// Lists every user name in the file except the current one, sorted; a missing file leaves
        /// the list empty.
        /// </summary>
        public void xml_user_get()//node_felhaszn listaba
        {
            XmlDocument doc = new XmlDocument();
            string path = System.IO.Path.Combine(config_file_dir, config_file_nev_p);
            string felhaszn_nev = "";
            node_felhaszn_p.Clear();
            // Names are stored upper-cased, so the current name is upper-cased first for the
            // comparison below to exclude it.
            UserName = UserName.ToUpper();
            if (File.Exists(path))
            {
                doc.Load(path);
                XmlElement root = doc.DocumentElement;
                XmlNodeList felhaszn_nodes = root.SelectNodes("Felhaszn");
                if (felhaszn_nodes.Count > 0)
                {
                    foreach (XmlNode fnode in felhaszn_nodes)
                    {
                        felhaszn_nev = fnode.Attributes["Felhasz"].Value;
                        // Each Felhaszn needs a Felhasz attribute, otherwise reading Value throws.
                        if (felhaszn_nev != felhaszn_p) node_felhaszn_p.Add(felhaszn_nev); 
                    }
                }
                node_felhaszn_p.Sort();
            }
        }
        private void adatb_ut_ins(ref XmlDocument xmlDoc, ref XmlElement xmlBook, string path)
        {
            // Create a main book element for this entry
            XmlElement xmlBook_szin = xmlDoc.CreateElement("Path");
            //ITT ADJUK HOZZÁ A KULCSHOZ A SZÖVEGET
            xmlBook_szin.InnerText = path;
            // And add it to our main book element
            xmlBook.AppendChild(xmlBook_szin);

        }
        /// <summary>
        /// Path goes before the first child because reads test child 0 for the name Path; with no
        /// children InsertBefore gets null and appends.
        /// </summary>
        private void adatb_ut_ins_node(ref XmlDocument xmlDoc, XmlNode felhaszn_node, string path)
        {
            XmlNode inode = felhaszn_node.FirstChild;
            // Create a main book element for this entry
            XmlElement xmlBook_szin = xmlDoc.CreateElement("Path");
            //ITT ADJUK HOZZÁ A KULCSHOZ A SZÖVEGET
            xmlBook_szin.InnerText = path;
            // And add it to our main book element
            felhaszn_node.InsertBefore(xmlBook_szin, inode);

        }
        /// <summary>
        /// Writes each flagged Contr entry as a new child of xmlBook and reports whether any was
        /// written. nev holds the colour name unless szin_s_nev is Color.Empty, in which case it
        /// stays empty and only hex describes the colour.
        /// </summary>
        private bool szin_ins(ref XmlDocument xmlDoc, ref XmlElement xmlBook)//uj rekord
        {
            XmlElement xmlBook_szin, xmlBook_szin1;
            bool szin_kell = false;

            for (byte i = 0; Contr.Count > i; i++)
            {
                if (Contr[i].uj_control_szin)
                {
                    // Create a main book element for this entry
                    xmlBook_szin1 = xmlDoc.CreateElement(Contr[i].controlnev_nev);
                    //1.szint hozzádjuk: 1. hex szín majd a nevszin
                    xmlBook_szin = xmlDoc.CreateElement("hex");// egy mező létrehozása a részletnek
                    xmlBook_szin.InnerText = Contr[i].szin_h;
                    xmlBook_szin1.AppendChild(xmlBook_szin);
                    xmlBook_szin = xmlDoc.CreateElement("nev");// egy mező létrehozása a részletnek
                    if (Contr[i].szin_s_nev == Color.Empty)
                        xmlBook_szin.InnerText = "";
                    else
                        xmlBook_szin.InnerText = Contr[i].szin_s.Name;
                    xmlBook_szin1.AppendChild(xmlBook_szin);
                    szin_kell = true;
                    xmlBook.AppendChild(xmlBook_szin1);
                }
            }
            return szin_kell;
        }

        /// <summary>
        /// Tags the element with the user name and fills it by szin_adat_p; in colour modes every
        /// entry is flagged first, so a new user gets the full colour set. kell_szin_mas_user
        /// matches no case, leaving only the attribute.
        /// </summary>
        private void xmlFelhaszn_ins(ref XmlDocument xmlDoc, ref XmlElement xmlBook, string felhaszn, string path)
        {
            // Create the attribute node and give it a value
            XmlAttribute xmlAttr = xmlDoc.CreateAttribute("Felhasz");
            xmlAttr.InnerText = felhaszn;
            // Attach the attribute to our main element
            xmlBook.Attributes.Append(xmlAttr);
            switch (szin_adat_p)
            {
                case szin_adatb_e.kell_adatb:
                    adatb_ut_ins(ref xmlDoc, ref xmlBook, path);
                    break;
                case szin_adatb_e.kell_szin:
                    xml_szin_tomb_nullaz(true);
                    szin_ins(ref xmlDoc, ref xmlBook);
                    break;
                case szin_adatb_e.kell_szin_adatb:
                    adatb_ut_ins(ref xmlDoc, ref xmlBook, path);
                    xml_szin_tomb_nullaz(true);
                    szin_ins(ref xmlDoc, ref xmlBook);
                    break;
            }
        }
        /// <summary>
        /// Walks the children from kezd_index, with 1 skipping a leading Path; for a child whose
        /// name matches a flagged Contr entry it writes hex into the first grandchild and the
        /// colour name into the second, then clears the flag. Unflagged entries leave the document
        /// unchanged.
        /// </summary>
        public void szin_upd(XmlNodeList felhaszn_node, int kezd_index)
        {
            XmlNode xnode;
            for (int rn = kezd_index; felhaszn_node.Count > rn; rn++)
            {
                for (byte i = 0; Contr.Count > i; i++)
                {
                    if (Contr[i].controlnev_nev == felhaszn_node.Item(rn).Name)
                    {
                        if (Contr[i].uj_control_szin)
                        {
                            xnode = felhaszn_node.Item(rn).FirstChild;
                            xnode.InnerText = Contr[i].szin_h;
                            xnode = xnode.NextSibling;
                            Contr[i].uj_control_szin = false;
                            // A named colour is written by name, any other gets an empty nev so
                            // reading falls back to hex; an exception here is ignored after hex
                            // was written and the flag cleared.
                            try
                            {
                                if (Contr[i].szin_s.IsNamedColor)
                                {
                                    xnode.InnerText = Contr[i].szin_s.Name;
                                }
                                else
                                {
                                    xnode.InnerText = "";
                                }
                            }
                            catch (Exception)
                            { }
                        }
                        break;
                    }
                }
            }

        }
        /// <summary>
        /// Loads colours into Contr: a non-empty nev goes through ColorTranslator.FromHtml,
        /// otherwise hex goes to szin_h and szin_s becomes Color.Empty. Clearing the flag marks the
        /// entry as present, so a following szin_ins_node adds only entries the file lacks.
        /// </summary>
        public void szin_read(XmlNodeList felhaszn_node, int kezd_index)
        {
            XmlNode xnode;
            string seged = "", seged1 = "";
            for (int rn = kezd_index; felhaszn_node.Count > rn; rn++)
            {
                for (byte i = 0; Contr.Count > i; i++)
                {
                    if (Contr[i].controlnev_nev == felhaszn_node.Item(rn).Name)
                    {
                        // Relies on each colour element holding hex first and nev second, the
                        // order szin_ins and szin_ins_node write.
                        xnode = felhaszn_node.Item(rn).FirstChild;
                        seged = xnode.InnerText;
                        xnode = xnode.NextSibling;
                        seged1 = xnode.InnerText;
                        try
                        {
                            if (seged1 != "")
                                Contr[i].szin_s = ColorTranslator.FromHtml(seged1);
                            else
                            {
                                Contr[i].szin_h = seged;
                                Contr[i].szin_s = Color.Empty;
                            }
                            // If the conversion throws, this line is skipped and the entry stays
                            // flagged.
                            Contr[i].uj_control_szin = false;
                        }
                        catch (Exception)
                        {
                        }
                        break;
                    }
                }
            }
        }
        /// <summary>
        /// Appends flagged entries to an existing user element and reports whether any were added,
        /// which callers use to decide on saving.
        /// </summary>
        private bool szin_ins_node(ref XmlDocument xmlDoc, XmlNode felhaszn_node)
        {
            XmlNode inode;
            XmlElement xmlBook_szin, xmlBook_szin1;
            bool szin_kell = false;
            // Each new element goes right after this fixed node, so new entries come out reversed:
            // with last child X and flagged A then B the result is X, B, A.
            inode = felhaszn_node.LastChild;
            for (byte i = 0; Contr.Count > i; i++)
            {
                if (Contr[i].uj_control_szin)
                {
                    // Create a main book element for this entry
                    xmlBook_szin1 = xmlDoc.CreateElement(Contr[i].controlnev_nev);
                    //2. szint hozzádjuk: 1. hex szín majd a nevszin
                    xmlBook_szin = xmlDoc.CreateElement("hex");// egy mező létrehozása a részletnek
                    xmlBook_szin.InnerText = Contr[i].szin_h;
                    xmlBook_szin1.AppendChild(xmlBook_szin);
                    xmlBook_szin = xmlDoc.CreateElement("nev");// egy mező létrehozása a részletnek
                    if (Contr[i].szin_s_nev == Color.Empty)
                        xmlBook_szin.InnerText = "";
                    else
                        xmlBook_szin.InnerText = Contr[i].szin_s.Name;
                    xmlBook_szin1.AppendChild(xmlBook_szin);
                    felhaszn_node.InsertAfter(xmlBook_szin1, inode);
                    szin_kell = true;
                }
            }
            return szin_kell;
        }

        /// <summary>
        /// true flags every Contr entry, so the next insert writes the full set; false clears them
        /// all.
        /// </summary>
        public void xml_szin_tomb_nullaz(bool allapot)
        {
            for (byte i = 0; Contr.Count > i; i++)
                Contr[i].uj_control_szin = allapot;
        }

        /// <summary>
        /// Finds the user's Felhaszn element and reads it (irolvas false) or writes into it
        /// (irolvas true) by szin_adat_p, saving whenever something was written. Returns the path
        /// read, the given path after a write, or "" when the file or user is missing; felhaszn_p
        /// becomes the matched name or "" and adatbazis_path_p the returned value.
        /// </summary>
        public string xmlFelhaszn_path_szin(string felhaszn, string path, bool irolvas)
        {
            XmlDocument doc = new XmlDocument();
            string path_str = System.IO.Path.Combine(config_file_dir, config_file_nev_p);
            string felhaszn_nev = "";
            string node_f = "";
            bool olvas = false;
            // xml_create1 stores names upper-cased, so the search name is upper-cased too and
            // "system" finds SYSTEM.
            felhaszn = felhaszn.ToUpper();
            if (File.Exists(path_str))
            {
                try
                {
                    doc.Load(path_str);
                    XmlElement root = doc.DocumentElement;
                    XmlNodeList felhaszn_nodes = root.SelectNodes("Felhaszn");
                    if (felhaszn_nodes.Count > 0)
                    {
                        XmlNodeList technode;
                        foreach (XmlNode fnode in felhaszn_nodes)
                        {
                            felhaszn_nev = fnode.Attributes["Felhasz"].Value;
                            if (felhaszn_nev == felhaszn)   //van ilyen user
                            {
                                olvas = true;
                                technode = fnode.ChildNodes;
                                if (!irolvas)//csak olvasás
                                {
                                    switch (szin_adat_p)
                                    {
                                        case szin_adatb_e.kell_adatb:
                                            // Child 0 is tested because this class places Path
                                            // first whenever it writes one.
                                            if (technode.Item(0).Name == "Path")
                                                node_f = technode.Item(0).InnerText;
                                            else //nincs inicializálva
                                                node_f = "";
                                            break;
                                        case szin_adatb_e.kell_szin:
                                            // Entries found in the file are unflagged by
                                            // szin_read; whatever stays flagged is new, so it is
                                            // appended and the file saved at once.
                                            szin_read(technode, 0);
                                            if (szin_ins_node(ref doc, fnode))//ha új szín
                                                doc.Save(path_str);
                                            break;
                                        case szin_adatb_e.kell_szin_adatb://adatbázis és tabla írás is kell első elem a path
                                            // With Path at child 0, colours are read from index 1.
                                            if (technode.Item(0).Name == "Path")
                                            {
                                                node_f = technode.Item(0).InnerText;
                                                szin_read(technode, 1);
                                            }
                                            else
                                                szin_read(technode, 0);
                                            if (szin_ins_node(ref doc, fnode))//ha új szín
                                                doc.Save(path_str);
                                            break;
                                    }
                                }
                                else//irolvas true
                                {
                                    switch (szin_adat_p)
                                    {
                                        case szin_adatb_e.kell_adatb://mentés path-ba
                                            technode = fnode.SelectNodes("Path");
                                            if (technode.Count == 0)
                                            {
                                                // A user written without a path gets Path inserted
                                                // in front, keeping it at index 0.
                                                adatb_ut_ins_node(ref doc, fnode, path);
                                            }
                                            else
                                            {
                                                technode.Item(0).InnerText = path;
                                            }
                                            break;
                                        case szin_adatb_e.kell_szin:
                                            szin_upd(technode, 0);
                                            break;
                                        case szin_adatb_e.kell_szin_adatb:
                                            technode = fnode.SelectNodes("Path");
                                            if (technode.Count == 0)
                                            {
                                                adatb_ut_ins_node(ref doc, fnode, path);
                                            }
                                            else
                                            {
                                                technode.Item(0).InnerText = path;
                                                technode = fnode.ChildNodes;
                                                szin_upd(technode, 1);
                                            }
                                            break;
                                        case szin_adatb_e.kell_szin_mas_user:
                                            technode = fnode.SelectNodes("Path");
                                            technode = fnode.ChildNodes;
                                            // From the first child: szin_upd matches by name, so a
                                            // Path child, when there is one, is passed over.
                                            szin_upd(technode, 0);
                                            szin_ins_node(ref doc, fnode);
                                            break;
                                    }
                                    // After a write the returned and stored path is the argument
                                    // itself, and the whole document is saved.
                                    node_f = path;
                                    doc.Save(path_str);
                                }
                                break;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // A load or parse error is reported and "" returned early, so felhaszn_p and
                    // adatbazis_path_p keep their earlier values.
                    hiba_ir("Hiba az Xml file olvasásakor! "+ ex.Message, MessageBoxIcon.Exclamation);
                    return "";
                }
            }
            if (!olvas)
                felhaszn_p = "";
            else
                felhaszn_p = felhaszn;
            adatbazis_path_p = node_f;
            return node_f;//ures ha nincs
        }
        /// <summary>
        /// create file, felhasznalók letrehozása
        /// </summary>
        public bool xml_create1(string path, string felhaszn)
        {
            // Makes sure the file exists and holds a Felhaszn element for felhaszn, creating root
            // and user where needed, and saves the document after each successful pass. Returns
            // true only when the user already existed; on an exception the message goes to hiba_ir
            // and false comes back unless the user had already been matched.
            XmlDocument doc = new XmlDocument();
            string path_file = System.IO.Path.Combine(config_file_dir, config_file_nev_p);
            string felhaszn_nev = "";
            bool olvas = false;
            felhaszn = felhaszn.ToUpper();
            try
            {
                XmlElement xmlelem0, xmlelem;
                // A missing file starts a new document with root Felhasznalo and this user as its
                // only child, filled by xmlFelhaszn_ins.
                if (!File.Exists(path_file))
                {//uj user 
                    xmlelem = doc.CreateElement("Felhasznalo");
                    // Append the element at the end of XmlDocument
                    doc.AppendChild(xmlelem);//root létrehozása
                    xmlelem0 = doc.CreateElement("Felhaszn");// egy mező létrehozása a részletnek
                    xmlFelhaszn_ins(ref doc, ref xmlelem0, felhaszn, path);
                    xmlelem.AppendChild(xmlelem0);
                }
                else
                {//a torzs letezik
                    doc.Load(path_file);
                    xmlelem = doc.DocumentElement;//root file nyitvantartás path
                    XmlNodeList felhaszn_nodes = xmlelem.SelectNodes("Felhaszn");
                    if (felhaszn_nodes.Count > 0)//vannak userek+olvasás
                    {
                        foreach (XmlNode fnode in felhaszn_nodes)
                        {
                            felhaszn_nev = fnode.Attributes["Felhasz"].Value;
                            if (felhaszn_nev == felhaszn)
                            {//már van egy ilyen user
                                olvas = true;
                                break;
                            }
                        }
                        // A new user is appended at the end of the root with the path and, in
                        // colour modes, every colour.
                        if (!olvas)//nem volt a userek között
                        {
                            xmlelem0 = doc.CreateElement("Felhaszn");// egy mező létrehozása a részletnek
                            xmlFelhaszn_ins(ref doc, ref xmlelem0, felhaszn, path);
                            xmlelem.AppendChild(xmlelem0);
                        }
                    }
                    else
                    { // a Felhasznalok-on belül egy Felhaszn-nal felvesszük az elso felhasznalot +ot 
                        xmlelem0 = doc.CreateElement("Felhaszn");// egy mező létrehozása a részletnek
                        xmlFelhaszn_ins(ref doc, ref xmlelem0, felhaszn, path);
                        // Append Felhasznalo element to end of root
                        xmlelem.AppendChild(xmlelem0);
                    }
                }
                // The document is saved even when the user already existed and nothing changed.
                doc.Save(path_file);
            }
            catch (Exception ex)
            {
                hiba_ir("File hiba " + path_file + " file! "+ex.Message);
            }
            return olvas;
        }
    }
    #endregion
}
