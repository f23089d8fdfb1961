namespace ZentaRio
{
    partial class ChannelPropertiesControl2
    {
        private System.ComponentModel.IContainer components = null;

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.CHP = new ValnoTix.PropertyControl();
            this.SuspendLayout();
            // 
            // CHP
            // 
            this.CHP.Dock = System.Windows.Forms.DockStyle.Fill;
            this.CHP.Location = new System.Drawing.Point(0, 0);
            this.CHP.Name = "CHP";
            this.CHP.Size = new System.Drawing.Size(286, 219);
            this.CHP.TabIndex = 0;
            // 
            // ChannelPropertiesControl2
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.CHP);
            this.Name = "ChannelPropertiesControl2";
            this.Size = new System.Drawing.Size(286, 219);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
