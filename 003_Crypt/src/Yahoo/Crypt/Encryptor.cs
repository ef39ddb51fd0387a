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
