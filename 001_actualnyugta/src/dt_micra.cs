/*
 * Finds the SQL Server from registry values, logs in to a fixed admin catalog to find the database
 * of the user logged in on this computer, reads till settings from it and then connects to that
 * database. It also looks items up by barcode and writes whole receipts. dt_ini must run first,
 * because it builds the static sConnString that the static methods get_nyugta_cikk and
 * ins_nyugta_cikk use to open the shared static DbConnection1. Those methods exchange data through
 * static members of HandleMicraEcoMax, such as Cikk_n_b, Fizmod_a, oba_m, nyugta_sorszam and
 * P_nyugta_lezart. The instance methods return true on success, while get_nyugta_cikk and
 * ins_nyugta_cikk return false on success and true on an error.
 */
using System;
using System.Collections;
using System.Linq;
using System.Data;
using Microsoft.Win32;
using System.Data.SqlClient;
using vb_alt;

namespace actual_nyugta
{
    /// <summary>
    /// Most state is static, so every instance shares the server name, connection string, user id,
    /// database connection and dt_.
    /// </summary>
    public class dt_micra
    {
        /*Publikus attribútumok és metodusok*/
        const string class_name = "dt_micra";
        /// <summary>
        /// Once it is non-empty, Sql_con_pram_server_name skips the registry and reuses this value.
        /// </summary>
        public static string gstrDataSource = "";           //Szerver név
        public static DataTable dt_;                        //Pos entry table
        /// <summary>
        /// Key under which the ServerName and InstanceName values are read.
        /// </summary>
        const string gstrRegKey = @"Software\SolrovikTrade";     //alt szerver és picklist connection string rogzitese
        cDataAcces g_DataAcces;                             //Későbbi osztály példányosítása
        /// <summary>
        /// Shared by get_nyugta_cikk and ins_nyugta_cikk; each opens it with sConnString only when
        /// it is closed, and neither closes it.
        /// </summary>
        static SqlConnection DbConnection1;                 //Adatbázis kapcsolat
        
        //Sql connection string.
        //Ez globávis mezőben van eltárolva és a stduarrnyugta_c-ben használt többi osztályból is el eheet érni.
        static string sConnString = "";
        /// <summary>
        /// Instance property over a static field, so setting it through any instance changes the
        /// string that all instances and the static methods use.
        /// </summary>
        public string P_sConnString { get { return sConnString; } set { sConnString = value; } }

        //Jelszó, username
        string g_UID = "db_user";
        string g_PW = "<password>";

        //Gyokér tábla neve. Innen lehet elindulni a Döntésből ami kell.
        public string sDatabaseName = "";

        //Host name, aminek az actual regisztri leisi van töltve
        public static string host_name = "";

        //User ID
        static int user_id = 0;

        //Adatbázis név
        string db_name = "";

        //Konstruktor
        public dt_micra()
        {
            //---------
            //Objecttek
            //---------
            g_DataAcces = new cDataAcces();        //Adatbázis hozzáférés
            // dt_ and DbConnection1 are static, so constructing another instance replaces them for
            // every user of the class.
            dt_ = new DataTable("Alt");            //Miracli DataBlock- most visszaad egy stringtablat
            DbConnection1 = new SqlConnection();

            basUtils.msg_box_tittle = "Actuál nyugta";
        }

        //Pos entry pozícióinak inicializálása, PGEP_TIZEDESEK_SZAMA = a pénztárgépen beállított tizedes pontosság
        public bool dt_ini(ref Parameters P, ref int PGEP_TIZEDESEK_SZAMA)
        {
            // Runs in a fixed order: resolve the server, connect to the admin catalog, let
            // Sql_micra_param read the user's database name and the till parameters, then connect
            // to that database. Each step runs only if the previous one succeeded. On success
            // sConnString points at the user's database.
            bool bOk = true;
            //Actual registryből host name url és instancename beolvasása
            //--------------------------------
            bOk = Sql_con_pram_server_name();
            if (bOk)
            {
                //Connectiostring összerakása
                sConnString = "Data Source="+gstrDataSource+";Initial Catalog=SolrovikAdmin;User ID= " +
                                g_UID + ";Password=" + g_PW;

                if (HandleMicraEcoMax.DLLDebugMode == 1)
                {
                    // Logging happens only when DLLDebugMode is 1, and the logged text leaves out
                    // the user and password parts of the string.
                    HandleMicraEcoMax.g_Logger.LogIt(16,
                       cLogger.EventTypes.Information,
                                "sql con > Data Source=" + gstrDataSource + ";Initial Catalog=SolrovikAdmin");
                }

                //Kapcsolódás
                bOk = !g_DataAcces.Sql_connect(sConnString);
                // bOk holds the negated result of Sql_connect, so a false return from Sql_connect
                // counts as a successful connection.
                if (bOk)
                {
                    if (HandleMicraEcoMax.DLLDebugMode == 1)
                    {
                        HandleMicraEcoMax.g_Logger.LogIt(16,
                           cLogger.EventTypes.Information,
                                    "sql con sikeres kapcsolódás > Data Source=" + gstrDataSource + ";Initial Catalog=SolrovikAdmin");
                    }

                    //Miracli datatable feldolgozása
                    bOk = Sql_micra_param(ref P, ref PGEP_TIZEDESEK_SZAMA);
                    // Sql_micra_param has already reconnected to db_name; this closes that
                    // connection and opens it again with the same catalog.
                    if (bOk)
                    {
                        //Kapcsolat lezárása
                        g_DataAcces.DisConnect();
                        //Connectiostring összerakása
                        sConnString = "Data Source=" + gstrDataSource + ";Initial Catalog=" + db_name + ";User ID= " +
                                g_UID + ";Password=" + g_PW;
                        if (HandleMicraEcoMax.DLLDebugMode == 1)
                        {
                            HandleMicraEcoMax.g_Logger.LogIt(16,
                                    cLogger.EventTypes.Information,
                                    "sql con  > Data Source=" + gstrDataSource + ";Initial Catalog=" + db_name);
                        }

                        //Kapcsolódás
                        bOk = !g_DataAcces.Sql_connect(sConnString);
                        if (HandleMicraEcoMax.DLLDebugMode == 1)
                        {
                            HandleMicraEcoMax.g_Logger.LogIt(16,
                        cLogger.EventTypes.Information,
                                    "sql con sikeres kapcsolódás > Data Source=" + gstrDataSource + ";Initial Catalog=" + db_name);
                        }
                    }
                }
                else
                {
                    if (HandleMicraEcoMax.DLLDebugMode == 1)
                    {
                        HandleMicraEcoMax.g_Logger.LogIt(16,
                                    cLogger.EventTypes.Warning,
                            "SQL server kapcsolódási hiba");
                    }
                }
            }
            else
            {
                // No connection is attempted when the server name could not be resolved.
                bOk = false;
            }
            return bOk;
        }

        //SQL connectiton stringhez a szerver nev kinyerése Actual registriből. Ha üres akkor mindent máshova kiírni és hibát adni vissza
        private bool Sql_con_pram_server_name()
        {
            // Builds gstrDataSource from the ServerName and InstanceName values. For example,
            // ServerName "SRV" with InstanceName "SQL1" gives "SRV\SQL1", and an empty ServerName
            // with InstanceName "SQL1" gives "(local)\SQL1".
            bool bOk = true;    //térési ertek
            RegistryKey localKey = null;    //régi LM registri statjct obejct
            string sCombinedServerName = "";
            string sServerName = "";

            // Only a call that finds gstrDataSource empty reads the registry; otherwise the method
            // returns true at once.
            if (gstrDataSource == "")
            {
                //Registry kulcs megnyitasa host name-hez
                bOk = basUtils.RegOpenKey_local_m(gstrRegKey, ref localKey, false);

                // If the key cannot be opened, the method returns false without an error message.
                if (bOk)
                {
                    //Registry kulcs query
                    bOk = basUtils.RegQueryStringValue_m(localKey, "ServerName", ref sServerName);

                    if (bOk)
                    {
                        if (HandleMicraEcoMax.DLLDebugMode == 1)
                        {
                            HandleMicraEcoMax.g_Logger.LogIt(16,
                                cLogger.EventTypes.Information,
                                "Registri gép nev > " + sServerName);
                        }

                        //host_name-ben a hostname ha üres akkor cs űrés
                        if (string.IsNullOrEmpty(sServerName))
                        {
                            //Registry kulcs query
                            bOk = basUtils.RegQueryStringValue_m(localKey, "InstanceName", ref sCombinedServerName);
                            // If InstanceName cannot be read either, gstrDataSource stays empty
                            // and false is returned.
                            if (bOk)
                                gstrDataSource = @"(local)\" + sCombinedServerName;
                            else
                                gstrDataSource = sServerName;
                        }
                        else
                        {
                            //ha nem üres, a szervernévhez az instance név hozzáfűzése
                            gstrDataSource = sServerName;
                            //Registry kulcs query
                            bOk = basUtils.RegQueryStringValue_m(localKey, "InstanceName", ref sCombinedServerName);
                            // When InstanceName cannot be read, the bare server name stays in
                            // gstrDataSource but the method still returns false. A later call then
                            // finds the value non-empty and returns true without touching the
                            // registry.
                            if (bOk)
                            {
                                gstrDataSource = gstrDataSource + @"\" + sCombinedServerName;
                            }
                        }

                        if (HandleMicraEcoMax.DLLDebugMode == 1)
                        {
                            HandleMicraEcoMax.g_Logger.LogIt(16,
                                cLogger.EventTypes.Information,
                                "Registri gép nev + szervernev >" + gstrDataSource);
                        }
                    }
                    else
                    {
                        //Registrianyag nem letezik, vagy nem meglelelo, beiras LOG.TXT, log_b es return
                        basUtils.ErrorMsg(1002, "Nem lehetett az Actual registrit olvasni > " + host_name, "Sql_con_pram_server_name",
                            class_name, "");
                    }
                }
            }
            return bOk;
        }

        //Micra datatable feldolgozása
        private bool Sql_micra_param(ref Parameters P, ref int PGEP_TIZEDESEK_SZAMA)
        {
            // Fills P with fixed defaults and HandleMicraEcoMax values, then looks up this
            // computer in admLoggedComputer to get user_id and db_name. It reconnects to db_name
            // and overrides port, speed and decimal count from AdmParameter group 353. Returns
            // false if the host name, the login row or the database name is missing, or if a
            // parameter value fails to parse.
            bool bOk = false;    //térési ertek
            string sLekerdez = "";        //SQL lekérdezés string

            //Hostname lekérdezése
            host_name = basUtils.GetComputerName();
            if (string.IsNullOrEmpty(host_name))
            {   //Hostname nem letezik,
                basUtils.ErrorMsg(1001, "Nem lehetett megállapítani a számítógép nevét.", "Sql_mirca_param",
                    class_name, "");
                return bOk;
            }


            DataTable dtTemp_ = new DataTable(class_name);
            //Drawer paraméterezés
            //1 - EÖ
            //2 - Online
            //defalt only csak nyugta
            P.CustomerCardOffline = HandleMicraEcoMax.CustomerCardOffline;
            P.CustomerCardOnline = HandleMicraEcoMax.CustomerCardOnline;
            //Storno offline
            P.StornoInPositionBuffer = HandleMicraEcoMax.StornoInPositionBuffer;
            //Text if article is not found
            P.TextForArticleNotFound = HandleMicraEcoMax.TextForArticleNotFound;
            //Karok 0,1,2
            P.CardsInPositionBuffer = HandleMicraEcoMax.CardsInPositionBuffer; //Plugin, előfotal beállításait már nem kell küldeni. (EÖ)
            P.DLLDebugMode = HandleMicraEcoMax.DLLDebugMode;//HandleMicra..static
            // These defaults stay in place when AdmParameter has no PGEP_PORT or PGEP_SEBESSEG
            // row.
            P.SerialPortNumber = 7;
            P.TransmissionSpeed = 19200;
            P.PaymentsInPositionBuffer = HandleMicraEcoMax.PaymentsInPositionBuffer; //EÖ
            //1 - Transmit all at the end of receipt
            //2 - Transmit each SaleSCS component needed for receipt processing
            P.Mode = 2;                             //Csak nyugta

            // Default of 3 decimals, kept unless a PGEP_TIZEDESEK_SZAMA row overrides it.
            PGEP_TIZEDESEK_SZAMA = 3;

            //Lekérdezés és host ID lekérése - Reg
            dtTemp_.Clear();
            // host_name is built into the SQL text. Of the six selected columns, the code below
            // reads ComputerName, userid and DBName at positions 0, 2 and 4.
            sLekerdez = "SELECT [ComputerName],[LoginDate],isnull([UserID],0) as userid,isnull([CegID],0) as cegid,[DBName],isnull([RaktarID],0) FROM [dbo].[admLoggedComputer] where [ComputerName]='" +
            host_name + "'";
            bOk = g_DataAcces.GetRecordSet_m(sLekerdez, false, cDataAcces.QueryOptions.QO_TRAN, ref dtTemp_, null);

            if (bOk)
            {
                sLekerdez = "";
                // If several rows match the host, the last row's values win. sLekerdez is reused
                // to hold the computer name, so it stays empty only when no row came back.
                for (int i = 0; dtTemp_.Rows.Count > i; i++)
                {
                    sLekerdez = dtTemp_.Rows[i].ItemArray[0].ToString().Trim();
                    // The unboxing cast needs an int value; isnull(...,0) in the query turns a
                    // NULL UserID into 0, so the cast never meets DBNull.
                    user_id = (int)dtTemp_.Rows[i].ItemArray[2];
                    db_name = dtTemp_.Rows[i].ItemArray[4].ToString();
                }
                //Lekérdezés nem adott vissza adatot
                if (string.IsNullOrEmpty(sLekerdez))
                {
                    bOk = false;
                    basUtils.ErrorMsg(1002, "Nincs bejelentkezet felhasználó erről a számítógépről. Nem fut az Actual rendszer. > " +
                                    host_name, "Sql_mirca_param", class_name, "");
                }
                //Nincs adatbázis név a usershez rendelve
                if (string.IsNullOrEmpty(db_name) && bOk)
                {
                    bOk = false;
                    basUtils.ErrorMsg(1002, "Nincs adatbázis hozzárendelve a felhasználóhoz. > " +
                                    host_name, "Sql_mirca_param", class_name, "");
                }


            }

            // From here on sConnString names the user's database, and the static methods later use
            // this string.
            if (bOk)
            {
                //Kapcsolat lezárása
                g_DataAcces.DisConnect();
                //Connectiostring összerakása
                sConnString = "Data Source=" + gstrDataSource + ";Initial Catalog=" + db_name + ";User ID= " +
                        g_UID + ";Password=" + g_PW;

                if (HandleMicraEcoMax.DLLDebugMode == 1)
                {
                    HandleMicraEcoMax.g_Logger.LogIt(16,
                            cLogger.EventTypes.Information,
                            "Conn string >" +
                            "Data Source=" + gstrDataSource + ";Initial Catalog=" + db_name);
                }
                //Kapcsolódás
                bOk = !g_DataAcces.Sql_connect(sConnString);

                sLekerdez = "select [ParameterName],[Value] from AdmParameter where [ParameterGroupID]=353 order by [orderNo]";
                // The fill runs only if the connect succeeded. dtTemp_ is not cleared between the
                // two queries, so the AdmParameter columns come after the six columns of the login
                // query.
                bOk = bOk && g_DataAcces.GetRecordSet_m(sLekerdez, false, cDataAcces.QueryOptions.QO_TRAN, ref dtTemp_, null);
                if (bOk)
                {
                    //Miracli datatable feldolgozása
                    try
                    {
                        for (int i = 0; dtTemp_.Rows.Count > i; i++)
                        {
                            // ParameterName and Value are therefore read at positions 6 and 7.
                            // Names not listed below fall to the default case and are ignored.
                            switch (dtTemp_.Rows[i].ItemArray[6].ToString().Trim())
                            {
                                case "PGEP_PORT":
                                    sLekerdez = dtTemp_.Rows[i].ItemArray[7].ToString();
                                    // uint.Parse throws on an empty, negative or non-numeric
                                    // value, and the catch below turns that into a false result.
                                    P.SerialPortNumber = uint.Parse(sLekerdez);
                                    break;

                                case "PGEP_SEBESSEG":
                                    sLekerdez = dtTemp_.Rows[i].ItemArray[7].ToString();
                                    P.TransmissionSpeed = uint.Parse(sLekerdez);
                                    break;

                                case "PGEP_TIZEDESEK_SZAMA":
                                    sLekerdez = dtTemp_.Rows[i].ItemArray[7].ToString();
                                    PGEP_TIZEDESEK_SZAMA = int.Parse(sLekerdez);
                                    break;

                                default:
                                    break;
                            }
                        }

                        if (HandleMicraEcoMax.DLLDebugMode == 1)
                        {
                            HandleMicraEcoMax.g_Logger.LogIt(16,
                                    cLogger.EventTypes.Information,
                                    "Soros port beállítások : Portszám > " + P.SerialPortNumber.ToString() + " Port sebesség > " + P.TransmissionSpeed.ToString());
                        }
                    }
                    catch (Exception ex_a)
                    {
                        bOk = false;
                        basUtils.ErrorMsg(1002, "Hiba a pénztárgép beállításakor, (port szám (1..x), sebesség)) > " + ex_a.Message,
                            "Sql_mirca_param", class_name, "");
                    }
                }
            }
            return bOk;
        }
        
        //Vonalkód elől ne legyen 0,vissza adja a vonkódot végére 0-al
        public static string vonalkod_not_nulla(string s)
        {
            // Returns the substring from the first non-zero character. For example, "000123" gives
            // "123" and "0105" gives "105". An empty or all-zero input gives an empty string.
            string sNotNulla = "";
            for (int i = 0; s.Length>i; i++)
            {
                if (s[i] != '0')
                {
                    sNotNulla = s.Substring(i); 
                    break;
                }
            }
            return sNotNulla;
        }
        
        //Nyugta vonalkód lekérdezése
        public bool get_nyugta_temp(ref DataTable dt, string where)
        {
            // The where argument is appended after the last join exactly as given, so it must
            // bring its own WHERE or ORDER BY keywords. Rows go into the caller's dt through the
            // instance g_DataAcces connection, not through DbConnection1.
            bool bOk = false;
            
            //Vonalkód based temp adat lekérdezése
            string sSQLStatement = "SELECT  [PenztargepSorID],[Nyugtasorszam],[PenztargepKod],[Sorszam],kerPenztargepSor.CikkID, kerCikk.CikkNev1 as Cikknev,[Mennyiseg],[Egysegar],[IsError],[IsKesz],[kerPenztargepSor].[IsStorno],vonalkod , sum((case when (Mennyiseg>0) then (egysegar) else  egysegar*-1 end))  over (PARTITION by kerPenztargepSor.penztargepfejid) as ossz , kerCikk.Cikkszam, kerPenztargepFej.FizmodKod  FROM [dbo].[kerPenztargepFej]  inner join  [dbo].[kerPenztargepSor]  on(kerPenztargepFej.[PenztargepFejID]=.[kerPenztargepSor].[PenztargepFejID]) inner join kercikk on(kerPenztargepSor.CikkID=kerCikk.CikkID) " + where;
            
            // In the query, ossz adds up unit prices per receipt header and negates them on rows
            // whose quantity is 0 or less. A 100 line with quantity 1 and a 100 line with quantity
            // -1 give 0, and quantity does not multiply the price.
            bOk = g_DataAcces.GetRecordSet_m(sSQLStatement, false, cDataAcces.QueryOptions.QO_TRAN, ref dt, null);

            return bOk;
        }
        
        //Nyugta vonalkód lekérdezése
        public static bool get_nyugta_cikk(string vonalkod)
        {
            // Looks up an item by barcode, matching either its own VonalKod or a kerCikkKapcs link
            // of type 5. On exactly one match it adds a CikkNevBarcode with a gross price to
            // HandleMicraEcoMax.Cikk_n_b. Returns false only on that path when no check fails. A
            // read error, no match, a bad VAT code or several matches return true.
            bool bOk = false;
            string sSQL;
            int iAfaKulcs_ = 0;
            double dAfaKulcs_ = 0;
            double dCikkAr_ = 0;
            int index_ = 0;
            CikkNevBarcode cnb;

            //Könyvtárak
            DataTable dt;
            SqlDataAdapter sqlAdapter1;
            SqlCommand cm;

            //SQL lekérdezés string
            //Miracliben static-as datatablet használt
            //Itt kimentem static-as miatt és mert csak 1 sort fog visszaadni ezért inkább egyenesen
            //SQL connection objectet használok, sqldataadaptert és command objectet-et és egy lokális
            //datatablet.

            sSQL = "select c.cikkid,c.cikkszam ,c.CikkNev1,c.VonalKod,cast(afa.AfaKulcs as float),afa.PenztargepAfakod,  (case when exists(select top 1 ar from repCikkAkciosAr where cikkid = c.cikkid and devizanem='HUF' and ArOszlop IN(SELECT TOP 1 [ID] FROM admParameter WHERE Parametername='VONALKOD_AROSZLOP')) then (select top 1 ar from repCikkAkciosAr where cikkid = c.cikkid and devizanem='HUF' and ArOszlop IN(SELECT TOP 1 [ID] FROM admParameter WHERE Parametername='VONALKOD_AROSZLOP'))else (case (SELECT TOP 1 [ID] FROM admParameter WHERE Parametername='VONALKOD_AROSZLOP')  when 1 then cast(c.CikkAr1 as float)  when 2 then cast(c.CikkAr2 as float)  when 3 then cast(c.CikkAr3 as float)  when 4 then cast(c.CikkAr4 as float)  else cast(c.CikkAr5 as int) end) end) as CikkAr from kerCikk c inner join kerAfa  afa on afa.afaid=c.afaid where (c.vonalkod=@vonalkod OR c.CikkID IN (select CikkID from kerCikkKapcs ck where ck.KapcsTipus = 5 and CikkszamV = @vonalkod))";

            // The CikkAr column is the HUF promotional price for the price column set by
            // VONALKOD_AROSZLOP when one exists. Otherwise it is CikkAr1 to CikkAr5, chosen by
            // that same parameter ID.
            dt = new DataTable();
            sqlAdapter1 = new SqlDataAdapter();
            cm = new SqlCommand();

            try
            {
                //Temp adatbázis kapcsolat, ha nem nyitva akkor meg kell nyitni 
                //Pickistlist connstring van az actualban
                //A háttérben futó nyugta mentés tranzakciója ugyanezt a kapcsolatot használja, annak végét meg kell várni
                HandleMicraEcoMax.mentes_kesz.WaitOne();
                // Runs after mentes_kesz is signalled. DbConnection1 is opened here with the
                // current sConnString, so dt_ini must have run before the first lookup.
                if (DbConnection1.State == ConnectionState.Closed)
                {
                    DbConnection1.ConnectionString = sConnString;//Connstring picklistlist vagy adminnál levő
                    DbConnection1.Open();
                }

                sqlAdapter1.SelectCommand = cm;
                sqlAdapter1.SelectCommand.CommandType = CommandType.Text;
                sqlAdapter1.SelectCommand.CommandText = sSQL;
                // The query parameter uses the trimmed barcode, while cnb.Barcode below keeps the
                // value as passed in, and that value is the dictionary key.
                sqlAdapter1.SelectCommand.Parameters.AddWithValue("@vonalkod", vonalkod.Trim());
                sqlAdapter1.SelectCommand.Connection = DbConnection1;
                dt.Clear();
                sqlAdapter1.Fill(dt);
            }
            catch (Exception ex)
            {
                // An error sets bOk to true, which skips the result processing below, so the null
                // dt is never read.
                bOk = true;
                dt = null;
                basUtils.ErrorMsg(1004, "Adatbázis olvasási hiba > " + ex.Message, "Get_nyugta_cikk", class_name, "");
                if (HandleMicraEcoMax.DLLDebugMode == 1)
                {
                    sSQL = "Adatbázis olvasási hiba > " + ex.Message;
                    HandleMicraEcoMax.g_Logger.LogIt(16,
                            cLogger.EventTypes.Warning,
                            sSQL);
                }
            }
            finally
            {
                sqlAdapter1.Dispose();
                cm.Dispose();
            }
            

            if (!bOk)
            {
                if (dt.Rows.Count > 0)
                {
                    try
                    {
                        index_ = 0;
                        // Several matches open F_vonalkod with all rows, add nothing here, and
                        // make the method return true.
                        if (dt.Rows.Count > 1)
                        {
                            F_vonalkod fv = new F_vonalkod(dt);
                            fv.ShowDialog();
                            fv.Dispose();
                            bOk = true;
                        }
                        else
                        {
                            index_ = 0;
                            cnb = new CikkNevBarcode();
                            cnb.CikkId = (int)dt.Rows[index_].ItemArray[0];
                            cnb.CikkNev = dt.Rows[index_].ItemArray[2].ToString();
                            cnb.Cikkszam = dt.Rows[index_].ItemArray[1].ToString();
                            cnb.Keszlet = 0;
                            cnb.Barcode = vonalkod;
                            cnb.Afa = dt.Rows[index_].ItemArray[5].ToString();

                            //Pénztárgép AFA min1 max5 ig
                            bOk = !basUtils.Try_con_string_int(ref iAfaKulcs_, cnb.Afa);
                            // Try_con_string_int's result is negated, so bOk becomes true when the
                            // VAT code cannot be converted; an empty code is rejected as well.
                            if (bOk || string.IsNullOrEmpty(cnb.Afa))
                            {
                                basUtils.ErrorMsg(1008, "Pénztárgép áfa kód üres vagy nem szám. ", "Get_nyugta_cikk", class_name, "");
                                if (HandleMicraEcoMax.DLLDebugMode == 1)
                                {
                                    sSQL = "Pénztárgép áfa kód üres vagy nem szám. ";
                                    HandleMicraEcoMax.g_Logger.LogIt(16,
                                            cLogger.EventTypes.Warning,
                                            sSQL);
                                }
                                bOk = true;
                            }
                            // Valid till VAT codes are 1 to 5. A failed conversion leaves
                            // iAfaKulcs_ at 0, which also fails this check.
                            if (iAfaKulcs_ < 1 || iAfaKulcs_ > 5)
                            {
                                basUtils.ErrorMsg(1008, "Pénztárgép áfa kód csak 1 - 5 lehet. ", "Get_nyugta_cikk", class_name, "");
                                if (HandleMicraEcoMax.DLLDebugMode == 1)
                                {
                                    sSQL = "Pénztárgép áfa kód csak 1 - 5 lehet. ";
                                    HandleMicraEcoMax.g_Logger.LogIt(16,
                                            cLogger.EventTypes.Warning,
                                            sSQL);
                                }
                                bOk = true;
                            }


                            // The rate is stored as a percentage, so 27 becomes 0.27.
                            dAfaKulcs_ = ((double)dt.Rows[index_].ItemArray[4]) / 100;  //Vonalkód áfa kulcs
                            // Gross price is net plus net times rate, so a net price of 1000 at 27
                            // percent gives 1270.
                            dCikkAr_ = ((double)dt.Rows[index_].ItemArray[6]) * dAfaKulcs_ + ((double)dt.Rows[index_].ItemArray[6]); //Ar
                            // Rounds to whole units with banker's rounding, so 126.5 gives 126 and
                            // 127.5 gives 128.
                            cnb.CikkAr = Math.Round(dCikkAr_, 0, MidpointRounding.ToEven);

                            // Adds the item only when every check passed. If the barcode is
                            // already a key, the earlier entry is kept and the result is still
                            // false.
                            if (!bOk && !HandleMicraEcoMax.Cikk_n_b.ContainsKey(cnb.Barcode))
                            {
                                HandleMicraEcoMax.Cikk_n_b.Add(cnb.Barcode, cnb);
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // Cast failures on the row's ID, rate or price end up here and return
                        // true.
                        bOk = true;
                        dt = null;
                        basUtils.ErrorMsg(1008, "Adatbázis olvasási hiba, adat konvrtálás > " + ex.Message, "Get_nyugta_cikk", class_name, "");
                        if (HandleMicraEcoMax.DLLDebugMode == 1)
                        {
                            sSQL = "Adatbázis olvasási hiba, adat konvrtálás > " + ex.Message;
                            HandleMicraEcoMax.g_Logger.LogIt(16,
                                    cLogger.EventTypes.Warning,
                                    sSQL);
                        }
                    }
                }
                else
                {
                    // No matching row returns true.
                    bOk = true;
                    if (HandleMicraEcoMax.DLLDebugMode == 1)
                    {
                        sSQL = "Nem létezik a vonalkód, pénztárgép áfa azonósító hibás vagy nincs készlet. ";
                        HandleMicraEcoMax.g_Logger.LogIt(16,
                                cLogger.EventTypes.Warning,
                                sSQL);
                    }
                }
            }

            return bOk;
        }


        //Sqlparameterek beállítása 
        static void Sql_param_tolt(ArrayList sql_param_lista, ref SqlCommand cm)
        {
            // Appends one SqlParameter per Sql_param in list order and copies its Direction.
            // Direction is set through cm.Parameters[i], so cm must hold no parameters before the
            // call for the indexes to line up. Callers then address the parameters by these
            // positions.
            for (int i = 0; sql_param_lista.Count > i; i++)
            {
                cm.Parameters.Add(((Sql_param)sql_param_lista[i]).ParameterName,
                    ((Sql_param)sql_param_lista[i]).DbType, ((Sql_param)sql_param_lista[i]).Size,
                    ((Sql_param)sql_param_lista[i]).SourceColumn);
                cm.Parameters[i].Direction = ((Sql_param)sql_param_lista[i]).Direction;
            }
        }

        //FizmodId keres van-e olyan fizmod ami megegyezik a picklitben a byte paraméterként kapottal
        static bool FizmodId_keres(int mit)
        {
            
            // Linear search over HandleMicraEcoMax.Fizmod_a; an empty list returns false.
            for (int i = 0; HandleMicraEcoMax.Fizmod_a.Count > i; i++)
            {
                Fizmod x = HandleMicraEcoMax.Fizmod_a[i];

                if (x.FizmodId == mit)
                {
                    return true;
                }
            }
            return false;
        }

        //Nyugta fejrekord, fizmodok, tetelek insert
        public static bool ins_nyugta_cikk(int ny_s1, int ny_s2)
        {
            // Writes one receipt inside a single transaction. It inserts a header through
            // Kr_InsPenztargepFej, payment rows through Kr_InsPenztargepFizmod when there are
            // several payments, and one line per entry of HandleMicraEcoMax.oba_m through
            // Kr_InsPenztargepTetel. Any exception inside the try rolls everything back and
            // returns true; false means the commit went through.
            bool bOk = false;
            bool bKell_e_nyugta_sorszam = false;
            OnlineBufferItem ob_rek;
            string sCikk_O_tipusa = "";
            int i_Temp = 0;
            Fizmod f;
            string Nyugta_sorszam = "";

            
            SqlCommand cm = new SqlCommand();   //Sql command object
            SqlDataAdapter sqlAdapter1 = new SqlDataAdapter();  //Sql dataadapter
            SqlTransaction sqlTr;   //Sql tranzakció

            DataTable dt = new DataTable(); //Lokális temp datatable
            //Kapcsolat nyitása
            if (DbConnection1.State == ConnectionState.Closed)
            {
                DbConnection1.ConnectionString = sConnString;//Connstring picklistlist vagy adminnál levő
                DbConnection1.Open();
            }
            //Tranzakció kezdés
            sqlTr = DbConnection1.BeginTransaction("TempIns");
            cm.Transaction = sqlTr;

            try
            {
                //Connectin objekt beállítés parancsnak
                cm.Connection = DbConnection1;
                
                // Captured before the flag is set below. True means this call creates a new
                // receipt number, and that also decides the payment handling later.
                bKell_e_nyugta_sorszam = !HandleMicraEcoMax.P_nyugta_lezart;

                //Nyugta sorszám képzése
                if (HandleMicraEcoMax.P_nyugta_lezart == false)
                {
                    // Once set, later calls skip numbering and use the ny_s2 passed in.
                    HandleMicraEcoMax.P_nyugta_lezart = true;
                    //SQL lekérdezés string
                    //Utolsó nyugtaszám lekérése az adatbázisból
                    sqlAdapter1.SelectCommand = cm;
                    sqlAdapter1.SelectCommand.CommandType = CommandType.Text;
                    // Takes characters 7 to 11 of the highest NyugtaSorszam for this till code,
                    // the part after the slash. A NULL becomes '00000/00000' and gives 0. Ordering
                    // is on the full string, so the part before the slash decides which row is
                    // highest.
                    sqlAdapter1.SelectCommand.CommandText = "select Top 1  cast(substring(isnull([NyugtaSorszam],'00000/00000'),7,5) as int)  from kerPenztargepFej where ([PenztargepKod]=@PenztargepKod) order by [NyugtaSorszam] desc";
                    sqlAdapter1.SelectCommand.Parameters.AddWithValue("@PenztargepKod", HandleMicraEcoMax.P_AP_szam + "");
                    sqlAdapter1.SelectCommand.Connection = DbConnection1;
                    dt.Clear();
                    sqlAdapter1.Fill(dt);
                    // Removes @PenztargepKod so that Sql_param_tolt starts from an empty
                    // collection.
                    cm.Parameters.Clear();

                    //Ha visszaadot a lekerdezs rekordot akkor a nyugta sorszámot lekérdezni
                    //Ha nem akkor adtá a picklistli által generált sorszám+1
                    if (dt.Rows.Count > 0)
                    {
                        // For example, a last number of "00012/00045" gives 45, so ny_s2 becomes
                        // 46. With no row, the caller's ny_s2 is incremented instead.
                        i_Temp = (int)dt.Rows[0].ItemArray[0];
                        ny_s2 = i_Temp + 1;
                    }
                    else
                        ny_s2 += 1;
                }
                //Nyugta sorszám globális tárolása
                HandleMicraEcoMax.nyugta_sorszam = ny_s2;

                // Both parts are padded to five digits: ny_s1 3 and ny_s2 46 give "00003/00046".
                Nyugta_sorszam = ny_s1.ToString("D5") + "/" + ny_s2.ToString("D5");

                //Fejrekord beírása sql statement
                cm.CommandType = CommandType.StoredProcedure;
                cm.CommandText = "Kr_InsPenztargepFej";

                // Positions follow HandleMicraEcoMax.Fej_sql_param. Index 0 is read back after
                // execution as the new header id, and indexes 1 to 6 are filled below.
                Sql_param_tolt(HandleMicraEcoMax.Fej_sql_param, ref cm);

                //Fejrekod beírása
                cm.Parameters[1].Value = Nyugta_sorszam;            //Nyugtaszám form+pic
                cm.Parameters[2].Value = HandleMicraEcoMax.P_AP_szam;   //Gépkod
                cm.Parameters[3].Value = false; //Storno false mindíg
                cm.Parameters[4].Value = host_name;
                cm.Parameters[6].Value = user_id;   //User id

                // A newly numbered receipt records payment code "1" in the header and writes no
                // payment rows.
                if (bKell_e_nyugta_sorszam)
                {
                    //Új nyugtasorszám esetén készpénz fizmod
                    cm.Parameters[5].Value = "1";
                    cm.ExecuteNonQuery();
                    i_Temp = (int)(cm.Parameters[0].Value);
                    
                }
                else
                {
                     // A single payment goes into the header only, and no payment rows are
                     // written.
                     if (HandleMicraEcoMax.Fizmod_a.Count == 1)
                    {
                        cm.Parameters[5].Value = HandleMicraEcoMax.Fizmod_a[0].FizmodId.ToString(); 
                        cm.ExecuteNonQuery();
                        i_Temp = (int)(cm.Parameters[0].Value);
                    }
                    else
                    {
                        // With several payments, the header takes code 1 if any payment has ID 1,
                        // otherwise the first payment's ID. Each payment is then written as its
                        // own row linked to the header id.
                        if (FizmodId_keres(1))
                            cm.Parameters[5].Value = "1";
                        else
                            cm.Parameters[5].Value = HandleMicraEcoMax.Fizmod_a[0].FizmodId.ToString();
                        cm.ExecuteNonQuery();
                        i_Temp = (int)(cm.Parameters[0].Value);

                        cm.Parameters.Clear();
                        cm.CommandText = "Kr_InsPenztargepFizmod";
                        Sql_param_tolt(HandleMicraEcoMax.Fizmod_sql_param, ref cm);

                        for(int i = 0; HandleMicraEcoMax.Fizmod_a.Count > i; i++ )
                        {
                            f = HandleMicraEcoMax.Fizmod_a[i];
                            cm.Parameters[1].Value = i_Temp;    //Fejrekod id
                            cm.Parameters[2].Value = f.FizmodId.ToString(); //Fizmodkód
                            cm.Parameters[3].Value = f.Osszeg;              //fizmod összege
                            cm.ExecuteNonQuery();
                        }
                    }
                }
                
                //Tételek beírása
                cm.Parameters.Clear();
                cm.CommandText = "Kr_InsPenztargepTetel";
                Sql_param_tolt(HandleMicraEcoMax.Sor_sql_param, ref cm);

                // Writes one line row per buffered position, each linked to the header id held in
                // i_Temp.
                for (int i = 0; HandleMicraEcoMax.oba_m.Count > i; i++)
                {
                    ob_rek = HandleMicraEcoMax.oba_m[i];  //AZ osztályból a globál listábol mintha static lenne a hozzáférés,
                    //és i ciklus mindíg visszadja az adott elem szerinti elemet.

                    cm.Parameters[1].Value = i_Temp;
                    cm.Parameters[2].Value = (int)ob_rek.NumberOfPosition;
                    if (HandleMicraEcoMax.Cikk_n_b_m.ContainsKey(ob_rek.Barcode))
                    {
                        cm.Parameters[3].Value = HandleMicraEcoMax.Cikk_n_b_m[ob_rek.Barcode].CikkId;  //Cikkid
                    }
                    sCikk_O_tipusa = ob_rek.QuantityOfSale;
                    // Dots become commas before double.Parse, which uses the current culture, so
                    // "1.500" parses as 1.5 only where the decimal separator is a comma.
                    sCikk_O_tipusa = sCikk_O_tipusa.Replace(".", ",");
                    cm.Parameters[5].Value = double.Parse(ob_rek.ValueAfterDiscSurch.Replace(".", ","));
                    cm.Parameters[4].Value = double.Parse(sCikk_O_tipusa);
                    cm.Parameters[6].Value = false;                //false Ha nem storno
                    cm.ExecuteNonQuery();

                    //Ha storno akkor ami be van rakva arra egy mínusszal
                    if (ob_rek.TypeOfPosition == 2)
                    {
                        // A TypeOfPosition of 2 writes a second row with the quantity negated and
                        // the storno flag set, so quantity 2 is written as 2 and then as -2.
                        cm.Parameters[4].Value = -double.Parse(sCikk_O_tipusa);
                        cm.Parameters[6].Value = true;                //true Ha storno
                        cm.ExecuteNonQuery();
                    }
                }
                // Commits only after every header, payment and line insert has succeeded.
                sqlTr.Commit();
            }
            catch (Exception ex)
            {
                // Rollback undoes every insert of this receipt made within the transaction.
                bOk = true;
                sqlTr.Rollback();
                basUtils.ErrorMsg(1004, "Adatbázis olvasási hiba > " + ex.Message, "ins_nyugta_cikk", class_name, "");
                if (HandleMicraEcoMax.DLLDebugMode == 1)
                {
                    HandleMicraEcoMax.g_Logger.LogIt(16,
                            cLogger.EventTypes.Warning,
                            "Adatbázis olvasási hiba > " + ex.Message + "ins_nyugta_cikk class_name");
                    
                }
            }
            finally
            {
                cm.Dispose();
            }
            return bOk;
        }

    }
}
