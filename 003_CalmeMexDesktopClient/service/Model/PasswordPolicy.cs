/*
 * Holds a template's password rules as bindable properties and can describe them in words. Every
 * setter goes through Set, which raises PropertyChanged only when the value actually changes.
 * Clone gives an independent copy with no subscribers. ToString's text is also what
 * DesktopApplicationTemplate.Equals compares, so two policies that state the same rules count as
 * equal.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace CalmeMex.Model.Common.Models
{
    /// <summary>
    /// The rules a template's passwords follow.
    /// </summary>
    public class PasswordPolicy : INotifyPropertyChanged
    {
        public const string DefaultSpecialCharacters = "!\"£$%^&*()_+-=@~#';:?/\\><,.|";

        private bool _requireUppercaseAlphabetic;
        private bool _requireLowercaseAlphabetic;
        private bool _requireNumeric;
        private bool _requireSpecial;
        private string _permittedSpecialCharacters = DefaultSpecialCharacters;
        private int _minimumNumberCharacters;
        /// <summary>
        /// A new policy has no minimum length, a maximum of 15, no required character classes, no
        /// expiry, and the default special characters.
        /// </summary>
        private int _maximumNumberCharacters = 15;
        private bool _hasExpiry;
        private int _expiryPeriodyDays;

        public event PropertyChangedEventHandler PropertyChanged;

        public bool RequireUppercaseAlphabetic { get => _requireUppercaseAlphabetic; set => Set(ref _requireUppercaseAlphabetic, value); }
        public bool RequireLowercaseAlphabetic { get => _requireLowercaseAlphabetic; set => Set(ref _requireLowercaseAlphabetic, value); }
        public bool RequireNumeric { get => _requireNumeric; set => Set(ref _requireNumeric, value); }
        public bool RequireSpecial { get => _requireSpecial; set => Set(ref _requireSpecial, value); }
        public string PermittedSpecialCharacters { get => _permittedSpecialCharacters; set => Set(ref _permittedSpecialCharacters, value); }
        public int MinimumNumberCharacters { get => _minimumNumberCharacters; set => Set(ref _minimumNumberCharacters, value); }
        public int MaximumNumberCharacters { get => _maximumNumberCharacters; set => Set(ref _maximumNumberCharacters, value); }
        public bool HasExpiry { get => _hasExpiry; set => Set(ref _hasExpiry, value); }
        public int ExpiryPeriodyDays { get => _expiryPeriodyDays; set => Set(ref _expiryPeriodyDays, value); }

        private void Set<T>(ref T field, T value, [CallerMemberName] string name = null)
        {
            // Uses the type's default equality, which is ordinal for strings, so a change of case
            // in PermittedSpecialCharacters counts as a change. An unchanged value raises no
            // event, which stops bound editors from echoing updates back and forth.
            if (EqualityComparer<T>.Default.Equals(field, value))
            {
                return;
            }
            field = value;
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        public PasswordPolicy Clone()
        {
            var clone = (PasswordPolicy)MemberwiseClone();
            // MemberwiseClone copies the event's delegate, so without this line the original's
            // listeners would hear the clone's changes. Every field is a value or a string, so
            // nothing else is shared.
            clone.PropertyChanged = null;
            return clone;
        }

        /// <summary>
        /// The rules in words, as the user is shown them.
        /// </summary>
        public override string ToString()
        {
            // The length rule always comes first. For example, minimum 8 and maximum 15 give
            // "Between 8 and 15 characters.", while minimum 0 gives "At most 15 characters.".
            var rules = new List<string>
            {
                MinimumNumberCharacters > 0
                    ? $"Between {MinimumNumberCharacters} and {MaximumNumberCharacters} characters."
                    : $"At most {MaximumNumberCharacters} characters."
            };
            if (RequireUppercaseAlphabetic)
            {
                rules.Add("At least one uppercase letter.");
            }
            if (RequireLowercaseAlphabetic)
            {
                rules.Add("At least one lowercase letter.");
            }
            if (RequireNumeric)
            {
                rules.Add("At least one digit.");
            }
            if (RequireSpecial)
            {
                rules.Add($"At least one of the special characters {PermittedSpecialCharacters}");
            }
            if (HasExpiry)
            {
                rules.Add($"Expires after {ExpiryPeriodyDays} days.");
            }
            // The rules are joined with CRLF and have no trailing line break. Their order is
            // fixed, which keeps the comparison by text in DesktopApplicationTemplate.Equals
            // stable.
            return string.Join("\r\n", rules);
        }
    }
}
