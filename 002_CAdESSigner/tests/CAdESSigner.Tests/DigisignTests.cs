/*
 * Tests the digisign.exe command-line signer and the JsonSigner library against a SoftHSM token
 * that TokenFixture builds once for the class. xUnit makes a new instance per test, so each test
 * gets its own GUID-named work folder inside the token folder, and its "*Signed.json" checks see
 * only its own output. The command-line tests launch digisign.exe under mono with a file, PIN, PK
 * credential and optional output folder, then check the printed status line and the written file.
 * Verifies re-checks each signature with .NET's own RSA, independent of the signer.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Text.RegularExpressions;
using WebApplication1.Cms;
using Xunit;

namespace CAdESSigner.Tests
{
    public class DigisignTests : IClassFixture<TokenFixture>
    {
        /// <summary>
        /// 22 characters: "PK:" and 19 digits; the refusal cases change its prefix (XX:) or length
        /// (PK:Trial) to get codes 96 and 95.
        /// </summary>
        private const string Key = "PK:1234567890123456789";
        private readonly TokenFixture _token;
        private readonly string _work;

        public DigisignTests(TokenFixture token)
        {
            _token = token;
            _work = Path.Combine(token.Folder, Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(_work);
        }

        private string Digisign(string arguments)
        {
            // The executable is taken from the test output folder and its path is quoted, because
            // the arguments travel as one string; only standard output comes back.
            return TokenFixture.Run("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "digisign.exe") + "\" " + arguments);
        }

        private string NewFile(string name, string content)
        {
            string file = Path.Combine(_work, name);
            File.WriteAllText(file, content);
            return file;
        }

        private static bool Verifies(string signedJson, string original)
        {
            // Base64 values contain no quotes, so "[^\"]+" captures the whole value; a missing key
            // gives an empty string.
            string signature = Regex.Match(signedJson, "\"startSignature\":\"([^\"]+)\"").Groups[1].Value;
            string certificate = Regex.Match(signedJson, "\"startCertificate\":\"([^\"]+)\"").Groups[1].Value;
            var cert = new X509Certificate2(Convert.FromBase64String(certificate));
            // The expected scheme is a PKCS#1 v1.5 signature over a SHA-1 DigestInfo whose digest
            // is SHA-1 of the SHA-256 of the UTF-8 text. The text passed in must therefore be
            // exactly what was signed.
            byte[] hash = SHA1.Create().ComputeHash(SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(original)));
            return ((RSA)cert.PublicKey.Key).VerifyHash(hash, Convert.FromBase64String(signature), HashAlgorithmName.SHA1, RSASignaturePadding.Pkcs1);
        }

        [Fact]
        public void Digisign_SignsJsonIntoTheFolder()
        {
            string json = "{\"order\":42,\"items\":[{\"sku\":\"A1\"}]}";
            // The file ends in "\n", but Verifies gets the JSON without it, so the signer must
            // hash the object text without that newline.
            string file = NewFile("order.json", json + "\n");
            string output = Path.Combine(_work, "out");
            Directory.CreateDirectory(output);

            Assert.StartsWith("00: Sign successfully", Digisign("\"" + file + "\" " + TokenFixture.Pin + " " + Key + " \"" + output + "\""));

            string signed = File.ReadAllText(Path.Combine(output, "orderSigned.json"));
            // The input's closing "}" is dropped and ",\n\"digSign\":" appended, so the original
            // text survives unchanged up to that point.
            Assert.StartsWith("{\"order\":42,\"items\":[{\"sku\":\"A1\"}],\n\"digSign\":", signed);
            Assert.Contains("\"signerVersion\":\"1.0\"", signed);
            Assert.True(Verifies(signed, json));
        }

        [Fact]
        public void Digisign_WritesBesideTheFileWithoutAFolder()
        {
            // No output-folder argument here, so the result must land next to the input as
            // aSigned.json.
            string file = NewFile("a.json", "{\"a\":1}");
            Assert.StartsWith("00:", Digisign("\"" + file + "\" " + TokenFixture.Pin + " " + Key));
            Assert.True(File.Exists(Path.Combine(_work, "aSigned.json")));
        }

        [Theory]
        [InlineData("", null, "Parameters invalid")]
        [InlineData("missing.json", TokenFixture.Pin + " " + Key, "99:")]
        [InlineData("{\"a\":1}", "", "98:")]
        [InlineData("{\"a\":1}", TokenFixture.Pin, "97:")]
        [InlineData("{\"a\":1}", TokenFixture.Pin + " XX:1234567890123456789", "96:")]
        [InlineData("{\"a\":1}", TokenFixture.Pin + " PK:Trial", "95 :Unauthorised PK")]
        [InlineData("{\"a\":1}", "0000 " + Key, "93:")]
        [InlineData("", TokenFixture.Pin + " " + Key, "92:")]
        [InlineData("{\"a\":1,\"digSign\":{\"startSignature\":\"x\"}}", TokenFixture.Pin + " " + Key, "91:")]
        [InlineData("[1,2]", TokenFixture.Pin + " " + Key, "90:")]
        public void Digisign_RefusesWithItsNumber(string content, string rest, string expected)
        {
            // A null rest means no arguments at all, which gives the usage answer "Parameters
            // invalid". Otherwise the quoted file path comes first. "missing.json" is never
            // written, so its path does not exist (99).
            string arguments = "";
            if (rest != null)
            {
                string file = content == "missing.json" ? Path.Combine(_work, content) : NewFile("in.json", content);
                arguments = "\"" + file + "\" " + rest;
            }
            // The expected text may be on any output line, not only the first.
            string[] lines = Digisign(arguments).Split('\n');
            Assert.Contains(lines, l => l.StartsWith(expected));
            // No refusal may leave a signed file behind.
            Assert.Empty(Directory.GetFiles(_work, "*Signed.json"));
        }

        [Fact]
        public void Library_SignsWithTheTokenCertificateAndKey()
        {
            // The fixture has already set SOFTHSM2_CONF, so LoadToken with the library path and
            // PIN finds the script-made token.
            using (JsonSigner signer = TokenHandle.LoadToken(TokenFixture.Library, TokenFixture.Pin))
            {
                Assert.NotNull(signer);
                byte[] raw = signer.GetSigningCertificate();
                var cert = new X509Certificate2(raw);
                // The certificate read from the token must be byte-identical to the cert.der the
                // script wrote.
                Assert.Equal(File.ReadAllBytes(Path.Combine(_token.Folder, "cert.der")), raw);
                // Converting to a BouncyCastle certificate and re-encoding must give the same DER
                // bytes.
                Assert.Equal(raw, CertUtils.ToBouncyCastleObject(raw).GetEncoded());
                // X509Certificate2.Thumbprint is upper-case hex. Lookup succeeds with the
                // lower-cased form and fails for 40 zeros, the length of a SHA-1 thumbprint.
                Assert.True(signer.IsCheckTokenContainCert(cert.Thumbprint.ToLower()));
                Assert.False(signer.IsCheckTokenContainCert(new string('0', 40)));
                Assert.NotNull(signer.GetPrivateKey(cert.Thumbprint));
                Assert.Null(signer.GetPrivateKey(new string('0', 40)));

                string signed = signer.Sign("{\"b\":2}");
                Assert.True(Verifies(signed, "{\"b\":2}"));
                byte[] signature = Convert.FromBase64String(Regex.Match(signed, "\"startSignature\":\"([^\"]+)\"").Groups[1].Value);
                byte[] hash = SHA1.Create().ComputeHash(SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("{\"b\":2}")));
                Assert.True(signer.CheckHashSignature(signature, cert, hash));
                // Flipping one bit of the expected hash must make the check fail.
                hash[0] ^= 1;
                Assert.False(signer.CheckHashSignature(signature, cert, hash));
                // Text that is not a JSON object yields null rather than an exception.
                Assert.Null(signer.Sign("no object"));
            }
            Assert.Throws<ArgumentNullException>(() => CertUtils.ToBouncyCastleObject(null));
        }
    }
}
