/*
 * Draws the button cell as a greyed, disabled button when Enabled is false and otherwise leaves
 * all drawing to the base cell. The disabled path paints the background, then the border, then a
 * disabled button inside the borders, then grey text.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

namespace ValnoTix
{
    /// <summary>
    /// Button cell that draws itself greyed out when Enabled is false. It still raises
    /// CellContentClick; PropertyControl swallows clicks on disabled command rows.
    /// </summary>
    public class DataGridViewDisableButtonCell : DataGridViewButtonCell
    {
        public bool Enabled { get; set; } = true;

        /// <summary>
        /// base.Clone makes a new cell whose Enabled starts at true, so the value is copied here.
        /// Without this, a copy of a disabled cell would draw enabled.
        /// </summary>
        public override object Clone()
        {
            DataGridViewDisableButtonCell cell = (DataGridViewDisableButtonCell)base.Clone();
            cell.Enabled = this.Enabled;
            return cell;
        }

        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates elementState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            if (this.Enabled)
            {
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, elementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);
                return;
            }
            // Background and border follow paintParts, but the button and text below are drawn
            // whatever paintParts asks.
            if ((paintParts & DataGridViewPaintParts.Background) == DataGridViewPaintParts.Background)
            {
                using (SolidBrush cellBackground = new SolidBrush(cellStyle.BackColor))
                    graphics.FillRectangle(cellBackground, cellBounds);
            }
            if ((paintParts & DataGridViewPaintParts.Border) == DataGridViewPaintParts.Border)
                PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle);
            // BorderWidths gives left, top, right and bottom widths. For bounds (0,0,100,22) with
            // right and bottom borders of 1, the button is (0,0,99,21).
            Rectangle buttonArea = cellBounds;
            Rectangle buttonAdjustment = this.BorderWidths(advancedBorderStyle);
            buttonArea.X += buttonAdjustment.X;
            buttonArea.Y += buttonAdjustment.Y;
            buttonArea.Height -= buttonAdjustment.Height;
            buttonArea.Width -= buttonAdjustment.Width;
            ButtonRenderer.DrawButton(graphics, buttonArea, PushButtonState.Disabled);
            // A null or non-string value draws an empty button. The text uses the grid's font, not
            // cellStyle's.
            if (this.FormattedValue is string text)
                TextRenderer.DrawText(graphics, text, this.DataGridView.Font, buttonArea, SystemColors.GrayText);
        }
    }
}
