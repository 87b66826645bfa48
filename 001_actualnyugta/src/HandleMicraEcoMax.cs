/*
 * Connects the application to a native cash-register DLL through P/Invoke and turns its callbacks
 * into shared static state and a background database save. The constructor resets the shared
 * dictionaries and builds the SQL parameter lists. m_ini then registers the static callbacks and
 * reads the AP number, and m_close unregisters them. The DLL calls HandleEventExt: barcode events
 * are answered from Cikk_n_b, online-buffer events load up to 100 items into oba_, and
 * position-buffer events also snapshot the data and queue Thread_micra.Sql_rogzit. That worker
 * parses BUFFER.TXT payments into Fizmod_a, and the mentes_kesz event lets only one save run at a
 * time. DLL error codes go to HandleError, which looks them up in KOMENT.TXT.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Data;

namespace actual_nyugta
{
    /// <summary>
    /// Apart from the constants, nearly all state is static, so every instance, the DLL callbacks
    /// and the thread-pool worker share one set of dictionaries, flags and parameter lists.
    /// </summary>
    public class HandleMicraEcoMax
    {

        /// <summary>
        /// The event codes are single bits, but HandleEventExt compares TypeOfEvent for equality,
        /// so a value with two bits set matches no case and is ignored.
        /// </summary>
        public const uint EVENT_ONLINE_BUFFER = 1;
        public const uint EVENT_POSITION_BUFFER = 2;
        public const uint EVENT_ARTICLE_BARCODE = 4;
        public const uint EVENT_CUSTOMER_CARD_TO_AUTHORIZE = 8;
        public const uint EVENT_DATABASE_CHANGED = 16;
        public const uint EVENT_MESSAGE_DATA = 64;
        public const uint EVENT_DIALOG_DATA = 128;

        public const uint CustomerCardOnline = 0;
        public const uint CustomerCardOffline = 0;
        public const string TextForArticleNotFound = "Nincs cikk";

        public const uint CardsInPositionBuffer = 1;
        public const uint PaymentsInPositionBuffer = 1;
        public const uint StornoInPositionBuffer = 0;

       
        private const string class_name = "micra interface";

        public const string Logfile_micra = "Micra_log.log";
        /// <summary>
        /// Created only by SetLogging. Every LogIt call in this file is guarded by DLLDebugMode ==
        /// 1, so DLLDebugMode must be 1 before the constructor runs (or SetLogging must be called)
        /// for g_Logger to exist when it is used.
        /// </summary>
        public static vb_alt.cLogger g_Logger;

        /// <summary>
        /// Set to true on entry to HandleEventExt and back to false at its end, so it is true while
        /// a DLL event is being handled.
        /// </summary>
        private static bool pP_szemafor = false;
        /// <summary>
        /// Set to true after each online-buffer or position-buffer event has refilled oba_. Nothing
        /// in this file sets it back to false.
        /// </summary>
        private static bool pP_friss_adat = false;
        /// <summary>
        /// Starts true. An online-buffer event sets it to false and a position-buffer event sets it
        /// back to true.
        /// </summary>
        private static bool pP_lezart_nyugta = true;
        private static uint pP_DLLDebugMode = 0;
        /// <summary>
        /// When true, barcodes from the DLL are passed through dt_micra.vonalkod_not_nulla before
        /// they are used as keys into Cikk_n_b.
        /// </summary>
        private static bool pP_Ean_Null = false;

        /// <summary>
        /// An instance property over a static field, so every instance reads and writes the same
        /// flag.
        /// </summary>
        public bool P_szemafor
        {
            get { return HandleMicraEcoMax.pP_szemafor; }
            set { HandleMicraEcoMax.pP_szemafor = value; }
        }

        public bool P_friss_adat
        {
            get { return HandleMicraEcoMax.pP_friss_adat; }
            set { HandleMicraEcoMax.pP_friss_adat = value; }
        }

        public static bool P_nyugta_lezart
        {
            get { return HandleMicraEcoMax.pP_lezart_nyugta; }
            set { HandleMicraEcoMax.pP_lezart_nyugta = value; }
        }

        public static uint DLLDebugMode
        {
            get { return HandleMicraEcoMax.pP_DLLDebugMode; }
            set { HandleMicraEcoMax.pP_DLLDebugMode = value; }
        }

        public static bool Ean_Null
        {
            get { return HandleMicraEcoMax.pP_Ean_Null; }
            set { HandleMicraEcoMax.pP_Ean_Null = value; }
        }

        /// <summary>
        /// Each import returns a uint status. m_ini and m_close treat 0 as success and pass any
        /// other value to the error dialog as its code.
        /// </summary>
        [DllImport("micraecoopenedplu_ex.dll", EntryPoint = "csInitializeOpenedPLU", CallingConvention = CallingConvention.StdCall)]
        public static extern uint csInitializeOpenedPLU(ref Parameters P, System.MulticastDelegate HANDLEEVENT, System.MulticastDelegate HANDLEERROR);

        [DllImport("micraecoopenedplu_ex.dll", EntryPoint = "csInitializeOpenedPLUExt", CallingConvention = CallingConvention.StdCall)]
        public static extern uint csInitializeOpenedPLUExt(ref Parameters P, System.MulticastDelegate HANDLEEVENTEXT, System.MulticastDelegate HANDLEERROR);      

        [DllImport("micraecoopenedplu_ex.dll", EntryPoint = "UnInitializeOpenedPLU", CallingConvention = CallingConvention.StdCall)]
        public static extern uint UnInitializeOpenedPLU();

        /// <summary>
        /// Buffer_tolt calls this with indexes 0 to 99 and finds the end of the buffer from the
        /// item's NumberOfPosition, not from this return value.
        /// </summary>
        [DllImport("micraecoopenedplu_ex.dll", EntryPoint = "ReadOnlineBufferItem", CallingConvention = CallingConvention.StdCall)]
        public static extern uint ReadOnlineBufferItem(uint ItemNo, ref OnlineBufferItem Item);

        /// <summary>
        /// m_ini passes the static P_AP_szam by ref, so on success the value the DLL writes
        /// replaces the "TEST" default.
        /// </summary>
        [DllImport("micraecoopenedplu_ex.dll", EntryPoint = "ReadAPNumber", CallingConvention = CallingConvention.StdCall)]
        public static extern uint ReadAPNumber(ref string AP);                
                       
        /// <summary>
        /// These three come from micraecoopenedplu.dll, while the imports above come from
        /// micraecoopenedplu_ex.dll.
        /// </summary>
        [DllImport("micraecoopenedplu.dll", EntryPoint = "CheckReceiptIsOpened", CallingConvention = CallingConvention.StdCall)]
        public static extern uint CheckReceiptIsOpened(ref uint state);

        [DllImport("micraecoopenedplu.dll", EntryPoint = "MessageEco", CallingConvention = CallingConvention.StdCall)]
        public static extern uint MessageEco(ref uint Type, ref string Line);

        [DllImport("micraecoopenedplu.dll", EntryPoint = "SetDirectory", CallingConvention = CallingConvention.StdCall)]
        public static extern uint SetDirectory(ref char[] CurrentDir);
         
        public static string err_msg = "";

        /// <summary>
        /// sql_param_create appends Sql_param entries to these three lists in a fixed order, and
        /// each list's first entry is its Output ID parameter.
        /// </summary>
        public static System.Collections.ArrayList Fej_sql_param = new System.Collections.ArrayList();
        public static System.Collections.ArrayList Sor_sql_param = new System.Collections.ArrayList();
        public static System.Collections.ArrayList Fizmod_sql_param = new System.Collections.ArrayList();       

        /// <summary>
        /// The two delegate signatures must match what the DLL expects for its error and extended
        /// event callbacks. The DLL writes back through the out and ref parameters.
        /// </summary>
        public delegate void XHandleError(uint ErrorNumber);        
        public delegate void XHandleEventExt(uint TypeOfEvent, string CustomerCardBarcode,
                                    uint CustomerCardType, string ArticleBarcode,
                                    uint TypeOfReceipt, string QuantityOfArticle,
                                    uint PressedKeyType, out uint CustomerCardAccepted,
                                    out uint ArticleBarcodeFound, out uint LinkedArticle,
                                    ref ArticleData Article1, ref ArticleData Article2,
                                    out string ReturnText, out uint Beep, out uint ShowDialog, out string DialogLine);
        
        /// <summary>
        /// Kept in a static field so the garbage collector cannot collect the delegate while the
        /// native DLL still holds a pointer to it from csInitializeOpenedPLUExt.
        /// </summary>
        private static XHandleError ErrorCallback = new XHandleError(HandleError);
        /// <summary>
        /// Holds "TEST" until m_ini reads the real AP number into it.
        /// </summary>
        public static string P_AP_szam = "TEST";
        //Nyugta sorszamok
        public static int nyugta_sorszam = 0;
        //nyugta_sorszam_txt_path
        public static string nyugta_sorszam_txt_path = Application.StartupPath;
        //Pgep tizedesek szama
        public static int PGEP_TIZEDESEK_SZAMA = 3;
        //Cikk lista
        public static Dictionary<Int32, OnlineBufferItem> oba_;
        /// <summary>
        /// Maps a barcode, normalised when Ean_Null is set, to the item name, price and tax data
        /// that HandleEventExt and Buffer_tolt look up.
        /// </summary>
        public static Dictionary<string, CikkNevBarcode> Cikk_n_b;
        /// <summary>
        /// Copy_cikk fills these *_m copies for the background save, so the live oba_ and Cikk_n_b
        /// can be cleared while the save still runs.
        /// </summary>
        public static Dictionary<Int32, OnlineBufferItem> oba_m;
        public static Dictionary<string, CikkNevBarcode> Cikk_n_b_m;
       
        /// <summary>
        /// This delegate is kept static for the same reason as ErrorCallback: it must outlive every
        /// callback the DLL makes after csInitializeOpenedPLUExt.
        /// </summary>
        private static XHandleEventExt EventExtCallback = new XHandleEventExt(HandleEventExt);

        //fizetési módok lista
        public static Dictionary<Int32,Fizmod> Fizmod_a;

        /// <summary>
        /// Every construction replaces the shared static dictionaries with new empty ones, which
        /// discards anything another instance had loaded.
        /// </summary>
        public HandleMicraEcoMax()
        {            
            oba_ = new Dictionary<Int32, OnlineBufferItem>();
            Cikk_n_b = new Dictionary<string, CikkNevBarcode>();

            oba_m = new Dictionary<Int32, OnlineBufferItem>();
            Cikk_n_b_m = new Dictionary<string, CikkNevBarcode>();

            Fizmod_a = new Dictionary<Int32, Fizmod>(); 
            // The parameter lists are static and are appended to here, on each construction.
            sql_param_create();
            // DLLDebugMode is read at construction time, so setting it to 1 later does not create
            // g_Logger.
            if (DLLDebugMode == 1)
                SetLogging();
        }

        /// <summary>
        /// Builds and starts the shared logger. Its file is Micra_log.log in
        /// nyugta_sorszam_txt_path, which defaults to the application's startup folder.
        /// </summary>
        public void SetLogging()
        {
            g_Logger = new vb_alt.cLogger();
            g_Logger.User = "";
            g_Logger.Program = Application.ProductName;
            g_Logger.System_Renamed = dt_micra.host_name;
            g_Logger.LogFile = nyugta_sorszam_txt_path + "\\" + Logfile_micra;
            g_Logger.DateFormat = "yyyy.MM.dd HH:mm:ss";
            g_Logger.Start();
        }

        /// <summary>
        /// Returns true only when both the DLL initialisation and the AP number read return 0. On
        /// the first nonzero status it shows an error dialog with that code and returns false
        /// without trying the next step.
        /// </summary>
        public bool m_ini(Parameters P)
        {
            uint A = 0;
            bool B;

            // The static delegate fields are passed so that the DLL's callbacks stay valid after
            // this method returns.
            A = csInitializeOpenedPLUExt(ref P, EventExtCallback, ErrorCallback);
           B = (A == 0);
            if (!B)
            {
                vb_alt.basUtils.ErrorMsg((Int32)A,"Nincs kapcsolat a pénztárgéppel. Lehet hogy nincs bekapcsolva.", "Pénztárgép inicializálás", class_name,"");
                return false;
            }
            else
            {
               // Runs only after a successful initialisation, since reading the AP number needs a
               // live connection.
               A = ReadAPNumber(ref P_AP_szam);
               B = (A == 0);
               if (!B)
               {                
                vb_alt.basUtils.ErrorMsg((Int32)A, "Nem lehetett olvasni a pénztárgép AP számát.", "Pénztárgép inicializálás",class_name ,"");
                return false;
               }
               else
                    return true;
            }
        }

        /// <summary>
        /// Returns false and shows the DLL's status code when UnInitializeOpenedPLU does not return
        /// 0.
        /// </summary>
        public bool m_close()
        {

            uint A = UnInitializeOpenedPLU();            
            if (A!= 0)
            {
                vb_alt.basUtils.ErrorMsg((Int32)A,"Nem lehetett a kapcsolatot lezárni a pénztárgéppel.","Pénztárgép unicializálás", class_name,"");
                return false;
            }
            else            
                return true;
        }

        private void sql_param_create()
        {

            // A new Sql_param is created before each setup, so each list entry is its own object
            // rather than one object changed in place.
            Sql_param myS = new Sql_param();

            //Storno fejek foglalata

            myS.Direction = System.Data.ParameterDirection.Output;
            myS.DbType = System.Data.SqlDbType.Int;
            myS.ParameterName = "@PenztargepFejID";
            myS.SourceColumn = "@PenztargepFejID";

            Fej_sql_param.Add(myS);

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.VarChar;
            myS.ParameterName = "@NyugtaSorszam";
            myS.SourceColumn = "@NyugtaSorszam";
            myS.Size = 20;

            Fej_sql_param.Add(myS);

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.VarChar;
            myS.ParameterName = "@PenztargepKod";
            myS.SourceColumn = "@PenztargepKod";
            myS.Size = 20;

            Fej_sql_param.Add(myS);

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.Bit;
            myS.ParameterName = "@PenztrgepStorno";
            myS.SourceColumn = "@PenztrgepStorno";
            myS.Size = 1;

            Fej_sql_param.Add(myS);

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.VarChar;
            myS.ParameterName = "@ComputerName";
            // Here SourceColumn is "@PComputerName", not the parameter name, so code that maps by
            // SourceColumn must use this value.
            myS.SourceColumn = "@PComputerName";
            myS.Size = 150;

            Fej_sql_param.Add(myS);

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.VarChar;
            myS.ParameterName = "@FizmodKod";
            myS.SourceColumn = "@FizmodKod";
            myS.Size = 20;

            Fej_sql_param.Add(myS);

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.Int;
            myS.ParameterName = "@UserId";
            myS.SourceColumn = "@UserId";            

            Fej_sql_param.Add(myS);
            
            //Fizmodok foglalata

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Output;
            myS.DbType = System.Data.SqlDbType.Int;
            myS.ParameterName = "@PenztargepFizmodID";
            myS.SourceColumn = "@PenztargepFizmodID";

            Fizmod_sql_param.Add(myS);

            myS = new Sql_param();           

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.Int;
            // Input copy of the ID that the Fej parameters return as output, so the payment row
            // can point to its header.
            myS.ParameterName = "@PenztargepFejID";
            myS.SourceColumn = "@PenztargepFejID";

            Fizmod_sql_param.Add(myS);

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.VarChar;
            myS.ParameterName = "@FizmodKod";
            myS.SourceColumn = "@FizmodKod";
            myS.Size = 20;

            Fizmod_sql_param.Add(myS);

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.Money;
            myS.ParameterName = "@BruttoOsszeg";
            myS.SourceColumn = "@BruttoOsszeg";
            myS.Size = 4;

            Fizmod_sql_param.Add(myS);

            //Sor foglalat

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Output;
            myS.DbType = System.Data.SqlDbType.Int;
            myS.ParameterName = "@PenztargepSorID";
            myS.SourceColumn = "@PenztargepSorID";

            Sor_sql_param.Add(myS);

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.Int;
            myS.ParameterName = "@PenztargepFejID";
            myS.SourceColumn = "@PenztargepFejID";

            Sor_sql_param.Add(myS);


            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.Int;
            myS.ParameterName = "@Sorszam";
            myS.SourceColumn = "@Sorszam";
            myS.Size = 4;

            Sor_sql_param.Add(myS);

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.Int;
            myS.ParameterName = "@CikkID";
            // Here SourceColumn is "@PCikkID", while the parameter name is "@CikkID".
            myS.SourceColumn = "@PCikkID";
            myS.Size = 4;

            Sor_sql_param.Add(myS);

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.Float;
            myS.ParameterName = "@Mennyiseg";
            myS.SourceColumn = "@Mennyiseg";
            myS.Size = 4;

            Sor_sql_param.Add(myS);

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.Float;
            myS.ParameterName = "@Egysegar";
            myS.SourceColumn = "@Egysegar";
            myS.Size = 4;

            Sor_sql_param.Add(myS);

            myS = new Sql_param();

            myS.Direction = System.Data.ParameterDirection.Input;
            myS.DbType = System.Data.SqlDbType.Bit;
            myS.ParameterName = "@IsStorno";
            myS.SourceColumn = "@IsStorno";
            myS.Size = 1;

            Sor_sql_param.Add(myS);
  
        }

        /// <summary>
        /// Static callback that the DLL calls for every event. It must assign every out parameter
        /// before returning, so safe defaults are set first, and only the article-barcode case
        /// fills Article1 and a found flag.
        /// </summary>
        public static void HandleEventExt(uint TypeOfEvent, string CustomerCardBarcode,
                                    uint CustomerCardType, string ArticleBarcode,
                                    uint TypeOfReceipt, string QuantityOfArticle,
                                    uint PressedKeyType, out uint CustomerCardAccepted,
                                    out uint ArticleBarcodeFound, out uint LinkedArticle,
                                    ref ArticleData Article1, ref ArticleData Article2,
                                    out string ReturnText, out uint Beep, out uint ShowDialog, out string DialogLine)
        {
            // Both ref articles are replaced with new, empty ArticleData values, so the DLL never
            // gets back the data it passed in. Article2 always stays empty.
            Article1 = new ArticleData();
            Article2 = new ArticleData();
            CustomerCardAccepted = 0;
            ReturnText = "";
            ArticleBarcodeFound = 0;
            LinkedArticle = 0;
            Beep = 0;
            ShowDialog = 0;
            DialogLine = "";
            
            bool B = false;
            byte U = 0;

            // The flag is set before the switch and cleared after it, so it is true while any case
            // runs.
            pP_szemafor = true;

            string T = "Nincs készlet";

            // The event-type cases below are mutually exclusive and compared by exact value.
            // Card-authorisation and database-changed events leave all the default outputs
            // unchanged.
            switch (TypeOfEvent)
            {
                case EVENT_ONLINE_BUFFER://Online adat                   

                    // Buffer_tolt(false) refills oba_ only. A return of 2 means a barcode was
                    // missing from Cikk_n_b and loading stopped at that item.
                    U = Buffer_tolt(false);
                    pP_friss_adat = true;
                    if (U == 2)
                    {
                        if (DLLDebugMode == 1)
                        {
                            T = "Adat egyezőségi hiba Event_Online_Buffer eseménykezelő > " + ArticleBarcode;
                            g_Logger.LogIt(16, vb_alt.cLogger.EventTypes.ERROR, T);
                        }                        
                    }
                   // Marks the receipt as still open, the opposite of the position-buffer case.
                   pP_lezart_nyugta = false;
                    break;

                case EVENT_POSITION_BUFFER://Lezart adat
                    // Buffer_tolt(true) also queues the background save, which copies oba_ and
                    // Cikk_n_b before returning. That order allows the live dictionaries to be
                    // cleared just below.
                    U = Buffer_tolt(true);
                    pP_friss_adat = true;
                    pP_lezart_nyugta = true;
                    if (U == 2)
                    {
                        if (DLLDebugMode == 1)
                        {
                            T = "Adat egyezőségi hiba Event_Position_Buffer eseménykezelő > " + ArticleBarcode;
                            g_Logger.LogIt(16, vb_alt.cLogger.EventTypes.ERROR, T);
                        }
                    }

                    // Clearing after the snapshot leaves the next receipt with empty live
                    // dictionaries, while the worker uses the *_m copies.
                    oba_.Clear();
                    Cikk_n_b.Clear();                    
                    break;

                case EVENT_ARTICLE_BARCODE://Vonalkód bevitele
                    
                    // The key used for lookup may be the normalised barcode, but Article1.Barcode
                    // below is still set to the original ArticleBarcode the DLL sent.
                    if (Ean_Null)
                        T = dt_micra.vonalkod_not_nulla(ArticleBarcode);
                    else
                        T = ArticleBarcode;

                    // An article is reported only when dt_micra.get_nyugta_cikk returns false and
                    // T is a key of Cikk_n_b. If either condition fails, ArticleBarcodeFound stays
                    // 0.
                    B = dt_micra.get_nyugta_cikk(T);

                    if (!B && Cikk_n_b.ContainsKey(T))
                    {                     

                        LinkedArticle = 0;
                        ArticleBarcodeFound = 1;

                        // Fills Article1 from the Cikk_n_b entry: department 1, tariff 0, QAC from
                        // PGEP_TIZEDESEK_SZAMA (3 by default) and the tax rate parsed from the Afa
                        // string.
                        Article1.Barcode = ArticleBarcode;
                        Article1.Department = 1;
                        Article1.Name = Cikk_n_b[T].CikkNev;
                        Article1.Price = (uint)Cikk_n_b[T].CikkAr;
                        Article1.QAC = (uint)PGEP_TIZEDESEK_SZAMA;
                        Article1.Tariff = 0;
                        Article1.TaxRate = UInt32.Parse(Cikk_n_b[T].Afa);
                    }
                    else
                    {
                        ArticleBarcodeFound = 0;
                        if (DLLDebugMode == 1)
                        {
                            T = "Nem megfelelő vonalkód eredeti > " + ArticleBarcode + " uj >" + T;
                            g_Logger.LogIt(16, vb_alt.cLogger.EventTypes.ERROR, T);
                        }                      
                    }
                    break;

                case EVENT_CUSTOMER_CARD_TO_AUTHORIZE:
                    break;

                case EVENT_DATABASE_CHANGED:
                    break;

                // Both dialog-type events return ShowDialog 0 together with a fixed DialogLine.
                case EVENT_MESSAGE_DATA:
                    ShowDialog = 0;
                    DialogLine = "DLL RECEIVED MESSAGE DATA";
                    break;

                case EVENT_DIALOG_DATA:
                    ShowDialog = 0;
                    DialogLine = "DLL RECEIVED DIALOG DATA";
                    break;
            }
            // Not reached if any case throws, in which case the flag stays true.
            pP_szemafor = false;
        }

        /// <summary>
        /// Static error callback registered with the DLL. The unchecked uint-to-int cast turns
        /// codes above Int32.MaxValue negative; for example, 4294967295 becomes -1.
        /// </summary>
        public static void HandleError(uint ErrorNumber)
        {            
            Micra_hibakezelo((int)ErrorNumber);
        }

        /// <summary>
        /// Looks up ErrorNumber in KOMENT.TXT and shows one dialog for each matching line, so a
        /// code listed twice shows two dialogs. A code with no matching line shows nothing.
        /// </summary>
        public static void Micra_hibakezelo(int ErrorNumber)
        {
            bool B;            
            B = true;

            string line = "";
            string S="";
            string[] ST = new string[0];
            int ST_int =0;
            // KOMENT.TXT is read from nyugta_sorszam_txt_path, the same folder used for the log
            // and for BUFFER.TXT.
            string file_path = HandleMicraEcoMax.nyugta_sorszam_txt_path + "\\KOMENT.TXT";

            if (File.Exists(file_path))
            {
                try
                {
                    using StreamReader sr = new StreamReader(file_path);
                    // Each line is expected as a code and a message separated by a tab. Lines
                    // whose first field does not parse as an integer are skipped.
                    while ((line = sr.ReadLine()) != null)
                    {
                        ST = line.Split('\t');
                        S = ST[0];
                        B = Int32.TryParse(S, out ST_int);
                        // ST[1] is read only for a matching line. A matching line with no tab
                        // throws IndexOutOfRangeException, and the catch below reports it as a
                        // file-read error with code 2000.
                        if (B && ST_int == ErrorNumber)
                        {
                            vb_alt.basUtils.ErrorMsg(ErrorNumber, "Hiba a pénztárgép komunikációja folyamán > " + ST[1],
                                "Pénztárgép hibakezelő", HandleMicraEcoMax.class_name,"");
                            if (DLLDebugMode == 1)
                            {
                                S = "Hiba a pénztárgép komunikációja folyamán >" + ST[1];
                                g_Logger.LogIt(16, vb_alt.cLogger.EventTypes.ERROR, S);
                            }
                            
                        }
                    }
                    sr.Close();
                }
                catch (Exception ex)
                {
                    B = false;
                    vb_alt.basUtils.ErrorMsg(2000, "Hiba a hiba file olvasásakor (KOMENT.TXT) > " + ex.Message, "Micra hibakezelő", "Micra hibakezelő","");
                    if (DLLDebugMode == 1)
                    {
                        S = "Hiba a hiba file olvasásakor (KOMENT.TXT) > " + ex.Message;
                        g_Logger.LogIt(16, vb_alt.cLogger.EventTypes.ERROR, S);
                    }
                    
                }
            }
            else
            {
                // A missing KOMENT.TXT shows a dialog with code 2000 instead of the DLL's own
                // error.
                B = false;
                vb_alt.basUtils.ErrorMsg(2000, "Nem létezik a KOMENT.TXT file. ", "Micra hibakezelő", "Micra hibakezelő","");
                if (DLLDebugMode == 1)
                {
                    S = "Nem létezik a KOMENT.TXT file.";
                    g_Logger.LogIt(16, vb_alt.cLogger.EventTypes.ERROR, S);
                }
            }
        }
        
        /// <summary>
        /// Reloads oba_ from DLL buffer items 0 to 99 and returns 0, or 2 if a barcode is missing
        /// from Cikk_n_b. Keys are added as 0, 1, 2... with no gaps, because loading stops at the
        /// first empty or unknown item; Copy_cikk relies on that.
        /// </summary>
        public static byte Buffer_tolt(bool lezart)
        {
            uint i;
            OnlineBufferItem oba1;
            oba1 = new OnlineBufferItem();
            byte U = 0;

            oba_.Clear();
            
            i = 0;
            // The buffer is read for at most 100 positions (indexes 0 to 99).
            while (i < 100)
            {
                ReadOnlineBufferItem(i, ref oba1);

                // An item with NumberOfPosition 0 marks the end of the filled buffer and stops the
                // loop.
                if (oba1.NumberOfPosition != 0)
                {
                    // The barcode is normalised before the Cikk_n_b lookup, so the keys in oba_
                    // items match the keys in Cikk_n_b.
                    if (pP_Ean_Null)
                    {                      
                          oba1.Barcode = dt_micra.vonalkod_not_nulla(oba1.Barcode);
                    }

                     if (Cikk_n_b.ContainsKey(oba1.Barcode))
                    {
                        oba_.Add((Int32)i, oba1);
                    }
                    else
                    {
                        // Items read before this one stay in oba_, so a failed load leaves a
                        // partial buffer rather than an empty one.
                        U = 2;
                        break;
                    }
                }
                else
                    break;
                i += 1;
            }
            
            // The save is queued even when U is 2, using whatever partial oba_ was loaded.
            if (lezart)
            {                
                Sql_param_tolt();
            }
            return U;
        }
        
        /// <summary>
        /// Set while no background save is running. A save holds the *_m snapshot, Fizmod_a,
        /// BUFFER.BAK and the shared connection until it sets this again, so the next close and
        /// the next barcode lookup wait for it.
        /// </summary>
        public static System.Threading.ManualResetEvent mentes_kesz = new System.Threading.ManualResetEvent(true);

        /// <summary>
        /// Starts a background save of the closed receipt. The call blocks until any earlier save
        /// has finished, snapshots the item data and queues Thread_micra.Sql_rogzit on the thread
        /// pool.
        /// </summary>
        public static void Sql_param_tolt()
        {
            Thread_micra my_p = new Thread_micra();
            // Blocks the DLL callback thread until the previous worker calls Set, so two saves
            // never share the *_m copies or Fizmod_a.
            mentes_kesz.WaitOne();
            // Reset marks a save as running before the snapshot is taken. From here, something
            // must call Set, or the next WaitOne blocks forever.
            mentes_kesz.Reset();

            // The worker must get its reference to the event before it is queued, because it calls
            // Set on that reference when it finishes.
            HandleMicraEcoMax.Copy_cikk();
            my_p.mentes_kesz = mentes_kesz;

            // Queue the task and data
            try
            {
                // The worker signals mentes_kesz when it finishes; this call returns before the
                // save is done.
                System.Threading.ThreadPool.QueueUserWorkItem(new System.Threading.WaitCallback(my_p.Sql_rogzit));
            }
            catch (NotSupportedException)
            {
                // If queueing fails, no worker will call Set, so it is called here to release the
                // next save.
                mentes_kesz.Set();
                if (DLLDebugMode == 1)
                {
                    string T = "Nem támogatott op. rendszer. Nem Windows 2000";
                    g_Logger.LogIt(16, vb_alt.cLogger.EventTypes.ERROR, T);
                }               
            }
        }

        public static void Copy_cikk()
        {
            // The *_m dictionaries are a snapshot for the worker thread. They are refilled here on
            // the calling thread, once the previous save has finished with them, before the work
            // item is queued, so the live dictionaries can be cleared straight afterwards.
            oba_m.Clear();
            Cikk_n_b_m.Clear();


            // Reads oba_ by keys 0 to Count - 1, which matches the gap-free keys Buffer_tolt adds.
            // For example, with three items the keys read are 0, 1 and 2.
            for (int i = 0; oba_.Count > i; i++)
            {
                OnlineBufferItem oba = oba_[i];
                oba_m.Add(i, oba);
                CikkNevBarcode c;

                // Several positions can share one barcode, so each article is copied only once.
                // Cikk_n_b is indexed directly because Buffer_tolt added only items whose barcode
                // is a key of Cikk_n_b.
                if (!Cikk_n_b_m.ContainsKey(oba.Barcode))
                {
                    c = Cikk_n_b[oba.Barcode];
                    Cikk_n_b_m.Add(oba.Barcode, c);
                }
            }



        }
    }

    /// <summary>
    /// Thread-pool worker that saves one closed receipt. It reads the two receipt numbers and the
    /// payments from BUFFER.TXT, writes through dt_micra.ins_nyugta_cikk, and then signals the
    /// mentes_kesz event it was given.
    /// </summary>
    public class Thread_micra
    {        
        public System.Threading.ManualResetEvent mentes_kesz;

        /// <summary>
        /// Reports which tab-separated field of BUFFER.TXT could not be read, with code 2001 and a
        /// log line when debug mode is on. Column "0" is used when there are no payment lines.
        /// </summary>
        private void Hiba_ir(string oszlop)
        {
            string S;
            vb_alt.basUtils.ErrorMsg(2001, "Hiba a nyugta fizetési mód olvasásakor (BUFFER.TXT " + oszlop + ". oszlop). Adatokokat nem lehetet felirni > ","Nyugta_sorszam","Thread_micra","");
            if (HandleMicraEcoMax.DLLDebugMode == 1)
            {
                S = "Hiba a nyugta fizetési mód olvasásakor (BUFFER.TXT " + oszlop + ". oszlop). Adatokokat nem lehetet felirni";
                HandleMicraEcoMax.g_Logger.LogIt(16, vb_alt.cLogger.EventTypes.ERROR, S);
            }
        }

        /// <summary>
        /// Returns false on a missing file, a read error, no payment line or an unparsable field.
        /// Fizmod_a is cleared first, so it holds no stale payments on failure.
        /// </summary>
        private bool Nyugta_sorszam(ref int nyugta_sorszam1, ref int nyugta_sorszam2)
        {
            bool B = true;
            string line;
            Int32 i = 0;
            //Non online adatok
            ArrayList buff_AR = new ArrayList();
            string[] ST = new string[0];
            string ST_int = "";
            int ST_fiz_id = 1;
            int fizmod_szorzo = 1;
            double fizmod_osszeg = 0;
            int cash_id = -1;
            int cash_id_n = -1;
            Fizmod fizmodk;
            HandleMicraEcoMax.Fizmod_a.Clear();
            string file_path = HandleMicraEcoMax.nyugta_sorszam_txt_path + "\\BUFFER.TXT";

            
            if (File.Exists(file_path))
            {
                try
                {
                    // BUFFER.TXT is copied over any earlier BUFFER.BAK, and the copy is read, so
                    // the live file is only read briefly.
                    File.Copy(file_path, HandleMicraEcoMax.nyugta_sorszam_txt_path + "\\BUFFER.BAK",true);

                    file_path = HandleMicraEcoMax.nyugta_sorszam_txt_path + "\\BUFFER.BAK";
                    using StreamReader sr = new StreamReader(file_path);
                    while ((line = sr.ReadLine()) != null)
                    {
                        // An empty line makes Substring throw, and the catch below then returns
                        // false. After reading, only the '$2' lines that follow the last '#' line
                        // remain.
                        if (line.Substring(0, 1) == "#")
                            buff_AR.Clear();
                        // Each '$2' line is collected; every line is checked for '#' first, so
                        // a '#' right after a run of '$2' lines starts the next receipt.
                        if (line.Substring(0, 1) == "$" && line.Substring(1, 1) == "2")
                            buff_AR.Add(line);
                    }
                    sr.Close();
                    
                    //BUFFER.TXT tartalmanak ertelmezese
                    
                    if (buff_AR.Count > 0)
                    {
                        // Each '$2' line is split on tabs: field 3 is the payment ID, field 5
                        // equal to "1" negates the amount, and field 6 is the amount, parsed with
                        // the current culture. A line with fewer fields throws and is caught
                        // below.
                        for (i = 0; buff_AR.Count > i; i++)
                        {
                            ST = ((string)buff_AR[i]).Split('\t');
                            ST_int = ST[3];
                            B = Int32.TryParse(ST_int, out ST_fiz_id);
                            if (!B)
                            {
                                Hiba_ir("3");
                                return B;
                            }

                            if (ST[5] == "1")
                                fizmod_szorzo = -1;
                            else
                                fizmod_szorzo = 1;
                            ST_int = ST[6];
                            B = Double.TryParse(ST_int, out fizmod_osszeg);
                            if (!B)
                            {
                                Hiba_ir("6");
                                return B;
                            }

                            // Entries get keys 0, 1, 2... in line order, so each key is the line's
                            // position in buff_AR.
                            fizmod_osszeg *= fizmod_szorzo;

                            fizmodk = new Fizmod();
                            fizmodk.FizmodId = ST_fiz_id;
                            fizmodk.Osszeg = fizmod_osszeg;
                            
                            HandleMicraEcoMax.Fizmod_a.Add(i, fizmodk);
                        }

                        // For payment ID 1, the last entry with a positive amount and the last
                        // with a zero or negative amount are remembered.
                        for (i = 0; HandleMicraEcoMax.Fizmod_a.Count > i; i++)
                        {
                            fizmodk = HandleMicraEcoMax.Fizmod_a[i];
                            if (fizmodk.FizmodId == 1)
                            {
                                if (fizmodk.Osszeg > 0)
                                {
                                    cash_id = i;
                                }
                                else
                                {
                                    cash_id_n = i;
                                }
                            }
                        }

                        // When both exist, the two are merged into one entry. For example, 0: ID
                        // 1, 5000 and 1: ID 1, -230 leave key 0 at 4770, with key 1 removed.
                        if (cash_id >= 0 && cash_id_n >= 0)
                        {
                            fizmodk = HandleMicraEcoMax.Fizmod_a[cash_id];
                            // The value is read, changed and stored back, so the change reaches
                            // the dictionary whether Fizmod is a struct or a class.
                            fizmodk.Osszeg = HandleMicraEcoMax.Fizmod_a[cash_id].Osszeg + HandleMicraEcoMax.Fizmod_a[cash_id_n].Osszeg;
                            HandleMicraEcoMax.Fizmod_a[cash_id] = fizmodk;
                            HandleMicraEcoMax.Fizmod_a.Remove(cash_id_n);
                        }

                    }
                    else
                    {
                        // With no '$2' lines there is no payment and no receipt number, so the
                        // receipt is not saved.
                        B = false;
                        Hiba_ir("0");
                        return B;
                    }

                    // ST still holds the fields of the last '$2' line, so both receipt numbers
                    // come from fields 1 and 2 of that line.
                    ST_int = ST[1];
                    B = Int32.TryParse(ST_int, out nyugta_sorszam1);
                    if (!B)
                    {
                        Hiba_ir("1");
                        return B;
                    }


                    ST_int = ST[2];
                    B = Int32.TryParse(ST_int, out nyugta_sorszam2);
                    if (!B)
                    {
                        Hiba_ir("2");
                        return B;
                    }




                }
                catch (Exception ex)
                {
                    // Any exception while copying, reading or parsing makes the method return
                    // false with code 2000. Entries already added to Fizmod_a stay there.
                    B = false;
                    vb_alt.basUtils.ErrorMsg(2000, "Hiba a nyugta sorszam olvasásakor (BUFFER.TXT). Adatokokat nem lehetet felirni > " + ex.Message, "Nyugta_sorszam", "Thread_micra", "");
                    if (HandleMicraEcoMax.DLLDebugMode == 1)
                    {
                        ST_int = "Hiba a nyugta sorszam olvasásakor (BUFFER.TXT). Adatokokat nem lehetet felirni > " + ex.Message;
                        HandleMicraEcoMax.g_Logger.LogIt(16, vb_alt.cLogger.EventTypes.ERROR, ST_int);
                    }
                }
            }
            else
            {
                B = false;
                vb_alt.basUtils.ErrorMsg(2000, "Nem létezik a BUFFER.TXT file. Adatokokat nem lehetet felirni. ", "Nyugta_sorszam", "Thread_micra", "");
                if (HandleMicraEcoMax.DLLDebugMode == 1)
                {
                    ST_int = "Nem létezik a BUFFER.TXT file. Adatokokat nem lehetet felirni.";
                    HandleMicraEcoMax.g_Logger.LogIt(16, vb_alt.cLogger.EventTypes.ERROR, ST_int);
                }
            }
            return B;
        }        

        /// <summary>
        /// WaitCallback entry point queued by Sql_param_tolt. stateInfo is not used, and the data
        /// comes from the static *_m copies and Fizmod_a.
        /// </summary>
        public void Sql_rogzit(Object stateInfo)
        {
            // Both numbers start at 1; Nyugta_sorszam returns true only once it has parsed them.
            int nyugta_sorszam1 = 1;
            int nyugta_sorszam2 = 1;
            //Nyugta sorszam es fiz_mod

            if (Nyugta_sorszam(ref nyugta_sorszam1, ref nyugta_sorszam2))
            {
                dt_micra.ins_nyugta_cikk(nyugta_sorszam1, nyugta_sorszam2);
            }
            // Set runs whether or not the save succeeded, so a failed parse still releases the
            // next Sql_param_tolt call.
            mentes_kesz.Set();
        }
    }
}
