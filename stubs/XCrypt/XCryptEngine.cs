// Stand-in for XCrypt.XCryptEngine: MD5/SHA256 give the lowercase hex of the hash of the UTF-8 bytes; Encrypt1 is AES, Base64 of IV + cipher text.
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace XCrypt
{
    public class XCryptEngine
    {
        public enum AlgorithmType { Encrypt1, MD5, SHA256 }

        // The reversible cipher's key belongs to this stand-in; text it encrypted is read back by it alone.
        static readonly byte[] CipherKey = System.Security.Cryptography.SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("XCrypt.Encrypt1"));

        AlgorithmType algorithm;
        bool initialized;

        public void InitializeEngine(AlgorithmType type)
        {
            algorithm = type;
            initialized = true;
        }

        public string Encrypt(string text)
        {
            byte[] data = Encoding.UTF8.GetBytes(text ?? "");
            switch (Algorithm)
            {
                case AlgorithmType.MD5:
                    using (var md5 = System.Security.Cryptography.MD5.Create()) return Hex(md5.ComputeHash(data));
                case AlgorithmType.SHA256:
                    using (var sha = System.Security.Cryptography.SHA256.Create()) return Hex(sha.ComputeHash(data));
                default:
                    using (var aes = Aes.Create())
                    {
                        aes.Key = CipherKey;
                        aes.GenerateIV();
                        using (var ms = new MemoryStream())
                        {
                            ms.Write(aes.IV, 0, aes.IV.Length);
                            using (var cs = new CryptoStream(ms, aes.CreateEncryptor(), CryptoStreamMode.Write))
                                cs.Write(data, 0, data.Length);
                            return Convert.ToBase64String(ms.ToArray());
                        }
                    }
            }
        }

        /// <summary>Reverses Encrypt for Encrypt1; hashes cannot be reversed.</summary>
        public string Decrypt(string text)
        {
            if (Algorithm != AlgorithmType.Encrypt1)
                throw new NotSupportedException("A hash cannot be decrypted.");
            byte[] all = Convert.FromBase64String(text.Trim());
            using (var aes = Aes.Create())
            {
                aes.Key = CipherKey;
                byte[] iv = new byte[aes.BlockSize / 8];
                Array.Copy(all, iv, iv.Length);
                aes.IV = iv;
                using (var dec = aes.CreateDecryptor())
                {
                    byte[] plain = dec.TransformFinalBlock(all, iv.Length, all.Length - iv.Length);
                    return Encoding.UTF8.GetString(plain);
                }
            }
        }

        AlgorithmType Algorithm
        {
            get
            {
                if (!initialized) throw new InvalidOperationException("InitializeEngine must be called first.");
                return algorithm;
            }
        }

        static string Hex(byte[] hash)
        {
            var sb = new StringBuilder(hash.Length * 2);
            foreach (byte b in hash) sb.Append(b.ToString("x2"));
            return sb.ToString();
        }
    }
}
