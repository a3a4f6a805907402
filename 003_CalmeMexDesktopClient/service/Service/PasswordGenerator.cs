/*
 * Generates and checks passwords against a password policy. Generation takes one random character
 * from each required class and fills up to the length from the union of the required classes. It
 * then shuffles the result. Validation checks the length bounds and the required classes, and
 * requires every character to be a letter, a digit or a permitted special. Both use the same
 * special set, so generated specials pass validation's character check.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography;
using CalmeMex.Model.Common.Models;

namespace CalmeMex.Desktop.Service.Helpers
{
    public static class PasswordGenerator
    {
        private const string Uppercase = "ABCDEFGHIJKLMNOPQRSTUVWXYZ";
        private const string Lowercase = "abcdefghijklmnopqrstuvwxyz";
        private const string Digits = "0123456789";

        private static string Specials(PasswordPolicy policy)
        {
            // A null or empty permitted set falls back to the policy's default specials.
            return string.IsNullOrEmpty(policy.PermittedSpecialCharacters) ? PasswordPolicy.DefaultSpecialCharacters : policy.PermittedSpecialCharacters;
        }

        /// <summary>
        /// A random password of the policy's maximum length with a character of every required class.
        /// </summary>
        public static string GeneratePassword(PasswordPolicy policy)
        {
            var required = new List<string>();
            if (policy.RequireUppercaseAlphabetic)
            {
                required.Add(Uppercase);
            }
            if (policy.RequireLowercaseAlphabetic)
            {
                required.Add(Lowercase);
            }
            if (policy.RequireNumeric)
            {
                required.Add(Digits);
            }
            if (policy.RequireSpecial)
            {
                required.Add(Specials(policy));
            }
            // With no required class the pool is letters and digits; otherwise only the required
            // classes are used, so a policy requiring only digits yields an all-digit password.
            var all = required.Count > 0 ? string.Concat(required) : Uppercase + Lowercase + Digits;
            // The larger of maximum and minimum, but never fewer than one per required class; e.g.
            // maximum 12, minimum 8 and three classes give 12, while 0, 0 and four classes give 4.
            var length = Math.Max(Math.Max(policy.MaximumNumberCharacters, policy.MinimumNumberCharacters), required.Count);
            using (var random = RandomNumberGenerator.Create())
            {
                var characters = required.Select(set => Pick(random, set)).ToList();
                while (characters.Count < length)
                {
                    characters.Add(Pick(random, all));
                }
                // Sorting by a fresh random key per character shuffles the list so the required
                // characters are not always at the front.
                return new string(characters.OrderBy(c => Next(random, int.MaxValue)).ToArray());
            }
        }

        public static bool ValidatePassword(string password, PasswordPolicy policy)
        {
            // A null password counts as empty, so it fails any minimum above zero.
            password = password ?? string.Empty;
            var specials = Specials(policy);
            return password.Length >= policy.MinimumNumberCharacters
                   && password.Length <= policy.MaximumNumberCharacters
                   && (!policy.RequireUppercaseAlphabetic || password.Any(char.IsUpper))
                   && (!policy.RequireLowercaseAlphabetic || password.Any(char.IsLower))
                   && (!policy.RequireNumeric || password.Any(char.IsDigit))
                   && (!policy.RequireSpecial || password.Any(specials.Contains))
                   && password.All(c => char.IsLetterOrDigit(c) || specials.Contains(c));
        }

        private static char Pick(RandomNumberGenerator random, string set)
        {
            return set[Next(random, set.Length)];
        }

        /// <summary>
        /// Reduces four random bytes modulo bound, giving 0 to bound - 1; bound must be positive.
        /// </summary>
        private static int Next(RandomNumberGenerator random, int bound)
        {
            var bytes = new byte[4];
            random.GetBytes(bytes);
            return (int)(BitConverter.ToUInt32(bytes, 0) % (uint)bound);
        }
    }
}
