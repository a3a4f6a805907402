using System;
using CalmeMex.Model.Common.DesktopClient;
using CalmeMex.Model.Common.Enumerations;
using CalmeMex.Model.Common.Utility;

namespace CalmeMex.Model.Common
{
    /// <summary>
    /// Encrypts a bookmark's secrets with the bookmark's own key, which is kept encrypted with the
    /// user's key: the person's AES key (Advanced) or a key derived from the pass phrase and the
    /// party's salt (Legacy). The user's keys are set once after logon.
    /// </summary>
    public class BookmarkEncryptionHelper
    {
        private readonly DesktopBookmark _bookmark;

        public BookmarkEncryptionHelper(DesktopBookmark bookmark)
        {
            _bookmark = bookmark;
        }

        public static byte[] PartySaltByteArray { get; set; }
        public static string PassPhraseText { get; set; }
        public static string PersonAesKeyBase64 { get; set; }
        public static BookmarkEncryptionType DecryptUsing { get; set; } = BookmarkEncryptionType.Advanced;
        public static BookmarkEncryptionType EncryptUsing { get; set; } = BookmarkEncryptionType.Advanced;

        private static byte[] UserKey(BookmarkEncryptionType type)
        {
            if (type == BookmarkEncryptionType.Advanced)
            {
                if (string.IsNullOrEmpty(PersonAesKeyBase64))
                {
                    throw new InvalidOperationException("The person's key is not set.");
                }
                return Convert.FromBase64String(PersonAesKeyBase64);
            }
            if (string.IsNullOrEmpty(PassPhraseText) || PartySaltByteArray == null)
            {
                throw new InvalidOperationException("The pass phrase is not set.");
            }
            return AesEncryption.DeriveKey(PassPhraseText, PartySaltByteArray);
        }

        /// <summary>
        /// The bookmark's key, read with the DecryptUsing scheme; a bookmark without one gets a new key.
        /// </summary>
        public byte[] GetBookmarkKey()
        {
            if (string.IsNullOrEmpty(_bookmark.EncryptedBookmarkKey))
            {
                SetEncryptedBookmarkKey(AesEncryption.NewKey());
            }
            return AesEncryption.Decrypt(Convert.FromBase64String(_bookmark.EncryptedBookmarkKey), UserKey(DecryptUsing));
        }

        /// <summary>
        /// Stores the bookmark's key encrypted with the EncryptUsing scheme.
        /// </summary>
        public void SetEncryptedBookmarkKey(byte[] bookmarkKey)
        {
            _bookmark.EncryptedBookmarkKey = Convert.ToBase64String(AesEncryption.Encrypt(bookmarkKey, UserKey(EncryptUsing)));
        }

        public string Encrypt(string plain)
        {
            return plain == null ? null : AesEncryption.EncryptString(plain, GetBookmarkKey());
        }

        public string Decrypt(string cipher)
        {
            return string.IsNullOrEmpty(cipher) ? cipher : AesEncryption.DecryptString(cipher, GetBookmarkKey());
        }
    }
}
