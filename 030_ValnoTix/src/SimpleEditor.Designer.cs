namespace ValnoTix
{
  partial class SimpleEditor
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
      this.EditorTextBox = new System.Windows.Forms.TextBox();
      this.mainLayout = new System.Windows.Forms.TableLayoutPanel();
      this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
      this.MyCancelButton = new System.Windows.Forms.Button();
      this.MyOkButton = new System.Windows.Forms.Button();
      this.mainLayout.SuspendLayout();
      this.tableLayoutPanel1.SuspendLayout();
      this.SuspendLayout();
      // 
      // EditorTextBox
      // 
      this.EditorTextBox.AcceptsReturn = true;
      this.EditorTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
      this.EditorTextBox.Location = new System.Drawing.Point(3, 3);
      this.EditorTextBox.Multiline = true;
      this.EditorTextBox.Name = "EditorTextBox";
      this.EditorTextBox.Size = new System.Drawing.Size(778, 415);
      this.EditorTextBox.TabIndex = 0;
      // 
      // mainLayout
      // 
      this.mainLayout.ColumnCount = 1;
      this.mainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.mainLayout.Controls.Add(this.EditorTextBox, 0, 0);
      this.mainLayout.Controls.Add(this.tableLayoutPanel1, 0, 1);
      this.mainLayout.Dock = System.Windows.Forms.DockStyle.Fill;
      this.mainLayout.Location = new System.Drawing.Point(0, 0);
      this.mainLayout.Name = "mainLayout";
      this.mainLayout.RowCount = 2;
      this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40F));
      this.mainLayout.Size = new System.Drawing.Size(784, 461);
      this.mainLayout.TabIndex = 1;
      // 
      // tableLayoutPanel1
      // 
      this.tableLayoutPanel1.ColumnCount = 3;
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120F));
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120F));
      this.tableLayoutPanel1.Controls.Add(this.MyCancelButton, 2, 0);
      this.tableLayoutPanel1.Controls.Add(this.MyOkButton, 0, 0);
      this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.tableLayoutPanel1.Location = new System.Drawing.Point(3, 424);
      this.tableLayoutPanel1.Name = "tableLayoutPanel1";
      this.tableLayoutPanel1.RowCount = 1;
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanel1.Size = new System.Drawing.Size(778, 34);
      this.tableLayoutPanel1.TabIndex = 1;
      // 
      // MyCancelButton
      // 
      this.MyCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.MyCancelButton.Dock = System.Windows.Forms.DockStyle.Fill;
      this.MyCancelButton.Location = new System.Drawing.Point(658, 0);
      this.MyCancelButton.Margin = new System.Windows.Forms.Padding(0);
      this.MyCancelButton.Name = "MyCancelButton";
      this.MyCancelButton.Size = new System.Drawing.Size(120, 34);
      this.MyCancelButton.TabIndex = 2;
      this.MyCancelButton.UseVisualStyleBackColor = true;
      this.MyCancelButton.Click += new System.EventHandler(this.MyCancelButton_Click);
      // 
      // MyOkButton
      // 
      this.MyOkButton.DialogResult = System.Windows.Forms.DialogResult.OK;
      this.MyOkButton.Dock = System.Windows.Forms.DockStyle.Fill;
      this.MyOkButton.Location = new System.Drawing.Point(0, 0);
      this.MyOkButton.Margin = new System.Windows.Forms.Padding(0);
      this.MyOkButton.Name = "MyOkButton";
      this.MyOkButton.Size = new System.Drawing.Size(120, 34);
      this.MyOkButton.TabIndex = 0;
      this.MyOkButton.UseVisualStyleBackColor = true;
      this.MyOkButton.Click += new System.EventHandler(this.MyOkButton_Click);
      // 
      // SimpleEditor
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.ClientSize = new System.Drawing.Size(784, 461);
      this.Controls.Add(this.mainLayout);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
      this.KeyPreview = true;
      this.MinimumSize = new System.Drawing.Size(300, 300);
      this.Name = "SimpleEditor";
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
      this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.SimpleEditor_KeyDown);
      this.mainLayout.ResumeLayout(false);
      this.mainLayout.PerformLayout();
      this.tableLayoutPanel1.ResumeLayout(false);
      this.ResumeLayout(false);
    }

    private System.Windows.Forms.TextBox EditorTextBox;
    private System.Windows.Forms.TableLayoutPanel mainLayout;
    private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
    private System.Windows.Forms.Button MyCancelButton;
    private System.Windows.Forms.Button MyOkButton;
  }
}
