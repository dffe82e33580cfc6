// Stand-in for the Active Directory user browser (COM tsADUsersBrowser.BrowserClass): a plain
// dialog listing this machine's accounts from /etc/passwd; the chosen one comes back as the
// ADsPath "WinNT://<machine>/<user>".
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace tsADUsersBrowser
{
    public interface BrowserClass
    {
        Array GetObjects(IntPtr hwndParent);
    }

    public class BrowserClassClass : BrowserClass
    {
        // The selected accounts; none when the dialog is cancelled.
        public Array GetObjects(IntPtr hwndParent)
        {
            using (var form = new Form { Text = "Select User", Width = 320, Height = 400, StartPosition = FormStartPosition.CenterParent, MinimizeBox = false, MaximizeBox = false })
            {
                var list = new ListBox { Dock = DockStyle.Fill, SelectionMode = SelectionMode.MultiExtended };
                list.Items.AddRange(File.ReadAllLines("/etc/passwd").Select(l => l.Split(':')[0]).Where(n => n.Length > 0).ToArray());
                list.SelectedItem = Environment.UserName;
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
                list.DoubleClick += (s, e) => form.DialogResult = DialogResult.OK;
                form.Controls.AddRange(new Control[] { list, ok, cancel });
                form.AcceptButton = ok;
                form.CancelButton = cancel;
                if (form.ShowDialog(Control.FromHandle(hwndParent)) != DialogResult.OK) return new string[0];
                return list.SelectedItems.Cast<string>().Select(u => "WinNT://" + Environment.MachineName + "/" + u).ToArray();
            }
        }
    }
}
