using System;

namespace actual_nyugta
{
    internal static class Program
    {
        [System.STAThread]
        static void Main(string[] args)
        {
            string[] arg = { };
            String pp = "";
            string Kapcsolok = " Kapcsolók : DEBUG,#127.0.0.1\\Actual,EAN_NULL ";
            if (args.Length > 0)
                try
                {
                    pp = args[0].ToUpper();
                    arg = pp.Split(',');
                    for (int i = 0; i < arg.Length; i++)
                    {
                        if (arg[i].Trim() == "DEBUG")
                        {
                            HandleMicraEcoMax.DLLDebugMode = 1;
                        }
                        if (arg[i].Trim() == "EAN_NULL")
                        {
                            HandleMicraEcoMax.Ean_Null = true;
                        }
                        if (arg[i].Trim().Substring(0, 1) == "#")
                        {
                            dt_micra.gstrDataSource = arg[i].Trim().Substring(1);
                        }
                    }
                }
                catch (Exception)
                {
                    HandleMicraEcoMax.err_msg = "Hibás indítási paraméter. > " + Kapcsolok;
                }

            System.Windows.Forms.Application.EnableVisualStyles();
            System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(false);            
            System.Windows.Forms.Application.Run(new Main_f());            
        }
    }

}
