/*
 * Creates, derives and applies the 256-bit AES keys used for bookmark encryption. Encrypt writes a
 * fresh IV and then the cipher text, and Decrypt reads that IV back from the first block, so data
 * from one must go to the other. The string methods wrap these in UTF-8 and Base64 and pass null
 * or empty values through.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace CalmeMex.Model.Common.Utility
{
    /// <summary>
    /// AES-256-CBC with a random IV in front of the cipher text, and PBKDF2 key derivation.
    /// </summary>
    public static class AesEncryption
    {
        /// <summary>
        /// Bytes, which makes a 256-bit key.
        /// </summary>
        public const int KeySize = 32;

        public static byte[] NewKey()
        {
            var key = new byte[KeySize];
            using (var random = RandomNumberGenerator.Create())
            {
                random.GetBytes(key);
            }
            return key;
        }

        public static byte[] DeriveKey(string passPhrase, byte[] salt)
        {
            // Uses 10,000 iterations, and the same pass phrase and salt always give the same key.
            // That is what lets Legacy keys be derived again at each logon.
            using (var derive = new Rfc2898DeriveBytes(Encoding.UTF8.GetBytes(passPhrase), salt, 10000))
            {
                return derive.GetBytes(KeySize);
            }
        }

        public static byte[] Encrypt(byte[] plain, byte[] key)
        {
            using (var aes = Aes.Create())
            {
                aes.Key = key;
                aes.GenerateIV();
                using (var output = new MemoryStream())
                {
                    // The IV, one block or 16 bytes, is written unencrypted before the cipher
                    // text. With the default CBC mode and PKCS7 padding, a 32-byte bookmark key
                    // encrypts to 16 + 48 = 64 bytes.
                    output.Write(aes.IV, 0, aes.IV.Length);
                    using (var crypto = new CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write))
                    {
                        crypto.Write(plain, 0, plain.Length);
                    }
                    return output.ToArray();
                }
            }
        }

        public static byte[] Decrypt(byte[] cipher, byte[] key)
        {
            using (var aes = Aes.Create())
            {
                aes.Key = key;
                // Takes the IV from the first block and decrypts the rest. A wrong key or damaged
                // data usually fails the padding check and throws CryptographicException. Input
                // shorter than one block fails at Array.Copy.
                var iv = new byte[aes.BlockSize / 8];
                Array.Copy(cipher, iv, iv.Length);
                aes.IV = iv;
                using (var decryptor = aes.CreateDecryptor())
                {
                    return decryptor.TransformFinalBlock(cipher, iv.Length, cipher.Length - iv.Length);
                }
            }
        }

        public static string EncryptString(string plain, byte[] key)
        {
            return plain == null ? null : Convert.ToBase64String(Encrypt(Encoding.UTF8.GetBytes(plain), key));
        }

        public static string DecryptString(string cipher, byte[] key)
        {
            // Null or empty input is returned as is, so credentials that were never set stay
            // unset.
            return string.IsNullOrEmpty(cipher) ? cipher : Encoding.UTF8.GetString(Decrypt(Convert.FromBase64String(cipher), key));
        }
    }
}
