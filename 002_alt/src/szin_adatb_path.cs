/*
 * Applies a colour scheme to a WinForms form and all of its nested controls, based on one table of
 * named colour entries keyed 0 to 85. The constructors fill that table through szin_alap_ini.
 * Control_szinek_bealit(Form) then sets the form icon and background and walks the control tree
 * recursively. Control_beall picks colour keys by exact runtime type name, and control_szin_allit
 * decides from each control's Tag whether to apply them. Menu, tool and status strips get
 * ToolStripProfessionalRenderer objects with TanColorTable tables, cached by name in MenuScr and
 * ToolScr. ToolStript_beallit copies colours between Contr and those tables in either direction.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Collections.Generic;

using System.Data.OleDb;

namespace alt
{
    public class szin_adatb_path : alt_alap
    {
        /// <summary>
        /// These three fields are static, so every instance of the class shares them. Each one only
        /// holds the renderer handled most recently in Control_beall. The lasting renderer-to-strip
        /// association lives in ToolScr and MenuScr, not here.
        /// </summary>
        private static ToolStripProfessionalRenderer Renderer_MenuStrip;
        private static ToolStripProfessionalRenderer Renderer_ToolStrip;
        private static ToolStripProfessionalRenderer Renderer_StatusStrip;

        /// <summary>
        /// Icon file name used by Control_szinek_bealit(Form). It is tried first relative to
        /// Application.StartupPath and then as given. An empty value leaves the form icon
        /// unchanged.
        /// </summary>
        string icon_nev_p="";

        /// <summary>
        /// Copied into useColorTable of each TanColorTable created for a menu, tool or status
        /// strip. The StatusStrip case also copies it again on every pass. Changing it later does
        /// not touch renderers that already exist, apart from status strips when they are styled
        /// again.
        /// </summary>
        bool szin_user_erdeti_p=false;

        /// <summary>
        /// Plain accessor over icon_nev_p with no validation. The new name only takes effect on the
        /// next Control_szinek_bealit(Form) call.
        /// </summary>
        public string icon_nev
        {
            get { return icon_nev_p; }
            set
            {
                icon_nev_p = value; 
            }
        }
        /// <summary>
        /// Plain accessor over szin_user_erdeti_p. Read when renderers are set up in Control_beall.
        /// </summary>
        public bool szin_user_erdeti
        {
            get { return szin_user_erdeti_p; }
            set
            {
                szin_user_erdeti_p = value;
            }
        }
        /// <summary>
        /// The colour table read by every styling method. Keys are fixed byte numbers that the code
        /// below indexes directly, for example Contr[79] for tab page background. Renumbering an
        /// entry in szin_alap_ini silently changes which control property gets which colour. A key
        /// that is missing throws KeyNotFoundException at the point of use.
        /// </summary>
        public Dictionary<byte, szinek_r> Contr = new Dictionary<byte, szinek_r>();
        /// <summary>
        /// Renderers for ToolStrip and StatusStrip controls, keyed only by the control's Name. A
        /// tool strip and a status strip with the same Name therefore share one renderer. Its table
        /// id is whichever value was set when it was created.
        /// </summary>
        public Dictionary<string, ToolStripProfessionalRenderer> ToolScr = new Dictionary<string, ToolStripProfessionalRenderer>();
        /// <summary>
        /// Menu renderers. The key "menu" holds the one renderer shared by ordinary menu strips. A
        /// strip named c_menu_Strip1 gets its own entry under that name once "menu" exists.
        /// </summary>
        public Dictionary<string, ToolStripProfessionalRenderer> MenuScr = new Dictionary<string, ToolStripProfessionalRenderer>();

        /// <summary>
        /// The field initializer creates Contr before this body runs, so szin_alap_ini always
        /// receives a live dictionary.
        /// </summary>
        public szin_adatb_path()
        {
            szin_alap_ini(ref Contr);
        }
        /// <summary>
        /// Same as the parameterless constructor, but also stores the icon file name used later by
        /// Control_szinek_bealit(Form).
        /// </summary>
        public szin_adatb_path( string icon_nev_)
        {
            icon_nev_p = icon_nev_;
            szin_alap_ini(ref Contr);
        }

        /// <summary>
        /// Rebuilds the given dictionary with the default entry for every key from 0 to 85. Any
        /// caller-side changes to szin_s are discarded. The dictionary is passed by ref, but only
        /// its contents change, never the reference.
        /// </summary>
        public void szin_alap_ini(ref Dictionary<byte, szinek_r> Contr_)
        {
            // Clearing first lets this method be called again to reset the scheme. Without it, the
            // Add calls below would throw ArgumentException on the already present keys.
            Contr_.Clear();

            // Key 0 is the background of the form itself and of untagged Panel controls.
            Contr_.Add(0, new szinek_r("Form_backcolor", "Háttérszín", "556b2f", SystemColors.Control));

            // Keys 1 to 15 hold fore and back colours for basic controls, DataGridView cells and
            // headers, the ToolStrip text colour (9), and menu strip fore and back colours (15,
            // 10). Which property each key reaches is decided in Control_beall.
            Contr_.Add(1, new szinek_r("Label_forecolor", "Előtérszín", "000000",SystemColors.ControlText));
            Contr_.Add(2, new szinek_r("Label_backcolor", "Hátérszín", "556b2f",SystemColors.Control));
            Contr_.Add(3, new szinek_r("Button_forecolor", "Előtérszín", "00008b",SystemColors.ControlText));
            Contr_.Add(4, new szinek_r("TextBox_forecolor", "Előtérszín", "000000" ,SystemColors.WindowText));
            Contr_.Add(5, new szinek_r("TextBox_backcolor", "Hátérszín", "000000" ,SystemColors.Window));
            Contr_.Add(6, new szinek_r("CheckBox_forecolor", "Előtérszín", "00008b",SystemColors.ControlText));
            Contr_.Add(7, new szinek_r("ComboBox_forecolor", "Előtérszín", "00008b",SystemColors.WindowText));
            Contr_.Add(8, new szinek_r("GroupBox_forecolor", "Előtérszín", "00008b",SystemColors.ControlText));
            // Key 9 is read only in the ToolStrip branch of Control_beall, where it becomes
            // ForeColor when the strip's color table id is 100.
            Contr_.Add(9, new szinek_r("ToolScript_forecolor", "Eszköztár szövegszín", "00008b",Color.Black));
            Contr_.Add(10, new szinek_r("Menu_backcolor", "Menü háttérszín", "00008b",SystemColors.Control));
            Contr_.Add(11, new szinek_r("DataGrid_Cellforecolor", "Cella előtérszín", "00008b",SystemColors.ControlText));
            Contr_.Add(12, new szinek_r("DataGrid_Cellbackcolor", "Cella háttérszín", "00008b",SystemColors.Control));
            Contr_.Add(13, new szinek_r("DataGrid_Headerforecolor", "Fejléc előtérszín", "00008b",SystemColors.ControlText));
            Contr_.Add(14, new szinek_r("DataGrid_Headerbackcolor", "Fejléc háttérszín", "00008b",SystemColors.Control));
            Contr_.Add(15, new szinek_r("Menu_forecolor", "Menü elem szín", "00008b",SystemColors.ControlText));
            // Keys 16 to 56 are renderer colours that ToolStript_beallit copies into or out of
            // TanColorTable.tanRGB. Keys 16, 19, 20, 21, 22, 23, 27 and 56 are used by all three
            // table ids. Keys 17, 18, 24 to 26 and 53 to 55 are used only by id 0 (menus). Keys 28
            // to 37, 49 and 50 are used only by id 100 (tool strips). Keys 39 to 48, 51 and 52 are
            // used only by id 101 (status strips). Keys 31 to 33 are shared by ids 0 and 100.
            Contr_.Add(16, new szinek_r("Menu_ToolStripDropDownBackground", "Menü elem szín", "00008b", Color.YellowGreen));
            Contr_.Add(17, new szinek_r("Menu_SeparatorDark", "Menüelem elválasztó sötét szín", "00008b", Color.IndianRed));
            Contr_.Add(18, new szinek_r("Menu_SeparatorLight", "Menüelem elválasztó világos szín", "00008b", Color.WhiteSmoke));
            Contr_.Add(19, new szinek_r("Menu_ItemSelected", "Alemenüelem kiválasztási háttérszín", "00008b", Color.SteelBlue));
            Contr_.Add(20, new szinek_r("Menu_MenuItemPressedGradientBegin", "Főmenüelem kiválasztási háttérszín kezd", "00008b", Color.Blue));
            Contr_.Add(21, new szinek_r("Menu_MenuItemPressedGradientEnd", "Főmenüelem kiválasztási háttérszín vég", "00008b", Color.LightSkyBlue));
            Contr_.Add(22, new szinek_r("Menu_MenuStripGradientBegin", "Főmenüelem háttérszín kezd", "00008b", Color.SteelBlue));
            Contr_.Add(23, new szinek_r("Menu_MenuStripGradientEnd", "Főmenüelem háttérszín vég", "00008b", Color.LightSkyBlue));
            Contr_.Add(24, new szinek_r("Menu_ImageMarginGradientBegin", "Almenü oszlop szín kezd", "00008b", Color.SteelBlue));
            Contr_.Add(25, new szinek_r("Menu_ImageMarginGradientMiddle", "Almenü oszlop szín közép", "00008b", Color.SlateBlue));
            Contr_.Add(26, new szinek_r("Menu_ImageMarginGradientEnd", "Almenü oszlop szín vég", "00008b", Color.LightSkyBlue));
            Contr_.Add(27, new szinek_r("Menu_MenuBorder", "Menü keretszín", "00008b", Color.Maroon));
            // Keys 28 to 34 are pushed only for color table id 100. Key 34 becomes
            // ToolStripBorder, and ids 100 and 101 are the only ids that set that border.
            Contr_.Add(28, new szinek_r("Tool_ButtonSelectedGradientBegin", "Eszköztár nyomogomb kiválasztva szín kezd", "00008b", Color.LightGreen));
            Contr_.Add(29, new szinek_r("Tool_ButtonSelectedGradientMiddle", "Eszköztár nyomogomb kiválasztva szín közép", "c1d2ee", Color.Empty));
            Contr_.Add(30, new szinek_r("Tool_ButtonSelectedGradientEnd", "Eszköztár nyomogomb kiválasztva szín vég", "c1d2ee", Color.Empty));
            Contr_.Add(31, new szinek_r("Tool_ButtonPressedGradientBegin", "Eszköztár nyomógomb megnyomva szín kezd", "00008b", Color.Blue));
            Contr_.Add(32, new szinek_r("Tool_ButtonPressedGradientMiddle", "Eszköztár nyomógomb megnyomva szín közép", "c1d2ee", Color.LightSkyBlue));
            Contr_.Add(33, new szinek_r("Tool_ButtonPressedGradientEnd", "Eszköztár nyomógomb megnyomva szín vég", "c1d2ee", Color.LightSkyBlue));
            Contr_.Add(34, new szinek_r("Tool_ToolStripBorder", "Eszköztár keretszín", "c1d2ee", Color.Maroon));
            Contr_.Add(35, new szinek_r("Tool_ImageMarginGradientBegin", "Eszköztár háttérszín kezd", "00008b", Color.SteelBlue));
            Contr_.Add(36, new szinek_r("Tool_ImageMarginGradientMiddle", "Eszköztár hattérszín közép", "00008b", Color.LightSkyBlue));
            Contr_.Add(37, new szinek_r("Tool_ImageMarginGradientEnd", "Eszköztár háttérszín vég", "00008b", Color.LightSkyBlue));
            Contr_.Add(38, new szinek_r("Status_forecolor", "Státuszsor szövegszín", "c1d2ee", Color.Black));
            Contr_.Add(39, new szinek_r("Status_ButtonSelectedGradientBegin", "Státusz nyomogomb kiválasztva szín kezd", "00008b", Color.LightGreen));
            Contr_.Add(40, new szinek_r("Status_ButtonSelectedGradientMiddle", "Státusz nyomogomb kiválasztva szín közép", "c1d2ee", Color.Empty));
            Contr_.Add(41, new szinek_r("Status_ButtonSelectedGradientEnd", "Státusz nyomogomb kiválasztva szín vég", "c1d2ee", Color.Empty));
            Contr_.Add(42, new szinek_r("Status_ButtonPressedGradientBegin", "Státusz nyomógomb megnyomva szín kezd", "00008b", Color.Blue));
            Contr_.Add(43, new szinek_r("Status_ButtonPressedGradienttMiddle", "Státusz nyomógomb megnyomva szín közép", "c1d2ee", Color.LightSkyBlue));
            Contr_.Add(44, new szinek_r("Status_ButtonPressedGradientEnd", "Eszköztár nyomogomb kiválasztva szín vég", "c1d2ee", Color.LightSkyBlue));
            Contr_.Add(45, new szinek_r("Status_ToolStripBorder", "Státuszsor keretszín", "c1d2ee", Color.Maroon));
            Contr_.Add(46, new szinek_r("Status_ImageMarginGradientBegin", "Státuszsor háttérszín kezd", "00008b", Color.SteelBlue));
            Contr_.Add(47, new szinek_r("Status_ImageMarginGradientMiddle", "Státuszsor hattérszín közép", "00008b", Color.LightSkyBlue));
            Contr_.Add(48, new szinek_r("Status_ImageMarginGradientEnd", "Státuszsor háttérszín vég", "00008b", Color.LightSkyBlue));
            Contr_.Add(49, new szinek_r("Tools_SeparatorDark", "Eszköztár elválasztó sötét szín", "00008b", Color.IndianRed));
            Contr_.Add(50, new szinek_r("Tools_SeparatorLight", "Eszköztár elválasztó világos szín", "00008b", Color.WhiteSmoke));
            Contr_.Add(51, new szinek_r("Status_SeparatorDark", "Státuszsor elválasztó sötét szín", "00008b", Color.IndianRed));
            Contr_.Add(52, new szinek_r("Status_SeparatorLight", "Státuszsor elválasztó világos szín", "00008b", Color.WhiteSmoke));
            Contr_.Add(53, new szinek_r("Menu_ButtonSelectedGradientBegin", "Fömenü nyomógomb kiválasztva szín kezd", "00008b", Color.LightGreen));
            Contr_.Add(54, new szinek_r("Menu_ButtonSelectedGradientMiddle", "Fömenü nyomógomb kiválasztva szín közép", "c1d2ee", Color.Empty));
            Contr_.Add(55, new szinek_r("Menu_ButtonSelectedGradientEnd", "Fömenü nyomógomb kiválasztva szín vég", "c1d2ee", Color.Empty));
            Contr_.Add(56, new szinek_r("Menu_MenuItemPressedGradientMiddle", "Főmenüelem kiválasztási háttérszín közép", "00008b", Color.SteelBlue));

            // Keys 57 to 77 carry background colours for controls whose foreground key sits in the
            // first group, plus colours for lists, radio buttons, calendars, tree views, progress
            // bars, grid background and lines, and the status strip background (77).
            Contr_.Add(57, new szinek_r("Button_backcolor", "Háttérszín", "00008b",SystemColors.Control));
            Contr_.Add(58, new szinek_r("ComboBox_backcolor", "Háttérszín", "00008b",SystemColors.Window));
            Contr_.Add(59, new szinek_r("ListBox_forecolor", "Előtérszín", "00008b",SystemColors.WindowText));
            Contr_.Add(60, new szinek_r("ListBox_backcolor", "Háttérszín", "00008b",SystemColors.Window));
            Contr_.Add(61, new szinek_r("CheckBox_backcolor", "Háttérszín", "00008b",SystemColors.Control));
            Contr_.Add(62, new szinek_r("RadioButton_forecolor", "Előtérszín", "00008b",SystemColors.ControlText));
            Contr_.Add(63, new szinek_r("RadioButton_backcolor", "Háttérszín", "00008b",SystemColors.Control));
            Contr_.Add(64, new szinek_r("GroupBox_backcolor", "Háttérszín", "00008b",SystemColors.Control));
            Contr_.Add(65, new szinek_r("DateTimePicker_CalendarForeColor", "Dátum előtérszín", "00008b",SystemColors.ControlText));
            Contr_.Add(66, new szinek_r("DateTimePicker_CalendarTitleForeColor", "Dátum fejléc előtérszín", "00008b",SystemColors.Control));
            Contr_.Add(67, new szinek_r("DateTimePicker_CalendarTitleBackColor", "Dátum fejléc háttárszín", "00008b",SystemColors.ActiveCaption));
            Contr_.Add(68, new szinek_r("DateTimePicker_CalendarTrailingForeColor", "Dátum nem aktivszín", "00008b",SystemColors.ActiveCaptionText));
            Contr_.Add(69, new szinek_r("DateTimePicker_CalendarMonthBackground", "Dátum háttérszín", "00008b",SystemColors.Control));
            Contr_.Add(70, new szinek_r("TreeView_forecolor", "Előtérszín", "00008b",SystemColors.WindowText));
            Contr_.Add(71, new szinek_r("TreeView_backcolor", "Háttérszín", "00008b",SystemColors.Window));
            Contr_.Add(72, new szinek_r("TreeView_linecolor", "Vonalszín", "00008b",SystemColors.WindowText));
            Contr_.Add(73, new szinek_r("ProgressBar_forecolor", "Előtérszín", "00008b", SystemColors.Highlight));
            Contr_.Add(74, new szinek_r("ProgressBar_backcolor", "Háttérszín", "00008b",SystemColors.Control));
            Contr_.Add(75, new szinek_r("DataGrid_BackgroundColor", "Háttérszín", "00008b",SystemColors.AppWorkspace));
            Contr_.Add(76, new szinek_r("DataGrid_GridColor", "Rács szín", "00008b",SystemColors.ControlDark));
            Contr_.Add(77, new szinek_r("Status_backcolor", "Statusz hattérszín", "00008b",SystemColors.Control));

            // Keys 78 to 83 are used for TabPage fore and back colours and for the FlatTabControl
            // border, title, selected and button colours.
            Contr_.Add(78, new szinek_r("Tab_Page_forecolor", "Nyomógomb irás szin", "00008b", SystemColors.WindowText));
            Contr_.Add(79, new szinek_r("Tab_Page_backcolor", "Lap háttérszín", "00008b",SystemColors.Control));
            Contr_.Add(80, new szinek_r("Tab_Border_color", "Keretszín", "00008b",SystemColors.ControlDark));
            Contr_.Add(81, new szinek_r("Tab_Page_Button_select", "Nyomógomb kiválasztva háttérszín", "00008b",SystemColors.HighlightText));
            Contr_.Add(82, new szinek_r("Tab_Page_Buttons_titlebackcolor", "Nyomógombok háttérszíne", "00008b",SystemColors.ControlLight));
            Contr_.Add(83, new szinek_r("Tab_Page_Buttons_backcolor", "Nyomógomb nem kijelölt háttérszíne", "00008b",SystemColors.ButtonFace));

            // Key 84 becomes BackDisabledColor of BCDateTimePicker. No method in this class reads
            // key 85.
            Contr_.Add(84, new szinek_r("DateTimePicker_CalendarDisabled_backcolor", "Dátum nem aktív háttérszín", "00008b", SystemColors.ControlDark));
            Contr_.Add(85, new szinek_r("TextBox_editbackcolor", "Textbox aktív szín", "000000", SystemColors.HighlightText));
            

        }
        /// <summary>
        /// Resets the renderer's TanColorTable through its own InitTanLunaColors. It then copies
        /// the resulting colours back into Contr_ (in_out is false), so Contr_ reflects that table
        /// for the id the table carries. The cast throws InvalidCastException if the renderer's
        /// ColorTable is not a TanColorTable.
        /// </summary>
        public void szin_Default_Rendered(ref ToolStripProfessionalRenderer Renderer_, ref Dictionary<byte, szinek_r> Contr_)
        {
            ((TanColorTable)Renderer_.ColorTable).InitTanLunaColors(ref ((TanColorTable)Renderer_.ColorTable).tanRGB);
            // Passing false makes ToolStript_beallit read from the table into Contr_ rather than
            // write to it. The returned renderer is the same object and is not needed here.
            ToolStript_beallit(Renderer_, ref Contr_, false);
        }
        /// <summary>
        /// Copies colours between Contr_ and the renderer's TanColorTable.tanRGB. The set of Contr_
        /// keys used is chosen by color_Tabla_Azon: 100 for tool strips, 101 for status strips, 0
        /// for menus. in_out true writes Contr_ to the table, and false reads the table back into
        /// Contr_. Any other id, such as 150, matches no branch and changes nothing. The same
        /// renderer object is always returned, so callers reassign it to themselves. For example,
        /// with id 101 and in_out true, tanRGB[SeparatorDark] receives Contr_[51].szin_s.
        /// </summary>
        protected ToolStripProfessionalRenderer ToolStript_beallit(ToolStripProfessionalRenderer Renderer_, ref Dictionary<byte, szinek_r> Contr_, bool in_out)
        {

            // Tool strip set: separators come from keys 49 and 50, the image margin from 35 to 37,
            // button gradients from 28 to 33 and the border from 34. The menu-related entries
            // share their keys with the other two ids.
            if (((TanColorTable)Renderer_.ColorTable).color_Tabla_Azon == 100)
            {
                // Direction switch. In true mode the table receives Contr_ colours and a repaint
                // of the strip draws them. In false mode the same 20 pairs are copied the other
                // way.
                if (in_out)
                {
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ToolStripDropDownBackground] = Contr_[16].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.SeparatorDark] = Contr_[49].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.SeparatorLight] = Contr_[50].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemSelected] = Contr_[19].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientBegin] = Contr_[20].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientMiddle] = Contr_[56].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientEnd] = Contr_[21].szin_s;               
                   ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuStripGradientBegin] = Contr_[22].szin_s;
                   ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuStripGradientEnd] = Contr_[23].szin_s;
                   ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientBegin] = Contr_[35].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientMiddle] = Contr_[36].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientEnd] = Contr_[37].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuBorder] = Contr_[27].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientBegin] = Contr_[28].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientMiddle] = Contr_[29].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientEnd] = Contr_[30].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientBegin] = Contr_[31].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientMiddle] = Contr_[32].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientEnd] = Contr_[33].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ToolStripBorder] = Contr_[34].szin_s;

                }
                else
                {
                    // Exact mirror of the write block above, with the same key-to-colour pairs in
                    // the same order. Keeping the two lists in step is what makes a read after a
                    // write return the written colours.
                    Contr_[16].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ToolStripDropDownBackground];
                    Contr_[49].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.SeparatorDark];
                    Contr_[50].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.SeparatorLight];
                    Contr_[19].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemSelected];
                    Contr_[20].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientBegin];
                    Contr_[56].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientMiddle];
                    Contr_[21].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientEnd];                   
                    Contr_[22].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuStripGradientBegin];
                    Contr_[23].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuStripGradientEnd];
                    Contr_[35].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientBegin];
                    Contr_[36].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientMiddle];
                    Contr_[37].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientEnd];
                    Contr_[27].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuBorder];
                    Contr_[28].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientBegin];
                    Contr_[29].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientMiddle];
                    Contr_[30].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientEnd];
                    Contr_[31].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientBegin];
                    Contr_[32].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientMiddle];
                    Contr_[33].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientEnd];
                    Contr_[34].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ToolStripBorder];
                }

            }
            // Status strip set: separators come from keys 51 and 52, the image margin from 46 to
            // 48, button gradients from 39 to 44 and the border from 45. These are the only
            // differences from id 100.
            if (((TanColorTable)Renderer_.ColorTable).color_Tabla_Azon == 101)
            {
                // Write direction for id 101. Control_beall uses it after a status strip or a
                // ToolStrip tagged other than "100" has received its renderer.
                if (in_out)
                {
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ToolStripDropDownBackground] = Contr_[16].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.SeparatorDark] = Contr_[51].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.SeparatorLight] = Contr_[52].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemSelected] = Contr_[19].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientBegin] = Contr_[20].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientMiddle] = Contr_[56].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientEnd] = Contr_[21].szin_s;
                
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuStripGradientBegin] = Contr_[22].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuStripGradientEnd] = Contr_[23].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientBegin] = Contr_[46].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientMiddle] = Contr_[47].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientEnd] = Contr_[48].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuBorder] = Contr_[27].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientBegin] = Contr_[39].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientMiddle] = Contr_[40].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientEnd] = Contr_[41].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientBegin] = Contr_[42].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientMiddle] = Contr_[43].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientEnd] = Contr_[44].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ToolStripBorder] = Contr_[45].szin_s;
                }
                else
                {
                    // Read direction for id 101, pairing the same keys as the write block above.
                    Contr_[16].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ToolStripDropDownBackground];
                    Contr_[51].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.SeparatorDark];
                    Contr_[52].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.SeparatorLight];
                    Contr_[19].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemSelected];
                    Contr_[20].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientBegin];
                    Contr_[56].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientMiddle];
                    Contr_[21].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientEnd];
                   
                    Contr_[22].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuStripGradientBegin];
                    Contr_[23].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuStripGradientEnd];
                    Contr_[46].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientBegin];
                    Contr_[47].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientMiddle];
                    Contr_[48].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientEnd];
                    Contr_[27].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuBorder];
                    Contr_[39].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientBegin];
                    Contr_[40].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientMiddle];
                    Contr_[41].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientEnd];
                    Contr_[42].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientBegin];
                    Contr_[43].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientMiddle];
                    Contr_[44].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientEnd];
                    Contr_[45].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ToolStripBorder];
                }

            }
            // Menu set: separators come from keys 17 and 18, the image margin from 24 to 26, and
            // the selected button gradient from 53 to 55. ToolStripBorder is not set, so for id 0
            // that table entry keeps whatever value it already had.
            if (((TanColorTable)Renderer_.ColorTable).color_Tabla_Azon == 0)
            {
                // Write direction for id 0. Control_beall uses it for MenuStrip renderers, which
                // are all created with id 0.
                if (in_out)
                {
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ToolStripDropDownBackground] = Contr_[16].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.SeparatorDark] = Contr_[17].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.SeparatorLight] = Contr_[18].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemSelected] = Contr_[19].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientBegin] = Contr_[20].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientMiddle] = Contr_[56].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientEnd] = Contr_[21].szin_s;
                
                   ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuStripGradientBegin] = Contr_[22].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuStripGradientEnd] = Contr_[23].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientBegin] = Contr_[24].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientMiddle] = Contr_[25].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientEnd] = Contr_[26].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuBorder] = Contr_[27].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientBegin] = Contr_[53].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientMiddle] = Contr_[54].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientEnd] = Contr_[55].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientBegin] = Contr_[31].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientMiddle] = Contr_[32].szin_s;
                    ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientEnd] = Contr_[33].szin_s;
                }
                else
                {
                    // Read direction for id 0, pairing the same 19 keys as the write block above.
                    Contr_[16].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ToolStripDropDownBackground];
                    Contr_[17].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.SeparatorDark];
                    Contr_[18].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.SeparatorLight];
                    Contr_[19].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemSelected];
                    Contr_[20].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientBegin];
                    Contr_[56].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientMiddle];
                    Contr_[21].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuItemPressedGradientEnd];
                   
                    Contr_[22].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuStripGradientBegin];
                    Contr_[23].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuStripGradientEnd];
                    Contr_[24].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientBegin];
                    Contr_[25].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientMiddle];
                    Contr_[26].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ImageMarginGradientEnd];
                    Contr_[27].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.MenuBorder];
                    Contr_[53].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientBegin];
                    Contr_[54].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientMiddle];
                    Contr_[55].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonSelectedGradientEnd];
                    Contr_[31].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientBegin];
                    Contr_[32].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientMiddle];
                    Contr_[33].szin_s = ((TanColorTable)Renderer_.ColorTable).tanRGB[TanColorTable.KnownColors.ButtonPressedGradientEnd];
                }

            }


            // The caller's renderer is returned as it was passed in. Only its ColorTable contents,
            // or Contr_, have changed.
            return Renderer_;
        }
        /// <summary>
        /// Applies Contr[ind_forecolor] and Contr[ind_backcolor] to the control unless its Tag opts
        /// it out. An index of 255 skips that property. An empty or null Tag always applies. A
        /// non-empty Tag applies only if it parses as a byte of 100 or more, or if it fails to
        /// parse as a non-zero byte and ends with "*". Examples: Tag "abc*" fails to parse and ends
        /// with "*", so it applies. Tag "150" applies. Tag "5" is skipped. Tag "300" overflows a
        /// byte and ends with "0", so it is skipped.
        /// </summary>
        private void control_szin_allit(Control cn, byte ind_forecolor, byte ind_backcolor)
        {
            int i = 0;
            string forecolor_ds = "";
            // Untagged controls are the default case and always receive the scheme colours.
            if (cn.Tag==null||cn.Tag.ToString() == "")
            {
                // The value 255 is the "do not touch" marker, so a caller can set only one of the
                // two colours.
                if (ind_forecolor !=255)  cn.ForeColor = Contr[ind_forecolor].szin_s;
                if (ind_backcolor !=255) cn.BackColor = Contr[ind_backcolor].szin_s;
            }
            else
            {
                // A Tag that is not a number from 0 to 255 throws here. The empty catch keeps i at
                // 0 so the "*" suffix test below decides instead.
                try
                {
                    i = Convert.ToByte(cn.Tag.ToString());
                }
                catch (Exception)
                {
                    
                  
                }
                // i is 0 either when parsing failed or when the Tag is literally "0". In both
                // cases the last character of the Tag is taken. The Tag is non-empty here, so
                // Length-1 is never negative.
                if (i==0) 
                {
                    forecolor_ds = cn.Tag.ToString().Substring(cn.Tag.ToString().Length-1,1);
                }

                // For a Tag that parsed to a value from 1 to 99, forecolor_ds stays empty, so only
                // i >= 100 can allow the colours.
                if (forecolor_ds =="*" ||i >= 100)
                {
                    if (ind_forecolor != 255) cn.ForeColor = Contr[ind_forecolor].szin_s;
                    if (ind_backcolor != 255) cn.BackColor = Contr[ind_backcolor].szin_s;
                }
            }
            

           
        }

        /// <summary>
        /// Styles one control according to its exact runtime type name. Derived classes are
        /// therefore not matched by their base type's case: a MenuStrip or StatusStrip never
        /// reaches the ToolStrip case, and only the custom types named here get handled. Types with
        /// no case, such as TabPage or Form, are left unchanged. Child controls are not visited
        /// here; Control_szinek_bealit does that.
        /// </summary>
        private void Control_beall(Control c)
        {

            // GetType().ToString() yields the namespace-qualified type name, which is what each
            // case label spells out.
            switch (c.GetType().ToString())
            {
                // Panels ignore control_szin_allit's Tag rules. Any non-empty Tag, even "*" or
                // "150", resets the background to SystemColors.Control instead of key 0. ForeColor
                // is never set.
                case "System.Windows.Forms.Panel":
                    {
                        szinek_r x;
                        bool i;
                        if (((Panel)c).Tag != null)
                        {
                            i = ((Panel)c).Tag.ToString() != "";
                        }
                        else
                        {
                            i = false;
                        }
                        // i is true only for a non-empty Tag, so !i selects the scheme colour.
                        if (!i)
                        {
                            x = Contr[0];
                            ((Panel)c).BackColor = x.szin_s;
                        }
                        else
                        {
                            ((Panel)c).BackColor = SystemColors.Control;
                        }
                        break;
                    }
                // Example: a Label with no Tag gets ForeColor from key 1 and BackColor from key 2.
                case "System.Windows.Forms.Label":
                    {
                        control_szin_allit(c, 1, 2);
                        break;
                    }
                // The three editable types share keys 4 and 5 through the same Tag rules.
                case "System.Windows.Forms.TextBox":
                case "System.Windows.Forms.MaskedTextBox":
                case "System.Windows.Forms.NumericUpDown":
                    {

                        control_szin_allit(c, 4, 5);
                        break;
                    }

                case "System.Windows.Forms.CheckBox":
                    {

                        control_szin_allit(c, 6, 61);
                        break;
                    }
                case "System.Windows.Forms.ComboBox":
                    {

                        control_szin_allit(c, 7, 58);
                        break;
                    }
                case "System.Windows.Forms.ListBox":
                case "System.Windows.Forms.CheckedListBox":
                case "System.Windows.Forms.ListView":
                    {

                        control_szin_allit(c, 59, 60);
                        break;
                    }
                case "System.Windows.Forms.RadioButton":
                    {

                        control_szin_allit(c, 62, 63);

                        break;
                    }
                case "System.Windows.Forms.GroupBox":
                    {
                        control_szin_allit(c, 8, 64);

                        break;
                    }
                // The custom alt.NewProgressBar is listed by name because the type-name switch
                // would not match it as a ProgressBar.
                case "System.Windows.Forms.ProgressBar":
                case "alt.NewProgressBar":
                    {

                        control_szin_allit(c, 73, 74);
                        // Refresh forces an immediate repaint so the new bar colours show without
                        // waiting for the next invalidation.
                        c.Refresh();
                        break;
                    }
                // A status strip is styled only when its Tag is empty or exactly "101". Any other
                // numeric Tag (0 to 255) leaves it unchanged. The renderer is created once per
                // Name, but its id is forced to 101 on every pass.
                case "System.Windows.Forms.StatusStrip":
                    {
                        bool u;
                        if (((StatusStrip)c).Tag == null || ((StatusStrip)c).Tag.ToString() == "")
                        {
                            u = false;
                        }
                        else
                        {
                            // u becomes true, meaning "skip", for any byte value other than 101.
                            u = Convert.ToByte(((StatusStrip)c).Tag.ToString()) != 101;
                        }

                        if (!u)
                        {
                            // Creating the renderer only when the Name is new means later passes,
                            // for example after the scheme changes, reuse the same renderer and
                            // colour table.
                            if (ToolScr.ContainsKey(((StatusStrip)c).Name) == false)
                            {

                                ToolScr.Add(((StatusStrip)c).Name, new ToolStripProfessionalRenderer(new TanColorTable()));

                            }
                            // The renderer is assigned to the strip before its table is filled.
                            // The final ToolStript_beallit call pushes the colours into that same
                            // object, so the strip picks them up on its next repaint.
                            Renderer_StatusStrip = ToolScr[((StatusStrip)c).Name];
                            ((TanColorTable)Renderer_StatusStrip.ColorTable).color_Tabla_Azon = 101;
                            ((TanColorTable)Renderer_StatusStrip.ColorTable).useColorTable = szin_user_erdeti;
                            ((StatusStrip)c).Renderer = Renderer_StatusStrip;

                            // Sets text colour from key 38 and background from key 77. With Tag
                            // "101", control_szin_allit parses 101 (at least 100) and applies
                            // both.
                            control_szin_allit(c, 38, 77);

                            // Pushes the status keys 16 to 56 into this strip's TanColorTable,
                            // because the id was just set to 101.
                            Renderer_StatusStrip = ToolStript_beallit(Renderer_StatusStrip, ref Contr, true);
                        }


                        break;
                    }

                case "System.Windows.Forms.Button":
                    {

                        control_szin_allit(c, 3, 57);
                        break;
                    }
                // The custom tab control is used through the TabControl cast for its pages and
                // through its own type for the extra colour properties. It is styled only when
                // untagged. Each page gets key 79 as background and key 78 as text colour.
                case "FlatTabControl.FlatTabControl":
                    {

                        // Unlike the plain TabControl case, a tagged FlatTabControl is left
                        // entirely unchanged.
                        if (c.Tag == null || c.Tag.ToString() == "")
                        {

                            int i = 0;

                            // The loop covers every page, including hidden ones. The controls on
                            // each page are styled separately when the recursion in
                            // Control_szinek_bealit reaches them.
                            for (; ((TabControl)c).TabPages.Count > i; i++)
                            {


                                TabPage tb = ((TabControl)c).TabPages[i];
                                tb.BackColor = Contr[79].szin_s;
                                tb.ForeColor = Contr[78].szin_s;

                            }
                            // Key 80 becomes the border, key 82 the title area, key 81 the
                            // selected button and key 83 the other buttons.
                            FlatTabControl.FlatTabControl t = ((FlatTabControl.FlatTabControl)c); 
                            t.BorderColor = Contr[80].szin_s;
                            t.myBackColor_title = Contr[82].szin_s;
                            t.SelectBackColor = Contr[81].szin_s;
                            t.ButtonBackColor = Contr[83].szin_s;
                          
                        }

                        break;
                    }


                // The plain TabControl has no Tag check. Every page is recoloured regardless of
                // the control's Tag.
                case "System.Windows.Forms.TabControl":
                    {
                        int i = 0;

                        for (; ((TabControl)c).TabPages.Count > i; i++)
                        {


                            TabPage tb = ((TabControl)c).TabPages[i];
                            tb.BackColor = Contr[79].szin_s;
                            tb.ForeColor = Contr[78].szin_s;

                        }

                        break;
                    }
                // Untagged pickers only. Key 69 is used for both the control's BackColor and the
                // month background, so the two always match.
                case "System.Windows.Forms.DateTimePicker":
                    {

                        if (c.Tag == null || c.Tag.ToString() == "")
                        {
                            ((DateTimePicker)c).CalendarForeColor = Contr[65].szin_s;
                            ((DateTimePicker)c).BackColor = Contr[69].szin_s;
                            ((DateTimePicker)c).CalendarTrailingForeColor = Contr[68].szin_s;
                            ((DateTimePicker)c).CalendarMonthBackground = Contr[69].szin_s;
                            ((DateTimePicker)c).CalendarTitleBackColor = Contr[67].szin_s;
                            ((DateTimePicker)c).CalendarTitleForeColor = Contr[66].szin_s;

                        }
                        break;
                    }
                // Same mapping as DateTimePicker, plus key 84 for the disabled background. It
                // needs its own case because the switch matches exact type names.
                case "alt.BCDateTimePicker":
                    {

                        if (c.Tag == null || c.Tag.ToString() == "")
                        {
                            ((BCDateTimePicker)c).CalendarForeColor = Contr[65].szin_s;
                            ((BCDateTimePicker)c).BackColor = Contr[69].szin_s;
                            ((BCDateTimePicker)c).CalendarTrailingForeColor = Contr[68].szin_s;
                            ((BCDateTimePicker)c).CalendarMonthBackground = Contr[69].szin_s;
                            ((BCDateTimePicker)c).CalendarTitleBackColor = Contr[67].szin_s;
                            ((BCDateTimePicker)c).CalendarTitleForeColor = Contr[66].szin_s;

                            ((BCDateTimePicker)c).BackDisabledColor = Contr[84].szin_s;


                        }
                        break;

                    }

                // Same calendar keys as the pickers (65 to 69), set through MonthCalendar's own
                // property names.
                case "System.Windows.Forms.MonthCalendar":
                    {

                        if (c.Tag == null || c.Tag.ToString() == "")
                        {
                            ((MonthCalendar)c).ForeColor = Contr[65].szin_s;
                            ((MonthCalendar)c).BackColor = Contr[69].szin_s;
                            ((MonthCalendar)c).TrailingForeColor = Contr[68].szin_s;
                            ((MonthCalendar)c).TitleBackColor = Contr[67].szin_s;
                            ((MonthCalendar)c).TitleForeColor = Contr[66].szin_s;
                        }
                        break;
                    }

                // Untagged tree views get keys 70 and 71 for text and background and key 72 for
                // the connecting lines.
                case "System.Windows.Forms.TreeView":
                    {

                        if (c.Tag == null || c.Tag.ToString() == "")
                        {
                            ((TreeView)c).ForeColor = Contr[70].szin_s;
                            ((TreeView)c).BackColor = Contr[71].szin_s;
                            ((TreeView)c).LineColor = Contr[72].szin_s;
                        }
                        break;
                    }

                // Untagged grids get cell colours from keys 11 and 12, row headers reuse those
                // same cell keys, and column headers use keys 13 and 14.
                case "System.Windows.Forms.DataGridView":
                    {


                        // Setting EnableHeadersVisualStyles to false is required. While visual
                        // styles are enabled, WinForms draws headers with the system theme and
                        // ignores the header cell style colours set below.
                        if (c.Tag == null || c.Tag.ToString() == "")
                        {
                            ((DataGridView)c).RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single;
                            ((DataGridView)c).EnableHeadersVisualStyles = false;
                            ((DataGridView)c).DefaultCellStyle.ForeColor = Contr[11].szin_s;
                            ((DataGridView)c).DefaultCellStyle.BackColor = Contr[12].szin_s;
                            ((DataGridView)c).RowHeadersDefaultCellStyle.ForeColor = Contr[11].szin_s;
                            ((DataGridView)c).RowHeadersDefaultCellStyle.BackColor = Contr[12].szin_s;

                            ((DataGridView)c).ColumnHeadersDefaultCellStyle.ForeColor = Contr[13].szin_s;
                            ((DataGridView)c).ColumnHeadersDefaultCellStyle.BackColor = Contr[14].szin_s;



                            ((DataGridView)c).BackgroundColor = Contr[75].szin_s;

                            ((DataGridView)c).GridColor = Contr[76].szin_s;
                        }
                        break;
                    }
                // Untagged menu strips share the renderer stored under "menu", with color table id
                // 0. The first MenuStrip ever styled creates that renderer, whatever its name. A
                // later strip named c_menu_Strip1 then gets a separate renderer under its own
                // name. Every other strip reuses "menu".
                case "System.Windows.Forms.MenuStrip":
                    {

                        // Tagged menu strips are skipped entirely, including their renderer, so
                        // they keep whatever renderer they already had.
                        if (((MenuStrip)c).Tag == null || ((MenuStrip)c).Tag.ToString() == "")
                        {
                            byte i = 0;
                            // This branch runs only once per instance, when "menu" is still
                            // missing. It sets the table id to i (0) and useColorTable only when
                            // creating the renderer.
                            if (MenuScr.ContainsKey("menu") == false)
                            {

                                MenuScr.Add("menu", new ToolStripProfessionalRenderer(new TanColorTable()));
                                Renderer_MenuStrip = MenuScr["menu"];
                                ((TanColorTable)Renderer_MenuStrip.ColorTable).color_Tabla_Azon =i;
                                ((TanColorTable)Renderer_MenuStrip.ColorTable).useColorTable = szin_user_erdeti;
                                ((MenuStrip)c).Renderer = Renderer_MenuStrip;



                            }
                            else if (((MenuStrip)c).Name == "c_menu_Strip1")
                            {

                                // The named renderer also gets id 0, so it uses the same Contr
                                // keys as the shared one but can hold its own table contents.
                                if (MenuScr.ContainsKey(((MenuStrip)c).Name) == false)
                                {

                                    MenuScr.Add(((MenuStrip)c).Name, new ToolStripProfessionalRenderer(new TanColorTable()));
                                    Renderer_MenuStrip = MenuScr[((MenuStrip)c).Name];
                                    ((TanColorTable)Renderer_MenuStrip.ColorTable).color_Tabla_Azon = i;
                                    ((TanColorTable)Renderer_MenuStrip.ColorTable).useColorTable = szin_user_erdeti;
                                    ((MenuStrip)c).Renderer = Renderer_MenuStrip;



                                }
                                else 
                                {

                                    // On later passes the cached renderer is reattached. Its id
                                    // and useColorTable are not touched again.
                                    Renderer_MenuStrip = MenuScr[((MenuStrip)c).Name];

                                    ((MenuStrip)c).Renderer = Renderer_MenuStrip;

                                }
                            }
                            else
                            {
                                // Requires that "menu" already exists, which holds because the
                                // first branch creates it whenever it is missing.
                                Renderer_MenuStrip = MenuScr["menu"];

                                ((MenuStrip)c).Renderer = Renderer_MenuStrip;

                            }

                            // Only top-level items are visited. Nested submenus keep the drop-down
                            // ForeColor they already had.
                            for (byte i1 = 0; ((MenuStrip)c).Items.Count > i1; i1++)
                            {

                                // The cast requires each top-level item to be a ToolStripMenuItem.
                                // Any other item type in the strip throws InvalidCastException
                                // here.
                                var item = (ToolStripMenuItem)((MenuStrip)c).Items[i1];
                                
                                // Key 15 colours the drop-down text of each top-level item and,
                                // just below, the strip's own text. Key 10 colours the strip
                                // background.
                                item.DropDown.ForeColor = Contr[15].szin_s;
                            }
                            ((MenuStrip)c).ForeColor = Contr[15].szin_s;
                            ((MenuStrip)c).BackColor = Contr[10].szin_s;
                            // Pushes the menu keys into whichever renderer was attached above. The
                            // strip already holds a reference to that renderer, so its next
                            // repaint uses these colours.
                            Renderer_MenuStrip = ToolStript_beallit(Renderer_MenuStrip, ref Contr, true);

                        }
                        break;
                    }
                // Only exact ToolStrip instances reach this case. An empty Tag is treated as
                // "100", meaning tool strip colours. A Tag from 100 to 255 is kept, and anything
                // else leaves the strip unchanged. The Tag value is written into the renderer's
                // table id when the renderer is first created for this Name.
                case "System.Windows.Forms.ToolStrip":
                    byte i5 = 0;
                    // With a null Tag, calling ToString on it throws. The empty catch keeps i5 at
                    // 0 in that case and for any non-byte text.
                    try
                    {
                        i5 = Convert.ToByte(((ToolStrip)c).Tag.ToString());
                    }
                    catch (Exception)
                    {

                    }
                    // Example: Tag "50" parses to 50, fails all three tests and is skipped. Tag
                    // "101" passes and gets status strip colours.
                    if (((ToolStrip)c).Tag == null || ((ToolStrip)c).Tag.ToString() == "" || i5 >= 100)
                    {
                       
                        
                            // Writing "100" into the Tag changes the control itself. Later passes
                            // and any other code reading the Tag will see "100" instead of empty.
                            if (((ToolStrip)c).Tag == null || ((ToolStrip)c).Tag.ToString() == "")
                            {
                                ((ToolStrip)c).Tag = "100";
                            }
                            // This reparse always succeeds, because the Tag is now either "100" or
                            // a string that already parsed as at least 100.
                            i5 = Convert.ToByte(((ToolStrip)c).Tag.ToString());
                            // The id is fixed here, on first creation for this Name. If the Tag
                            // changes later, the branch below follows the new Tag while the table
                            // keeps its original id.
                            if (ToolScr.ContainsKey(((ToolStrip)c).Name) == false)
                            {

                                ToolScr.Add(((ToolStrip)c).Name, new ToolStripProfessionalRenderer(new TanColorTable()));

                                // Exactly 100 is the tool strip id. Every other accepted value
                                // (101 to 255) goes through the status strip renderer field. Only
                                // 101 then has a matching set of keys in ToolStript_beallit.
                                if (i5 == 100)
                                {
                                    Renderer_ToolStrip = ToolScr[((ToolStrip)c).Name];
                                ((TanColorTable)Renderer_ToolStrip.ColorTable).color_Tabla_Azon = i5;
                                    ((TanColorTable)Renderer_ToolStrip.ColorTable).useColorTable = szin_user_erdeti;
                                    ((ToolStrip)c).Renderer = Renderer_ToolStrip;
                                }
                                else
                                {
                                    // For a Tag such as "150", the table id becomes 150.
                                    // ToolStript_beallit then copies nothing, so only ForeColor
                                    // from key 38 is applied below.
                                    Renderer_StatusStrip = ToolScr[((ToolStrip)c).Name];
                                ((TanColorTable)Renderer_StatusStrip.ColorTable).color_Tabla_Azon = i5;
                                    ((TanColorTable)Renderer_StatusStrip.ColorTable).useColorTable = szin_user_erdeti;
                                    ((ToolStrip)c).Renderer = Renderer_StatusStrip;
                                }



                            }
                            // Runs on every pass. It reloads the cached renderer, pushes the
                            // current Contr colours into it, and reassigns it to the strip.
                            if (i5 == 100)
                            {
                                Renderer_ToolStrip = ToolScr[((ToolStrip)c).Name];

                            // Colours are pushed before the renderer is reassigned, so the strip's
                            // repaint after the Renderer change already draws the new table.
                            Renderer_ToolStrip = ToolStript_beallit(Renderer_ToolStrip, ref Contr, true);
                                ((ToolStrip)c).ForeColor = Contr[9].szin_s;
                                ((ToolStrip)c).Renderer = Renderer_ToolStrip;
                            }
                            else
                            {
                                Renderer_StatusStrip = ToolScr[((ToolStrip)c).Name];

                            // Uses the status strip keys when the stored id is 101. For other ids
                            // above 100 this call leaves the table unchanged.
                            Renderer_StatusStrip = ToolStript_beallit(Renderer_StatusStrip, ref Contr, true);
                                ((ToolStrip)c).ForeColor = Contr[38].szin_s;
                                ((ToolStrip)c).Renderer = Renderer_StatusStrip;
                            }
                        
                    }

                    break;



            }

        }


        /// <summary>
        /// Styles every control under f, depth first, parent before children. f itself is not
        /// styled. Recursion depth follows the nesting depth of the control tree.
        /// </summary>
        public void Control_szinek_bealit(Control f)
        {
            foreach (Control c in f.Controls)
            {
                // For a Control, HasChildren is true exactly when Controls.Count is above zero, so
                // the inner test always passes once this one does.
                if (c.Controls.Count > 0)
                {
                    if (c.HasChildren)
                    {
                        // The container is styled before its children. Children of a Panel or
                        // TabControl can then override the inherited look with their own type's
                        // colours.
                        Control_beall(c);
                        Control_szinek_bealit(c);
                    }
                }
                else
                {
                    Control_beall(c);
                }
            }
            
        }

        /// <summary>
        /// Entry point for a whole form. It sets the icon from icon_nev_p when such a file is
        /// found, paints the form with key 0, then styles every nested control as the Control
        /// overload does. A Form argument binds here rather than to the Control overload, because
        /// Form is the more specific parameter type.
        /// </summary>
        public void Control_szinek_bealit(Form f)
        {
            szinek_r x;
            // The relative path under Application.StartupPath is tried first, so a bare file name
            // resolves against the program folder rather than the working directory. The Icon is
            // created directly from the file, and an unreadable icon file makes the Icon
            // constructor throw.
            if (icon_nev_p != "" && System.IO.File.Exists(Application.StartupPath + "\\" + icon_nev_p))
            {
                System.Drawing.Icon ikon = new System.Drawing.Icon(Application.StartupPath + "\\" + icon_nev_p);
                f.Icon = ikon;
            }
            else
            {
                // Fallback for a full path or one relative to the current directory. For an empty
                // name, File.Exists returns false, so the form keeps its icon.
                if (System.IO.File.Exists(icon_nev_p))
                {
                    System.Drawing.Icon ikon = new System.Drawing.Icon(icon_nev_p);
                    f.Icon = ikon;
                }
            }

            // The form background comes from key 0, the same key as untagged panels.
            x = Contr[0];
            f.BackColor = x.szin_s;
            // Same traversal as the Control overload. Each direct child is styled, then its
            // subtree is styled through the Control overload.
            foreach (Control c in f.Controls)
            {
                if (c.Controls.Count > 0)
                {
                    Control_beall(c);
                    if (c.HasChildren) Control_szinek_bealit(c);
                }
                else
                {
                    Control_beall(c);
                }
            }
        }

    }
}
