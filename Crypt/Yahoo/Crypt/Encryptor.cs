using System;
using System.Text;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;

namespace Yahoo.Crypt
{
	public class Encryptor
	{
        private static String MAGIC = "$1$";
        private static byte[] ITOA64 = GetBytes("./0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"); 
        private static HashAlgorithm md5;
        static Encryptor()
        {
            md5 = HashAlgorithm.Create("MD5");
        }
        private static byte[] GetBytes(String text)
        {
            int i;
            byte[] ret = new byte[text.Length];

            for (i=0; i<text.Length;++i)
                ret[i] = (byte)text[i];

            return ret;
        }

        /// <summary>
        /// The two login answers for the server's challenge seed: [0] (key 6) comes from the MD5 of
        /// the password, [1] (key 96) from its MD5 crypt salted with the seed; each is hashed with the
        /// seed by YahooSHA1 and written in Yahoo64.
        /// </summary>
        public static String[] GetEncryptedStrings(String password, String seed)
        {
            String passwordHash = Encoding.ASCII.GetString(Yahoo64(Md5(GetBytes(password))));
            String cryptHash = MD5Crypt(password, seed);
            return new String[] { Answer(seed, passwordHash), Answer(seed, cryptHash) };
        }

        private static String Answer(String seed, String hash)
        {
            YahooSHA1 sha1 = new YahooSHA1();
            sha1.Update(GetBytes(seed));
            sha1.Update(GetBytes(hash));
            return Encoding.ASCII.GetString(Yahoo64(sha1.Final()));
        }

        private static byte[] Md5(params byte[][] parts)
        {
            int length = 0;
            foreach (byte[] part in parts)
                length += part.Length;
            byte[] all = new byte[length];
            length = 0;
            foreach (byte[] part in parts)
            {
                part.CopyTo(all, length);
                length += part.Length;
            }
            lock (md5)
                return md5.ComputeHash(all);
        }

        /// <summary>
        /// MD5 crypt: "$1$" + salt (at most 8 characters, up to any '$') + "$" + 22 ITOA64 characters.
        /// </summary>
        private static String MD5Crypt(String password, String salt)
        {
            int end = salt.IndexOf('$');
            if (end >= 0)
                salt = salt.Substring(0, end);
            if (salt.Length > 8)
                salt = salt.Substring(0, 8);
            byte[] pw = GetBytes(password), sl = GetBytes(salt), magic = GetBytes(MAGIC);

            byte[] alternate = Md5(pw, sl, pw);
            System.IO.MemoryStream ctx = new System.IO.MemoryStream();
            ctx.Write(pw, 0, pw.Length);
            ctx.Write(magic, 0, magic.Length);
            ctx.Write(sl, 0, sl.Length);
            for (int left = pw.Length; left > 0; left -= 16)
                ctx.Write(alternate, 0, Math.Min(16, left));
            for (int i = pw.Length; i != 0; i >>= 1)
                ctx.WriteByte((i & 1) != 0 ? (byte)0 : (pw.Length > 0 ? pw[0] : (byte)0));
            byte[] final = Md5(ctx.ToArray());

            byte[] none = new byte[0];
            for (int i = 0; i < 1000; i++)
                final = Md5((i & 1) != 0 ? pw : final, i % 3 != 0 ? sl : none, i % 7 != 0 ? pw : none, (i & 1) != 0 ? final : pw);

            StringBuilder sb = new StringBuilder(MAGIC + salt + "$");
            To64(sb, (final[0] << 16) | (final[6] << 8) | final[12], 4);
            To64(sb, (final[1] << 16) | (final[7] << 8) | final[13], 4);
            To64(sb, (final[2] << 16) | (final[8] << 8) | final[14], 4);
            To64(sb, (final[3] << 16) | (final[9] << 8) | final[15], 4);
            To64(sb, (final[4] << 16) | (final[10] << 8) | final[5], 4);
            To64(sb, final[11], 2);
            return sb.ToString();
        }

        private static byte[] Yahoo64(byte[] buffer)
        {
            // Maps standard Base64 characters to another alphabet; each Replace sees the previous
            // one's output, so order matters.
            StringBuilder modArray = new StringBuilder(Convert.ToBase64String(buffer));
            modArray.Replace('/','_');
            modArray.Replace('-','/');
            modArray.Replace('+','.');
            modArray.Replace('=','-');
            return GetBytes(modArray.ToString());
        }

        /// <summary>
        /// Appends nCount characters, six low bits of n at a time; nCount of zero or less appends
        /// nothing.
        /// </summary>
        private static void To64(StringBuilder sb, int n, int nCount)
        {
            if(--nCount>=0)
            {
                uint nLeft = (uint)(nCount+1);
                do
                {
                    sb.Append((char)ITOA64[n & 0x3f]);
                    n >>=6;
                }
                while(--nLeft>0);
            }
        }
	}
}
