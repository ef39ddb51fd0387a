/*
 * Keeps an account file encrypted on disk with DES, using a key stored as a string under a
 * LocalMachine registry value. GenerateKey creates that key and writes it to the registry.
 * EncryptFile reads it back, turns the plain accountsConfig.xml in Program.PathApp into
 * accounts.acm, and then deletes the plain XML files. DecryptFile reads the same key and writes
 * accounts.acm back out as accounts.xml. Both methods return without doing anything when the
 * registry key or its value is missing, so GenerateKey has to run first. The stream fields are
 * shared across the class so the catch blocks can close whatever the try opened.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.IO;
using Microsoft.Win32;

namespace GARVAVIK.BaseModule
{
    #region Class EncryptDecrypt
    public class EncryptDecrypt
    {
        #region external library

        /// <summary>
        /// Binds RtlZeroMemory from kernel32 so GenerateKey can overwrite the pinned key string in
        /// place; Length is a byte count.
        /// </summary>
        [DllImport("KERNEL32.DLL", EntryPoint = "RtlZeroMemory")]
        public static extern bool ZeroMemory(IntPtr Destination, int Length);

        #endregion

        /// <summary>
        /// Holds the key string last read from the registry. ASCII-encoded, it is used as both the
        /// DES key and the IV, so it must come to exactly 8 bytes.
        /// </summary>
        private string strKey = null;
        private StreamWriter fsDecrypted;
        private FileStream fsEncrypted;
        private FileStream fsInput;
        private CryptoStream cryptostream;

        private FileStream fsread;
        private CryptoStream cryptostreamDecr;



        public EncryptDecrypt()
        {

        }

        #region Get key of encrypt or decrypt

        /// <summary>
        /// using in only create file account
        /// </summary>
        public void GenerateKey()
        {
            try
            {
                // The new provider holds a random 8-byte key, which becomes the 8-character string
                // sec. For example, a key byte 0xC4 becomes 0xC4 & 0x7F = 0x44, and 0x44 | 1 =
                // 0x45, the character 'E'.
                DESCryptoServiceProvider desCrypto = (DESCryptoServiceProvider)DESCryptoServiceProvider.Create();
                // DES skips the lowest (parity) bit of each key byte. Kept below 128, the other bits
                // pass ASCII unchanged, and the parity bit set keeps NUL out of the stored string.
                string sec = ASCIIEncoding.ASCII.GetString(Array.ConvertAll(desCrypto.Key, b => (byte)(b & 0x7F | 1)));
                // Pinning stops the garbage collector from moving the string, so the address
                // zeroed at the end is the one that held the characters.
                GCHandle gch = GCHandle.Alloc(sec, GCHandleType.Pinned);

                // The key is opened for writing and created if absent. Writing under LocalMachine
                // normally needs administrator rights, and a failure there is logged by the catch.
                RegistryKey regmachine = Registry.LocalMachine.OpenSubKey(@"Software\Install\KeyEncrypt", true);

                if (regmachine == null)
                {
                    regmachine = Registry.LocalMachine.CreateSubKey(@"Software\Install\KeyEncrypt");
                }

                // This overwrites any earlier key, so an accounts.acm written under the old key
                // cannot be read back with the stored one.
                regmachine.SetValue("Key", sec);

                regmachine.Close();

                // Runs after SetValue has stored the key. Strings are UTF-16, so the 8 characters
                // take 16 bytes.
                ZeroMemory(gch.AddrOfPinnedObject(), sec.Length * 2);
                gch.Free();
            }
            catch (Exception ex)
            {
                // On any failure the error is logged and no key is stored.
                Program.SaveExceptionError("GenerateKey", "EncryptDecrypt", ex.ToString());
            }
        }

        #endregion

        #region encrypt - decrypt data

        /// <summary>
        /// User to encrypt accountConfig.xml file to accounts.acm file
        /// </summary>
        public void EncryptFile()
        {
            try
            {
                RegistryKey regmachine = Registry.LocalMachine.OpenSubKey(@"Software\Install\KeyEncrypt");
                if (regmachine == null)
                    return;
                // GetValue returns null when the value is absent, which the next check turns into
                // an early return.
                strKey = (string)regmachine.GetValue("Key");

                if (strKey == null)
                    return;

                // With no plain file to encrypt, any existing accounts.acm is left untouched.
                if (!File.Exists(Program.PathApp + "\\accountsConfig.xml"))
                    return;
                //Open file input
                fsInput = new FileStream(Program.PathApp + "\\accountsConfig.xml", FileMode.Open, FileAccess.Read);
                if (File.Exists(Program.PathApp + "\\accounts.acm"))
                    File.Delete(Program.PathApp + "\\accounts.acm");

                //Create file output
                fsEncrypted = new FileStream(Program.PathApp + "\\accounts.acm", FileMode.Create, FileAccess.Write);
                DESCryptoServiceProvider DES = new DESCryptoServiceProvider();
                // The IV is the same 8 bytes as the key, so DecryptFile must set both fields the
                // same way.
                DES.Key = ASCIIEncoding.ASCII.GetBytes(strKey);
                DES.IV = ASCIIEncoding.ASCII.GetBytes(strKey);
                ICryptoTransform desencrypt = DES.CreateEncryptor();
                cryptostream = new CryptoStream(fsEncrypted, desencrypt, CryptoStreamMode.Write);

                // Reads the whole plain file into a single buffer and encrypts it in one write.
                byte[] bytearrayinput = new byte[fsInput.Length];
                fsInput.Read(bytearrayinput, 0, bytearrayinput.Length);
                cryptostream.Write(bytearrayinput, 0, bytearrayinput.Length);

                // Closing the crypto stream writes the final padded block before the file is
                // closed. For example, 20 input bytes become 24 bytes of ciphertext.
                cryptostream.Close();
                cryptostream.Dispose();
                fsInput.Close();
                fsInput.Dispose();
                fsEncrypted.Close();
                fsEncrypted.Dispose();

                // The plain copies are deleted only after the encrypted file is complete, so an
                // exception earlier leaves them in place.
                if (File.Exists(Program.PathApp + "\\accountsConfig.xml"))
                    File.Delete(Program.PathApp + "\\accountsConfig.xml");

                if (File.Exists(Program.PathApp + "\\accounts.xml"))
                    File.Delete(Program.PathApp + "\\accounts.xml");
            }
            catch (CryptographicException e)
            {

            }
            catch (ArgumentException e)
            {

            }
            catch (Exception e)
            {
                // Closes each stream the try had opened so that no file handle stays held.
                if (cryptostream != null)
                {
                    cryptostream.Close();
                    cryptostream.Dispose();
                }
                if (fsInput != null)
                {
                    fsInput.Close();
                    fsInput.Dispose();
                }
                if (fsEncrypted != null)
                {
                    fsEncrypted.Close();
                    fsEncrypted.Dispose();
                }
            }
        }

        /// <summary>
        /// Used to derypt account.acm file to accounts.xml
        /// </summary>
        public void DecryptFile()
        {
            try
            {
                RegistryKey regmachine = Registry.LocalMachine.OpenSubKey(@"Software\Install\KeyEncrypt");
                if (regmachine == null)
                    return;
                strKey = (string)regmachine.GetValue("Key");
                if (strKey == null)
                    return;
                //Create Instane of DES Protoder
                DESCryptoServiceProvider DES = new DESCryptoServiceProvider();
                //Setting the Key and the IV(InitializationVector)
                DES.Key = ASCIIEncoding.ASCII.GetBytes(strKey);
                // Must match EncryptFile's key and IV, or the final block fails its padding check.
                DES.IV = ASCIIEncoding.ASCII.GetBytes(strKey);

                if (!File.Exists(Program.PathApp + "\\accounts.acm"))
                    return;

                //Open the file which to be Decrypted.
                fsread = new FileStream(Program.PathApp + "\\accounts.acm", FileMode.Open, FileAccess.Read);
                ICryptoTransform desencrypt = DES.CreateDecryptor();

                //Create a CryptoStream
                cryptostreamDecr = new CryptoStream(fsread, desencrypt, CryptoStreamMode.Read);


                //Declaring the Streamwriter
                fsDecrypted = new StreamWriter(Program.PathApp + "\\accounts.xml");

                // Decrypts the whole file into one string through a StreamReader and writes it
                // out. A wrong key or a damaged file usually raises a CryptographicException here
                // when the last block is read.
                fsDecrypted.Write(new StreamReader(cryptostreamDecr).ReadToEnd());
                fsDecrypted.Flush();
                fsDecrypted.Close();
                fsDecrypted.Dispose();
                fsread.Close();
                fsread.Dispose();
                cryptostreamDecr.Clear();
                cryptostreamDecr.Close();
                cryptostreamDecr.Dispose();

            }
            catch (CryptographicException e)
            {
                // When decryption fails, all three account files are deleted, so the unreadable
                // accounts.acm is not tried again.
                fsDecrypted.Close();
                fsDecrypted.Dispose();
                fsread.Close();
                fsread.Dispose();
                // The crypto stream is not closed here: closing it transforms the final block
                // again and throws this same exception; its file is closed above.

                if (File.Exists(Program.PathApp + "\\accountsConfig.xml"))
                    File.Delete(Program.PathApp + "\\accountsConfig.xml");

                if (File.Exists(Program.PathApp + "\\accounts.acm"))
                    File.Delete(Program.PathApp + "\\accounts.acm");

                if (File.Exists(Program.PathApp + "\\accounts.xml"))
                    File.Delete(Program.PathApp + "\\accounts.xml");
            }
            catch (ArgumentException e)
            {

            }
            catch (Exception e)
            {
                // Closes each stream that was opened before the failure.
                if (fsDecrypted != null)
                {
                    fsDecrypted.Close();
                    fsDecrypted.Dispose();
                }
                if (fsread != null)
                {
                    fsread.Close();
                    fsread.Dispose();
                }
                if (cryptostreamDecr != null)
                {
                    // Unread, the stream has no final block to transform and Clear throws; its file
                    // is closed above.
                    try { cryptostreamDecr.Clear(); } catch (CryptographicException) { }
                    cryptostreamDecr.Close();
                    cryptostreamDecr.Dispose();
                }
            }
        }

        #endregion

    }
    #endregion
}
