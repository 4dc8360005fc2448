using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace LANNONOR.Encryption2
{
    /// <summary>
    /// Password-based encryption: AES (CBC, PKCS7 padding) with the key and IV derived from the
    /// password by PBKDF2, so the same data and password always give the same bytes.
    /// </summary>
    public static class Encryption
    {
        public static byte[] Encrypt(byte[] data, string password)
        {
            byte[] salt;
            using (var sha = SHA256.Create())
                salt = sha.ComputeHash(Encoding.UTF8.GetBytes(password));
            using (var derive = new Rfc2898DeriveBytes(password, salt, 10000))
            using (var aes = Aes.Create())
            {
                aes.Mode = CipherMode.CBC;
                aes.Padding = PaddingMode.PKCS7;
                aes.Key = derive.GetBytes(32);
                aes.IV = derive.GetBytes(16);
                using (var output = new MemoryStream())
                {
                    using (var crypto = new CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write))
                        crypto.Write(data, 0, data.Length);
                    return output.ToArray();
                }
            }
        }
    }
}
