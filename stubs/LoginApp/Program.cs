// A small desktop program standing in for the desktop applications that the vault's logins start:
// a login window whose user name and password fields take typed keys. Signing in shows what was
// received in the title and opens a "Welcome" window, where a new password can be set; what each
// received is also appended to the file named by --out.
using System;
using System.IO;
using System.Windows.Forms;

namespace LoginApp
{
    public static class Program
    {
        [STAThread]
        public static void Main(string[] args)
        {
            var outIndex = Array.IndexOf(args, "--out");
            var outFile = outIndex >= 0 && outIndex + 1 < args.Length ? args[outIndex + 1] : null;
            var form = new Form { Text = "Login App", Width = 360, Height = 180, StartPosition = FormStartPosition.CenterScreen };
            var userName = new TextBox { Left = 110, Top = 16, Width = 200 };
            var password = new TextBox { Left = 110, Top = 48, Width = 200, UseSystemPasswordChar = true };
            var signIn = new Button { Left = 110, Top = 84, Width = 100, Text = "Sign in" };
            form.Controls.AddRange(new Control[]
            {
                new Label { Left = 16, Top = 18, Width = 90, Text = "User name" }, userName,
                new Label { Left = 16, Top = 50, Width = 90, Text = "Password" }, password, signIn
            });
            form.AcceptButton = signIn;
            void Report(string received)
            {
                Console.WriteLine(received);
                if (outFile != null)
                {
                    File.AppendAllText(outFile, received + Environment.NewLine);
                }
            }

            signIn.Click += (sender, e) =>
            {
                Report($"user={userName.Text};password={password.Text}");
                form.Text = "Login App - signed in as " + userName.Text;
                var welcome = new Form { Text = "Welcome " + userName.Text, Width = 320, Height = 120, Owner = form };
                var newPassword = new TextBox { Left = 110, Top = 16, Width = 180, UseSystemPasswordChar = true };
                var change = new Button { Left = 110, Top = 48, Width = 120, Text = "Change Password" };
                welcome.Controls.AddRange(new Control[] { new Label { Left = 8, Top = 18, Width = 100, Text = "New password" }, newPassword, change });
                welcome.AcceptButton = change;
                change.Click += (s, a) =>
                {
                    Report($"newpassword={newPassword.Text}");
                    welcome.Text = "Password changed";
                };
                welcome.Show();
            };
            Application.Run(form);
        }
    }
}
