// Stands in for the native engine's own small dialogs: one modal form (Name "LMAsk") with a prompt, an optional
// editable choice box (Name "Value") and buttons named after their DialogResult ("OK", "Cancel", "Yes", "No").
using System;
using System.Drawing;
using System.Windows.Forms;

namespace LMHypKernelWrp5
{
    internal static class Ask
    {
        /// <summary>Shows the question; value (when not null) is offered for editing and returned on OK.</summary>
        internal static DialogResult Show(object owner, string prompt, ref string value, string[] choices, params DialogResult[] buttons)
        {
            using (var f = new Form { Name = "LMAsk", Text = Application.ProductName, FormBorderStyle = FormBorderStyle.FixedDialog, MinimizeBox = false,
                MaximizeBox = false, ShowInTaskbar = false, StartPosition = FormStartPosition.CenterParent, ClientSize = new Size(440, value == null ? 90 : 120) })
            {
                f.Controls.Add(new Label { Text = prompt, Location = new Point(10, 10), Size = new Size(420, 34) });
                var box = new ComboBox { Name = "Value", Location = new Point(10, 50), Width = 420, Visible = value != null };
                if (choices != null) box.Items.AddRange(choices);
                box.Text = value ?? "";
                f.Controls.Add(box);
                int x = 440 - 90 * buttons.Length;
                foreach (DialogResult r in buttons)
                {
                    var b = new Button { Name = r.ToString(), Text = r.ToString(), DialogResult = r, Location = new Point(x, f.ClientSize.Height - 34), Width = 80 };
                    f.Controls.Add(b);
                    x += 90;
                    if (f.AcceptButton == null) f.AcceptButton = b;
                    if (r == DialogResult.Cancel) f.CancelButton = b;
                }
                Control c = owner as Control ?? (owner is IntPtr ? Control.FromHandle((IntPtr)owner) : null);
                DialogResult result = f.ShowDialog(c == null ? null : c.FindForm());
                if (value != null && result == DialogResult.OK) value = box.Text;
                return result;
            }
        }
    }
}
