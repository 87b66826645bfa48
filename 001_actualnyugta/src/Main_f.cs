using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace actual_nyugta
{
    /// <summary>
    /// The main window: connects to the database and to the register, then shows the receipt in
    /// progress and the last saved receipt whenever the register has sent fresh data.
    /// </summary>
    public partial class Main_f : Form
    {
        HandleMicraEcoMax hm;
        dt_micra dm;
        Parameters P;
        bool kapcsolodva = false;
        // Ticks left to refresh the saved receipt; the save runs in the background after a close.
        int mentett_frissit = 0;
        const string mentett_where = "where kerPenztargepFej.PenztargepFejID = (select max(PenztargepFejID) from kerPenztargepFej)";

        public Main_f()
        {
            InitializeComponent();
        }

        private void Main_f_Load(object sender, EventArgs e)
        {
            if (HandleMicraEcoMax.err_msg != "")
                l_uzenet.Text = HandleMicraEcoMax.err_msg;
            hm = new HandleMicraEcoMax();
            dm = new dt_micra();
            P = new Parameters();
            if (dm.dt_ini(ref P, ref HandleMicraEcoMax.PGEP_TIZEDESEK_SZAMA) && hm.m_ini(P))
            {
                kapcsolodva = true;
                l_ap.Text = "AP szám: " + HandleMicraEcoMax.P_AP_szam;
                Mentett_mutat();
                timer1.Start();
            }
        }

        private void timer1_Tick(object sender, EventArgs e)
        {
            if (hm.P_friss_adat && !hm.P_szemafor)
            {
                hm.P_friss_adat = false;
                Nyugta_mutat();
                if (HandleMicraEcoMax.P_nyugta_lezart)
                    mentett_frissit = 6;
            }
            if (mentett_frissit > 0)
            {
                mentett_frissit--;
                Mentett_mutat();
            }
        }

        /// <summary>The receipt in progress, with the article names the barcode lookups found.</summary>
        void Nyugta_mutat()
        {
            dgv_nyugta.Rows.Clear();
            foreach (KeyValuePair<Int32, OnlineBufferItem> kv in HandleMicraEcoMax.oba_.ToList())
            {
                OnlineBufferItem ob = kv.Value;
                CikkNevBarcode c;
                string nev = HandleMicraEcoMax.Cikk_n_b.TryGetValue(ob.Barcode, out c) ? c.CikkNev : "";
                dgv_nyugta.Rows.Add(ob.NumberOfPosition, ob.Barcode, nev, ob.QuantityOfSale, ob.ValueAfterDiscSurch,
                    ob.TypeOfPosition == 2 ? "sztornó" : "");
            }
        }

        /// <summary>The lines of the newest saved receipt.</summary>
        void Mentett_mutat()
        {
            if (dt_micra.dt_ == null)
                dt_micra.dt_ = new DataTable("Alt");
            if (dm.get_nyugta_temp(ref dt_micra.dt_, mentett_where))
                dgv_mentett.DataSource = dt_micra.dt_;
        }

        private void Main_f_FormClosing(object sender, FormClosingEventArgs e)
        {
            timer1.Stop();
            if (kapcsolodva)
            {
                kapcsolodva = false;
                hm.m_close();
            }
        }
    }
}
