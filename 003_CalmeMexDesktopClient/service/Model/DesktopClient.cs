/*
 * Defines the client's stored data as Json.NET serialises it: logins, the templates they come
 * from, child-window actions, workgroups and grouped credentials. A login's user name and password
 * are serialised only in encrypted form. The UserName and Password properties decrypt and encrypt
 * through the login's own BookmarkEncryptionHelper on every read or set. Properties marked
 * JsonIgnore hold run-time state or links that loading code fills in from ids, such as
 * ApplicationTemplate and a workgroup's Templates. Equality compares stored values, but hash codes
 * use only the id, which a save can change.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using CalmeMex.Model.Common.Models;
using Newtonsoft.Json;

namespace CalmeMex.Model.Common.DesktopClient
{
    /// <summary>
    /// One stored login. The user name and password are kept encrypted (see
    /// <see cref="BookmarkEncryptionHelper" />) and decrypted on reading.
    /// </summary>
    public class DesktopBookmark
    {
        /// <summary>
        /// Each login creates its own helper, bound to this instance, so encryption always uses
        /// this login's EncryptedBookmarkKey.
        /// </summary>
        public DesktopBookmark()
        {
            EncryptionHelper = new BookmarkEncryptionHelper(this);
        }

        /// <summary>
        /// Unlike CopyFrom alone, this also copies the id. The copy shares the encrypted strings
        /// and key, so it decrypts with the same bookmark key. It also refers to the same template
        /// object, not a clone.
        /// </summary>
        public DesktopBookmark(DesktopBookmark bookmark) : this()
        {
            CopyFrom(bookmark);
            DataSetInstanceId = bookmark.DataSetInstanceId;
        }

        /// <summary>
        /// Greater than zero once saved.
        /// </summary>
        public int DataSetInstanceId { get; set; }
        /// <summary>
        /// Matches a DesktopApplicationTemplate.DataSetInstanceTemplateId. BookmarkService turns it
        /// into ApplicationTemplate when loading.
        /// </summary>
        public int DataSetInstanceTemplateId { get; set; }
        public string Title { get; set; }
        public string PathToApp { get; set; }

        /// <summary>
        /// The program's arguments, or the page's URL for a web login.
        /// </summary>
        public string CommandLineArgs { get; set; }

        /// <summary>
        /// The login script, with {Username} and {Password} standing for the credentials.
        /// </summary>
        public string AutoTypeExpression { get; set; }
        /// <summary>
        /// These three Base64 strings are what gets serialised; the plain user name and password
        /// are never written.
        /// </summary>
        public string EncryptedUserName { get; set; }
        public string EncryptedPassword { get; set; }
        public string EncryptedBookmarkKey { get; set; }

        [JsonIgnore]
        public DesktopApplicationTemplate ApplicationTemplate { get; set; }

        [JsonIgnore]
        public BookmarkEncryptionHelper EncryptionHelper { get; }

        /// <summary>
        /// Reading this gives the login a new key if it has none, so even a getter can change
        /// EncryptedBookmarkKey. It throws InvalidOperationException if the user's keys have not
        /// been set.
        /// </summary>
        [JsonIgnore]
        public byte[] BookmarkKey => EncryptionHelper.GetBookmarkKey();

        /// <summary>
        /// A changed user name or password marks the login modified, so that the next save stores
        /// it.
        /// </summary>
        [JsonIgnore]
        public string UserName
        {
            // Null or empty cipher text comes back unchanged, so a login without a user name reads
            // as null or empty.
            get => EncryptionHelper.Decrypt(EncryptedUserName);
            set
            {
                // The new value is compared with the decrypted current one, so assigning the same
                // name neither re-encrypts nor marks the login modified. Without this check the
                // stored text would change anyway, because every encryption uses a fresh IV.
                if (value != UserName)
                {
                    EncryptedUserName = EncryptionHelper.Encrypt(value);
                    IsModified = true;
                }
            }
        }

        [JsonIgnore]
        public string Password
        {
            get => EncryptionHelper.Decrypt(EncryptedPassword);
            set
            {
                // Same rule as UserName. The comparison decrypts first, so setting a password on a
                // keyless login creates its key.
                if (value != Password)
                {
                    EncryptedPassword = EncryptionHelper.Encrypt(value);
                    IsModified = true;
                }
            }
        }

        /// <summary>
        /// Tests only the stored cipher text, so it needs no keys and never decrypts.
        /// </summary>
        [JsonIgnore]
        public bool HasCredentials => !string.IsNullOrEmpty(EncryptedUserName) || !string.IsNullOrEmpty(EncryptedPassword);

        [JsonIgnore]
        public bool LaunchedByApp { get; set; }

        [JsonIgnore]
        public bool IsRunning { get; set; }

        /// <summary>
        /// Set by the credential setters and by BookmarkService.CreateNewBookmark.
        /// SaveBookmarkDataAsync sends modified logins and clears the flag once the server returns
        /// an id for them.
        /// </summary>
        [JsonIgnore]
        public bool IsModified { get; set; }

        [JsonIgnore]
        public bool HadLauncherError { get; set; }

        /// <summary>
        /// Takes over another login's values (not its id) and its template.
        /// </summary>
        public void CopyFrom(DesktopBookmark bookmark)
        {
            DataSetInstanceTemplateId = bookmark.DataSetInstanceTemplateId;
            Title = bookmark.Title;
            PathToApp = bookmark.PathToApp;
            CommandLineArgs = bookmark.CommandLineArgs;
            AutoTypeExpression = bookmark.AutoTypeExpression;
            EncryptedUserName = bookmark.EncryptedUserName;
            EncryptedPassword = bookmark.EncryptedPassword;
            EncryptedBookmarkKey = bookmark.EncryptedBookmarkKey;
            ApplicationTemplate = bookmark.ApplicationTemplate;
        }

        /// <summary>
        /// The template is compared by reference, so equal but separate template objects make two
        /// logins differ. EncryptedBookmarkKey is not compared. The same credentials encrypted at
        /// different times also differ, because each encryption picks a new IV.
        /// </summary>
        public override bool Equals(object obj)
        {
            return obj is DesktopBookmark other
                   && DataSetInstanceId == other.DataSetInstanceId
                   && DataSetInstanceTemplateId == other.DataSetInstanceTemplateId
                   && Title == other.Title
                   && PathToApp == other.PathToApp
                   && CommandLineArgs == other.CommandLineArgs
                   && AutoTypeExpression == other.AutoTypeExpression
                   && EncryptedUserName == other.EncryptedUserName
                   && EncryptedPassword == other.EncryptedPassword
                   && ApplicationTemplate == other.ApplicationTemplate;
        }

        /// <summary>
        /// The hash is the id alone, and saving replaces a new login's id. A login placed in a
        /// hash-based collection before its first save may not be found after it.
        /// </summary>
        public override int GetHashCode()
        {
            return DataSetInstanceId;
        }

        public override string ToString()
        {
            return Title;
        }
    }

    /// <summary>
    /// An administrator's definition of a desktop application (type 100), web login (101), the
    /// "request a new template" entry (102) or a vault entry (103).
    /// </summary>
    public class DesktopApplicationTemplate
    {
        /// <summary>
        /// The values TemplateTypeId can take; a new template defaults to DesktopApplication.
        /// </summary>
        public const int DesktopApplication = 100;
        public const int WebLogin = 101;
        public const int RequestNew = 102;
        public const int VaultEntry = 103;

        /// <summary>
        /// Negative until saved.
        /// </summary>
        public int DataSetInstanceTemplateId { get; set; }
        public int TemplateTypeId { get; set; } = DesktopApplication;
        public string ApplicationName { get; set; }
        public string PathToApp { get; set; }
        public string CommandLineArgs { get; set; }
        public string AutoTypeExpression { get; set; }

        /// <summary>
        /// The grouped credential that logins of this template share, if any.
        /// </summary>
        public int? GroupPasswordId { get; set; }
        public PasswordPolicy PasswordPolicy { get; set; }
        public List<ApplicationChildAction> ChildActions { get; set; } = new List<ApplicationChildAction>();

        [JsonIgnore]
        public bool IsWebTemplate => TemplateTypeId == WebLogin;

        /// <summary>
        /// Expands environment variables such as %ProgramFiles% before checking. Every read goes to
        /// the file system.
        /// </summary>
        [JsonIgnore]
        public bool ApplicationExistsOnPC => !string.IsNullOrEmpty(PathToApp) && File.Exists(System.Environment.ExpandEnvironmentVariables(PathToApp));

        [JsonIgnore]
        public bool IsModified { get; set; }

        public void CopyFrom(DesktopApplicationTemplate template)
        {
            DataSetInstanceTemplateId = template.DataSetInstanceTemplateId;
            TemplateTypeId = template.TemplateTypeId;
            ApplicationName = template.ApplicationName;
            PathToApp = template.PathToApp;
            CommandLineArgs = template.CommandLineArgs;
            AutoTypeExpression = template.AutoTypeExpression;
            GroupPasswordId = template.GroupPasswordId;
            // Makes a deep copy: the policy and each child action are cloned, so editing the copy
            // leaves the source untouched. IsModified is not copied. ChildActions must not be
            // null.
            PasswordPolicy = template.PasswordPolicy?.Clone();
            ChildActions = template.ChildActions.Select(a => a.Clone()).ToList();
        }

        public DesktopApplicationTemplate Clone()
        {
            var clone = new DesktopApplicationTemplate();
            clone.CopyFrom(this);
            return clone;
        }

        public override bool Equals(object obj)
        {
            // Policies are compared by their rule text from PasswordPolicy.ToString. Child actions
            // must match in the same order, using ApplicationChildAction.Equals.
            return obj is DesktopApplicationTemplate other
                   && DataSetInstanceTemplateId == other.DataSetInstanceTemplateId
                   && TemplateTypeId == other.TemplateTypeId
                   && ApplicationName == other.ApplicationName
                   && PathToApp == other.PathToApp
                   && CommandLineArgs == other.CommandLineArgs
                   && AutoTypeExpression == other.AutoTypeExpression
                   && GroupPasswordId == other.GroupPasswordId
                   && Equals(PasswordPolicy?.ToString(), other.PasswordPolicy?.ToString())
                   && ChildActions.SequenceEqual(other.ChildActions);
        }

        /// <summary>
        /// The hash is the id alone; saving changes it from negative to the server's id.
        /// </summary>
        public override int GetHashCode()
        {
            return DataSetInstanceTemplateId;
        }

        public override string ToString()
        {
            return ApplicationName;
        }
    }

    /// <summary>
    /// A script run against a program's window whose caption matches, such as a change-password
    /// dialog (type 101).
    /// </summary>
    public class ApplicationChildAction
    {
        public const int ChangePassword = 101;

        public int ChildActionTypeId { get; set; }
        public string WindowCaption { get; set; }

        /// <summary>
        /// A regular expression with {0} standing for the caption.
        /// </summary>
        public string CaptionMatchRegexTemplate { get; set; } = "^.*{0}.*$";
        public string AutoTypeExpression { get; set; }

        public ApplicationChildAction Clone()
        {
            // A shallow copy is enough here, because every property is an int or a string.
            return (ApplicationChildAction)MemberwiseClone();
        }

        public override bool Equals(object obj)
        {
            return obj is ApplicationChildAction other && ChildActionTypeId == other.ChildActionTypeId && WindowCaption == other.WindowCaption
                   && CaptionMatchRegexTemplate == other.CaptionMatchRegexTemplate && AutoTypeExpression == other.AutoTypeExpression;
        }

        public override int GetHashCode()
        {
            return ChildActionTypeId;
        }
    }

    public class DesktopWorkgroup
    {
        public int Id { get; set; }
        public string Name { get; set; }
        public bool AutoLaunchDesktopApps { get; set; }
        /// <summary>
        /// The ids that are serialised. BookmarkService.Use fills Templates from them and skips ids
        /// that match no loaded template.
        /// </summary>
        public List<int> TemplateIds { get; set; } = new List<int>();

        /// <summary>
        /// Not serialised; it is rebuilt from TemplateIds on every load.
        /// </summary>
        [JsonIgnore]
        public List<DesktopApplicationTemplate> Templates { get; set; } = new List<DesktopApplicationTemplate>();

        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>
    /// A user name and password that the logins of several templates share.
    /// </summary>
    public class GroupCredential
    {
        public int AccountTemplateGroupCredentialId { get; set; }
        public string Name { get; set; }

        public override string ToString()
        {
            return Name;
        }
    }
}
