// Stand-in for the DevExpress WinForms editors (not served here): buttons, text and check editors
// with a bindable EditValue, labels, on plain WinForms controls.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Mask;

namespace DevExpress.Utils
{
    public enum HorzAlignment { Default, Near, Center, Far }

    public class AppearanceOptions
    {
        public bool UseFont { get; set; }
        public bool UseTextOptions { get; set; }
    }

    public class TextOptions
    {
        internal Action<HorzAlignment> Changed;
        private HorzAlignment _hAlignment;

        public HorzAlignment HAlignment
        {
            get => _hAlignment;
            set { _hAlignment = value; Changed?.Invoke(value); }
        }
    }

    public class AppearanceObject
    {
        internal Action<Font> FontChanged;
        private Font _font;

        public Font Font
        {
            get => _font;
            set { _font = value; FontChanged?.Invoke(value); }
        }

        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; } = new TextOptions();
    }
}

namespace DevExpress.XtraEditors.Mask
{
    public enum MaskType { None, RegEx }

    public class MaskProperties
    {
        public string EditMask { get; set; }
        public MaskType MaskType { get; set; }
        public bool ShowPlaceHolders { get; set; }
        public bool IgnoreMaskBlank { get; set; } = true;
    }
}

namespace DevExpress.XtraEditors
{
    /// <summary>
    /// A push button; as an IButtonControl it can be a form's accept or cancel button.
    /// </summary>
    public class SimpleButton : Button
    {
    }

    public class LabelControl : Label
    {
    }

    public class RepositoryItemTextEdit : ISupportInitialize
    {
        public MaskProperties Mask { get; } = new MaskProperties();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceFocused { get; } = new AppearanceObject();

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    /// <summary>
    /// A text box whose EditValue binds both ways; a RegEx mask lets only matching text in.
    /// </summary>
    public class TextEdit : TextBox
    {
        private object _editValue;
        private string _lastValidText = string.Empty;
        private bool _settingValue;

        public TextEdit()
        {
            Properties.Appearance.FontChanged = font => Font = font;
            Properties.Appearance.TextOptions.Changed = AlignText;
            Properties.AppearanceFocused.TextOptions.Changed = AlignText;
        }

        public event EventHandler EditValueChanged;

        public RepositoryItemTextEdit Properties { get; } = new RepositoryItemTextEdit();

        [Bindable(true)]
        public object EditValue
        {
            get => _editValue;
            set
            {
                _settingValue = true;
                _editValue = value;
                Text = Convert.ToString(value);
                _lastValidText = Text;
                _settingValue = false;
                EditValueChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        private void AlignText(HorzAlignment alignment)
        {
            TextAlign = alignment == HorzAlignment.Center ? HorizontalAlignment.Center : alignment == HorzAlignment.Far ? HorizontalAlignment.Right : HorizontalAlignment.Left;
        }

        protected override void OnTextChanged(EventArgs e)
        {
            if (!_settingValue)
            {
                var mask = Properties.Mask;
                if (mask.MaskType == MaskType.RegEx && Text.Length > 0 && !Regex.IsMatch(Text, "^(" + mask.EditMask + ")$"))
                {
                    var caret = Math.Max(0, SelectionStart - 1);
                    Text = _lastValidText;
                    SelectionStart = Math.Min(caret, Text.Length);
                    return;
                }
                _lastValidText = Text;
                _editValue = Text;
                EditValueChanged?.Invoke(this, EventArgs.Empty);
            }
            base.OnTextChanged(e);
        }
    }

    public class RepositoryItemCheckEdit : ISupportInitialize
    {
        internal Action<string> CaptionChanged;
        private string _caption;

        public string Caption
        {
            get => _caption;
            set { _caption = value; CaptionChanged?.Invoke(value); }
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    /// <summary>
    /// A check box whose EditValue (a Boolean) binds both ways; Properties.Caption is its label.
    /// </summary>
    public class CheckEdit : CheckBox
    {
        public CheckEdit()
        {
            Properties.CaptionChanged = caption => Text = caption;
        }

        public event EventHandler EditValueChanged;

        public RepositoryItemCheckEdit Properties { get; } = new RepositoryItemCheckEdit();

        [Bindable(true)]
        public object EditValue
        {
            get => Checked;
            set => Checked = value is bool flag && flag;
        }

        protected override void OnCheckedChanged(EventArgs e)
        {
            base.OnCheckedChanged(e);
            EditValueChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
