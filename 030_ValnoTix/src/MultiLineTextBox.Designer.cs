namespace ValnoTix
{
    partial class MultiLineTextBox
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
            this.components = new System.ComponentModel.Container();
            this.InnerTextBox = new System.Windows.Forms.TextBox();
            this.myContextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.copyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.myContextMenuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // InnerTextBox
            // 
            this.InnerTextBox.AcceptsReturn = true;
            this.InnerTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.InnerTextBox.Location = new System.Drawing.Point(0, 0);
            this.InnerTextBox.Multiline = true;
            this.InnerTextBox.Name = "InnerTextBox";
            this.InnerTextBox.ReadOnly = true;
            this.InnerTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.InnerTextBox.Size = new System.Drawing.Size(150, 150);
            this.InnerTextBox.TabIndex = 0;
            this.InnerTextBox.MouseClick += new System.Windows.Forms.MouseEventHandler(this.InnerTextBox_MouseClick);
            this.InnerTextBox.TextChanged += new System.EventHandler(this.InnerTextBox_TextChanged);
            this.InnerTextBox.DoubleClick += new System.EventHandler(this.InnerTextBox_DoubleClick);
            this.InnerTextBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.InnerTextBox_KeyDown);
            this.InnerTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.InnerTextBox_KeyPress);
            this.InnerTextBox.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.InnerTextBox_PreviewKeyDown);
            // 
            // myContextMenuStrip
            // 
            this.myContextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.copyToolStripMenuItem});
            this.myContextMenuStrip.Name = "myContextMenuStrip";
            this.myContextMenuStrip.Size = new System.Drawing.Size(181, 48);
            // 
            // copyToolStripMenuItem
            // 
            this.copyToolStripMenuItem.Name = "cOPYToolStripMenuItem";
            this.copyToolStripMenuItem.Size = new System.Drawing.Size(180, 22);
            this.copyToolStripMenuItem.Text = "COPY";
            // 
            // MultiLineTextBox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.InnerTextBox);
            this.Name = "MultiLineTextBox";
            this.Load += new System.EventHandler(this.MultiLineTextBox_Load);
            this.myContextMenuStrip.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

            
        private System.Collections.Generic.Dictionary<string, string> translatedStrings;

        #region private properties
        private System.ComponentModel.IContainer components;
        #endregion private properties
        #region Public properties

        /// <summary>
        /// Inner textbox, in case there is need for some special behaviour
        /// </summary>
        public System.Windows.Forms.TextBox InnerTextBox;

        #endregion Public properties
        private System.Windows.Forms.ContextMenuStrip myContextMenuStrip;
        private System.Windows.Forms.ToolStripMenuItem copyToolStripMenuItem;
    }
}
