// Stand-in for the dialog the dictionary server (ExcelTMIP1.Application) shows its user: the title
// SetDlgTitle named, what is about to be done, and for the user dictionary the column layout.
using System.Drawing;
using System.Windows.Forms;

namespace ExcelTMIP1
{
    public class DictionaryDialog : Form
    {
        public readonly Label MessageLabel = new Label { Location = new Point(12, 12), AutoSize = true };
        public readonly RadioButton ChineseFirst = new RadioButton { Text = "中国語の列が先 (A列: 中国語)", Location = new Point(12, 44), AutoSize = true, Checked = true };
        public readonly RadioButton JapaneseFirst = new RadioButton { Text = "日本語の列が先 (A列: 日本語)", Location = new Point(12, 70), AutoSize = true };
        public readonly Button OK_Button = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(150, 104) };
        public readonly Button Cancel_Button = new Button { Text = "キャンセル", DialogResult = DialogResult.Cancel, Location = new Point(234, 104) };

        public DictionaryDialog(string title, string message, bool layout)
        {
            Text = title;
            MessageLabel.Text = message;
            ChineseFirst.Visible = JapaneseFirst.Visible = layout;
            ClientSize = new Size(320, 140);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            StartPosition = FormStartPosition.CenterScreen;
            AcceptButton = OK_Button;
            CancelButton = Cancel_Button;
            Controls.AddRange(new Control[] { MessageLabel, ChineseFirst, JapaneseFirst, OK_Button, Cancel_Button });
        }
    }
}
