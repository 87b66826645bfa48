namespace actual_nyugta
{
    partial class F_vonalkod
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
            this.dataGridView1 = new System.Windows.Forms.DataGridView();
            this.Cikkszam = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.CikkNev = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Vonalkod = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.CikkAr = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.b_ok = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
            this.SuspendLayout();
            // 
            // dataGridView1
            // 
            this.dataGridView1.AllowUserToAddRows = false;
            this.dataGridView1.AllowUserToDeleteRows = false;
            this.dataGridView1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dataGridView1.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Cikkszam,
            this.CikkNev,
            this.Vonalkod,
            this.CikkAr});
            this.dataGridView1.Location = new System.Drawing.Point(12, 12);
            this.dataGridView1.Name = "dataGridView1";
            this.dataGridView1.ReadOnly = true;
            this.dataGridView1.Size = new System.Drawing.Size(520, 180);
            this.dataGridView1.TabIndex = 0;
            // 
            // Cikkszam
            // 
            this.Cikkszam.HeaderText = "Cikkszám";
            this.Cikkszam.Name = "Cikkszam";
            // 
            // CikkNev
            // 
            this.CikkNev.HeaderText = "Megnevezés";
            this.CikkNev.Name = "CikkNev";
            this.CikkNev.Width = 180;
            // 
            // Vonalkod
            // 
            this.Vonalkod.HeaderText = "Vonalkód";
            this.Vonalkod.Name = "Vonalkod";
            // 
            // CikkAr
            // 
            this.CikkAr.HeaderText = "Ár";
            this.CikkAr.Name = "CikkAr";
            // 
            // b_ok
            // 
            this.b_ok.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.b_ok.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.b_ok.Location = new System.Drawing.Point(457, 200);
            this.b_ok.Name = "b_ok";
            this.b_ok.Size = new System.Drawing.Size(75, 25);
            this.b_ok.TabIndex = 1;
            this.b_ok.Text = "OK";
            this.b_ok.UseVisualStyleBackColor = true;
            // 
            // F_vonalkod
            // 
            this.AcceptButton = this.b_ok;
            this.ClientSize = new System.Drawing.Size(544, 235);
            this.Controls.Add(this.b_ok);
            this.Controls.Add(this.dataGridView1);
            this.Name = "F_vonalkod";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Több cikk ezzel a vonalkóddal";
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.DataGridView dataGridView1;
        private System.Windows.Forms.DataGridViewTextBoxColumn Cikkszam;
        private System.Windows.Forms.DataGridViewTextBoxColumn CikkNev;
        private System.Windows.Forms.DataGridViewTextBoxColumn Vonalkod;
        private System.Windows.Forms.DataGridViewTextBoxColumn CikkAr;
        private System.Windows.Forms.Button b_ok;
    }
}
