// Stand-in for digisignXML.exe, a signer of its own whose source is not in these files. It takes digisign's
// arguments and checks (file pin PK:<19 characters> [folder]), logs in to the token through CAdESSigner's
// TokenHandle, and signs the XML with an enveloped XML signature made with the token's key and certificate,
// written as <name>Signed<ext> into the folder or beside the file.
using System;
using System.Configuration;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Xml;
using CAdESSigner;
using Net.Pkcs11Interop.Common;
using Net.Pkcs11Interop.HighLevelAPI;
using WebApplication1.Cms;

namespace DigisignXML
{
    class Program
    {
        static void Main(string[] args)
        {
            try
            {
                if (args == null || args.Length == 0)
                {
                    Console.WriteLine("Parameters invalid");
                    Console.WriteLine("Please use command line: digisignXML.exe filePath pin");
                    return;
                }
                string filePath = args[0];
                if (string.IsNullOrEmpty(filePath) || !File.Exists(filePath)) { Console.WriteLine("99: File not found"); return; }
                string pin = args.Length > 1 ? args[1] : null;
                if (string.IsNullOrEmpty(pin)) { Console.WriteLine("98: Please input smartcard user pin"); return; }
                string credentials = args.Length > 2 ? args[2] : null;
                if (string.IsNullOrEmpty(credentials)) { Console.WriteLine("97: invalid credentials"); return; }
                if (!credentials.StartsWith("PK:")) { Console.WriteLine("96: Invalid PK Credentials"); return; }
                if (credentials.Length != 22) { Console.WriteLine("95 :Unauthorised PK"); return; }
                string savedPath = args.Length > 3 && args[3] != "" ? args[3] : Path.GetDirectoryName(filePath);
                string library = ConfigurationManager.AppSettings["PKCS11_LIBRARY"];
                if (string.IsNullOrEmpty(library)) { Console.WriteLine("94: Please config pkcs#11 driver in app.config"); return; }

                JsonSigner token = TokenHandle.LoadToken(library, pin);
                if (token == null) { Console.WriteLine("93: Not found usb token"); return; }

                var document = new XmlDocument { PreserveWhitespace = true };
                document.Load(filePath);
                if (document.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl).Count > 0) { Console.WriteLine("91: Input file is already signed"); return; }

                var certificate = new X509Certificate2(token.GetSigningCertificate());
                var signedXml = new SignedXml(document) { SigningKey = new TokenRsa(library, certificate, token.GetPrivateKey(certificate.Thumbprint)) };
                signedXml.SignedInfo.SignatureMethod = SignedXml.XmlDsigRSASHA256Url;
                var reference = new Reference("") { DigestMethod = SignedXml.XmlDsigSHA256Url };
                reference.AddTransform(new XmlDsigEnvelopedSignatureTransform());
                signedXml.AddReference(reference);
                signedXml.KeyInfo = new KeyInfo();
                signedXml.KeyInfo.AddClause(new KeyInfoX509Data(certificate));
                signedXml.ComputeSignature();
                if (!signedXml.CheckSignature(certificate, true)) { Console.WriteLine("90: sign failed"); return; }
                document.DocumentElement.AppendChild(document.ImportNode(signedXml.GetXml(), true));

                document.Save(Path.Combine(savedPath, Path.GetFileNameWithoutExtension(filePath) + "Signed" + Path.GetExtension(filePath)));
                Console.WriteLine("00: Sign successfully");
            }
            catch (Exception e)
            {
                Console.WriteLine("80: " + e);
            }
        }
    }

    /// <summary>An RSA key whose private operation is done on the token; TokenHandle has logged the application in.</summary>
    class TokenRsa : RSA
    {
        private readonly ISlot _slot;
        private readonly RSA _public;
        private readonly IObjectHandle _key;

        public TokenRsa(string library, X509Certificate2 certificate, IObjectHandle key)
        {
            var factories = new Pkcs11InteropFactories();
            IPkcs11Library pkcs11 = factories.Pkcs11LibraryFactory.LoadPkcs11Library(factories, library, AppType.MultiThreaded);
            _slot = pkcs11.GetSlotList(SlotsType.WithTokenPresent)[0];
            _public = certificate.GetRSAPublicKey();
            KeySizeValue = _public.KeySize;
            LegalKeySizesValue = _public.LegalKeySizes;
            _key = key;
        }

        // Mono's PKCS#1 formatter pads the DigestInfo itself and asks for the raw private-key operation.
        public override byte[] DecryptValue(byte[] rgb)
        {
            using (ISession session = _slot.OpenSession(SessionType.ReadOnly))
            using (IMechanism mechanism = session.Factories.MechanismFactory.Create(CKM.CKM_RSA_X_509))
                return session.Sign(mechanism, _key, rgb);
        }

        public override RSAParameters ExportParameters(bool includePrivateParameters)
        {
            if (includePrivateParameters) throw new CryptographicException("The private key stays on the token");
            return _public.ExportParameters(false);
        }

        public override void ImportParameters(RSAParameters parameters) { throw new NotSupportedException(); }
        public override byte[] EncryptValue(byte[] rgb) { throw new NotSupportedException(); }
    }
}
