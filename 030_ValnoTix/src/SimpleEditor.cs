/*
 * A resizable modal text editor: callers set EditorText and the button captions, show the form,
 * and read EditorText back when the result is OK. OK, Cancel and Escape each set DialogResult and
 * close the form; Escape reaches the form because KeyPreview lets it see keys before the multiline
 * text box does.
 */
using System;
using System.Windows.Forms;

namespace ValnoTix
{
  public partial class SimpleEditor : Form
  {
    public SimpleEditor()
    {
      InitializeComponent();
    }

    /// <summary>
    /// The designer gives neither button any Text, so their captions come only from here.
    /// </summary>
    public void TraslateButtonText(string oktext, string canceltext)
    {
      MyOkButton.Text = oktext;
      MyCancelButton.Text = canceltext;
    }

    public string EditorText
    {
      get 
      { 
        return EditorTextBox.Text; 
      }
      set 
      { 
        EditorTextBox.Text = value; 
      }
    }
    /// <summary>
    /// This event handler manages the keyboard shortcuts
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void SimpleEditor_KeyDown(object sender, KeyEventArgs e)
    {
      if (e.KeyCode == Keys.Escape)
      {
        DialogResult = System.Windows.Forms.DialogResult.Cancel;
        this.Close();
      }
    }

    private void MyOkButton_Click(object sender, EventArgs e)
    {
      DialogResult = DialogResult.OK;
      this.Close();
    }

    private void MyCancelButton_Click(object sender, EventArgs e)
    {
      DialogResult = DialogResult.Cancel;
      this.Close();
    }
  }
}
