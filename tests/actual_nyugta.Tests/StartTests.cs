/*
 * Covers program start and its connections. RunMain calls the real entry point with one switch
 * string, and an Application.Idle handler reads Main_f's message, then closes it. The other tests
 * call dt_ini directly: against settings rows in the database, against a server name kept in the
 * HKLM registry, and with missing rows or names whose messages land in a cLogger file. The last
 * tests check that m_ini and m_close pair up and that the debug switch alone decides whether a log
 * is written.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using actual_nyugta;
using Microsoft.Win32;
using vb_alt;
using Xunit;

/// <summary>Switches, the database and register connections, the debug log.</summary>
public class StartTests
{
    /// <summary>Runs Program.Main as the program starts and reads Main_f's message once it is open.</summary>
    static string RunMain(string switches)
    {
        string shown = null;
        EventHandler idle = null;
        idle = (s, e) =>
        {
            var f = Application.OpenForms.OfType<Main_f>().FirstOrDefault();
            if (f == null) return;
            // Unhooked on its first use so handlers don't pile up over several RunMain calls.
            Application.Idle -= idle;
            shown = Nyugta.Find<Label>(f, "l_uzenet").Text;
            f.Close();
        };
        Application.Idle += idle;
        // Main takes a string[], so the arguments array wraps one array holding the single
        // comma-separated string. Invoke blocks while Main runs; the Idle handler closing Main_f
        // happens on this same thread.
        typeof(Main_f).Assembly.EntryPoint.Invoke(null, new object[] { new[] { switches } });
        return shown;
    }

    [Fact]
    public void Start_switches_set_the_flags_and_a_malformed_one_is_shown()
    {
        Nyugta.Reset();
        HandleMicraEcoMax.DLLDebugMode = 0;
        // Cleared first so the asserts below prove that the switches set these values.
        dt_micra.gstrDataSource = "";
        Assert.Equal("", RunMain("debug,ean_null,#" + Nyugta.Server));
        Assert.Equal(1u, HandleMicraEcoMax.DLLDebugMode);
        Assert.True(HandleMicraEcoMax.Ean_Null);
        // The part after "#" is stored upper-cased.
        Assert.Equal(Nyugta.Server.ToUpper(), dt_micra.gstrDataSource);

        Nyugta.Reset();
        // Differs from the accepted switches only by capitals and an empty entry between commas.
        Assert.StartsWith("Hibás indítási paraméter", RunMain("DEBUG,,#" + Nyugta.Server));
    }

    [Fact]
    public void Database_connection_reads_the_register_settings()
    {
        Nyugta.Reset();
        var P = new Parameters();
        Assert.True(new dt_micra().dt_ini(ref P, ref HandleMicraEcoMax.PGEP_TIZEDESEK_SZAMA));
        Assert.Equal(3u, P.SerialPortNumber);
        Assert.Equal(115200u, P.TransmissionSpeed);
        Assert.Equal(2u, P.Mode);
        // dt_ini replaced the 3 that Reset had set.
        Assert.Equal(2, HandleMicraEcoMax.PGEP_TIZEDESEK_SZAMA);
        Assert.Equal(Environment.MachineName, dt_micra.host_name);
        Assert.Contains("Initial Catalog=ActualCeg;", new dt_micra().P_sConnString);
    }

    [Fact]
    public void Database_server_comes_from_the_registry_and_a_missing_key_is_reported()
    {
        Nyugta.Reset();
        // An empty data source makes dt_ini read the server from the registry.
        dt_micra.gstrDataSource = "";
        // Writing under LocalMachine needs administrator rights.
        using (var k = Registry.LocalMachine.CreateSubKey(@"Software\SolrovikTrade"))
        {
            k.SetValue("ServerName", Nyugta.Server);
            k.SetValue("InstanceName", "ACTUAL");
        }
        var P = new Parameters();
        try
        {
            Assert.True(new dt_micra().dt_ini(ref P, ref HandleMicraEcoMax.PGEP_TIZEDESEK_SZAMA));
            // ServerName and InstanceName joined by a backslash.
            Assert.Equal(Nyugta.Server + @"\ACTUAL", dt_micra.gstrDataSource);
        }
        finally
        {
            // Removed even on failure, so the key doesn't reach the tests that follow.
            Registry.LocalMachine.DeleteSubKeyTree(@"Software\SolrovikTrade");
        }
        dt_micra.gstrDataSource = "";
        basUtils.g_logger = new cLogger { LogFile = System.IO.Path.Combine(Nyugta.Dir, "hiba.log") };
        // Same empty data source, but the key is now gone.
        Assert.False(new dt_micra().dt_ini(ref P, ref HandleMicraEcoMax.PGEP_TIZEDESEK_SZAMA));
        Assert.Contains("Nem lehetett az Actual registrit olvasni", System.IO.File.ReadAllText(basUtils.g_logger.LogFile));
    }

    [Fact]
    public void No_logged_in_row_or_no_database_name_stops_the_connection()
    {
        Nyugta.Reset();
        basUtils.g_logger = new cLogger { LogFile = System.IO.Path.Combine(Nyugta.Dir, "hiba.log") };
        var P = new Parameters();
        string host = Environment.MachineName;
        try
        {
            // Edits the shared admin database.
            Nyugta.Query("SolrovikAdmin", "update admLoggedComputer set DBName = NULL where ComputerName = @p0", host);
            Assert.False(new dt_micra().dt_ini(ref P, ref HandleMicraEcoMax.PGEP_TIZEDESEK_SZAMA));
            Nyugta.Query("SolrovikAdmin", "update admLoggedComputer set ComputerName = 'MASIK-GEP' where ComputerName = @p0", host);
            Assert.False(new dt_micra().dt_ini(ref P, ref HandleMicraEcoMax.PGEP_TIZEDESEK_SZAMA));
        }
        finally
        {
            // This update has no where clause, so it writes this host and ActualCeg into every row
            // of admLoggedComputer.
            Nyugta.Query("SolrovikAdmin", "update admLoggedComputer set ComputerName = @p0, DBName = 'ActualCeg'", host);
        }
        string log = System.IO.File.ReadAllText(basUtils.g_logger.LogFile);
        Assert.Contains("Nincs adatbázis hozzárendelve a felhasználóhoz.", log);
        Assert.Contains("Nincs bejelentkezet felhasználó erről a számítógépről.", log);
    }

    [Fact]
    public void Register_connects_reads_its_AP_number_and_is_released()
    {
        Nyugta.Reset();
        var hm = Nyugta.Connect(register: false);
        Assert.True(hm.m_ini(new Parameters()));
        try
        {
            Assert.Equal(Nyugta.Ap, HandleMicraEcoMax.P_AP_szam);
            // Cleared first so the next assert shows that the failed m_ini set the flag.
            basUtils.g_IsError = false;
            // A second m_ini while the register is already open fails.
            Assert.False(hm.m_ini(new Parameters()));
            Assert.True(basUtils.g_IsError);
        }
        finally
        {
            Assert.True(hm.m_close());
        }
        // A second m_close after release returns false.
        Assert.False(hm.m_close());
    }

    [Fact]
    public void Debug_switch_writes_the_log_in_the_program_folder()
    {
        Nyugta.Reset();
        HandleMicraEcoMax.DLLDebugMode = 0;
        // Both connects write to the same Dir, so the log checked below comes only from the
        // second, debug-enabled start.
        Nyugta.Connect(register: false);
        Assert.Equal("", Nyugta.Log);
        HandleMicraEcoMax.DLLDebugMode = 1;
        Nyugta.Connect(register: false);
        Assert.Contains("\tStart", Nyugta.Log);
        Assert.Contains("sql con sikeres kapcsolódás > Data Source=" + Nyugta.Server + ";Initial Catalog=ActualCeg", Nyugta.Log);
    }
}
