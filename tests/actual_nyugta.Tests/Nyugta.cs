/*
 * Gives each test a fresh working folder and resets the program's static state, so tests that
 * share those statics don't leak into each other. Reset must run first: it sets Dir, Actions and
 * Ap, which the other members read. It puts the actions-file path and the AP code in environment
 * variables and copies KOMENT.TXT next to them. Connect starts the database and, optionally, the
 * register. Act, Log, WaitFor, Query and Find then let a test drive the register, poll for
 * effects, and read rows or controls.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using actual_nyugta;
using vb_alt;

/// <summary>
/// Puts the program's static state back to a fresh start in a folder of its own, which is also
/// the register stand-in's folder (BUFFER.TXT) with its action file and KOMENT.TXT.
/// </summary>
static class Nyugta
{
    /// <summary>
    /// Used both as the program's data source and by Query, so both reach the same database server.
    /// </summary>
    public static readonly string Server = Environment.GetEnvironmentVariable("NYUGTA_SERVER") ?? "localhost";
    /// <summary>
    /// Null until the first Reset, so Act and Log need Reset to have run.
    /// </summary>
    public static string Dir, Actions, Ap;

    public static void Reset()
    {
        basUtils.g_error_visible = false;
        // Drops any file logger an earlier test set, such as StartTests' hiba.log.
        basUtils.g_logger = null;
        // The "N" format gives 32 hex digits with no hyphens, so each call gets an unused folder.
        // Earlier folders stay on disk.
        Dir = Path.Combine(Path.GetTempPath(), "nyugta-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Dir);
        // This is process-wide: from here on, relative paths the program opens resolve under Dir.
        Directory.SetCurrentDirectory(Dir);
        Actions = Path.Combine(Dir, "actions.txt");
        File.WriteAllText(Actions, "");
        // "T" plus 8 upper-case hex digits, e.g. "T3F9A0C1B". Saved rows are filtered by this
        // code, so one run's rows never count in another's.
        Ap = "T" + Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper();
        Environment.SetEnvironmentVariable("MICRA_ACTIONS", Actions);
        Environment.SetEnvironmentVariable("MICRA_AP", Ap);
        string root = AppDomain.CurrentDomain.BaseDirectory;
        while (!Directory.Exists(Path.Combine(root, "stubs"))) root = Path.GetDirectoryName(root.TrimEnd('/'));
        File.Copy(Path.Combine(root, "stubs", "micra", "KOMENT.TXT"), Path.Combine(Dir, "KOMENT.TXT"));
        // Each of these statics goes back to a known value. PGEP_TIZEDESEK_SZAMA = 3 stays only
        // until dt_ini overwrites it through its ref argument.
        HandleMicraEcoMax.nyugta_sorszam_txt_path = Dir;
        HandleMicraEcoMax.DLLDebugMode = 1;
        HandleMicraEcoMax.Ean_Null = false;
        HandleMicraEcoMax.err_msg = "";
        HandleMicraEcoMax.P_nyugta_lezart = true;
        HandleMicraEcoMax.PGEP_TIZEDESEK_SZAMA = 3;
        HandleMicraEcoMax.Fej_sql_param.Clear();
        HandleMicraEcoMax.Fizmod_sql_param.Clear();
        HandleMicraEcoMax.Sor_sql_param.Clear();
        dt_micra.gstrDataSource = Server;
    }

    /// <summary>The program's own start without the window: database, then register.</summary>
    public static HandleMicraEcoMax Connect(bool register = true)
    {
        // The handler object is created before dt_ini, but only m_ini uses it.
        var hm = new HandleMicraEcoMax();
        var P = new Parameters();
        // dt_ini fills P with register settings, which m_ini then receives.
        Assert(new dt_micra().dt_ini(ref P, ref HandleMicraEcoMax.PGEP_TIZEDESEK_SZAMA), "dt_ini");
        if (register) Assert(hm.m_ini(P), "m_ini");
        return hm;
    }

    /// <summary>
    /// Turns a false result into an exception naming the step, e.g. "m_ini failed".
    /// </summary>
    static void Assert(bool ok, string what) { if (!ok) throw new Exception(what + " failed"); }

    /// <summary>
    /// One call may carry several actions joined by "\n". Each ends up on its own line.
    /// </summary>
    public static void Act(string lines) => File.AppendAllText(Actions, lines + "\n");

    /// <summary>
    /// Empty when the program wrote no log, which is what happens with DLLDebugMode 0.
    /// </summary>
    public static string Log => File.Exists(Path.Combine(Dir, "Micra_log.log")) ? File.ReadAllText(Path.Combine(Dir, "Micra_log.log")) : "";

    /// <summary>Waits, with the message loop running, until the condition holds.</summary>
    public static bool WaitFor(Func<bool> condition, int ms = 15000)
    {
        // Checks every 50 ms; the default 15000 ms gives up to 300 rounds.
        for (int waited = 0; waited < ms; waited += 50)
        {
            // Runs pending window messages so that forms and WinForms timers on this thread make
            // progress between checks.
            Application.DoEvents();
            // An exception, such as an empty grid index or a failing query, counts as "not yet".
            try { if (condition()) return true; } catch (Exception) { }
            Thread.Sleep(50);
        }
        // The last check is outside the try, so an exception here reaches the test.
        return condition();
    }

    public static DataTable Query(string database, string sql, params object[] args)
    {
        using (var cn = new SqlConnection("Data Source=" + Server + ";Initial Catalog=" + database + ";User ID=u;Password=p"))
        using (var cm = new SqlCommand(sql, cn))
        {
            // Arguments bind in order as @p0, @p1 and so on.
            for (int i = 0; i < args.Length; i++) cm.Parameters.AddWithValue("@p" + i, args[i]);
            var dt = new DataTable();
            cn.Open();
            // Statements that return no rows, like StartTests' updates, still run here and yield
            // an empty table.
            new SqlDataAdapter(cm).Fill(dt);
            return dt;
        }
    }

    /// <summary>
    /// Searches nested controls too. It throws if nothing has that name or the control is of
    /// another type.
    /// </summary>
    public static T Find<T>(Control parent, string name) where T : Control => (T)parent.Controls.Find(name, true)[0];
}
