/*
 * Writes logger contents to a text file, from either a RichTextBox or a DotNetBar ComboBoxItem.
 * Both methods are protected, so only subclasses call them.
 */
using System;
using System.IO;
using DevComponents.DotNetBar;
using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI
{
    internal class LoggerManager
    {
        protected void SaveLoggerContent(String path, RichTextBox rtb)
        {
            StreamWriter writer = new StreamWriter(path);
            String text = rtb.Text;
            // Splitting on '\n' and then using WriteLine ends each line with the platform newline.
            String[] textlines = text.Split('\n');
            foreach (String line in textlines)
            {
                writer.WriteLine(line);
            }
            writer.Close();
        }

        protected void SaveLoggerContent(String path, ComboBoxItem cmb)
        {
            StreamWriter writer = new StreamWriter(path);
            for (int i = 0; i < cmb.Items.Count; i++)
            {
                // Write adds no separator. Items from AddLineToLogger already end in "\n", which
                // keeps them on separate lines.
                writer.Write(cmb.Items[i].ToString());
            }
            writer.Close();
        }
    }
}
