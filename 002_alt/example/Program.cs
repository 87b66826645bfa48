using System;
using System.IO;
using System.Windows.Forms;
using alt;

namespace alt_example
{
    /// <summary>
    /// A form coloured by the alt library from the user's settings file (alt_example.xml beside
    /// the program); the button checks the number in the text box and spells it in Hungarian.
    /// </summary>
    class Peldaform : Form
    {
        readonly ColorSettings cs;
        readonly TextBox szam = new TextBox { Left = 20, Top = 20, Width = 120 };
        readonly Label betuvel = new Label { Left = 20, Top = 80, Width = 520, Height = 40 };

        public Peldaform()
        {
            Text = "alt példa";
            Width = 600;
            Height = 420;
            cs = new ColorSettings(true, true, "", "adatok/ceg.db", Text, Path.Combine(Application.StartupPath, "alt_example.xml"));

            var menu = new MenuStrip { Name = "menuStrip1" };
            menu.Items.Add(new ToolStripMenuItem("Fájl", null, new ToolStripMenuItem("Kilépés", null, (s, e) => Close())));
            var tool = new ToolStrip { Name = "toolStrip1" };
            tool.Items.Add(new ToolStripButton("Új"));
            tool.Items.Add(new ToolStripSeparator());
            tool.Items.Add(new ToolStripButton("Mentés"));
            var status = new StatusStrip { Name = "statusStrip1" };
            status.Items.Add(new ToolStripStatusLabel("Adatbázis: " + cs.xml_kezelo_.adatbazis_path));

            var tabs = new FlatTabControl.FlatTabControl { Top = 60, Left = 10, Width = 560, Height = 260 };
            var lap1 = new TabPage("Szám betűvel");
            var lap2 = new TabPage("Vezérlők");
            tabs.TabPages.Add(lap1);
            tabs.TabPages.Add(lap2);
            var gomb = new Button { Left = 160, Top = 18, Width = 120, Text = "Betűvel" };
            gomb.Click += (s, e) =>
            {
                int n;
                if (cs.Ok_szam(szam, "0", out n)) betuvel.Text = cs.ALTU_Szambetu(n);
            };
            lap1.Controls.AddRange(new Control[] { szam, gomb, betuvel });
            lap2.Controls.Add(new NewProgressBar { Left = 20, Top = 20, Width = 300, Height = 24, Value = 60 });
            lap2.Controls.Add(new BCDateTimePicker { Left = 20, Top = 60, Width = 200 });

            Controls.Add(tabs);
            Controls.Add(tool);
            Controls.Add(menu);
            Controls.Add(status);
            MainMenuStrip = menu;
            cs.xml_kezelo_.Control_szinek_bealit(this);
        }

        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.Run(new Peldaform());
        }
    }
}
