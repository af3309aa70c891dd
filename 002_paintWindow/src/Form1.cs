/*
 * Draws a string onto the off-screen bitmap held in newImage and then shows that bitmap in
 * pictureBox1. The text, font family, point size, style and shadow direction are read from tool
 * strip controls at the moment of the call. The anchor point, fill colour, target bitmap and
 * current tool come from form fields that are set elsewhere in the class. Nothing is drawn unless
 * the current tool is the text tool. In that case the text is painted once in the fill colour, and
 * if a compass direction is chosen, a gray copy offset by five pixels is painted and the coloured
 * text is painted again over it. Any exception along this path is swallowed, so bad input ends the
 * call silently.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace paintWindow
{
    public partial class Form1 : Form
    {
        /// <summary>
        /// Takes no arguments. The position comes from the fields x and y, which become the
        /// top-left corner of the text through new Point(x, y), so callers must set x, y,
        /// textToDraw and paintColor before calling. Each call paints on top of whatever newImage
        /// already holds and erases nothing, so calling it twice at the same point paints the text
        /// twice on the same pixels.
        /// </summary>
        public void drawText()
        {
            // The whole body sits in a try with an empty catch. A size box holding "abc" or "12.5"
            // makes Convert.ToInt32 throw FormatException, and a size of "0" or "-3" makes the
            // Font constructor throw ArgumentException. In each case the method returns quietly,
            // with no message to the user and no further drawing.
            try
            {
                // Graphics.FromImage draws straight into the pixels of the bitmap in newImage, so
                // the text becomes part of the image rather than an overlay on the control.
                // FromImage throws for a null image or an indexed pixel format, and either failure
                // lands in the empty catch.
                Graphics g = Graphics.FromImage(newImage);

                // Only the text tool draws. For any other value of currItem the method creates the
                // Graphics and then skips everything else, so neither the bitmap nor the picture
                // box changes.
                if (currItem == Item.Text)
                {
                    // The text box is overwritten with textToDraw before any drawing. Every
                    // DrawString below reads the box, so the drawn text is always the textToDraw
                    // value, never what was typed into the box since it was last set.
                    toolStripTextBox2.Text = textToDraw;

                    // First pass: draws the text in paintColor, using the style named in
                    // toolStripComboBox4. The string comparison is exact and case-sensitive, so
                    // "bold" or an empty box matches none of the five names and this pass draws
                    // nothing. The font family comes from toolStripComboBox2. The size comes from
                    // toolStripComboBox3, parsed to an integer and used as the em size in points,
                    // which is the Font constructor's default unit.
                    if (toolStripComboBox4.Text == "Regular")
                    {
                        // Example: with family "Arial", size "12", style "Regular", x = 100 and y
                        // = 50, the string is laid out with its top-left corner at pixel (100, 50)
                        // of newImage. The Font is built from the same three boxes in every call
                        // below, so all passes share one font.
                        g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                    }
                    else if (toolStripComboBox4.Text == "Bold")
                    {
                        // Bold and the other styles differ only in the FontStyle flag. Exactly one
                        // flag is used per call, so combinations such as bold italic cannot be
                        // chosen from this box.
                        g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                    }
                    else if (toolStripComboBox4.Text == "Underline")
                    {
                        // Underline and Strikeout lines are drawn with the same brush as the
                        // glyphs. They therefore take paintColor here and gray in the shadow
                        // passes below.
                        g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                    }
                    else if (toolStripComboBox4.Text == "Strikeout")
                    {
                        g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                    }
                    else if (toolStripComboBox4.Text == "Italic")
                    {
                        g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                    }

                    // Second pass: toolStripComboBox1 picks a shadow direction from eight compass
                    // names. Each branch draws a gray copy of the text offset 5 pixels toward that
                    // direction, then repaints the coloured text at (x, y). The repaint is needed
                    // because the gray copy is drawn after the first pass and would otherwise lie
                    // over it. Screen y grows downward, so south adds 5 to y and north subtracts
                    // 5. Any other value, such as an empty box, matches no branch and leaves only
                    // the unshadowed first pass.
                    if (toolStripComboBox1.Text == "SE")
                    {
                        // Inside each direction the style is matched again against the same five
                        // names, so the shadow and the repaint use the same font as the first
                        // pass. An unmatched style draws neither shadow nor text.
                        if (toolStripComboBox4.Text == "Regular")
                        {
                            // SE adds 5 to both coordinates: from (100, 50) the gray copy lands at
                            // (105, 55), down and to the right. Color.Gray is fixed, so the shadow
                            // colour does not follow paintColor.
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y + 5));
                            // The coloured text is painted after the shadow so it sits on top.
                            // Swapping these two calls would leave gray glyph edges covering part
                            // of the text wherever the two copies overlap.
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Bold")
                        {
                            // Same SE offset as the Regular case. Only the FontStyle differs, and
                            // the shadow keeps the bold weight so its outline matches the text
                            // above it.
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y + 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Underline")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y + 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Strikeout")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y + 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Italic")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y + 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                    }
                    else if (toolStripComboBox1.Text == "SW")
                    {
                        // SW subtracts 5 from x and adds 5 to y: from (100, 50) the gray copy
                        // lands at (95, 55), below and to the left of the text.
                        if (toolStripComboBox4.Text == "Regular")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y + 5));
                            // Repaint in paintColor after the shadow, as in every direction
                            // branch, so the visible order is gray underneath and coloured on top.
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Bold")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y + 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Underline")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y + 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Strikeout")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y + 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Italic")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y + 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                    }
                    else if (toolStripComboBox1.Text == "NE")
                    {
                        // NE adds 5 to x and subtracts 5 from y: from (100, 50) the gray copy
                        // lands at (105, 45), above and to the right.
                        if (toolStripComboBox4.Text == "Regular")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y - 5));
                            // The coloured repaint always goes back to the unshifted (x, y), so
                            // the text itself never moves when the direction changes. Only the
                            // shadow moves.
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Bold")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y - 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Underline")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y - 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Strikeout")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y - 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Italic")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y - 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                    }
                    else if (toolStripComboBox1.Text == "NW")
                    {
                        // NW subtracts 5 from both: from (100, 50) the gray copy lands at (95,
                        // 45). With x = 2 the shadow starts at x = -3. DrawString accepts negative
                        // coordinates and the part outside the bitmap is clipped.
                        if (toolStripComboBox4.Text == "Regular")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y - 5));
                            // The repaint restores the coloured text over the shadow's lower-right
                            // portion, which overlaps the glyphs for any shift smaller than the
                            // glyph size.
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Bold")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y - 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Underline")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y - 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Strikeout")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y - 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Italic")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y - 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                    }
                    else if (toolStripComboBox1.Text == "S")
                    {
                        // S shifts only y: from (100, 50) the gray copy lands at (100, 55),
                        // straight below the text. x is left unchanged.
                        if (toolStripComboBox4.Text == "Regular")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x, y + 5));
                            // Same repaint at (x, y) as in the other branches. With a purely
                            // vertical offset, the shadow shows only along the bottom edge of each
                            // glyph.
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Bold")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x, y + 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Underline")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x, y + 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Strikeout")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x, y + 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Italic")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x, y + 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                    }
                    else if (toolStripComboBox1.Text == "N")
                    {
                        // N shifts only y the other way: from (100, 50) the gray copy lands at
                        // (100, 45), straight above, so it shows along the top edges.
                        if (toolStripComboBox4.Text == "Regular")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x, y - 5));
                            // After this repaint the coloured text has been drawn twice at (x, y),
                            // once in the first pass and once here. Both use the same font and
                            // brush colour.
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Bold")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x, y - 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Underline")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x, y - 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Strikeout")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x, y - 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Italic")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x, y - 5));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                    }
                    else if (toolStripComboBox1.Text == "W")
                    {
                        // W shifts only x: from (100, 50) the gray copy lands at (95, 50),
                        // directly to the left, showing along the left edge of each glyph.
                        if (toolStripComboBox4.Text == "Regular")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y));
                            // The repaint keeps the coloured text at the original position,
                            // covering the part of the shadow that overlaps the glyphs.
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Bold")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Underline")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Strikeout")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Italic")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x - 5, y));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                    }
                    else if (toolStripComboBox1.Text == "E")
                    {
                        // E shifts only x the other way: from (100, 50) the gray copy lands at
                        // (105, 50), directly to the right. This is the last direction checked, so
                        // any other value in toolStripComboBox1 falls through with no shadow.
                        if (toolStripComboBox4.Text == "Regular")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y));
                            // As in every branch, the coloured text is painted last, so the gray
                            // copy shows only where it sticks out past the glyphs.
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Regular), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Bold")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Bold), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Underline")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Underline), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Strikeout")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Strikeout), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }
                        else if (toolStripComboBox4.Text == "Italic")
                        {
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(System.Drawing.Color.Gray), new Point(x + 5, y));
                            g.DrawString(toolStripTextBox2.Text, new Font(toolStripComboBox2.Text, Convert.ToInt32(toolStripComboBox3.Text), System.Drawing.FontStyle.Italic), new System.Drawing.SolidBrush(paintColor), new Point(x, y));
                        }

                    }
                    g.Save();

                    // Assigning newImage to pictureBox1.Image hands the updated bitmap to the
                    // picture box for display. This line is reached only when every call above
                    // succeeded, so an exception skips it. Any passes drawn before the failure are
                    // still in newImage's pixels.
                    pictureBox1.Image = newImage;
                    // Dispose releases only the Graphics used for drawing. The bitmap itself is
                    // left alone, because pictureBox1.Image now refers to it and later calls draw
                    // into it again.
                    g.Dispose();
                }
            }
            catch
            {
            }
        }
    }
}
