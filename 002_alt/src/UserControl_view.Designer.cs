namespace alt
{
    partial class UserControl_view
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.panel1 = new System.Windows.Forms.Panel();
            this.l_osszrekszam = new System.Windows.Forms.Label();
            this.l_osszrek = new System.Windows.Forms.Label();
            this.dataGridView_mt = new System.Windows.Forms.DataGridView();
            this.panel1_also = new System.Windows.Forms.Panel();
            this.textBox_kiemel = new System.Windows.Forms.TextBox();
            this.l_kiemel = new System.Windows.Forms.Label();
            this.panel_also = new System.Windows.Forms.Panel();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.panel_eloref = new System.Windows.Forms.Panel();
            this.splitter_tf = new System.Windows.Forms.Splitter();
            this.label2 = new System.Windows.Forms.Label();
            this.dataGridView_elorefoglalt = new System.Windows.Forms.DataGridView();
            this.panel_rendelt = new System.Windows.Forms.Panel();
            this.splitter_eleref = new System.Windows.Forms.Splitter();
            this.label3 = new System.Windows.Forms.Label();
            this.dataGridView_rendelt = new System.Windows.Forms.DataGridView();
            this.panel_tf = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.dataGridView_termekf = new System.Windows.Forms.DataGridView();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView_mt)).BeginInit();
            this.panel1_also.SuspendLayout();
            this.panel_also.SuspendLayout();
            this.panel_eloref.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView_elorefoglalt)).BeginInit();
            this.panel_rendelt.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView_rendelt)).BeginInit();
            this.panel_tf.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView_termekf)).BeginInit();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.l_osszrekszam);
            this.panel1.Controls.Add(this.l_osszrek);
            this.panel1.Controls.Add(this.dataGridView_mt);
            this.panel1.Controls.Add(this.panel1_also);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(991, 458);
            this.panel1.TabIndex = 1;
            // 
            // l_osszrekszam
            // 
            this.l_osszrekszam.AutoSize = true;
            this.l_osszrekszam.Location = new System.Drawing.Point(144, 7);
            this.l_osszrekszam.Name = "l_osszrekszam";
            this.l_osszrekszam.Size = new System.Drawing.Size(45, 16);
            this.l_osszrekszam.TabIndex = 3;
            this.l_osszrekszam.Text = "label4";
            // 
            // l_osszrek
            // 
            this.l_osszrek.AutoSize = true;
            this.l_osszrek.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.l_osszrek.Location = new System.Drawing.Point(3, 7);
            this.l_osszrek.Name = "l_osszrek";
            this.l_osszrek.Size = new System.Drawing.Size(135, 16);
            this.l_osszrek.TabIndex = 2;
            this.l_osszrek.Text = "Össz rekordszám: ";
            // 
            // dataGridView_mt
            // 
            this.dataGridView_mt.AllowUserToAddRows = false;
            this.dataGridView_mt.AllowUserToDeleteRows = false;
            this.dataGridView_mt.AllowUserToOrderColumns = true;
            this.dataGridView_mt.AllowUserToResizeRows = false;
            this.dataGridView_mt.Location = new System.Drawing.Point(0, 26);
            this.dataGridView_mt.MultiSelect = false;
            this.dataGridView_mt.Name = "dataGridView_mt";
            this.dataGridView_mt.ReadOnly = true;
            this.dataGridView_mt.Size = new System.Drawing.Size(991, 373);
            this.dataGridView_mt.TabIndex = 0;
            this.dataGridView_mt.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView_mt_CellClick);
            this.dataGridView_mt.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView_mt_ColumnHeaderMouseClick);
            this.dataGridView_mt.Sorted += new System.EventHandler(this.dataGridView_mt_Sorted);
            this.dataGridView_mt.KeyUp += new System.Windows.Forms.KeyEventHandler(this.dataGridView_mt_KeyDown);
            // 
            // panel1_also
            // 
            this.panel1_also.Controls.Add(this.textBox_kiemel);
            this.panel1_also.Controls.Add(this.l_kiemel);
            this.panel1_also.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel1_also.Location = new System.Drawing.Point(0, 405);
            this.panel1_also.Name = "panel1_also";
            this.panel1_also.Size = new System.Drawing.Size(991, 53);
            this.panel1_also.TabIndex = 1;
            // 
            // textBox_kiemel
            // 
            this.textBox_kiemel.Location = new System.Drawing.Point(113, 17);
            this.textBox_kiemel.Name = "textBox_kiemel";
            this.textBox_kiemel.ReadOnly = true;
            this.textBox_kiemel.Size = new System.Drawing.Size(875, 22);
            this.textBox_kiemel.TabIndex = 1;
            // 
            // l_kiemel
            // 
            this.l_kiemel.AutoSize = true;
            this.l_kiemel.Location = new System.Drawing.Point(3, 20);
            this.l_kiemel.Name = "l_kiemel";
            this.l_kiemel.Size = new System.Drawing.Size(45, 16);
            this.l_kiemel.TabIndex = 0;
            this.l_kiemel.Text = "label4";
            // 
            // panel_also
            // 
            this.panel_also.Controls.Add(this.splitter1);
            this.panel_also.Controls.Add(this.panel_eloref);
            this.panel_also.Controls.Add(this.panel_rendelt);
            this.panel_also.Controls.Add(this.panel_tf);
            this.panel_also.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel_also.Location = new System.Drawing.Point(0, 458);
            this.panel_also.Name = "panel_also";
            this.panel_also.Size = new System.Drawing.Size(991, 162);
            this.panel_also.TabIndex = 10;
            // 
            // splitter1
            // 
            this.splitter1.BackColor = System.Drawing.SystemColors.Highlight;
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(991, 2);
            this.splitter1.TabIndex = 8;
            this.splitter1.TabStop = false;
            this.splitter1.Tag = "1";
            this.splitter1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.splitter1_MouseDown);
            this.splitter1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.splitter1_MouseUp);
            // 
            // panel_eloref
            // 
            this.panel_eloref.Controls.Add(this.splitter_tf);
            this.panel_eloref.Controls.Add(this.label2);
            this.panel_eloref.Controls.Add(this.dataGridView_elorefoglalt);
            this.panel_eloref.Location = new System.Drawing.Point(190, 3);
            this.panel_eloref.Name = "panel_eloref";
            this.panel_eloref.Size = new System.Drawing.Size(350, 151);
            this.panel_eloref.TabIndex = 6;
            // 
            // splitter_tf
            // 
            this.splitter_tf.Location = new System.Drawing.Point(0, 0);
            this.splitter_tf.Name = "splitter_tf";
            this.splitter_tf.Size = new System.Drawing.Size(2, 151);
            this.splitter_tf.TabIndex = 2;
            this.splitter_tf.TabStop = false;
            this.splitter_tf.MouseDown += new System.Windows.Forms.MouseEventHandler(this.splitter_tf_MouseDown);
            this.splitter_tf.MouseUp += new System.Windows.Forms.MouseEventHandler(this.splitter_tf_MouseUp);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(4, 4);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(76, 16);
            this.label2.TabIndex = 1;
            this.label2.Text = "Előrefoglalt";
            // 
            // dataGridView_elorefoglalt
            // 
            this.dataGridView_elorefoglalt.AllowUserToAddRows = false;
            this.dataGridView_elorefoglalt.AllowUserToDeleteRows = false;
            this.dataGridView_elorefoglalt.AllowUserToOrderColumns = true;
            this.dataGridView_elorefoglalt.AllowUserToResizeRows = false;
            this.dataGridView_elorefoglalt.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView_elorefoglalt.Location = new System.Drawing.Point(6, 30);
            this.dataGridView_elorefoglalt.MultiSelect = false;
            this.dataGridView_elorefoglalt.Name = "dataGridView_elorefoglalt";
            this.dataGridView_elorefoglalt.ReadOnly = true;
            this.dataGridView_elorefoglalt.Size = new System.Drawing.Size(344, 121);
            this.dataGridView_elorefoglalt.TabIndex = 0;
            this.dataGridView_elorefoglalt.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView_mt_ColumnHeaderMouseClick);
            // 
            // panel_rendelt
            // 
            this.panel_rendelt.Controls.Add(this.splitter_eleref);
            this.panel_rendelt.Controls.Add(this.label3);
            this.panel_rendelt.Controls.Add(this.dataGridView_rendelt);
            this.panel_rendelt.Location = new System.Drawing.Point(543, 3);
            this.panel_rendelt.Name = "panel_rendelt";
            this.panel_rendelt.Size = new System.Drawing.Size(445, 151);
            this.panel_rendelt.TabIndex = 7;
            // 
            // splitter_eleref
            // 
            this.splitter_eleref.Location = new System.Drawing.Point(0, 0);
            this.splitter_eleref.Name = "splitter_eleref";
            this.splitter_eleref.Size = new System.Drawing.Size(2, 151);
            this.splitter_eleref.TabIndex = 2;
            this.splitter_eleref.TabStop = false;
            this.splitter_eleref.MouseDown += new System.Windows.Forms.MouseEventHandler(this.splitter_eleref_MouseDown);
            this.splitter_eleref.MouseUp += new System.Windows.Forms.MouseEventHandler(this.splitter_eleref_MouseUp);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(3, 4);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(55, 16);
            this.label3.TabIndex = 1;
            this.label3.Text = "Rendelt";
            // 
            // dataGridView_rendelt
            // 
            this.dataGridView_rendelt.AllowUserToAddRows = false;
            this.dataGridView_rendelt.AllowUserToDeleteRows = false;
            this.dataGridView_rendelt.AllowUserToOrderColumns = true;
            this.dataGridView_rendelt.AllowUserToResizeRows = false;
            this.dataGridView_rendelt.Location = new System.Drawing.Point(6, 30);
            this.dataGridView_rendelt.MultiSelect = false;
            this.dataGridView_rendelt.Name = "dataGridView_rendelt";
            this.dataGridView_rendelt.ReadOnly = true;
            this.dataGridView_rendelt.Size = new System.Drawing.Size(435, 121);
            this.dataGridView_rendelt.TabIndex = 0;
            this.dataGridView_rendelt.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView_mt_ColumnHeaderMouseClick);
            // 
            // panel_tf
            // 
            this.panel_tf.Controls.Add(this.label1);
            this.panel_tf.Controls.Add(this.dataGridView_termekf);
            this.panel_tf.Location = new System.Drawing.Point(0, 3);
            this.panel_tf.Name = "panel_tf";
            this.panel_tf.Size = new System.Drawing.Size(190, 151);
            this.panel_tf.TabIndex = 5;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(3, 4);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(80, 16);
            this.label1.TabIndex = 5;
            this.label1.Text = "Termékfajta";
            // 
            // dataGridView_termekf
            // 
            this.dataGridView_termekf.AllowUserToAddRows = false;
            this.dataGridView_termekf.AllowUserToDeleteRows = false;
            this.dataGridView_termekf.AllowUserToOrderColumns = true;
            this.dataGridView_termekf.AllowUserToResizeRows = false;
            this.dataGridView_termekf.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.ColumnHeader;
            this.dataGridView_termekf.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView_termekf.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.dataGridView_termekf.Location = new System.Drawing.Point(0, 30);
            this.dataGridView_termekf.MultiSelect = false;
            this.dataGridView_termekf.Name = "dataGridView_termekf";
            this.dataGridView_termekf.ReadOnly = true;
            this.dataGridView_termekf.Size = new System.Drawing.Size(190, 121);
            this.dataGridView_termekf.TabIndex = 4;
            this.dataGridView_termekf.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView_mt_ColumnHeaderMouseClick);
            // 
            // UserControl_view
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.panel_also);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "UserControl_view";
            this.Size = new System.Drawing.Size(991, 620);
            this.Load += new System.EventHandler(this.UserControl_view_Load);
            this.Resize += new System.EventHandler(this.UserControl_view_Resize);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView_mt)).EndInit();
            this.panel1_also.ResumeLayout(false);
            this.panel1_also.PerformLayout();
            this.panel_also.ResumeLayout(false);
            this.panel_eloref.ResumeLayout(false);
            this.panel_eloref.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView_elorefoglalt)).EndInit();
            this.panel_rendelt.ResumeLayout(false);
            this.panel_rendelt.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView_rendelt)).EndInit();
            this.panel_tf.ResumeLayout(false);
            this.panel_tf.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView_termekf)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.DataGridView dataGridView_mt;
        private System.Windows.Forms.DataGridView dataGridView_termekf;
        private System.Windows.Forms.Panel panel_tf;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Panel panel_eloref;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.DataGridView dataGridView_elorefoglalt;
        private System.Windows.Forms.Panel panel_rendelt;
        private System.Windows.Forms.DataGridView dataGridView_rendelt;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Panel panel_also;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Splitter splitter_tf;
        private System.Windows.Forms.Splitter splitter_eleref;
        private System.Windows.Forms.Panel panel1_also;
        private System.Windows.Forms.TextBox textBox_kiemel;
        private System.Windows.Forms.Label l_kiemel;
        private System.Windows.Forms.Label l_osszrekszam;
        private System.Windows.Forms.Label l_osszrek;
    }
}
