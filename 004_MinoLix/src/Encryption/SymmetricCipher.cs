using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Encryption
{
    /// <summary>
    /// Rijndael cipher keyed from a pass phrase: the key comes from PasswordDeriveBytes over the
    /// pass phrase, salt, hash name and iterations; the IV is the ASCII bytes of initVector (16).
    /// Each stored value starts with a random salt of minSaltLen to maxSaltLen bytes, so equal
    /// texts give different stored values.
    /// The component reads stored values with EncryptData and writes them with DecryptData, and
    /// every call site (the licence check too) relies on that, so EncryptData turns a stored
    /// Base64 value back into text and DecryptData makes the stored value.
    /// </summary>
    internal class SymmetricCipher
    {
        private readonly byte[] key;
        private readonly byte[] iv;
        private readonly int minSaltLen;
        private readonly int maxSaltLen;

        public SymmetricCipher(string passPhrase, string initVector, int minSaltLen, int maxSaltLen,
            int keySize, string hashAlgorithm, string saltValue, int passwordIterations)
        {
            using (PasswordDeriveBytes password = new PasswordDeriveBytes(passPhrase,
                Encoding.UTF8.GetBytes(saltValue), hashAlgorithm, passwordIterations))
            {
                key = password.GetBytes(keySize / 8);
            }
            iv = Encoding.ASCII.GetBytes(initVector);
            this.minSaltLen = minSaltLen;
            this.maxSaltLen = maxSaltLen;
        }

        private RijndaelManaged NewAlgorithm()
        {
            RijndaelManaged rijndael = new RijndaelManaged();
            rijndael.Mode = CipherMode.CBC;
            rijndael.Padding = PaddingMode.PKCS7;
            rijndael.Key = key;
            rijndael.IV = iv;
            return rijndael;
        }

        /// <summary>
        /// Stored Base64 value to text. Throws FormatException on bad Base64 and
        /// CryptographicException when the value was not made with these parameters.
        /// </summary>
        public string EncryptData(string storedValue)
        {
            byte[] data = Convert.FromBase64String(storedValue);
            byte[] plain;
            using (RijndaelManaged rijndael = NewAlgorithm())
            using (ICryptoTransform decryptor = rijndael.CreateDecryptor())
            {
                plain = decryptor.TransformFinalBlock(data, 0, data.Length);
            }
            int saltLen = plain.Length > 0 ? plain[0] : -1;
            if (saltLen < minSaltLen || saltLen > maxSaltLen || plain.Length < saltLen + 1)
                throw new CryptographicException("The value does not carry a valid salt.");
            return Encoding.UTF8.GetString(plain, saltLen + 1, plain.Length - saltLen - 1);
        }

        /// <summary>
        /// Text to its stored Base64 value.
        /// </summary>
        public string DecryptData(string plainText)
        {
            byte[] text = Encoding.UTF8.GetBytes(plainText);
            byte[] saltLen = new byte[1];
            using (RandomNumberGenerator random = RandomNumberGenerator.Create())
            {
                random.GetBytes(saltLen);
                int length = minSaltLen + saltLen[0] % (maxSaltLen - minSaltLen + 1);
                byte[] plain = new byte[1 + length + text.Length];
                plain[0] = (byte)length;
                byte[] salt = new byte[length];
                random.GetBytes(salt);
                Buffer.BlockCopy(salt, 0, plain, 1, length);
                Buffer.BlockCopy(text, 0, plain, 1 + length, text.Length);
                using (RijndaelManaged rijndael = NewAlgorithm())
                using (ICryptoTransform encryptor = rijndael.CreateEncryptor())
                {
                    return Convert.ToBase64String(encryptor.TransformFinalBlock(plain, 0, plain.Length));
                }
            }
        }
    }
}
