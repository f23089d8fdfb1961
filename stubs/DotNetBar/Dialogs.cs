// Stand-in for DevComponents DotNetBar (no registry serves it): dialogs and toasts on plain MessageBox and a transient label.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eTaskDialogIcon { None = 0, BlueFlag, Exclamation, Information, Stop, Help, Shield, CheckMark }
    [Flags] public enum eTaskDialogButton { None = 0, Ok = 1, Yes = 2, No = 4, Cancel = 8, Retry = 16, Close = 32 }
    public enum eTaskDialogResult { None = 0, Ok = 1, Yes = 2, No = 4, Cancel = 8, Retry = 16, Close = 32, Custom = 64 }
    public enum eTaskDialogBackgroundColor { Default, Silver, Tan, DarkBlue, Blue, Red, OliveGreen, Purple, Aqua, Orange }
    public enum eToastGlowColor { None, Red, Blue, Orange, Green, Custom }
    public enum eToastPosition { TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight }

    public class TaskDialogInfo
    {
        public TaskDialogInfo() { }
        public TaskDialogInfo(string title, eTaskDialogIcon icon, string header, string text, eTaskDialogButton buttons)
        { Title = title; Icon = icon; Header = header; Text = text; DialogButtons = buttons; }
        public TaskDialogInfo(string title, eTaskDialogIcon icon, string header, string text, eTaskDialogButton buttons, eTaskDialogButton defaultButton)
            : this(title, icon, header, text, buttons) { DefaultButton = defaultButton; }
        /// <summary>
        /// The background colour is dropped in this stub, unlike DotNetBar, where it sets the
        /// colour scheme of the dialog that is shown.
        /// </summary>
        public TaskDialogInfo(string title, eTaskDialogIcon icon, string header, string text, eTaskDialogButton buttons, eTaskDialogBackgroundColor color)
            : this(title, icon, header, text, buttons) { }
        public string Title { get; set; }
        public string Header { get; set; }
        public string Text { get; set; }
        public string FooterText { get; set; }
        public eTaskDialogIcon Icon { get; set; }
        public eTaskDialogButton DialogButtons { get; set; }
        public eTaskDialogButton DefaultButton { get; set; }
        public bool TopMost { get; set; }
    }

    /// <summary>Shows a TaskDialogInfo as a plain MessageBox and maps the answer back.</summary>
    public static class TaskDialog
    {
        public static eTaskDialogResult Show(TaskDialogInfo info) { return Show(null, info); }
        public static eTaskDialogResult Show(IWin32Window owner, TaskDialogInfo info)
        {
            var b = info.DialogButtons;
            // Only the Yes and Cancel flags choose the buttons here, so Retry and Close never show
            // and No shows only beside Yes. Retry | Cancel, for example, gives OK and Cancel,
            // whereas DotNetBar's TaskDialog shows each button that is flagged.
            MessageBoxButtons buttons = (b & eTaskDialogButton.Yes) != 0
                ? ((b & eTaskDialogButton.Cancel) != 0 ? MessageBoxButtons.YesNoCancel : MessageBoxButtons.YesNo)
                : ((b & eTaskDialogButton.Cancel) != 0 ? MessageBoxButtons.OKCancel : MessageBoxButtons.OK);
            MessageBoxIcon icon = MessageBoxIcon.None;
            switch (info.Icon)
            {
                case eTaskDialogIcon.Stop: icon = MessageBoxIcon.Error; break;
                case eTaskDialogIcon.Exclamation: case eTaskDialogIcon.Shield: icon = MessageBoxIcon.Warning; break;
                case eTaskDialogIcon.Help: icon = MessageBoxIcon.Question; break;
                case eTaskDialogIcon.None: break;
                default: icon = MessageBoxIcon.Information; break;
            }
            MessageBoxDefaultButton def = MessageBoxDefaultButton.Button1;
            if (info.DefaultButton == eTaskDialogButton.No || (info.DefaultButton == eTaskDialogButton.Cancel && buttons == MessageBoxButtons.OKCancel)) def = MessageBoxDefaultButton.Button2;
            else if (info.DefaultButton == eTaskDialogButton.Cancel && buttons == MessageBoxButtons.YesNoCancel) def = MessageBoxDefaultButton.Button3;
            string text = string.IsNullOrEmpty(info.Text) ? info.Header : (string.IsNullOrEmpty(info.Header) ? info.Text : info.Header + Environment.NewLine + Environment.NewLine + info.Text);
            if (!string.IsNullOrEmpty(info.FooterText)) text += Environment.NewLine + Environment.NewLine + info.FooterText;
            switch (MessageBox.Show(owner, text ?? "", info.Title ?? "", buttons, icon, def))
            {
                case DialogResult.Yes: return eTaskDialogResult.Yes;
                case DialogResult.No: return eTaskDialogResult.No;
                case DialogResult.Cancel: return eTaskDialogResult.Cancel;
                case DialogResult.OK: return eTaskDialogResult.Ok;
                default: return eTaskDialogResult.None;
            }
        }
    }

    /// <summary>MessageBox with the extended box's name; shows the plain one.</summary>
    public static class MessageBoxEx
    {
        public static bool EnableGlass { get; set; }
        public static DialogResult Show(string text) { return MessageBox.Show(text); }
        public static DialogResult Show(string text, string caption) { return MessageBox.Show(text, caption); }
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons) { return MessageBox.Show(text, caption, buttons); }
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) { return MessageBox.Show(text, caption, buttons, icon); }
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton def) { return MessageBox.Show(text, caption, buttons, icon, def); }
        public static DialogResult Show(IWin32Window owner, string text) { return MessageBox.Show(owner, text); }
        public static DialogResult Show(IWin32Window owner, string text, string caption) { return MessageBox.Show(owner, text, caption); }
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons) { return MessageBox.Show(owner, text, caption, buttons); }
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) { return MessageBox.Show(owner, text, caption, buttons, icon); }
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton def) { return MessageBox.Show(owner, text, caption, buttons, icon, def); }
    }

    /// <summary>A transient label laid over the target control's form, removed after the given time.</summary>
    public static class ToastNotification
    {
        public static Color CustomGlowColor { get; set; }
        public static Color ToastBackColor { get; set; } = SystemColors.Info;
        public static Color ToastForeColor { get; set; } = SystemColors.InfoText;
        public static Font ToastFont { get; set; }

        /// <summary>
        /// The glow colour and CustomGlowColor are ignored in this stub, which lays a plain label
        /// inside the form, unlike DotNetBar, which draws the toast with a glow in that colour.
        /// </summary>
        public static void Show(Control parent, string message, Image image, int timeoutInterval, eToastGlowColor glowColor, eToastPosition position)
        {
            if (parent == null || parent.IsDisposed) return;
            Control host = parent.FindForm() ?? parent;
            // No border: Mono sizes a label without it, and its text, left no room, is not drawn.
            var label = new Label
            {
                AutoSize = true, Text = message ?? "", Image = image, ImageAlign = ContentAlignment.MiddleLeft,
                BackColor = ToastBackColor, ForeColor = ToastForeColor,
                Padding = new Padding(image != null ? image.Width + 8 : 8, 8, 8, 8)
            };
            if (ToastFont != null) label.Font = ToastFont;
            host.Controls.Add(label);
            Size s = label.PreferredSize, c = host.ClientSize;
            int col = (int)position % 3, row = (int)position / 3;
            label.Location = new Point(col == 0 ? 8 : col == 1 ? (c.Width - s.Width) / 2 : c.Width - s.Width - 8,
                                       row == 0 ? 8 : row == 1 ? (c.Height - s.Height) / 2 : c.Height - s.Height - 8);
            label.BringToFront();
            // Painted now: while the caller's thread stays busy (its timers) the label would go unpainted until its time was up.
            label.Refresh();
            var timer = new Timer { Interval = Math.Max(1, timeoutInterval) };
            timer.Tick += (o, e) => { timer.Dispose(); host.Controls.Remove(label); label.Dispose(); };
            timer.Start();
        }
    }
}
