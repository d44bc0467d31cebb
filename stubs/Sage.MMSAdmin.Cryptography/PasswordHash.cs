// Stand-in for the admin framework's cryptography library (Sage.MMSAdmin.Cryptography): salted
// password hashes (PBKDF2 through System.Security.Cryptography).
using System;
using System.Security.Cryptography;

namespace Sage.MMSAdmin.Cryptography
{
    public class PasswordHash
    {
        public byte[] Hash { get; private set; }
        public byte[] Salt { get; private set; }

        public static PasswordHash Create(string password)
        {
            byte[] salt = new byte[16];
            using (var rng = RandomNumberGenerator.Create())
                rng.GetBytes(salt);
            return Create(password, salt);
        }

        public static PasswordHash Create(string password, byte[] salt)
        {
            using (var kdf = new Rfc2898DeriveBytes(password ?? string.Empty, salt, 1000))
                return new PasswordHash { Hash = kdf.GetBytes(32), Salt = salt };
        }

        public bool Verify(byte[] hash)
        {
            if (hash == null || hash.Length != Hash.Length)
                return false;
            int diff = 0;
            for (int i = 0; i < hash.Length; i++)
                diff |= hash[i] ^ Hash[i];
            return diff == 0;
        }
    }
}
