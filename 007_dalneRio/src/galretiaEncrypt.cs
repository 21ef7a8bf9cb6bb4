/*
 * Encrypts and decrypts strings with AES, deriving the key from the class's key field and carrying
 * the IV inside the output. EncryptString produces Base64 of the IV followed by the ciphertext,
 * and DecryptString splits that layout apart again, so it only accepts strings made by
 * EncryptString with the same key field. Both methods return an empty string on failure and record
 * the exception message in MyErrors.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace dalneRio
{
    public class galretiaEncrypt
    {
        /// <summary>
        /// Both methods hash this value to get the AES key, so changing it makes earlier
        /// ciphertexts undecryptable.
        /// </summary>
        private string key = "ENCRYPTION_KEY_PLACEHOLDER";

        public string EncryptString(string plaintext)
        {
            try
            {
                // Null, empty and whitespace-only input all encrypt to "". DecryptString("") also
                // returns "", through its catch and with an error entry.
                if (String.IsNullOrWhiteSpace(plaintext))
                {
                    return "";
                }
                // Convert to binary first
                byte[] toEncryptArray = UTF8Encoding.UTF8.GetBytes(plaintext);

                // Prepare a 24 byte long key aray
                SHA512CryptoServiceProvider hash = new SHA512CryptoServiceProvider();
                // SHA-512 yields 64 bytes, and the first 24 become the key, which gives AES-192.
                byte[] keyArray = new byte[24];
                byte[] keyHash = hash.ComputeHash(UTF8Encoding.UTF8.GetBytes(this.key));
                Buffer.BlockCopy(keyHash, 0, keyArray, 0, 24);

                using (Aes aes = Aes.Create())
                {
                    if (aes == null)
                    {
                        throw new ArgumentException("Parameter must not be null.", nameof(aes));
                    }
                    // The IV is not set, so the IV this Aes instance generates is used, which is
                    // why it is stored at the front of the result.
                    aes.Key = keyArray;

                    using (ICryptoTransform crypt = aes.CreateEncryptor(aes.Key, aes.IV))
                    {
                        using (MemoryStream ms = new MemoryStream())
                        {
                            using (CryptoStream cs = new CryptoStream(ms, crypt, CryptoStreamMode.Write))
                            {
                                using (MemoryStream msi = new MemoryStream(toEncryptArray))
                                {
                                    msi.CopyTo(cs);
                                }
                            }

                            // Read after the CryptoStream's using block ends, because disposing it
                            // writes the final padded block. Example with the default CBC mode and
                            // PKCS7 padding: "hello" is 5 bytes, padded to 16, and with the
                            // 16-byte IV the result is 32 bytes, or 44 Base64 characters.
                            byte[] encryptedBytes = ms.ToArray();

                            //Result as byte array with the IV at the front
                            byte[] result = new byte[aes.IV.Length + encryptedBytes.Length];
                            Array.ConstrainedCopy(aes.IV, 0, result, 0, aes.IV.Length);
                            Array.ConstrainedCopy(encryptedBytes, 0, result, aes.IV.Length, encryptedBytes.Length);

                            //Convert and return base64 encoded string
                            return System.Convert.ToBase64String(result);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message + " in EncryptString");
                return "";
            }
        }

        /// <summary>
        /// Reverses EncryptString. A null, empty or non-Base64 string, data shorter than the IV, or
        /// a wrong key or altered bytes (usually caught by the padding check when the CryptoStream
        /// is disposed) all end in the catch and return "".
        /// </summary>
        public string DecryptString(string encryptedText)
        {
            try
            {
                // Read the full cyphertext from its base64 form
                byte[] encryptedData = System.Convert.FromBase64String(encryptedText);
                byte[] encryptedBinary = new byte[encryptedData.Length];
                SHA512CryptoServiceProvider hash = new SHA512CryptoServiceProvider();
                byte[] keyArray = new byte[24];
                byte[] keyHash = hash.ComputeHash(UTF8Encoding.UTF8.GetBytes(this.key));
                Buffer.BlockCopy(keyHash, 0, keyArray, 0, 24);

                using (Aes aes = Aes.Create())
                {
                    if (aes == null)
                    {
                        throw new ArgumentException("Parameter must not be null.", nameof(aes));
                    }
                    aes.Key = keyArray;

                    // Extract the IV from the front of the cyphertext
                    byte[] iv = new byte[aes.IV.Length];
                    // The ciphertext length is the decoded length minus the IV length, since
                    // encryptedBinary has the same length as encryptedData.
                    byte[] cipher = new byte[encryptedBinary.Length - iv.Length];
                    Array.ConstrainedCopy(encryptedData, 0, iv, 0, iv.Length);
                    Array.ConstrainedCopy(encryptedData, iv.Length, cipher, 0, cipher.Length);
                    aes.IV = iv;

                    using (ICryptoTransform decryptTransform
                           = aes.CreateDecryptor(aes.Key, aes.IV))
                    {
                        using (MemoryStream result = new MemoryStream())
                        {
                            using (CryptoStream cryptoStream
                                   = new CryptoStream(result,
                                                      decryptTransform, CryptoStreamMode.Write))
                            {
                                using (MemoryStream cipherStream = new MemoryStream(cipher))
                                {
                                    cipherStream.CopyTo(cryptoStream);
                                }
                            }

                            // result is read after the CryptoStream is disposed, so the final
                            // block has been decrypted and its padding removed.
                            return UTF8Encoding.UTF8.GetString(result.ToArray());
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message + " in DecryptString");
                return "";
            }
        }

        public List<string> MyErrors { get; set; }

        public int ctErrorCount
        {
            get
            {
                if (this.MyErrors == null)
                {
                    return 0;
                }
                return this.MyErrors.Count;
            }
        }
        protected void AddError(string ctmsg)
        {
            if (this.MyErrors == null)
            {
                this.MyErrors = new List<string>();
            }
            this.MyErrors.Add(ctmsg);
        }

      
    }
}
