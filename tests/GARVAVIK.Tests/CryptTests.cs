using System;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;
using Yahoo.Crypt;

namespace GARVAVIK.Tests
{
    // The login answers YahooClient sends as keys 6 and 96 (Encryptor.GetEncryptedStrings).
    public class CryptTests
    {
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

        [Fact]
        public void Answers_AreDeterministicYahoo64AndDependOnPasswordAndSeed()
        {
            string[] a = Encryptor.GetEncryptedStrings("pass word", "3-1+(5*2)%7");
            Assert.Equal(2, a.Length);
            Assert.Equal(a, Encryptor.GetEncryptedStrings("pass word", "3-1+(5*2)%7"));
            foreach (string s in a)
                Assert.Matches(new Regex("^[A-Za-z0-9._]{27}-$"), s);
            Assert.NotEqual(a[0], a[1]);

            string[] otherPass = Encryptor.GetEncryptedStrings("pass wort", "3-1+(5*2)%7");
            string[] otherSeed = Encryptor.GetEncryptedStrings("pass word", "3-1+(5*2)%8");
            for (int i = 0; i < 2; i++)
            {
                Assert.NotEqual(a[i], otherPass[i]);
                Assert.NotEqual(a[i], otherSeed[i]);
            }
        }
    }
}
