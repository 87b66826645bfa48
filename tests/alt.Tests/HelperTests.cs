/*
 * xUnit tests for the helpers in ColorSettings, alt_alap, szinek_r and two hand-painted controls,
 * checked through their visible effects: returned values, reformatted text boxes, grid order,
 * navigator widths, window states and painted pixels. Where a helper may pop up a message, the
 * call runs inside Boxes.Answer, and its result is compared with the expected message texts; a
 * DialogResult is passed where a question needs an answer.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using alt;
using Xunit;

/// <summary>Checks, grid helpers, words, bytes, passwords, forms, painting, messages.</summary>
public class HelperTests
{
    /// <summary>
    /// xUnit builds a new class instance for each test, so each test gets its own ColorSettings.
    /// </summary>
    readonly ColorSettings cs = new ColorSettings();

    [Fact]
    public void Input_checks_warn_on_bad_entries()
    {
        var tb = new TextBox { Text = "7" };
        int n;
        double d;
        DateTime date;
        Assert.True(cs.Ok_szam(tb));
        // With a format, the check also rewrites the box: "7" with "000" becomes "007", and n
        // receives 7.
        Assert.True(cs.Ok_szam(tb, "000", out n));
        Assert.Equal((7, "007"), (n, tb.Text));
        // ToString uses the current culture, so the decimal separator matches what the parse
        // inside Ok_szam expects.
        tb.Text = 1.5.ToString();
        Assert.True(cs.Ok_szam(tb, "0.00", out d));
        Assert.Equal(1.5.ToString("0.00"), tb.Text);
        Assert.True(cs.Ok_szam_s(3.25.ToString(), out d));
        Assert.Equal(3.25, d);
        Assert.True(cs.Ok_dat("2026-12-16", out date));
        Assert.Equal(new DateTime(2026, 12, 16), date);
        // "hét" is not a number, so each of the five failing checks below should raise exactly one
        // message; afterwards the box text must stay unchanged.
        tb.Text = "hét";
        var texts = Boxes.Answer(() =>
        {
            Assert.False(cs.Ok_szam(tb));
            Assert.False(cs.Ok_szam(tb, "0", out n));
            Assert.False(cs.Ok_szam_s("x", out n));
            Assert.False(cs.Ok_szam_s("x", out d));
            Assert.False(cs.Ok_dat("nem dátum", out date));
        });
        Assert.Equal(new[] { "Csak szám lehet. ", "Csak szám lehet. ", "Csak szám lehet. ", "Csak szám lehet. ", "Csak érvényes dátum lehet. " }, texts);
        Assert.Equal("hét", tb.Text);
    }

    [Fact]
    public void Grid_helpers_count_duplicates_sort_and_size_the_navigator()
    {
        var grid = new DataGridView { Left = 30 };
        grid.Columns.Add("id", "id");
        grid.Columns.Add("nev", "név");
        grid.Rows.Add(1, "b");
        grid.Rows.Add(2, "a");
        grid.Rows.Add(1, "c");
        int db = 0;
        // Column 0 from row 0 holds the value 1, which also appears in row 2, so the count is 2
        // and the message appears. Row 1's value 2 is unique, so the count is 1 and there is no
        // message.
        Assert.Equal(new[] { "Dupla!" }, Boxes.Answer(() => db = cs.grid_mezo_ertek_dupla(grid, "Dupla!", 0, 0)));
        Assert.Equal(2, db);
        Assert.Empty(Boxes.Answer(() => db = cs.grid_mezo_ertek_dupla(grid, "Dupla!", 1, 0)));
        Assert.Equal(1, db);
        // A row with a null id must not count as a match for row 1's value, so the count stays 1.
        grid.Rows.Add(null, "bb");
        Assert.Empty(Boxes.Answer(() => db = cs.grid_mezo_ertek_dupla(grid, "Dupla!", 1, 0)));
        Assert.Equal(1, db);

        // The same call twice flips the order of column 1: first ascending with "a" on top, then
        // descending with "c" on top.
        cs.rendez_grid(grid, 0, 1);
        Assert.Equal("a", grid.Rows[0].Cells[1].Value);
        cs.rendez_grid(grid, 0, 1);
        Assert.Equal("c", grid.Rows[0].Cells[1].Value);

        // After positioning, the navigator items together span from the left to 20 pixels short of
        // the grid's right edge.
        var nav = new BindingNavigator(true);
        nav.Items.Add(new ToolStripLabel { Name = "toolStripL_space", AutoSize = false, Width = 5 });
        cs.tool_ossz_poz(grid, nav);
        int right = grid.Left + grid.RowHeadersWidth + grid.Columns.Cast<DataGridViewColumn>().Sum(c => c.Width);
        Assert.Equal(right - 20, nav.Items.Cast<ToolStripItem>().Sum(i => i.Width));
        // The grid now ends at 30 + 4 + 5 + 5 = 44, so the room left is too small and the spacer
        // label must shrink to 0.
        grid.Columns[0].Width = 5;
        grid.Columns[1].Width = 5;
        grid.RowHeadersWidth = 4;
        cs.tool_ossz_poz(grid, nav);
        Assert.Equal(0, nav.Items["toolStripL_space"].Width);
    }

    [Fact]
    public void Numbers_are_spelled_in_Hungarian()
    {
        // A thousands part is joined to a non-zero remainder with a hyphen, as in 1001. A negative
        // number gets the " MINUSZ  " prefix with its exact spacing.
        Assert.Equal("NULLA", cs.ALTU_Szambetu(0));
        Assert.Equal("TIZENEGY", cs.ALTU_Szambetu(11));
        Assert.Equal("HUSZ", cs.ALTU_Szambetu(20));
        Assert.Equal("KETTŐEZER", cs.ALTU_Szambetu(2000));
        Assert.Equal("EGYEZER-EGY", cs.ALTU_Szambetu(1001));
        Assert.Equal("EGYSZÁZHUSZONHÁROMEZER-NÉGYSZÁZÖTVENHAT", cs.ALTU_Szambetu(123456));
        Assert.Equal("EGYMILLIÓ-KETTŐSZÁZHARMINCNÉGYEZER-ÖTSZÁZHATVANHÉT", cs.ALTU_Szambetu(1234567));
        Assert.Equal("KETTŐMILLIÓ", cs.ALTU_Szambetu(2000000));
        Assert.Equal(" MINUSZ  TIZENKETTŐ", cs.ALTU_Szambetu(-12));
    }

    [Fact]
    public void Objects_go_to_bytes_and_back()
    {
        var h = new Hashtable { ["szín"] = "piros", ["db"] = 3 };
        var back = (Hashtable)cs.FromBinary(cs.ToBinary(h));
        Assert.Equal(("piros", 3), ((string)back["szín"], (int)back["db"]));
        // Three arbitrary bytes are not a valid payload, so deserializing must throw.
        Assert.ThrowsAny<Exception>(() => cs.FromBinary(new byte[] { 1, 2, 3 }));
    }

    [Fact]
    public void Passwords_are_scrambled_both_ways()
    {
        // Scrambling twice gives back the input, so the same call both encodes and decodes.
        Assert.Equal("psr", cs.jelszo_t("abc"));
        Assert.Equal("Jelszó123", cs.jelszo_t(cs.jelszo_t("Jelszó123")));
    }

    [Fact]
    public void An_open_form_is_brought_back()
    {
        using (var f = new Form())
        {
            f.Show();
            f.WindowState = FormWindowState.Minimized;
            // With the form's own handle, CheckOpened returns true and restores a minimized form
            // to Normal. A handle that does not match returns false.
            Assert.True(cs.CheckOpened(f, f.Handle.ToInt32(), false));
            Assert.Equal(FormWindowState.Normal, f.WindowState);
            Assert.True(cs.CheckOpened(f, f.Handle.ToInt32(), true));
            Assert.True(f.Visible);
            Assert.False(cs.CheckOpened(f, f.Handle.ToInt32() + 12345, false));
        }
    }

    [Fact]
    public void Tree_node_check_box_is_hidden_through_user32()
    {
        var tree = new TreeView { CheckBoxes = true };
        TreeNode node = tree.Nodes.Add("elem");
        // Creating the control gives the tree a window handle before its node's check box is
        // hidden. The test has no assertion and passes if the call does not throw.
        tree.CreateControl();
        cs.HideCheckBox(tree, node);
    }

    [Fact]
    public void Hand_painted_controls_paint_their_colours()
    {
        var bar = new NewProgressBar { Width = 200, Height = 20, Maximum = 100, Value = 50, BackColor = Color.Red, ForeColor = Color.Blue };
        using (var bmp = new Bitmap(200, 20))
        using (var g = Graphics.FromImage(bmp))
        {
            // OnPaint is protected, so it is called through reflection to paint into the bitmap.
            // At value 50 of 100, pixels at x 2 and 97 take the fore colour, while x 1 and 99 keep
            // the back colour.
            typeof(Control).GetMethod("OnPaint", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(bar, new object[] { new PaintEventArgs(g, new Rectangle(0, 0, 200, 20)) });
            Assert.Equal(new[] { Color.Red, Color.Blue, Color.Blue, Color.Red }.Select(c => c.ToArgb()),
                new[] { bmp.GetPixel(1, 10), bmp.GetPixel(2, 10), bmp.GetPixel(97, 10), bmp.GetPixel(99, 10) }.Select(c => c.ToArgb()));
        }
        // ComboBoxRenderer draws the drop-down button with visual styles only (run.sh turns on Mono's).
        Application.EnableVisualStyles();
        using (var f = new Form { StartPosition = FormStartPosition.Manual, Location = new Point(0, 0) })
        {
            // A disabled picker should paint with BackDisabledColor. The form is placed at 0,0 and
            // shown, and events are pumped, so the painted pixel can be read back from the screen.
            var dtp = new BCDateTimePicker { Enabled = false, BackDisabledColor = Color.Lime, Width = 150 };
            f.Controls.Add(dtp);
            f.Show();
            Application.DoEvents();
            dtp.Refresh();
            using (var screen = new Bitmap(1, 1))
            using (var g = Graphics.FromImage(screen))
            {
                g.CopyFromScreen(dtp.PointToScreen(new Point(60, dtp.Height - 2)), Point.Empty, new Size(1, 1));
                Assert.Equal(Color.Lime.ToArgb(), screen.GetPixel(0, 0).ToArgb());
            }
        }
    }

    [Fact]
    public void Messages_questions_and_colours()
    {
        var a = new alt_alap("Cím");
        // hiba_ir shows its text as one message. kerdes returns true for a Yes answer and false
        // for No.
        Assert.Equal(new[] { "Hiba!" }, Boxes.Answer(() => a.hiba_ir("Hiba!")));
        bool yes = false, no = true;
        Boxes.Answer(() => yes = a.kerdes("Mehet?"), DialogResult.Yes);
        Boxes.Answer(() => no = a.kerdes("Mehet?"), DialogResult.No);
        Assert.True(yes);
        Assert.False(no);

        // A six-digit hex string becomes an opaque colour: "ff8000" gives alpha 255, red 255,
        // green 128, blue 0.
        Assert.Equal(Color.FromArgb(255, 255, 128, 0), new szinek_r("c", "", "ff8000", Color.Empty).szin_s);
        // When a named colour is given, it wins over the hex text "000000": szin_h becomes
        // "FF0000".
        var named = new szinek_r("c", "", "000000", Color.Red);
        Assert.Equal(("FF0000", Color.Red), (named.szin_h, named.szin_s_nev));
        Color bad = Color.Black;
        // An invalid hex string shows a message and leaves szin_s as Color.Empty.
        Assert.Equal(new[] { "Nem megfeleő szín a xml fileban. > zz1234" }, Boxes.Answer(() => bad = new szinek_r("c", "", "zz1234", Color.Empty).szin_s));
        Assert.Equal(Color.Empty, bad);
        Assert.True(a.IsValidHexString("0aF9"));
        Assert.False(a.IsValidHexString("0g"));
        // Spaces and tabs are removed everywhere, not only at the ends.
        Assert.Equal("abc", cs.Replace_char_ures(" a b\tc "));
    }
}
