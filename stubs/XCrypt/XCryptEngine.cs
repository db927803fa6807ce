// Stand-in for the XCrypt library's XCryptEngine, not the vendor's code. Written from the calls in
// VbLibrary (FoundationConnstr, ConfigManager): InitializeEngine(AlgorithmType), Encrypt(string),
// Decrypt(string). It encrypts for real with System.Security.Cryptography. The key and IV are derived
// from a fixed pass phrase, so the same text always gives the same cipher text, as LoginSql needs
// when it compares an encrypted password with the one stored in SOFTUSER. Cipher text is Base64, so
// it can sit inside an XML element (ConfigManager puts it there as InnerXml).
//
// VbLibrary names the type both as XCrypt.XCryptEngine (resolved inside the VbLibrary root
// namespace) and as VbLibrary.XCrypt.XCryptEngine, so it lives in namespace VbLibrary.XCrypt.
using System;
using System.Security.Cryptography;
using System.Text;

namespace VbLibrary.XCrypt
{
    public class XCryptEngine
    {
        public enum AlgorithmType
        {
            Descrypt = 1,
            TripleDES,
            AES_256_RFC2898
        }

        private const string PassPhrase = "XCrypt stand-in for VbLibrary";
        private static readonly byte[] Salt = Encoding.ASCII.GetBytes("XCryptSalt.2016");
        private const int Iterations = 1000;

        private AlgorithmType _algorithm; // 0 until InitializeEngine

        public void InitializeEngine(AlgorithmType algorithm)
        {
            _algorithm = algorithm;
        }

        public string Encrypt(string text)
        {
            if (text == null) throw new ArgumentNullException("text");
            using (SymmetricAlgorithm alg = CreateAlgorithm())
            using (ICryptoTransform t = alg.CreateEncryptor())
            {
                byte[] plain = Encoding.UTF8.GetBytes(text);
                return Convert.ToBase64String(t.TransformFinalBlock(plain, 0, plain.Length));
            }
        }

        public string Decrypt(string cipherText)
        {
            if (cipherText == null) throw new ArgumentNullException("cipherText");
            using (SymmetricAlgorithm alg = CreateAlgorithm())
            using (ICryptoTransform t = alg.CreateDecryptor())
            {
                byte[] cipher = Convert.FromBase64String(cipherText.Trim());
                return Encoding.UTF8.GetString(t.TransformFinalBlock(cipher, 0, cipher.Length));
            }
        }

        private SymmetricAlgorithm CreateAlgorithm()
        {
            SymmetricAlgorithm alg;
            switch (_algorithm)
            {
                case AlgorithmType.AES_256_RFC2898:
                    alg = Aes.Create();
                    alg.KeySize = 256;
                    break;
                case AlgorithmType.TripleDES:
                    alg = TripleDES.Create();
                    break;
                case AlgorithmType.Descrypt:
                    alg = DES.Create();
                    break;
                default:
                    throw new InvalidOperationException("XCryptEngine: call InitializeEngine first.");
            }
            alg.Mode = CipherMode.CBC;
            alg.Padding = PaddingMode.PKCS7;
            using (Rfc2898DeriveBytes kdf = new Rfc2898DeriveBytes(PassPhrase + "/" + _algorithm, Salt, Iterations))
            {
                alg.Key = kdf.GetBytes(alg.KeySize / 8);
                alg.IV = kdf.GetBytes(alg.BlockSize / 8);
            }
            return alg;
        }
    }
}
