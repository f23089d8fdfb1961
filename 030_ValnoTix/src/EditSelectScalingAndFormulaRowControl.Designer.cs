namespace ValnoTix
{
    partial class EditSelectScalingAndFormulaRowControl
    {
        /// <summary> 
        /// Pulire le risorse in uso.
        /// </summary>
        /// <param name="disposing">ha valore true se le risorse gestite devono essere eliminate, false in caso contrario.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Codice generato da Progettazione componenti

        /// <summary> 
        /// Metodo necessario per il supporto della finestra di progettazione. Non modificare
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
        private void InitializeComponent()
        {
            this.MainLayout = new System.Windows.Forms.TableLayoutPanel();
            this.EditScalingOrFormula = new System.Windows.Forms.Button();
            this.SelectScaling = new System.Windows.Forms.Button();
            this.ScalingFormula_Name = new System.Windows.Forms.Label();
            this.SelectFormula = new System.Windows.Forms.Button();
            this.MainLayout.SuspendLayout();
            this.SuspendLayout();
            // 
            // MainLayout
            // 
            this.MainLayout.ColumnCount = 4;
            this.MainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.MainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.MainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.MainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 36F));
            this.MainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.MainLayout.Controls.Add(this.EditScalingOrFormula, 0, 0);
            this.MainLayout.Controls.Add(this.SelectScaling, 2, 0);
            this.MainLayout.Controls.Add(this.ScalingFormula_Name, 1, 0);
            this.MainLayout.Controls.Add(this.SelectFormula, 3, 0);
            this.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.MainLayout.Location = new System.Drawing.Point(0, 0);
            this.MainLayout.Margin = new System.Windows.Forms.Padding(0);
            this.MainLayout.Name = "MainLayout";
            this.MainLayout.RowCount = 1;
            this.MainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.MainLayout.Size = new System.Drawing.Size(268, 45);
            this.MainLayout.TabIndex = 1;
            // 
            // EditScalingOrFormula
            // 
            this.EditScalingOrFormula.Dock = System.Windows.Forms.DockStyle.Fill;
            this.EditScalingOrFormula.Image = global::ValnoTix.Properties.Resources.matita1;
            this.EditScalingOrFormula.Location = new System.Drawing.Point(0, 0);
            this.EditScalingOrFormula.Margin = new System.Windows.Forms.Padding(0);
            this.EditScalingOrFormula.Name = "EditScalingOrFormula";
            this.EditScalingOrFormula.Size = new System.Drawing.Size(35, 45);
            this.EditScalingOrFormula.TabIndex = 0;
            this.EditScalingOrFormula.UseVisualStyleBackColor = true;
            this.EditScalingOrFormula.VisibleChanged += new System.EventHandler(this.EditScalingOrFormula_VisibleChanged);
            this.EditScalingOrFormula.Click += new System.EventHandler(this.EditScalingOrFormula_Click);
            // 
            // SelectScaling
            // 
            this.SelectScaling.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SelectScaling.Image = global::ValnoTix.Properties.Resources.List_BulletsHS;
            this.SelectScaling.Location = new System.Drawing.Point(197, 0);
            this.SelectScaling.Margin = new System.Windows.Forms.Padding(0);
            this.SelectScaling.Name = "SelectScaling";
            this.SelectScaling.Size = new System.Drawing.Size(35, 45);
            this.SelectScaling.TabIndex = 3;
            this.SelectScaling.UseVisualStyleBackColor = true;
            this.SelectScaling.VisibleChanged += new System.EventHandler(this.SelectScaling_VisibleChanged);
            this.SelectScaling.Click += new System.EventHandler(this.SelectScaling_Click);
            // 
            // ScalingFormula_Name
            // 
            this.ScalingFormula_Name.BackColor = System.Drawing.Color.White;
            this.ScalingFormula_Name.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ScalingFormula_Name.Location = new System.Drawing.Point(35, 0);
            this.ScalingFormula_Name.Margin = new System.Windows.Forms.Padding(0);
            this.ScalingFormula_Name.Name = "ScalingFormula_Name";
            this.ScalingFormula_Name.Size = new System.Drawing.Size(162, 45);
            this.ScalingFormula_Name.TabIndex = 1;
            this.ScalingFormula_Name.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // SelectFormula
            // 
            this.SelectFormula.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SelectFormula.Image = global::ValnoTix.Properties.Resources.formula_icon_16;
            this.SelectFormula.Location = new System.Drawing.Point(232, 0);
            this.SelectFormula.Margin = new System.Windows.Forms.Padding(0);
            this.SelectFormula.Name = "SelectFormula";
            this.SelectFormula.Size = new System.Drawing.Size(36, 45);
            this.SelectFormula.TabIndex = 4;
            this.SelectFormula.UseVisualStyleBackColor = true;
            this.SelectFormula.VisibleChanged += new System.EventHandler(this.SelectFormula_VisibleChanged);
            this.SelectFormula.Click += new System.EventHandler(this.SelectFormula_Click);
            // 
            // EditSelectScalingAndFormulaRowControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.MainLayout);
            this.Name = "EditSelectScalingAndFormulaRowControl";
            this.Size = new System.Drawing.Size(268, 45);
            this.MainLayout.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        internal System.Windows.Forms.TableLayoutPanel MainLayout;
        /// <summary>
        /// The label containing the Scaling or Formula name
        /// </summary>
        public System.Windows.Forms.Label ScalingFormula_Name;
        /// <summary>
        /// Button to edit scaling or formula
        /// </summary>
        public System.Windows.Forms.Button EditScalingOrFormula;
        /// <summary>
        /// Button to select a scaling
        /// </summary>
        public System.Windows.Forms.Button SelectScaling;
        /// <summary>
        /// Button to select a formula
        /// </summary>
        public System.Windows.Forms.Button SelectFormula;
    }
}
