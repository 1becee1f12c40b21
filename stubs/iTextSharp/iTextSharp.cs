// Stand-in for iTextSharp 5 (not served here): the members that GalmeTix's SignWithThisCert calls, handed on to the
// served LGPL port iTextSharp.LGPLv2.Core, whose types share these names (hence C# and the extern alias "lgpl").
// The signature is a detached CMS made with the certificate's private key.
extern alias lgpl;

using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using Org.BouncyCastle.Security;
using L = lgpl::iTextSharp.text.pdf;

namespace iTextSharp.text
{
    public class Rectangle
    {
        internal readonly lgpl::iTextSharp.text.Rectangle Inner;

        public Rectangle(float llx, float lly, float urx, float ury)
        {
            Inner = new lgpl::iTextSharp.text.Rectangle(llx, lly, urx, ury);
        }
    }
}

namespace iTextSharp.text.pdf
{
    public class PdfReader
    {
        internal readonly L.PdfReader Inner;

        public PdfReader(string filename)
        {
            Inner = new L.PdfReader(filename);
        }

        public void Close()
        {
            Inner.Close();
        }
    }

    public class PdfStamper
    {
        public PdfSignatureAppearance SignatureAppearance { get; private set; }

        public static PdfStamper CreateSignature(PdfReader reader, Stream os, char pdfVersion)
        {
            L.PdfStamper stamper = L.PdfStamper.CreateSignature(reader.Inner, os, pdfVersion);
            return new PdfStamper { SignatureAppearance = new PdfSignatureAppearance(stamper.SignatureAppearance) };
        }
    }

    public class PdfSignatureAppearance
    {
        public const int CERTIFIED_NO_CHANGES_ALLOWED = 1;

        public enum RenderingMode
        {
            NAME_AND_DESCRIPTION
        }

        internal readonly L.PdfSignatureAppearance Inner;

        internal PdfSignatureAppearance(L.PdfSignatureAppearance inner)
        {
            Inner = inner;
            Inner.Acro6Layers = true; // as in iTextSharp 5: no layers for the validity mark
        }

        public string Reason { get { return Inner.Reason; } set { Inner.Reason = value; } }
        public string Location { get { return Inner.Location; } set { Inner.Location = value; } }
        public string Contact { get { return Inner.Contact; } set { Inner.Contact = value; } }
        public string SignatureCreator { get { return Inner.SignatureCreator; } set { Inner.SignatureCreator = value; } }
        public DateTime SignDate { get { return Inner.SignDate; } set { Inner.SignDate = value; } }
        public int CertificationLevel { get { return Inner.CertificationLevel; } set { Inner.CertificationLevel = value; } }

        public RenderingMode SignatureRenderingMode
        {
            // The assigned value is ignored and name-and-description rendering is always set;
            // iTextSharp 5 stores the given mode and also offers a getter.
            set { Inner.Render = L.PdfSignatureAppearance.SignatureRender.NameAndDescription; }
        }

        public void SetVisibleSignature(Rectangle pageRect, int page, string fieldName)
        {
            Inner.SetVisibleSignature(pageRect.Inner, page, fieldName);
        }
    }
}

namespace iTextSharp.text.pdf.security
{
    public enum CryptoStandard
    {
        CMS
    }

    public class X509Certificate2Signature
    {
        internal readonly X509Certificate2 Certificate;
        internal readonly string HashAlgorithm;

        public X509Certificate2Signature(X509Certificate2 certificate, string hashAlgorithm)
        {
            if (!certificate.HasPrivateKey) throw new ArgumentException("No private key.");
            Certificate = certificate;
            // iTextSharp 5 looks the name up in its own digest table. This stub only removes
            // hyphens, turning "SHA-256" into "SHA256" for HashAlgorithm.Create.
            HashAlgorithm = hashAlgorithm.Replace("-", "");
        }
    }

    public static class MakeSignature
    {
        /// <summary>
        /// Unlike iTextSharp 5, this stub ignores crlList, ocspClient, tsaClient and sigtype. No
        /// CRLs, OCSP responses or timestamp are embedded, and an estimatedSize of 0 becomes a flat
        /// 8192 bytes.
        /// </summary>
        public static void SignDetached(PdfSignatureAppearance sap, X509Certificate2Signature externalSignature, ICollection<Org.BouncyCastle.X509.X509Certificate> chain,
            object crlList, object ocspClient, object tsaClient, int estimatedSize, CryptoStandard sigtype)
        {
            if (estimatedSize == 0) estimatedSize = 8192;
            var certificates = new List<Org.BouncyCastle.X509.X509Certificate>(chain).ToArray();
            L.PdfSignatureAppearance appearance = sap.Inner;
            appearance.SetCrypto(null, certificates, null, null);

            var dic = new L.PdfSignature(L.PdfName.AdobePpklite, L.PdfName.AdbePkcs7Detached);
            dic.Reason = appearance.Reason;
            dic.Location = appearance.Location;
            dic.Contact = appearance.Contact;
            dic.Date = new L.PdfDate(appearance.SignDate);
            dic.Name = L.PdfPkcs7.GetSubjectFields(certificates[0]).GetField("CN");
            appearance.CryptoDictionary = dic;

            var exclusions = new lgpl::System.util.NullValueDictionary<L.PdfName, int>();
            exclusions[L.PdfName.Contents] = estimatedSize * 2 + 2;
            appearance.PreClose(exclusions);

            byte[] hash;
            using (var digest = System.Security.Cryptography.HashAlgorithm.Create(externalSignature.HashAlgorithm))
                hash = digest.ComputeHash(appearance.RangeStream);

            var key = DotNetUtilities.GetRsaKeyPair(externalSignature.Certificate.GetRSAPrivateKey()).Private;
            var pkcs7 = new L.PdfPkcs7(key, certificates, null, externalSignature.HashAlgorithm, false);
            byte[] attributes = pkcs7.GetAuthenticatedAttributeBytes(hash, null, null, lgpl::iTextSharp.text.pdf.security.CryptoStandard.Cms);
            pkcs7.Update(attributes, 0, attributes.Length);
            byte[] encoded = pkcs7.GetEncodedPkcs7(hash, null, null, null, lgpl::iTextSharp.text.pdf.security.CryptoStandard.Cms);
            if (encoded.Length > estimatedSize) throw new IOException("Not enough space for the signature");

            byte[] contents = new byte[estimatedSize];
            Array.Copy(encoded, contents, encoded.Length);
            var update = new L.PdfDictionary();
            update.Put(L.PdfName.Contents, new L.PdfString(contents).SetHexWriting(true));
            appearance.Close(update);
        }
    }
}
