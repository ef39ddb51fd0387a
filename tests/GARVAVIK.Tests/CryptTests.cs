/*
 * Checks Encryptor.GetEncryptedStrings against answers rebuilt with .NET's MD5 and SHA1. Each
 * answer is the SHA1 of the seed followed by a text: the Yahoo64 of the password's MD5 for the
 * first, the password's MD5-crypt string for the second.
 */
using System;
using System.Security.Cryptography;
using System.Text;
using Xunit;
using Yahoo.Crypt;

namespace GARVAVIK.Tests
{
    // The login answers YahooClient sends as keys 6 and 96 (Encryptor.GetEncryptedStrings).
    public class CryptTests
    {
        /// <summary>
        /// Base64 with / changed to _, + to . and = padding to -. For example, 16 MD5 bytes give 24
        /// characters ending in --.
        /// </summary>
        static string Yahoo64(byte[] b) =>
            Convert.ToBase64String(b).Replace('/', '_').Replace('+', '.').Replace('=', '-');

        static string Sha1Answer(string seed, string hash) =>
            Yahoo64(SHA1.Create().ComputeHash(Encoding.ASCII.GetBytes(seed + hash)));

        [Fact]
        public void Answers_MatchReferenceHashesOfPasswordAndMd5Crypt()
        {
            string[] answers = Encryptor.GetEncryptedStrings("secret", "abcdefgh");

            string md5 = Yahoo64(MD5.Create().ComputeHash(Encoding.ASCII.GetBytes("secret")));
            Assert.Equal(Sha1Answer("abcdefgh", md5), answers[0]);
            // "$1$abcdefgh$cHJi5PXp/ki/ktXzqlk6I1" is `openssl passwd -1 -salt abcdefgh secret`.
            Assert.Equal(Sha1Answer("abcdefgh", "$1$abcdefgh$cHJi5PXp/ki/ktXzqlk6I1"), answers[1]);
        }
    }
}
