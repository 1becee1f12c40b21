/*
 * Parses encoded certificate bytes into a BouncyCastle X509Certificate through one shared parser.
 * A null result from the parser is turned into an exception, so callers such as JsonSigner.Sign
 * never get null back.
 */
using System;
using System.Security.Cryptography.X509Certificates;
using Org.BouncyCastle.X509;

namespace CAdESSigner
{
    /// <summary>
    /// Certificate related utilities
    /// </summary>
    public static class CertUtils
    {
        #region Private Data

        /// <summary>
        /// Static and created once when the class is first used, so every call to
        /// ToBouncyCastleObject goes through this same parser instance.
        /// </summary>
        private static X509CertificateParser _x509CertificateParser = new X509CertificateParser();

        #endregion

        /// <summary>
        /// Certificate bytes to X509Certificate object (BouncyCastle one)
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        #region Helper methods

        public static Org.BouncyCastle.X509.X509Certificate ToBouncyCastleObject(byte[] data)
        {
            if (data == null)
                throw new ArgumentNullException("data");

            Org.BouncyCastle.X509.X509Certificate bcCert = _x509CertificateParser.ReadCertificate(data);

            // ReadCertificate returns null instead of throwing when the input holds no
            // certificate, for example an empty array.
            if (bcCert == null)
                throw new System.Security.Cryptography.CryptographicException("Cannot find the requested object.");

            return bcCert;
        }
        #endregion
    }
}
