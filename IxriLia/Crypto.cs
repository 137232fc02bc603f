/*
 * Encrypts a string into Base64 text, and decrypts it back, using a password. Each call derives
 * the key and IV from the password, a fixed salt and an iteration count, then picks Rijndael or
 * TripleDES by the algorithm flag. Decrypt recovers the text only when given the same algorithm,
 * password and iteration count that Encrypt used, because it repeats the same derivation in the
 * same order.
 */
using System;
using System.IO;
using System.Security;
using System.Runtime.InteropServices;
using System.Security.Cryptography;

namespace IxriLia
{
    /// <summary>
    /// The Crypto class defines all cryptography function for the data exchange suite of programs.
    /// </summary>
    [ComVisible(false)]
    class Crypto
    {
        public static string Encrypt(int algorithm, string sPassword, int nHashIteration, string sData) {
            // Counts below 1 are raised to 1, so 0 and -5 derive the same key as 1.
            if (nHashIteration < 1) {
                nHashIteration = 1;
            }

            // This salt must match Decrypt's byte for byte, or the derived key and IV differ.
            byte[] rgbSalt = new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00,
                                                   0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00};
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(sPassword, rgbSalt, "SHA512", nHashIteration);

            SymmetricAlgorithm sa = null;
            byte[] rgbKey = null;
            byte[] rgbIV = null;

            // A flag of 1 selects Rijndael with a 32-byte key and 16-byte IV; any other value,
            // such as 0 or 2, selects TripleDES with 24 and 8 bytes.
            if (algorithm == 1) {
                sa = new RijndaelManaged();
                // Successive GetBytes calls continue one derived stream, so the key must be taken
                // before the IV, as Decrypt does.
                rgbKey = pdb.GetBytes(32);
                rgbIV = pdb.GetBytes(16);
            }
            else {
                sa = new TripleDESCryptoServiceProvider();
                rgbKey = pdb.GetBytes(24);
                rgbIV = pdb.GetBytes(8);
            }

            ICryptoTransform ct = sa.CreateEncryptor(rgbKey, rgbIV);

            MemoryStream ms = new MemoryStream();
            CryptoStream cs = new CryptoStream(ms, ct, CryptoStreamMode.Write);
            // Encoding.Default depends on the machine's code page, so Decrypt must run with the
            // same one.
            byte[] byData = System.Text.Encoding.Default.GetBytes(sData);

            byte[] byResult = null;
            try {
                cs.Write(byData, 0, byData.Length);
                cs.FlushFinalBlock();
                byResult = ms.ToArray();
            }
            catch (Exception) {
                // A failed write leaves byResult null, and Convert.ToBase64String then throws
                // ArgumentNullException.
                byResult = null;
            }
            finally {
                cs.Close();
                ms.Close();
            }

            return Convert.ToBase64String(byResult);
        }

        public static string Decrypt(int algorithm, string sPassword, int nHashIteration, string sData) {
            if (nHashIteration < 1) {
                nHashIteration = 1;
            }

            byte[] rgbSalt = new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00,
                                                   0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00};
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(sPassword, rgbSalt, "SHA512", nHashIteration);

            SymmetricAlgorithm sa = null;
            byte[] rgbKey = null;
            byte[] rgbIV = null;

            if (algorithm == 1) {
                sa = new RijndaelManaged();
                rgbKey = pdb.GetBytes(32);
                rgbIV = pdb.GetBytes(16);
            }
            else {
                sa = new TripleDESCryptoServiceProvider();
                rgbKey = pdb.GetBytes(24);
                rgbIV = pdb.GetBytes(8);
            }

            ICryptoTransform ct = sa.CreateDecryptor(rgbKey, rgbIV);

            // Input that is not valid Base64 throws FormatException here.
            byte[] byData = Convert.FromBase64String(sData);
            MemoryStream ms = new MemoryStream(byData);
            CryptoStream cs = new CryptoStream(ms, ct, CryptoStreamMode.Read);

            // Padded ciphertext is never shorter than its plaintext, so this buffer can hold the
            // whole result.
            byte[] byResult = new byte[byData.Length];

            string sResult = null;
            try {
                int nResult = cs.Read(byResult, 0, byResult.Length);
                sResult = System.Text.Encoding.Default.GetString(byResult, 0, nResult);
            }
            finally {
                cs.Close();
                ms.Close();
            }

            return sResult;
        }
    }
}
