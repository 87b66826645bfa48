/*
 * Drives the register through action lines ("scan barcode [qty]", "void n", "pay mode amount",
 * "close", "error n") and waits for their effects: buffer items, Main_f grids, rows saved in
 * ActualCeg, and log text. Some tests skip the register and call the barcode event or the save
 * step directly. Since all of them share the program's statics, each one starts with Nyugta.Reset.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using actual_nyugta;
using Xunit;

/// <summary>What the register stand-in's actions set going in the program.</summary>
public class RegisterTests
{
    /// <summary>The register's barcode event, as the register calls it.</summary>
    static ArticleData Scan(string barcode, out uint found)
    {
        // Only a1 and found are read. The other outputs are discarded.
        uint accepted, linked, beep, dialog;
        string text, line;
        var a1 = new ArticleData();
        var a2 = new ArticleData();
        HandleMicraEcoMax.HandleEventExt(HandleMicraEcoMax.EVENT_ARTICLE_BARCODE, "", 0, barcode, 1, "1", 0, out accepted, out found,
            out linked, ref a1, ref a2, out text, out beep, out dialog, out line);
        return a1;
    }

    [Fact]
    public void Scanned_barcode_is_answered_through_the_register()
    {
        Nyugta.Reset();
        var hm = Nyugta.Connect();
        try
        {
            Nyugta.Act("scan 5991234000011 2");
            // A scan of quantity 2 gives one buffer item. Its ValueAfterDiscSurch "840" is 2 ×
            // 420, the unit price seen in the saved rows below.
            Assert.True(Nyugta.WaitFor(() => HandleMicraEcoMax.oba_.Count == 1));
            OnlineBufferItem line = HandleMicraEcoMax.oba_[0];
            Assert.Equal(2u, line.TaxRate);
            Assert.Equal("2.00", line.QuantityOfSale);
            Assert.Equal("840", line.ValueAfterDiscSurch);
            Assert.Equal("Kenyér 1 kg", HandleMicraEcoMax.Cikk_n_b["5991234000011"].CikkNev);
        }
        finally { hm.m_close(); }
    }

    [Fact]
    public void Barcode_lookup_rules()
    {
        Nyugta.Reset();
        // With no register, the lookups below reach the database only through HandleEventExt.
        Nyugta.Connect(register: false);
        uint found;
        // An action price in the barcode's price column wins; the gross price is rounded.
        ArticleData a = Scan("5991234000028", out found);
        Assert.Equal(1u, found);
        Assert.Equal(("Tej 2,8% 1 l", 250u, 1u, 2u), (a.Name, a.Price, a.TaxRate, a.QAC));
        // A barcode linked through kerCikkKapcs.
        a = Scan("2000000000060", out found);
        Assert.Equal(("Csoki 100 g", 400u, 1u), (a.Name, a.Price, found));
        // A VAT code outside 1-5 and an unknown barcode are not found.
        Scan("5991234000042", out found);
        Assert.Equal(0u, found);
        Scan("1234567890123", out found);
        Assert.Equal(0u, found);
        // Leading zeros count only with EAN_NULL; the register gets its own barcode back.
        Scan("0004711", out found);
        Assert.Equal(0u, found);
        // Reset sets Ean_Null back to false for the next test.
        HandleMicraEcoMax.Ean_Null = true;
        a = Scan("0004711", out found);
        Assert.Equal(("Víz 1,5 l", 150u, "0004711", 1u), (a.Name, a.Price, a.Barcode, found));
    }

    [Fact]
    public void Barcode_of_several_articles_lists_them_and_is_not_found()
    {
        Nyugta.Reset();
        Nyugta.Connect(register: false);
        string[] listed = null;
        // This WinForms timer can only tick while Scan is still running if a message loop runs
        // inside that call. From there the timer reads F_vonalkod's grid and presses its accept
        // button.
        var timer = new Timer { Interval = 100 };
        timer.Tick += (s, e) =>
        {
            var fv = Application.OpenForms.OfType<F_vonalkod>().FirstOrDefault();
            if (fv == null) return;
            timer.Stop();
            listed = fv.Controls.OfType<DataGridView>().Single().Rows.Cast<DataGridViewRow>()
                .Select(r => r.Cells[1].Value + " " + r.Cells[3].Value).ToArray();
            fv.AcceptButton.PerformClick();
        };
        timer.Start();
        uint found;
        Scan("5991234000035", out found);
        // If no F_vonalkod ever opened, listed stays null and the last assert fails.
        timer.Dispose();
        Assert.Equal(0u, found);
        Assert.Equal(new[] { "Alma piros 1 kg 330", "Alma zöld 1 kg 350" }, listed);
    }

    [Fact]
    public void Receipt_in_progress_is_shown_in_Main_f_and_closing_releases_the_register()
    {
        Nyugta.Reset();
        // No Connect here: the AP label and the grids come from Main_f's own start.
        var f = new Main_f();
        f.Show();
        try
        {
            Assert.Equal("AP szám: " + Nyugta.Ap, Nyugta.Find<Label>(f, "l_ap").Text);
            // Quantity "1,5" uses a decimal comma. "void 1" marks row 0 rather than adding a row,
            // which is why the count stays 2.
            Nyugta.Act("scan 5991234000011\nscan 2000000000060 1,5\nvoid 1");
            var grid = Nyugta.Find<DataGridView>(f, "dgv_nyugta");
            Assert.True(Nyugta.WaitFor(() => grid.Rows.Count == 2 && (string)grid.Rows[0].Cells[5].Value == "sztornó"));
            // "600" is 1.5 × 400, with the quantity shown as "1.50".
            Assert.Equal(new object[] { 2u, "2000000000060", "Csoki 100 g", "1.50", "600", "" },
                grid.Rows[1].Cells.Cast<DataGridViewCell>().Select(c => c.Value).ToArray());
        }
        finally { f.Close(); }
        // Checked after the form has closed, when the register should be free again.
        Assert.Equal(1u, HandleMicraEcoMax.UnInitializeOpenedPLU());
    }

    /// <summary>
    /// The join counts line rows only under this run's AP code.
    /// </summary>
    static int Saved() => (int)Nyugta.Query("ActualCeg", "select count(*) from kerPenztargepSor s join kerPenztargepFej f on f.PenztargepFejID = s.PenztargepFejID where PenztargepKod = @p0", Nyugta.Ap).Rows[0][0];

    [Fact]
    public void Closed_receipts_are_saved_with_payments_lines_and_storno()
    {
        Nyugta.Reset();
        var hm = Nyugta.Connect();
        try
        {
            // 840 + 600, the milk voided; 500 by card and 1000 in cash, 60 handed back.
            Nyugta.Act("scan 5991234000011 2\nscan 5991234000028\nscan 2000000000060 1.5\nvoid 2\npay 2 500\npay 1 1000\nclose");
            // Four lines: bread, milk, the milk's storno line and chocolate. Total 840 + 250 − 250
            // + 600 = 1440.
            Assert.True(Nyugta.WaitFor(() => Saved() == 4));
            Nyugta.Act("scan 5991234000011\nclose");
            Assert.True(Nyugta.WaitFor(() => Saved() == 5));
            // Two receipts closed back to back, the second scanned while the first is saved.
            Nyugta.Act("scan 5991234000028 2\nscan 5991234000011\nclose\nscan 2000000000060\nclose");
            Assert.True(Nyugta.WaitFor(() => Saved() == 8));
        }
        finally { hm.m_close(); }
        // Ordered by ID so rows follow closing order. Skip(1) drops the ID itself.
        DataTable heads = Nyugta.Query("ActualCeg", "select PenztargepFejID, NyugtaSorszam, FizmodKod, ComputerName, UserID from kerPenztargepFej where PenztargepKod = @p0 order by 1", Nyugta.Ap);
        Assert.Equal(new object[] { "00001/00001", "1", Environment.MachineName, 7 }, heads.Rows[0].ItemArray.Skip(1).ToArray());
        Assert.Equal(new object[] { "00001/00002", "1", Environment.MachineName, 7 }, heads.Rows[1].ItemArray.Skip(1).ToArray());
        // Columns are joined by spaces and rows by "; ".
        string Rows(string sql, object id) =>
            string.Join("; ", Nyugta.Query("ActualCeg", sql, id).Rows.Cast<DataRow>().Select(r => string.Join(" ", r.ItemArray)));
        const string payments = "select FizmodKod, BruttoOsszeg from kerPenztargepFizmod where PenztargepFejID = @p0 order by PenztargepFizmodID";
        const string lines = "select Sorszam, CikkID, Mennyiseg, Egysegar, IsStorno from kerPenztargepSor where PenztargepFejID = @p0 order by PenztargepSorID";
        // Cash is stored as 940, that is 1440 minus the 500 paid by card, not the 1000 handed
        // over.
        Assert.Equal("2 500; 1 940", Rows(payments, heads.Rows[0][0]));
        // The storno line repeats Sorszam 2 with quantity −1. Egysegar holds the line value, e.g.
        // 2 × 420 = 840. "1,5" is formatted by the current culture, so this string assumes a
        // decimal-comma culture.
        Assert.Equal("1 1 2 840 False; 2 2 1 250 False; 2 2 -1 250 True; 3 6 1,5 600 False", Rows(lines, heads.Rows[0][0]));
        // The second receipt in BUFFER.TXT is paid by its own cash line alone.
        Assert.Equal("", Rows(payments, heads.Rows[1][0]));
        Assert.Equal("1 1 1 420 False", Rows(lines, heads.Rows[1][0]));
        // Receipt numbers keep counting across both back-to-back closes.
        Assert.Equal(new object[] { "00001/00003", "00001/00004" }, new[] { heads.Rows[2][1], heads.Rows[3][1] });
        Assert.Equal("1 2 2 500 False; 2 1 1 420 False", Rows(lines, heads.Rows[2][0]));
        Assert.Equal("1 6 1 400 False", Rows(lines, heads.Rows[3][0]));
    }

    [Fact]
    public void Save_reads_dotted_line_values_and_needs_a_payment_line()
    {
        Nyugta.Reset();
        Nyugta.Connect(register: false);
        // Set by hand because m_ini, which reads the AP number, is not called.
        HandleMicraEcoMax.P_AP_szam = Nyugta.Ap;
        // The save reads the _m copies: item for position 1 and barcode-to-CikkId mapping.
        HandleMicraEcoMax.oba_m[0] = new OnlineBufferItem { NumberOfPosition = 1, TypeOfPosition = 1, QuantityOfSale = "0.500", ValueAfterDiscSurch = "210.50", Barcode = "5991234000011" };
        HandleMicraEcoMax.Cikk_n_b_m["5991234000011"] = new CikkNevBarcode { CikkId = 1 };
        string buffer = Path.Combine(Nyugta.Dir, "BUFFER.TXT");
        // Sql_rogzit runs synchronously on the test thread here.
        var save = new Thread_micra { mentes_kesz = new System.Threading.ManualResetEvent(false) };
        // Without a payment line there is no receipt number: the save is refused before it starts.
        File.WriteAllText(buffer, "#\t1\t9\t2026.12.16 10:00:00\t211\r\n");
        save.Sql_rogzit(null);
        Assert.Contains("BUFFER.TXT 0. oszlop", Nyugta.Log);
        // No database read error means the refusal came from the file check alone.
        Assert.DoesNotContain("Adatbázis olvasási hiba", Nyugta.Log);
        File.AppendAllText(buffer, "$2\t1\t9\t1\t0\t0\t211\r\n");
        save.Sql_rogzit(null);
        DataTable saved = Nyugta.Query("ActualCeg", "select NyugtaSorszam, Mennyiseg, Egysegar from kerPenztargepSor s join kerPenztargepFej f on f.PenztargepFejID = s.PenztargepFejID where PenztargepKod = @p0", Nyugta.Ap);
        // The head line's 1 and 9 come back as "00001/00009". The dotted "0.500" and "210.50" are
        // read as 0.5 and 210.5.
        Assert.Equal(new object[] { "00001/00009", 0.5, 210.5 }, saved.Rows.Cast<DataRow>().Single().ItemArray);
    }

    [Fact]
    public void Register_error_is_shown_with_its_KOMENT_text()
    {
        Nyugta.Reset();
        var hm = Nyugta.Connect();
        try
        {
            Nyugta.Act("error 10");
            // Needs the KOMENT.TXT that Reset copied into the working folder.
            Assert.True(Nyugta.WaitFor(() => Nyugta.Log.Contains("Hiba a pénztárgép komunikációja folyamán >Papír kifogyott")));
            File.Delete(Path.Combine(Nyugta.Dir, "KOMENT.TXT"));
            Nyugta.Act("error 11");
            Assert.True(Nyugta.WaitFor(() => Nyugta.Log.Contains("Nem létezik a KOMENT.TXT file.")));
        }
        finally { hm.m_close(); }
    }

    [Fact]
    public void Saved_receipt_is_shown_in_Main_f()
    {
        Nyugta.Reset();
        var f = new Main_f();
        f.Show();
        try
        {
            Nyugta.Act("scan 5991234000028 3\nclose");
            var grid = Nyugta.Find<DataGridView>(f, "dgv_mentett");
            Assert.True(Nyugta.WaitFor(() => grid.Rows.Count == 1 && (string)grid.Rows[0].Cells["PenztargepKod"].Value == Nyugta.Ap));
            Assert.Equal("Tej 2,8% 1 l", grid.Rows[0].Cells["Cikknev"].Value);
            // 750 is 3 × 250; as in the database, Egysegar is the line value.
            Assert.Equal(750.0, grid.Rows[0].Cells["Egysegar"].Value);
        }
        finally { f.Close(); }
    }
}
