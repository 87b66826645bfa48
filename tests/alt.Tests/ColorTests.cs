/*
 * Exercises the colour settings object xml_kezelo_. Its palette Contr maps byte keys to colours.
 * Control_szinek_bealit pushes that palette into a form's controls, the Tag rules pick which
 * controls are painted, and each strip gets a TanColorTable renderer. Other tests cover the
 * per-user XML file, which stores a path and the colours and is re-read by new ColorSettings
 * objects, and the reset of strip colours to TanColorTable defaults.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using alt;
using Xunit;
using KnownColors = alt.TanColorTable.KnownColors;

/// <summary>Colouring a form, the settings file, the default strip colours.</summary>
public class ColorTests
{
    /// <summary>
    /// Each call gets its own new file unless one is passed in.
    /// </summary>
    static ColorSettings Settings(string icon = "", string file = null) =>
        new ColorSettings(true, false, icon, "", "Teszt", file ?? Boxes.TempFile("szinek.xml"));

    [Fact]
    public void Palette_reaches_every_control_kind_and_the_strip_renderers()
    {
        string ico = Boxes.TempFile("ikon.ico");
        // A real icon file, so the form's icon can be replaced (checked below).
        using (var s = File.Create(ico)) SystemIcons.Application.Save(s);
        var x = Settings(ico).xml_kezelo_;
        // The red channel equals the key, so every entry differs. For example, entry 57 becomes
        // ARGB(255, 57, 90, 160), and any mixed-up index shows up in the asserts.
        foreach (var kv in x.Contr) kv.Value.szin_s = Color.FromArgb(255, kv.Key, 90, 160);
        Color C(byte i) => x.Contr[i].szin_s;

        var f = new Form();
        var label = new Label(); var text = new TextBox(); var button = new Button(); var check = new CheckBox();
        var combo = new ComboBox(); var list = new ListBox(); var radio = new RadioButton(); var progress = new NewProgressBar();
        // The label inside the group box gets plain label colours C(1) and C(2), which shows
        // nested controls are reached.
        var group = new GroupBox(); var inner = new Label(); group.Controls.Add(inner);
        var grid = new DataGridView(); var tree = new TreeView(); var dtp = new DateTimePicker(); var bcdtp = new BCDateTimePicker();
        var cal = new MonthCalendar(); var panel = new Panel();
        var tabs = new TabControl(); tabs.TabPages.Add(new TabPage("a"));
        var flat = new FlatTabControl.FlatTabControl(); flat.TabPages.Add(new TabPage("b"));
        var menu = new MenuStrip { Name = "menu1" }; menu.Items.Add(new ToolStripMenuItem("Fájl"));
        var tool = new ToolStrip { Name = "tool1" };
        var status = new StatusStrip { Name = "status1" };
        f.Controls.AddRange(new Control[] { label, text, button, check, combo, list, radio, progress, group, grid, tree, dtp, bcdtp, cal, panel, tabs, flat, menu, tool, status });
        Icon before = f.Icon;
        x.Control_szinek_bealit(f);

        Assert.Equal(C(0), f.BackColor);
        Assert.NotSame(before, f.Icon);
        Assert.Equal(new[] { C(1), C(2), C(4), C(5), C(3), C(57), C(6), C(61), C(7), C(58), C(59), C(60), C(62), C(63), C(8), C(64), C(73), C(74), C(1), C(2), C(0) },
            new[] { label.ForeColor, label.BackColor, text.ForeColor, text.BackColor, button.ForeColor, button.BackColor, check.ForeColor, check.BackColor,
                combo.ForeColor, combo.BackColor, list.ForeColor, list.BackColor, radio.ForeColor, radio.BackColor, group.ForeColor, group.BackColor,
                progress.ForeColor, progress.BackColor, inner.ForeColor, inner.BackColor, panel.BackColor });
        Assert.Equal(new[] { C(11), C(12), C(13), C(14), C(75), C(76), C(70), C(71), C(72), C(65), C(67), C(84), C(67), C(79), C(79) },
            new[] { grid.DefaultCellStyle.ForeColor, grid.DefaultCellStyle.BackColor, grid.ColumnHeadersDefaultCellStyle.ForeColor,
                grid.ColumnHeadersDefaultCellStyle.BackColor, grid.BackgroundColor, grid.GridColor, tree.ForeColor, tree.BackColor, tree.LineColor,
                dtp.CalendarForeColor, bcdtp.CalendarTitleBackColor, bcdtp.BackDisabledColor, cal.TitleBackColor, tabs.TabPages[0].BackColor, flat.TabPages[0].BackColor });
        Assert.Equal(new[] { C(80), C(82), C(81), C(83) }, new[] { flat.BorderColor, flat.myBackColor_title, flat.SelectBackColor, flat.ButtonBackColor });

        var menuTable = (TanColorTable)((ToolStripProfessionalRenderer)menu.Renderer).ColorTable;
        var toolTable = (TanColorTable)((ToolStripProfessionalRenderer)tool.Renderer).ColorTable;
        var statusTable = (TanColorTable)((ToolStripProfessionalRenderer)status.Renderer).ColorTable;
        // Table IDs: 0 for the menu, 100 for the tool strip and 101 for the status strip. The tool
        // strip's Tag also reads "100".
        Assert.Equal(new byte[] { 0, 100, 101 }, new[] { menuTable.color_Tabla_Azon, toolTable.color_Tabla_Azon, statusTable.color_Tabla_Azon });
        Assert.Equal(new[] { C(22), C(17), C(34), C(49), C(45), C(51), C(10), C(9) },
            new[] { menuTable.MenuStripGradientBegin, menuTable.SeparatorDark, toolTable.ToolStripBorder, toolTable.SeparatorDark,
                statusTable.ToolStripBorder, statusTable.SeparatorDark, menu.BackColor, tool.ForeColor });
        Assert.Equal("100", tool.Tag);
        menuTable.useColorTable = true;
        // With useColorTable set, the table returns the stock professional colours, not the
        // palette's.
        Assert.Equal(new ProfessionalColorTable().MenuStripGradientBegin, menuTable.MenuStripGradientBegin);
    }

    [Fact]
    public void Tag_decides_whether_a_control_is_coloured()
    {
        var x = Settings().xml_kezelo_;
        x.Contr[1].szin_s = Color.Crimson;
        var labels = new[] { "7", "120", "abc*", "abc" }.Select(t => new Label { Tag = t, ForeColor = Color.Black }).ToArray();
        var f = new Form();
        f.Controls.AddRange(labels);
        x.Control_szinek_bealit(f);
        // Of the four tags, only "120" and "abc*" get the palette colour; "7" and "abc" keep
        // black.
        Assert.Equal(new[] { Color.Black, Color.Crimson, Color.Crimson, Color.Black }, labels.Select(l => l.ForeColor));
    }

    [Fact]
    public void Settings_file_keeps_users_paths_and_colours()
    {
        string file = Boxes.TempFile("beallitas.xml");
        var x = new ColorSettings(true, true, "", @"D:\adat\ceg.mdb", "Teszt", file).xml_kezelo_;
        XElement system = XDocument.Load(file).Root.Elements("Felhaszn").Single();
        Assert.Equal("SYSTEM", (string)system.Attribute("Felhasz"));
        Assert.Equal(@"D:\adat\ceg.mdb", (string)system.Elements().First());
        Assert.Equal("Control", (string)system.Element("Form_backcolor").Element("nev"));
        // One element per palette entry, plus the path element that comes first.
        Assert.Equal(x.Contr.Count + 1, system.Elements().Count());

        // The first call for a new user returns false and the repeat returns true.
        Assert.False(x.xml_create1(@"C:\anna", "anna"));
        Assert.True(x.xml_create1(@"C:\anna", "anna"));
        x.UserName = "system";
        x.xml_user_get();
        // Listed upper-case, without SYSTEM itself.
        Assert.Equal(new[] { "ANNA" }, x.node_felhaszn.Cast<string>());

        Assert.Equal(@"C:\uj", x.xmlFelhaszn_path_szin("anna", @"C:\uj", true));
        // The user name lookup ignores case: written as "anna", read as "ANNA".
        Assert.Equal(@"C:\uj", x.xmlFelhaszn_path_szin("ANNA", "", false));
        Assert.Equal("", x.xmlFelhaszn_path_szin("nincs", "", false));
        Assert.Equal("", x.UserName);

        x.Contr[0].szin_s = Color.Red;
        x.Contr[0].uj_control_szin = true;
        // Only entries flagged uj_control_szin are written. The new object on the same file reads
        // them back.
        x.xmlFelhaszn_path_szin("SYSTEM", @"D:\adat\ceg.mdb", true);
        var again = new ColorSettings(true, true, "", "", "Teszt", file).xml_kezelo_;
        Assert.Equal(Color.Red, again.Contr[0].szin_s);
        Assert.Equal(@"D:\adat\ceg.mdb", again.adatbazis_path);
    }

    [Fact]
    public void Existing_file_gets_default_colours_and_another_users_colours_are_updated_in_place()
    {
        string file = Boxes.TempFile("szinek.xml");
        var x = Settings(file: file).xml_kezelo_;
        XElement Colour(string name) => XDocument.Load(file).Root.Element("Felhaszn").Element(name);
        string fresh = Colour("Menu_ToolStripDropDownBackground").ToString();
        var doc = XDocument.Load(file);
        doc.Root.Element("Felhaszn").Element("Menu_ToolStripDropDownBackground").Remove();
        doc.Save(file);
        Settings(file: file);
        // A missing colour element is added again with the same default it had in a fresh file.
        Assert.Equal(fresh, Colour("Menu_ToolStripDropDownBackground").ToString());

        // The user has colours and no Path.
        x.szin_adat = szin_adatb_e.kell_szin_mas_user;
        x.xml_szin_tomb_nullaz(false);
        x.Contr[0].szin_s = Color.Red;
        x.Contr[0].uj_control_szin = true;
        x.xmlFelhaszn_path_szin("SYSTEM", "", true);
        Assert.Equal("Red", (string)Colour("Form_backcolor").Element("nev"));
        // The colour is updated in place, with no second Form_backcolor element.
        Assert.Single(XDocument.Load(file).Root.Element("Felhaszn").Elements("Form_backcolor"));
    }

    [Fact]
    public void Default_strip_colours_reset_the_table_and_the_palette()
    {
        var x = Settings().xml_kezelo_;
        var renderer = new ToolStripProfessionalRenderer(new TanColorTable());
        var table = (TanColorTable)renderer.ColorTable;
        table.color_Tabla_Azon = 100;
        table.tanRGB[KnownColors.ToolStripBorder] = Color.Red;
        x.Contr[34].szin_s = Color.Blue;
        // Table 100 is the tool strip's. Its border value and palette entry 34 both return to the
        // TanColorTable default.
        x.szin_Default_Rendered(ref renderer, ref x.Contr);
        Color tan = new TanColorTable().tanRGB[KnownColors.ToolStripBorder];
        Assert.Equal(tan, table.ToolStripBorder);
        // Compared by ARGB, because Color equality also weighs named-colour state, not just the
        // channel values.
        Assert.Equal(tan.ToArgb(), x.Contr[34].szin_s.ToArgb());
    }
}
