/*
 * Extends the Syncfusion ButtonEdit with three child buttons beside its text box: one toggles
 * whether the entered text is masked, one starts or kills the on-screen keyboard process, and one
 * passes the current text to KeyInsertion. The constructor runs InitializeComponent, which builds
 * each button through its Create method, wires its Click handler and adds it to Buttons. Only
 * after that do the Enable properties work, since they just read and write each button's Visible
 * flag. Each click handler does its own work and then raises the matching public delegate field,
 * if one is set, with the button's sender and args.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;

using Syncfusion.Windows.Forms.Tools;

using CalmeMex.Windows.Properties;

namespace CalmeMex.Windows.Controls
{
    public class TextBoxSecure : ButtonEdit
    {

        public bool EnableAutoTypeButton
        {
            get
            {
                return ButtonEditChildAutoType.Visible;
            }
            set
            {
                ButtonEditChildAutoType.Visible = value;
            }
        }

        public bool EnableShowTextButton
        {
            get
            {
                return ButtonEditChildShowText.Visible;
            }
            set
            {
                ButtonEditChildShowText.Visible = value;
            }
        }



        public bool EnableShowOskButton
        {
            get
            {
                return ButtonEditChildShowOsk.Visible;
            }
            set
            {
                ButtonEditChildShowOsk.Visible = value;
            }
        }


        public TextBoxSecure()
        {
            this.InitializeComponent();
            // These setters touch the child buttons, so they must run after InitializeComponent
            // has created them; all three buttons start visible.
            EnableShowOskButton = true;
            EnableShowTextButton = true;
            EnableAutoTypeButton = true;
        }

        public ButtonEditChildButton ButtonEditChildShowText { get; private set; }

        /// <summary>
        /// This is a public delegate field rather than an event, so outside code can assign or
        /// clear it directly; it is raised after the mask is toggled.
        /// </summary>
        public EventHandler ShowTextButtonClick;

        /// <summary>
        /// Flips UseSystemPasswordChar; when masking turns off, PasswordChar is also reset to '\0'
        /// so no custom mask character keeps hiding the text. The icon then shows an open eye while
        /// the text is hidden and a closed eye while it is shown.
        /// </summary>
        private void buttonEditChildButtonShowText_Click(object sender, EventArgs e)
        {
            TextBox.UseSystemPasswordChar = !TextBox.UseSystemPasswordChar;
            if (!TextBox.UseSystemPasswordChar)
            {
                TextBox.PasswordChar = '\0';
            }

            if (TextBox.UseSystemPasswordChar)
            {
                ButtonEditChildShowText.Image = Resources.eyeOpen_16;
            }
            else
            {
                ButtonEditChildShowText.Image = Resources.eyeClosed_16;
            }
            if (ShowTextButtonClick != null)
                ShowTextButtonClick(sender, e);
        }

        private void CreateShowTextButton()
        {
            ButtonEditChildShowText = new ButtonEditChildButton();
            this.ButtonEditChildShowText.BackColor = System.Drawing.SystemColors.Control;
            this.ButtonEditChildShowText.MetroColor = System.Drawing.SystemColors.Control;
            this.ButtonEditChildShowText.BeforeTouchSize = new System.Drawing.Size(36, 29);
            this.ButtonEditChildShowText.BorderStyleAdv = Syncfusion.Windows.Forms.ButtonAdvBorderStyle.FlatBorder0;
            this.ButtonEditChildShowText.ComboEditBackColor = System.Drawing.Color.White;
            this.ButtonEditChildShowText.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ButtonEditChildShowText.ForeColor = System.Drawing.Color.White;
            // Starts with the open-eye icon, which the click handler pairs with the masked state.
            this.ButtonEditChildShowText.Image = Resources.eyeOpen_16;
            this.ButtonEditChildShowText.IsBackStageButton = false;
            this.ButtonEditChildShowText.Name = "buttonEditChildButtonShowText";
            this.ButtonEditChildShowText.PreferredWidth = 36;
            this.ButtonEditChildShowText.TabIndex = 1;
            this.ButtonEditChildShowText.Click += new EventHandler(buttonEditChildButtonShowText_Click);
        }


        public ButtonEditChildButton ButtonEditChildShowOsk { get; private set; }

        public EventHandler ShowOskButtonClick;
        /// <summary>
        /// Tracks only whether this control started the keyboard and is never checked against the
        /// running process, so the next click decides between start and kill from this flag alone.
        /// </summary>
        bool _oskVisible = false;

        private void buttonEditChildButtonShowOsk_Click(object sender, EventArgs e)
        {
            if (!_oskVisible)
            {
                try
                {
                    // If starting fails, _oskVisible stays false so the next click tries again,
                    // and the user sees an information box instead.
                    KeyboardHelper.StartOSK();
                    _oskVisible = true;

                }
                catch
                {
                    var caption = "Cannot Start Keyboard";
                    var message = "The on screen keyboard cannot be started on your computer.  Please check with your support staff if you think this is in error.";
                    MessageBox.Show(this, message, caption, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            else
            {
                try
                {
                    // Kills every process named "Osk", not only one this control started; a
                    // failure is swallowed and leaves _oskVisible true, so the next click tries
                    // the kill again.
                    foreach (var process in Process.GetProcessesByName("Osk"))
                    {
                        process.Kill();
                    }

                    _oskVisible = false;
                }
                catch
                {
                    // do nothing
                }
            }

            // Raised whether the start or kill succeeded or failed.
            if (ShowOskButtonClick != null)
                ShowOskButtonClick(sender, e);
        }

        private void CreateShowOskButton()
        {
            ButtonEditChildShowOsk = new ButtonEditChildButton();
            this.ButtonEditChildShowOsk.BackColor = System.Drawing.Color.FromArgb(22, 165, 220);

            this.ButtonEditChildShowOsk.BeforeTouchSize = new System.Drawing.Size(36, 29);
            this.ButtonEditChildShowOsk.BorderStyleAdv = Syncfusion.Windows.Forms.ButtonAdvBorderStyle.FlatBorder0;
            this.ButtonEditChildShowOsk.ComboEditBackColor = System.Drawing.Color.White;
            this.ButtonEditChildShowOsk.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ButtonEditChildShowOsk.ForeColor = System.Drawing.Color.White;
            this.ButtonEditChildShowOsk.Image = Resources.keyboard27;
            this.ButtonEditChildShowOsk.IsBackStageButton = false;
            this.ButtonEditChildShowOsk.Name = "buttonEditChildShowOks";
            this.ButtonEditChildShowOsk.PreferredWidth = 36;
            this.ButtonEditChildShowOsk.TabIndex = 1;
            this.ButtonEditChildShowOsk.Click += new EventHandler(buttonEditChildButtonShowOsk_Click);
        }

        /// <summary>
        /// Unlike the other two buttons, this has a public setter; a replacement button is not
        /// added to Buttons by this code, yet EnableAutoTypeButton acts on it.
        /// </summary>
        public ButtonEditChildButton ButtonEditChildAutoType { get; set; }

        public EventHandler AutoTypeButtonClick;

        private void buttonEditChildAutoType_Click(object sender, EventArgs e)
        {
            // A new KeyInsertion is made on every click and is given the control's current Text.
            KeyInsertion keyInsertion = new KeyInsertion();
            keyInsertion.InjectTextToPreviousWindows(Text);

            if (AutoTypeButtonClick != null)
                AutoTypeButtonClick(sender, e);
        }

        private void CreateShowAutoTypeButton()
        {
            ButtonEditChildAutoType = new ButtonEditChildButton();
            this.ButtonEditChildAutoType.BackColor = System.Drawing.Color.FromArgb(22, 165, 220);

            this.ButtonEditChildAutoType.BeforeTouchSize = new System.Drawing.Size(36, 29);
            this.ButtonEditChildAutoType.BorderStyleAdv = Syncfusion.Windows.Forms.ButtonAdvBorderStyle.FlatBorder0;
            this.ButtonEditChildAutoType.ComboEditBackColor = System.Drawing.Color.White;
            this.ButtonEditChildAutoType.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ButtonEditChildAutoType.ForeColor = System.Drawing.Color.White;
            this.ButtonEditChildAutoType.Image = Resources.PenBox_21x18;
            this.ButtonEditChildAutoType.IsBackStageButton = false;
            this.ButtonEditChildAutoType.Name = "buttonEditChildAutoType";
            this.ButtonEditChildAutoType.PreferredWidth = 36;
            this.ButtonEditChildAutoType.TabIndex = 1;
            this.ButtonEditChildAutoType.Click += new EventHandler(buttonEditChildAutoType_Click);
        }

        /// <summary>
        /// The Create calls must come before the adds, or Buttons.Add would receive null; layout
        /// stays suspended between BeginInit and EndInit.
        /// </summary>
        private void InitializeComponent()
        {
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            //
            // textBoxSecure
            //

            this.CreateShowAutoTypeButton();
            this.CreateShowOskButton();
            this.CreateShowTextButton();

            this.Buttons.Add(this.ButtonEditChildShowText);
            this.Buttons.Add(this.ButtonEditChildShowOsk);
            this.Buttons.Add(this.ButtonEditChildAutoType);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

    }
}
