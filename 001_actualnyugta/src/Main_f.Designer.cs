namespace actual_nyugta
{
    partial class Main_f
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.l_ap = new System.Windows.Forms.Label();
            this.l_uzenet = new System.Windows.Forms.Label();
            this.l_nyugta = new System.Windows.Forms.Label();
            this.dgv_nyugta = new System.Windows.Forms.DataGridView();
            this.Pozicio = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Vonalkod = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Nev = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Mennyiseg = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Ertek = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Sztorno = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.l_mentett = new System.Windows.Forms.Label();
            this.dgv_mentett = new System.Windows.Forms.DataGridView();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.dgv_nyugta)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgv_mentett)).BeginInit();
            this.SuspendLayout();
            // 
            // l_ap
            // 
            this.l_ap.AutoSize = true;
            this.l_ap.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.l_ap.Location = new System.Drawing.Point(12, 9);
            this.l_ap.Name = "l_ap";
            this.l_ap.Size = new System.Drawing.Size(150, 16);
            this.l_ap.TabIndex = 0;
            this.l_ap.Text = "AP szám: -";
            // 
            // l_uzenet
            // 
            this.l_uzenet.AutoSize = true;
            this.l_uzenet.ForeColor = System.Drawing.Color.DarkRed;
            this.l_uzenet.Location = new System.Drawing.Point(250, 9);
            this.l_uzenet.Name = "l_uzenet";
            this.l_uzenet.Size = new System.Drawing.Size(0, 13);
            this.l_uzenet.TabIndex = 1;
            // 
            // l_nyugta
            // 
            this.l_nyugta.AutoSize = true;
            this.l_nyugta.Location = new System.Drawing.Point(12, 36);
            this.l_nyugta.Name = "l_nyugta";
            this.l_nyugta.Size = new System.Drawing.Size(100, 13);
            this.l_nyugta.TabIndex = 2;
            this.l_nyugta.Text = "Folyamatban lévő nyugta";
            // 
            // dgv_nyugta
            // 
            this.dgv_nyugta.AllowUserToAddRows = false;
            this.dgv_nyugta.AllowUserToDeleteRows = false;
            this.dgv_nyugta.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgv_nyugta.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Pozicio,
            this.Vonalkod,
            this.Nev,
            this.Mennyiseg,
            this.Ertek,
            this.Sztorno});
            this.dgv_nyugta.Location = new System.Drawing.Point(12, 54);
            this.dgv_nyugta.Name = "dgv_nyugta";
            this.dgv_nyugta.ReadOnly = true;
            this.dgv_nyugta.RowHeadersVisible = false;
            this.dgv_nyugta.Size = new System.Drawing.Size(760, 200);
            this.dgv_nyugta.TabIndex = 3;
            // 
            // Pozicio
            // 
            this.Pozicio.HeaderText = "Poz.";
            this.Pozicio.Name = "Pozicio";
            this.Pozicio.Width = 40;
            // 
            // Vonalkod
            // 
            this.Vonalkod.HeaderText = "Vonalkód";
            this.Vonalkod.Name = "Vonalkod";
            this.Vonalkod.Width = 110;
            // 
            // Nev
            // 
            this.Nev.HeaderText = "Megnevezés";
            this.Nev.Name = "Nev";
            this.Nev.Width = 180;
            // 
            // Mennyiseg
            // 
            this.Mennyiseg.HeaderText = "Mennyiség";
            this.Mennyiseg.Name = "Mennyiseg";
            this.Mennyiseg.Width = 80;
            // 
            // Ertek
            // 
            this.Ertek.HeaderText = "Érték";
            this.Ertek.Name = "Ertek";
            this.Ertek.Width = 80;
            // 
            // Sztorno
            // 
            this.Sztorno.HeaderText = "Sztornó";
            this.Sztorno.Name = "Sztorno";
            this.Sztorno.Width = 70;
            // 
            // l_mentett
            // 
            this.l_mentett.AutoSize = true;
            this.l_mentett.Location = new System.Drawing.Point(12, 266);
            this.l_mentett.Name = "l_mentett";
            this.l_mentett.Size = new System.Drawing.Size(100, 13);
            this.l_mentett.TabIndex = 4;
            this.l_mentett.Text = "Utolsó mentett nyugta";
            // 
            // dgv_mentett
            // 
            this.dgv_mentett.AllowUserToAddRows = false;
            this.dgv_mentett.AllowUserToDeleteRows = false;
            this.dgv_mentett.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgv_mentett.Location = new System.Drawing.Point(12, 284);
            this.dgv_mentett.Name = "dgv_mentett";
            this.dgv_mentett.ReadOnly = true;
            this.dgv_mentett.RowHeadersVisible = false;
            this.dgv_mentett.Size = new System.Drawing.Size(760, 200);
            this.dgv_mentett.TabIndex = 5;
            // 
            // timer1
            // 
            this.timer1.Interval = 500;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // Main_f
            // 
            this.ClientSize = new System.Drawing.Size(784, 496);
            this.Controls.Add(this.dgv_mentett);
            this.Controls.Add(this.l_mentett);
            this.Controls.Add(this.dgv_nyugta);
            this.Controls.Add(this.l_nyugta);
            this.Controls.Add(this.l_uzenet);
            this.Controls.Add(this.l_ap);
            this.Name = "Main_f";
            this.Text = "Actuál nyugta";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Main_f_FormClosing);
            this.Load += new System.EventHandler(this.Main_f_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dgv_nyugta)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgv_mentett)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label l_ap;
        private System.Windows.Forms.Label l_uzenet;
        private System.Windows.Forms.Label l_nyugta;
        private System.Windows.Forms.DataGridView dgv_nyugta;
        private System.Windows.Forms.DataGridViewTextBoxColumn Pozicio;
        private System.Windows.Forms.DataGridViewTextBoxColumn Vonalkod;
        private System.Windows.Forms.DataGridViewTextBoxColumn Nev;
        private System.Windows.Forms.DataGridViewTextBoxColumn Mennyiseg;
        private System.Windows.Forms.DataGridViewTextBoxColumn Ertek;
        private System.Windows.Forms.DataGridViewTextBoxColumn Sztorno;
        private System.Windows.Forms.Label l_mentett;
        private System.Windows.Forms.DataGridView dgv_mentett;
        private System.Windows.Forms.Timer timer1;
    }
}
