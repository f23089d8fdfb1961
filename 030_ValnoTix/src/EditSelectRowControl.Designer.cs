namespace ValnoTix
{
  partial class EditSelectRowControl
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

    private void InitializeComponent()
    {
      this.EditSelectControlLayout = new System.Windows.Forms.TableLayoutPanel();
      this.Edit = new System.Windows.Forms.Button();
      this.Select = new System.Windows.Forms.Button();
      this.VariableName = new System.Windows.Forms.Label();
      this.Clear = new System.Windows.Forms.Button();
      this.EditSelectControlLayout.SuspendLayout();
      this.SuspendLayout();
      // 
      // EditSelectControlLayout
      // 
      this.EditSelectControlLayout.ColumnCount = 4;
      this.EditSelectControlLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35F));
      this.EditSelectControlLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.EditSelectControlLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35F));
      this.EditSelectControlLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35F));
      this.EditSelectControlLayout.Controls.Add(this.Edit, 0, 0);
      this.EditSelectControlLayout.Controls.Add(this.Select, 2, 0);
      this.EditSelectControlLayout.Controls.Add(this.VariableName, 1, 0);
      this.EditSelectControlLayout.Controls.Add(this.Clear, 3, 0);
      this.EditSelectControlLayout.Dock = System.Windows.Forms.DockStyle.Fill;
      this.EditSelectControlLayout.Location = new System.Drawing.Point(0, 0);
      this.EditSelectControlLayout.Margin = new System.Windows.Forms.Padding(0);
      this.EditSelectControlLayout.Name = "EditSelectControlLayout";
      this.EditSelectControlLayout.RowCount = 1;
      this.EditSelectControlLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.EditSelectControlLayout.Size = new System.Drawing.Size(267, 45);
      this.EditSelectControlLayout.TabIndex = 0;
      // 
      // Edit
      // 
      this.Edit.Dock = System.Windows.Forms.DockStyle.Fill;
      this.Edit.Image = global::ValnoTix.Properties.Resources.matita1;
      this.Edit.Location = new System.Drawing.Point(0, 0);
      this.Edit.Margin = new System.Windows.Forms.Padding(0);
      this.Edit.Name = "Edit";
      this.Edit.Size = new System.Drawing.Size(35, 45);
      this.Edit.TabIndex = 1;
      this.Edit.UseVisualStyleBackColor = true;
      this.Edit.VisibleChanged += new System.EventHandler(this.Edit_VisibleChanged);
      this.Edit.Click += new System.EventHandler(this.Edit_Click);
      // 
      // Select
      // 
      this.Select.Dock = System.Windows.Forms.DockStyle.Fill;
      this.Select.Image = global::ValnoTix.Properties.Resources.List_BulletsHS;
      this.Select.Location = new System.Drawing.Point(197, 0);
      this.Select.Margin = new System.Windows.Forms.Padding(0);
      this.Select.Name = "Select";
      this.Select.Size = new System.Drawing.Size(35, 45);
      this.Select.TabIndex = 2;
      this.Select.UseVisualStyleBackColor = true;
      this.Select.VisibleChanged += new System.EventHandler(this.Select_VisibleChanged);
      this.Select.Click += new System.EventHandler(this.Select_Click);
      // 
      // VariableName
      // 
      this.VariableName.AutoSize = true;
      this.VariableName.BackColor = System.Drawing.SystemColors.Window;
      this.VariableName.Dock = System.Windows.Forms.DockStyle.Fill;
      this.VariableName.Location = new System.Drawing.Point(38, 0);
      this.VariableName.Name = "VariableName";
      this.VariableName.Size = new System.Drawing.Size(156, 45);
      this.VariableName.TabIndex = 3;
      this.VariableName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
      // 
      // Clear
      // 
      this.Clear.Dock = System.Windows.Forms.DockStyle.Fill;
      this.Clear.Image = global::ValnoTix.Properties.Resources.scopa;
      this.Clear.Location = new System.Drawing.Point(232, 0);
      this.Clear.Margin = new System.Windows.Forms.Padding(0);
      this.Clear.Name = "Clear";
      this.Clear.Size = new System.Drawing.Size(35, 45);
      this.Clear.TabIndex = 4;
      this.Clear.UseVisualStyleBackColor = true;
      this.Clear.VisibleChanged += new System.EventHandler(this.Clear_VisibleChanged);
      this.Clear.Click += new System.EventHandler(this.Clear_Click);
      // 
      // EditSelectRowControl
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.BackColor = System.Drawing.SystemColors.Window;
      this.Controls.Add(this.EditSelectControlLayout);
      this.Margin = new System.Windows.Forms.Padding(0);
      this.Name = "EditSelectRowControl";
      this.Size = new System.Drawing.Size(267, 45);
      this.EditSelectControlLayout.ResumeLayout(false);
      this.EditSelectControlLayout.PerformLayout();
      this.ResumeLayout(false);
    }

    private System.Windows.Forms.TableLayoutPanel EditSelectControlLayout;
    public System.Windows.Forms.Label VariableName;
    public System.Windows.Forms.Button Edit;
    public System.Windows.Forms.Button Select;
    public System.Windows.Forms.Button Clear;
  }
}
