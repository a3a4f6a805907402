// A small desktop program standing in for the desktop applications that the vault's logins start:
// a login window whose user name and password fields take typed keys. Signing in shows what was
// received in the title and in a "Welcome" window, and appends it to the file named by --out.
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
            signIn.Click += (sender, e) =>
            {
                var received = $"user={userName.Text};password={password.Text}";
                Console.WriteLine(received);
                if (outFile != null)
                {
                    File.AppendAllText(outFile, received + Environment.NewLine);
                }
                form.Text = "Login App - signed in as " + userName.Text;
                new Form { Text = "Welcome " + userName.Text, Width = 300, Height = 120, Owner = form }.Show();
            };
            Application.Run(form);
        }
    }
}
