/*
 * A user control that edits a PasswordPolicy through controls bound to a BindingSource. A change
 * from a bound editor, or a PropertyChanged raised by the policy itself, sets Modified and raises
 * DataModified. The PasswordPolicy setter moves the PropertyChanged subscription to each newly
 * assigned policy. ShowMinNumberCharacters switches the layout between a minimum/maximum pair and
 * a single length field.
 */
using DevExpress.XtraEditors;
using CalmeMex.Model.Common;
using CalmeMex.Model.Common.Models;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CalmeMex.Desktop.Client.Controls
{
    public class PasswordPolicyEditor : UserControl
    {
        private PasswordPolicy _passwordPolicy;
        private IContainer components;
        private CheckEdit checkEditUppercase;
        private FlowLayoutPanel flowLayoutPanel1;
        private CheckEdit checkEditLowercase;
        private CheckEdit checkEditNumeric;
        private CheckEdit checkEditSpecial;
        private LabelControl labelControl2;
        private TextEdit textEditSpecial;
        private LabelControl labelControlMinNo;
        private TextEdit textEditMinLength;
        private LabelControl labelControlMaxNo;
        private TextEdit textEditMaxLength;
        private CheckEdit checkEditExpiryPeriod;
        private TextEdit textEditExpiryDays;
        private LabelControl labelControl5;
        private BindingSource bindingSourcePolicy;
        private LabelControl labelControl1;

        /// <summary>
        /// The old policy is unhooked first, so a replaced policy no longer raises DataModified.
        /// Assigning null only unhooks; the binding source keeps its last data source.
        /// </summary>
        public PasswordPolicy PasswordPolicy
        {
            get { return _passwordPolicy; }
            set
            {
                if (_passwordPolicy != null)
                {
                    _passwordPolicy.PropertyChanged -= _passwordPolicy_PropertyChanged;
                }
                _passwordPolicy = value;
                if (_passwordPolicy != null)
                {
                    bindingSourcePolicy.DataSource = _passwordPolicy;
                    _passwordPolicy.PropertyChanged += _passwordPolicy_PropertyChanged;
                }

            }
        }

        /// <summary>
        /// The getter reads the label's visibility. False hides the minimum field, relabels the
        /// maximum as "Password Length" and adds a 5-pixel left pad like the other labels.
        /// </summary>
        public bool ShowMinNumberCharacters
        {
            get { return labelControlMinNo.Visible; }
            set
            {
                labelControlMinNo.Visible = value;
                textEditMinLength.Visible = value;
                labelControlMaxNo.Text = value ? "Max Number Characters" : "Password Length";
                labelControlMaxNo.Padding = value ? new Padding(0) : new Padding(5, 0, 0, 0);
            }
        }

        public event EventHandler DataModified;
        /// <summary>
        /// Set to true on the first change; nothing in this control resets it.
        /// </summary>
        public bool Modified { get; private set; }

        public PasswordPolicyEditor()
        {
            InitializeComponent();

            // Applies the label text and padding for the visible-minimum layout, whatever the
            // designer set.
            ShowMinNumberCharacters = true;
        }

        private void bindingSourcePolicy_CurrentItemChanged(object sender, EventArgs e)
        {
            Modified = true;
            if (DataModified != null)
                DataModified(this, EventArgs.Empty);
        }

        /// <summary>
        /// Covers changes made to the policy in code rather than through the bound editors.
        /// </summary>
        private void _passwordPolicy_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            bindingSourcePolicy_CurrentItemChanged(this, EventArgs.Empty);
        }

        private void textEditMinLength_Validating(object sender, CancelEventArgs e)
        {
            // A cleared box holds an empty string. Writing 4 back keeps a number in the field for
            // the binding.
            if (textEditMinLength.EditValue is string && string.IsNullOrEmpty(textEditMinLength.EditValue as string))
                textEditMinLength.EditValue = 4;
        }

        private void textEditMaxLength_Validating(object sender, CancelEventArgs e)
        {
            // Same as the minimum, with 15, which matches the form's default maximum.
            if (textEditMaxLength.EditValue is string && string.IsNullOrEmpty(textEditMaxLength.EditValue as string))
                textEditMaxLength.EditValue = 15;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The binding source starts with the PasswordPolicy type so the bindings resolve their
        /// property names. The PasswordPolicy setter later supplies the actual instance.
        /// </summary>
        private void InitializeComponent()
        {
            checkEditUppercase = new CheckEdit();
            bindingSourcePolicy = new BindingSource();
            checkEditLowercase = new CheckEdit();
            flowLayoutPanel1 = new FlowLayoutPanel();
            labelControl1 = new LabelControl();
            checkEditNumeric = new CheckEdit();
            checkEditSpecial = new CheckEdit();
            labelControl2 = new LabelControl();
            textEditSpecial = new TextEdit();
            labelControlMinNo = new LabelControl();
            textEditMinLength = new TextEdit();
            labelControlMaxNo = new LabelControl();
            textEditMaxLength = new TextEdit();
            checkEditExpiryPeriod = new CheckEdit();
            textEditExpiryDays = new TextEdit();
            labelControl5 = new LabelControl();
            ((ISupportInitialize)checkEditUppercase.Properties).BeginInit();
            ((ISupportInitialize)bindingSourcePolicy).BeginInit();
            ((ISupportInitialize)checkEditLowercase.Properties).BeginInit();
            flowLayoutPanel1.SuspendLayout();
            ((ISupportInitialize)checkEditNumeric.Properties).BeginInit();
            ((ISupportInitialize)checkEditSpecial.Properties).BeginInit();
            ((ISupportInitialize)textEditSpecial.Properties).BeginInit();
            ((ISupportInitialize)textEditMinLength.Properties).BeginInit();
            ((ISupportInitialize)textEditMaxLength.Properties).BeginInit();
            ((ISupportInitialize)checkEditExpiryPeriod.Properties).BeginInit();
            ((ISupportInitialize)textEditExpiryDays.Properties).BeginInit();
            SuspendLayout();
            // 
            // checkEditUppercase
            // 
            checkEditUppercase.DataBindings.Add(new Binding("EditValue", bindingSourcePolicy, "RequireUppercaseAlphabetic", true));
            checkEditUppercase.Location = new Point(3, 28);
            checkEditUppercase.Name = "checkEditUppercase";
            checkEditUppercase.Properties.Caption = "Uppercase Alphabetic";
            checkEditUppercase.Size = new Size(126, 19);
            checkEditUppercase.TabIndex = 0;
            // 
            // bindingSourcePolicy
            // 
            bindingSourcePolicy.DataSource = typeof(PasswordPolicy);
            bindingSourcePolicy.CurrentItemChanged += new EventHandler(bindingSourcePolicy_CurrentItemChanged);
            // 
            // checkEditLowercase
            // 
            checkEditLowercase.DataBindings.Add(new Binding("EditValue", bindingSourcePolicy, "RequireLowercaseAlphabetic", true));
            checkEditLowercase.Location = new Point(135, 28);
            checkEditLowercase.Name = "checkEditLowercase";
            checkEditLowercase.Properties.Caption = "Lowercase Alphabetic";
            checkEditLowercase.Size = new Size(126, 19);
            checkEditLowercase.TabIndex = 2;
            // 
            // flowLayoutPanel1
            // 
            flowLayoutPanel1.Controls.Add(labelControl1);
            flowLayoutPanel1.Controls.Add(checkEditUppercase);
            flowLayoutPanel1.Controls.Add(checkEditLowercase);
            flowLayoutPanel1.Controls.Add(checkEditNumeric);
            flowLayoutPanel1.Controls.Add(checkEditSpecial);
            flowLayoutPanel1.Controls.Add(labelControl2);
            flowLayoutPanel1.Controls.Add(textEditSpecial);
            flowLayoutPanel1.Controls.Add(labelControlMinNo);
            flowLayoutPanel1.Controls.Add(textEditMinLength);
            flowLayoutPanel1.Controls.Add(labelControlMaxNo);
            flowLayoutPanel1.Controls.Add(textEditMaxLength);
            flowLayoutPanel1.Controls.Add(checkEditExpiryPeriod);
            flowLayoutPanel1.Controls.Add(textEditExpiryDays);
            flowLayoutPanel1.Controls.Add(labelControl5);
            flowLayoutPanel1.Dock = DockStyle.Fill;
            flowLayoutPanel1.Location = new Point(0, 0);
            flowLayoutPanel1.Name = "flowLayoutPanel1";
            flowLayoutPanel1.Size = new Size(374, 174);
            flowLayoutPanel1.TabIndex = 3;
            // 
            // labelControl1
            // 
            flowLayoutPanel1.SetFlowBreak(labelControl1, true);
            labelControl1.Location = new Point(3, 3);
            labelControl1.Name = "labelControl1";
            labelControl1.Padding = new Padding(5, 0, 0, 0);
            labelControl1.Size = new Size(183, 13);
            labelControl1.TabIndex = 14;
            labelControl1.Text = "Character Sets Required in Password";
            // 
            // checkEditNumeric
            // 
            checkEditNumeric.DataBindings.Add(new Binding("EditValue", bindingSourcePolicy, "RequireNumeric", true));
            checkEditNumeric.Location = new Point(267, 28);
            checkEditNumeric.Name = "checkEditNumeric";
            checkEditNumeric.Properties.Caption = "Numeric";
            checkEditNumeric.Size = new Size(65, 19);
            checkEditNumeric.TabIndex = 3;
            // 
            // checkEditSpecial
            // 
            checkEditSpecial.DataBindings.Add(new Binding("EditValue", bindingSourcePolicy, "RequireSpecial", true));
            flowLayoutPanel1.SetFlowBreak(checkEditSpecial, true);
            checkEditSpecial.Location = new Point(3, 53);
            checkEditSpecial.Name = "checkEditSpecial";
            checkEditSpecial.Properties.Caption = "Special";
            checkEditSpecial.Size = new Size(65, 19);
            checkEditSpecial.TabIndex = 4;
            // 
            // labelControl2
            // 
            labelControl2.Location = new Point(3, 78);
            labelControl2.Name = "labelControl2";
            labelControl2.Padding = new Padding(5, 0, 0, 0);
            labelControl2.Size = new Size(143, 13);
            labelControl2.TabIndex = 6;
            labelControl2.Text = "Permitted Special Characters";
            // 
            // textEditSpecial
            // 
            textEditSpecial.DataBindings.Add(new Binding("EditValue", bindingSourcePolicy, "PermittedSpecialCharacters", true));
            textEditSpecial.EditValue = "!\"£$%^&*()_+-=@~#';:?/\\><,.|";
            flowLayoutPanel1.SetFlowBreak(textEditSpecial, true);
            textEditSpecial.Location = new Point(152, 78);
            textEditSpecial.Name = "textEditSpecial";
            textEditSpecial.Properties.Appearance.Font = new Font("Courier New", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            textEditSpecial.Properties.Appearance.Options.UseFont = true;
            textEditSpecial.Properties.Mask.EditMask = "[^A-Za-z0-9]*";
            textEditSpecial.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx;
            textEditSpecial.Properties.Mask.ShowPlaceHolders = false;
            textEditSpecial.Size = new Size(217, 20);
            textEditSpecial.TabIndex = 5;
            // 
            // labelControlMinNo
            // 
            labelControlMinNo.Location = new Point(3, 104);
            labelControlMinNo.Name = "labelControlMinNo";
            labelControlMinNo.Padding = new Padding(5, 0, 0, 0);
            labelControlMinNo.Size = new Size(117, 13);
            labelControlMinNo.TabIndex = 7;
            labelControlMinNo.Text = "Min Number Characters";
            // 
            // textEditMinLength
            // 
            textEditMinLength.DataBindings.Add(new Binding("EditValue", bindingSourcePolicy, "MinimumNumberCharacters", true));
            textEditMinLength.Location = new Point(126, 104);
            textEditMinLength.Name = "textEditMinLength";
            textEditMinLength.Properties.Mask.EditMask = "[0-9]+";
            textEditMinLength.Properties.Mask.IgnoreMaskBlank = false;
            textEditMinLength.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx;
            textEditMinLength.Properties.Mask.ShowPlaceHolders = false;
            textEditMinLength.Size = new Size(37, 20);
            textEditMinLength.TabIndex = 8;
            textEditMinLength.Validating += new CancelEventHandler(textEditMinLength_Validating);
            // 
            // labelControlMaxNo
            // 
            labelControlMaxNo.Location = new Point(169, 104);
            labelControlMaxNo.Name = "labelControlMaxNo";
            labelControlMaxNo.Size = new Size(116, 13);
            labelControlMaxNo.TabIndex = 9;
            labelControlMaxNo.Text = "Max Number Characters";
            // 
            // textEditMaxLength
            // 
            textEditMaxLength.DataBindings.Add(new Binding("EditValue", bindingSourcePolicy, "MaximumNumberCharacters", true));
            flowLayoutPanel1.SetFlowBreak(textEditMaxLength, true);
            textEditMaxLength.Location = new Point(291, 104);
            textEditMaxLength.Name = "textEditMaxLength";
            textEditMaxLength.Properties.Mask.EditMask = "[0-9]+";
            textEditMaxLength.Properties.Mask.IgnoreMaskBlank = false;
            textEditMaxLength.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx;
            textEditMaxLength.Properties.Mask.ShowPlaceHolders = false;
            textEditMaxLength.Size = new Size(37, 20);
            textEditMaxLength.TabIndex = 10;
            textEditMaxLength.Validating += new CancelEventHandler(textEditMaxLength_Validating);
            // 
            // checkEditExpiryPeriod
            // 
            checkEditExpiryPeriod.DataBindings.Add(new Binding("EditValue", bindingSourcePolicy, "HasExpiry", true));
            checkEditExpiryPeriod.Location = new Point(3, 130);
            checkEditExpiryPeriod.Name = "checkEditExpiryPeriod";
            checkEditExpiryPeriod.Properties.Caption = "Has Expiry Period of";
            checkEditExpiryPeriod.Size = new Size(121, 19);
            checkEditExpiryPeriod.TabIndex = 11;
            // 
            // textEditExpiryDays
            // 
            textEditExpiryDays.DataBindings.Add(new Binding("EditValue", bindingSourcePolicy, "ExpiryPeriodyDays", true));
            textEditExpiryDays.Location = new Point(130, 130);
            textEditExpiryDays.Name = "textEditExpiryDays";
            textEditExpiryDays.Properties.Mask.EditMask = "[0-9]+";
            textEditExpiryDays.Properties.Mask.IgnoreMaskBlank = false;
            textEditExpiryDays.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx;
            textEditExpiryDays.Properties.Mask.ShowPlaceHolders = false;
            textEditExpiryDays.Size = new Size(37, 20);
            textEditExpiryDays.TabIndex = 12;
            // 
            // labelControl5
            // 
            labelControl5.Location = new Point(173, 130);
            labelControl5.Name = "labelControl5";
            labelControl5.Size = new Size(23, 13);
            labelControl5.TabIndex = 13;
            labelControl5.Text = "days";
            // 
            // PasswordPolicyEditor
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(flowLayoutPanel1);
            Name = "PasswordPolicyEditor";
            Size = new Size(374, 174);
            ((ISupportInitialize)checkEditUppercase.Properties).EndInit();
            ((ISupportInitialize)bindingSourcePolicy).EndInit();
            ((ISupportInitialize)checkEditLowercase.Properties).EndInit();
            flowLayoutPanel1.ResumeLayout(false);
            flowLayoutPanel1.PerformLayout();
            ((ISupportInitialize)checkEditNumeric.Properties).EndInit();
            ((ISupportInitialize)checkEditSpecial.Properties).EndInit();
            ((ISupportInitialize)textEditSpecial.Properties).EndInit();
            ((ISupportInitialize)textEditMinLength.Properties).EndInit();
            ((ISupportInitialize)textEditMaxLength.Properties).EndInit();
            ((ISupportInitialize)checkEditExpiryPeriod.Properties).EndInit();
            ((ISupportInitialize)textEditExpiryDays.Properties).EndInit();
            ResumeLayout(false);
        }
    }
}
