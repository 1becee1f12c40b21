/*
 * Signs a JSON text with an RSA key held on a PKCS#11 token and inserts the signature and signer
 * certificate as a "digSign" member before the text's last closing brace. The constructor takes a
 * slot and an already logged-in session. The lookup methods search for objects through that
 * session and open short-lived read-only sessions on the same slot to read attributes or to sign.
 * Sign drives the flow: read the first X.509 certificate, hash the data, wrap the hash in a
 * DigestInfo, find the private key linked to the certificate, sign on the token, verify, then
 * splice the result into the text. Dispose logs out and closes the shared session.
 */
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Digests;
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Text;
using System.Security.Cryptography.X509Certificates;
using Net.Pkcs11Interop.HighLevelAPI;
using Net.Pkcs11Interop.Common;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.X509;

namespace CAdESSigner
{
    /// <summary>
    /// CMS of json doccument
    /// </summary>
    public class JsonSigner : IDisposable
    {



        /// <summary>
        /// Disposed flag
        /// </summary>
        private bool _disposed = false;

        /// <summary>
        /// slot
        /// </summary>
        private ISlot _slot = null;

        /// <summary>
        ///pkcs11 session
        /// </summary>
        private ISession _session = null;


        #region Pkcs11

        /// <summary>
        /// Inits the signer.
        /// </summary>
        /// <param name="slot">The slot.</param>
        /// <param name="session">The session.</param>
        public JsonSigner(ISlot slot, ISession session)
        {

            // The session is expected to be logged in already, as TokenHandle.LoadToken leaves it;
            // Dispose later logs it out and disposes it, so the signer owns it from here on.
            _slot = slot;
            _session = session;

        }





        /// <summary>
        /// Get certificate with it byte
        /// </summary>
        /// <returns></returns>
        public byte[] GetSigningCertificate()
        {
            if (_disposed) throw new ObjectDisposedException(GetType().FullName);

            using (ISession session = _slot.OpenSession(SessionType.ReadOnly))
            {
                List<IObjectAttribute> objectAttributes = new List<IObjectAttribute>();
                objectAttributes.Add(_session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CLASS, CKO.CKO_CERTIFICATE));
                objectAttributes.Add(_session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CERTIFICATE_TYPE, CKC.CKC_X_509));

                // The search matches every X.509 certificate object on the token; with no match,
                // foundObjects[0] below throws ArgumentOutOfRangeException, and with several, the
                // first one returned is used.
                List<IObjectHandle> foundObjects = _session.FindAllObjects(objectAttributes);

                // Both CKA_ID and CKA_VALUE are read, but only index 1 is used, which holds the
                // DER-encoded certificate value.
                IObjectAttribute attr = session.GetAttributeValue(foundObjects[0], (new List<CKA>(new CKA[] {
                    CKA.CKA_ID,
                    CKA.CKA_VALUE
                         })))[1];

                byte[] x509byte = attr.GetValueAsByteArray();

                // Loading the bytes into X509Certificate2 parses them, so a malformed value fails
                // here before RawData hands back the encoded certificate.
                X509Certificate2 x509 = new X509Certificate2(x509byte);

                return x509.RawData;
            }

        }

        /// <summary>
        /// Looks for the token certificate whose thumbprint equals certThumbprint, ignoring case,
        /// and returns the handle of the RSA private key that shares that certificate's CKA_ID;
        /// returns null when no certificate matches.
        /// </summary>
        public IObjectHandle GetPrivateKey(string certThumbprint)
        {
            if (_disposed) throw new ObjectDisposedException(GetType().FullName);

            using (ISession session = _slot.OpenSession(SessionType.ReadOnly))
            {
                List<IObjectAttribute> objectAttributes = new List<IObjectAttribute>();
                objectAttributes.Add(_session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CLASS, CKO.CKO_CERTIFICATE));
                objectAttributes.Add(_session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CERTIFICATE_TYPE, CKC.CKC_X_509));

                List<IObjectHandle> foundObjects = _session.FindAllObjects(objectAttributes);

                foreach (IObjectHandle obj in foundObjects)
                {
                    IObjectAttribute attr = session.GetAttributeValue(obj, (new List<CKA>(new CKA[] {
                    CKA.CKA_ID,
                    CKA.CKA_VALUE
                         })))[1];

                    byte[] x509byte = attr.GetValueAsByteArray();

                    X509Certificate2 x509 = new X509Certificate2(x509byte);

                    // Thumbprint is a hex string, so both sides are lowered before comparing; this
                    // lets "ab12…" match "AB12…".
                    if (certThumbprint.ToLower().Equals(x509.Thumbprint.ToLower()))
                    {
                        List<CKA> attributes = new List<CKA>();
                        attributes.Add(CKA.CKA_ID);
                        attributes.Add(CKA.CKA_VALUE);

                        // In PKCS#11, a certificate and its key pair are linked by an equal
                        // CKA_ID; index 0 of the result holds that id.
                        List<IObjectAttribute> attributeValues = _session.GetAttributeValue(obj, attributes);

                        byte[] ckaIdValue = attributeValues[0].GetValueAsByteArray();

                        // FindPrivateKey throws ObjectNotFoundException when the id matches zero
                        // keys or more than one, so a match here yields exactly one handle or an
                        // exception.
                        return FindPrivateKey(ckaIdValue);

                    }

                }
            }
            return null;
        }
        /// <summary>
        /// Returns true as soon as a token certificate with the given thumbprint is found, and
        /// false after every certificate has been checked without a match.
        /// </summary>
        public bool IsCheckTokenContainCert(string certThumbprint)
        {
            if (_disposed) throw new ObjectDisposedException(GetType().FullName);

            using (ISession session = _slot.OpenSession(SessionType.ReadOnly))
            {
                List<IObjectAttribute> objectAttributes = new List<IObjectAttribute>();
                objectAttributes.Add(_session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CLASS, CKO.CKO_CERTIFICATE));
                objectAttributes.Add(_session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CERTIFICATE_TYPE, CKC.CKC_X_509));

                List<IObjectHandle> foundObjects = _session.FindAllObjects(objectAttributes);

                foreach (IObjectHandle obj in foundObjects)
                {
                    IObjectAttribute attr = session.GetAttributeValue(obj, (new List<CKA>(new CKA[] {
                    CKA.CKA_ID,
                    CKA.CKA_VALUE
                         })))[1];

                    byte[] x509byte = attr.GetValueAsByteArray();

                    X509Certificate2 x509 = new X509Certificate2(x509byte);

                    if (certThumbprint.ToLower().Equals(x509.Thumbprint.ToLower()))
                    {
                        List<CKA> attributes = new List<CKA>();
                        attributes.Add(CKA.CKA_ID);
                        attributes.Add(CKA.CKA_VALUE);

                        List<IObjectAttribute> attributeValues = _session.GetAttributeValue(foundObjects[0], attributes);

                        return true;

                    }

                }
            }
            return false;
        }
        /// <summary>
        /// Returns the JSON text with the signature block added, or null when the token gives no
        /// signature, the signature fails verification, or the text has no '}'; token errors
        /// surface as exceptions.
        /// </summary>
        public string Sign(string data)
        {
            if (_disposed) throw new ObjectDisposedException(GetType().FullName);
            if (_session == null) throw new Exception("Can not open session");
            // Get certificate
            byte[] cert = GetSigningCertificate();
            Org.BouncyCastle.X509.X509Certificate signerCertificate = CertUtils.ToBouncyCastleObject(cert);

            // Build certificate chain
            List<Org.BouncyCastle.X509.X509Certificate> certificateChain = new List<Org.BouncyCastle.X509.X509Certificate>();
            certificateChain.Add(signerCertificate);

            // Get cert info
            X509Certificate2 signerCertificateCopy = new X509Certificate2(cert);
            IDigest hashFunction = GetHashGenerator(HashAlgorithm.SHA1);

            // The data is hashed twice: SHA-256 over its UTF-8 bytes gives 32 bytes, then SHA-1
            // over those 32 bytes gives the 20-byte contentHash, which is what gets signed and
            // labelled SHA-1.
            byte[] hashbyte = ComputeDigest(GetHashGenerator(HashAlgorithm.SHA256), Encoding.UTF8.GetBytes(data));

            byte[] contentHash = ComputeDigest(hashFunction, hashbyte);
            string hashAlgorithmOid = GetHashOid(HashAlgorithm.SHA1);

            // CKM_RSA_PKCS only applies PKCS#1 v1.5 padding to the bytes it receives, so the hash
            // must already be wrapped in a DER DigestInfo that names its algorithm.
            byte[] digestInfo = CreateDigestInfo(contentHash, hashAlgorithmOid);

            byte[] s = null;

            // Looking the key up by this certificate's thumbprint ties the signing key to the
            // certificate embedded in the output.
            IObjectHandle privateKey = GetPrivateKey(signerCertificateCopy.Thumbprint);

            // Private-key operations need a logged-in user; a PKCS#11 login made on _session
            // applies to every session the application opens on that token, including this one.
            using (ISession session = _slot.OpenSession(SessionType.ReadOnly))
            {
                using (IMechanism mechanism = session.Factories.MechanismFactory.Create(CKM.CKM_RSA_PKCS))
                {
                    s = session.Sign(mechanism, privateKey, digestInfo);
                }
            }
            if (s == null)
            {
                Console.WriteLine("Signing failed");
                return null;
            }

            // Verifying right away with the certificate's public key makes sure the signature
            // matches the embedded certificate before any output is produced.
            bool res = CheckHashSignature(s, signerCertificateCopy, contentHash);

            if (!res)
            {
                Console.WriteLine("Sign hash failed");
                return null;

            }

            string digsig = Convert.ToBase64String(s);
            // The fragment is built as raw text with no JSON escaping; base64 output contains no
            // quotes or backslashes, so the values need none.
            digsig = "\"digSign\":\n{\n\"startSignature\":\"" + digsig + "\",";

            string certificate = Convert.ToBase64String(cert);
            certificate = "\n\"startCertificate\":\"" + certificate + "\",";

            string signerVersion = "\n\"signerVersion\":\"1.0\"\n}";
            string finalDigsig = null;
            // Only the presence of '}' is checked; the text is not parsed as JSON.
            if (data.Contains("}"))
            {

                int lastBrace = data.LastIndexOf("}");
                // Everything from the last '}' onward is replaced by the new block plus a closing
                // brace. A comma goes in unless the opening brace comes directly before: {"a":1}
                // becomes {"a":1,\n"digSign":…\n} while {} becomes {\n"digSign":…\n}.
                finalDigsig = data.Substring(0, lastBrace) + (data.Substring(0, lastBrace).TrimEnd().EndsWith("{") ? "\n" : ",\n") + digsig + certificate + signerVersion + "\n}";
            }
            else
            {
                Console.WriteLine("Invalid JSON file selection");
                return null;
            }


            return finalDigsig;

        }

        /// <summary>
        /// Verifies the signature of the hash with the certificate's public key
        /// </summary>
        /// <param name="signBytes"></param>
        /// <param name="cert"></param>
        /// <param name="hash"></param>
        /// <returns></returns>
        public bool CheckHashSignature(byte[] signBytes, X509Certificate2 cert, byte[] hash)
        {
            try
            {
                // The cast expects the certificate's public key to be an RSACryptoServiceProvider;
                // any other key type throws here and the catch turns that into false.
                RSACryptoServiceProvider csp = (RSACryptoServiceProvider)cert.PublicKey.Key;
                // Checks a PKCS#1 v1.5 signature over the given hash labelled with the SHA-1 OID,
                // which matches the DigestInfo that Sign builds before signing.
                return csp.VerifyHash(hash, CryptoConfig.MapNameToOID("SHA1"), signBytes);
            }
            catch (Exception)
            {
                return false;
            }
        }

        #endregion



        #region .NET Cryptography

        /// <summary>
        /// Finds private key on the card.
        /// </summary>
        /// <param name="ckaId">CKA_ID of private key</param>
        /// <returns>Handle of the private key</returns>
        private IObjectHandle FindPrivateKey(byte[] ckaId)
        {
            if (_disposed) throw new ObjectDisposedException(GetType().FullName);

            // Only null is rejected; an empty id still goes into the search and normally ends in
            // the not-found exception.
            if (ckaId == null)
                throw new ArgumentException("Private key label and/or id has to be specified");

            using (ISession session = _slot.OpenSession(SessionType.ReadOnly))
            {
                List<IObjectAttribute> objectAttributes = new List<IObjectAttribute>();
                objectAttributes.Add(_session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CLASS, CKO.CKO_PRIVATE_KEY));
                objectAttributes.Add(_session.Factories.ObjectAttributeFactory.Create(CKA.CKA_KEY_TYPE, CKK.CKK_RSA));
                objectAttributes.Add(_session.Factories.ObjectAttributeFactory.Create(CKA.CKA_ID, ckaId));

                // The search needs the object class, the RSA key type and an exact CKA_ID match,
                // all at once.
                List<IObjectHandle> foundObjects = _session.FindAllObjects(objectAttributes);

                // Both zero matches and several matches are errors, so the caller never has to
                // choose between keys.
                if (foundObjects.Count < 1)
                    throw new ObjectNotFoundException(string.Format("Private key with id \"{0}\"  was not found", ConvertUtils.BytesToHexString(ckaId)));

                if (foundObjects.Count > 1)
                    throw new ObjectNotFoundException(string.Format("More than one private key with id \"{0}\"  was found", ConvertUtils.BytesToHexString(ckaId)));

                return foundObjects[0];
            }

        }

        /// <summary>
        /// Gets an OID of specific hash algorithm.
        /// </summary>
        /// <param name="hashAlgorithm">Hash algorithm</param>
        /// <returns>Hash algorithm OID</returns>
        private static string GetHashOid(HashAlgorithm hashAlgorithm)
        {
            string oid = null;
            // The OID strings come from the OID class; any enum value without a case here throws
            // NotSupportedException.
            switch (hashAlgorithm)
            {
                case HashAlgorithm.SHA1:
                    oid = OID.SHA1;
                    break;
                case HashAlgorithm.SHA256:
                    oid = OID.SHA256;
                    break;
                default:
                    throw new NotSupportedException("Unsupported hash algorithm");
            }
            return oid;
        }

        /// <summary>
        /// Gets an instance of IDigest interface for specific hash algorithm.
        /// </summary>
        /// <param name="hashAlgorithm">Hash algorithm</param>
        /// <returns>Instance of IDigest interface</returns>
        private static IDigest GetHashGenerator(HashAlgorithm hashAlgorithm)
        {
            IDigest hashFunction = null;
            // Each call creates a new digest, so the two hashes in Sign never share state.
            switch (hashAlgorithm)
            {
                case HashAlgorithm.SHA1:
                    hashFunction = new Sha1Digest();
                    break;
                case HashAlgorithm.SHA256:
                    hashFunction = new Sha256Digest();
                    break;
                default:
                    throw new NotSupportedException("Unsupported hash algorithm");
            }
            return hashFunction;
        }

        /// <summary>
        /// Creates PKCS#1 DigestInfo
        /// </summary>
        /// <param name="hash"></param>
        /// <param name="hashOid"></param>
        /// <returns></returns>
        private static byte[] CreateDigestInfo(byte[] hash, string hashOid)
        {
            // The result is the DER encoding of SEQUENCE { AlgorithmIdentifier(oid, NULL), OCTET
            // STRING hash }; for a 20-byte SHA-1 hash that is 35 bytes.
            DerObjectIdentifier hashIdentifier = new DerObjectIdentifier(hashOid);
            AlgorithmIdentifier hashAlgorithmIdentifier = new AlgorithmIdentifier(hashIdentifier, DerNull.Instance);
            DigestInfo digestInfo = new DigestInfo(hashAlgorithmIdentifier, hash);

            return digestInfo.GetDerEncoded();
        }

        /// <summary>
        /// Compute digest on bytes
        /// </summary>
        /// <param name="digest"></param>
        /// <param name="data"></param>
        /// <returns></returns>
        private static byte[] ComputeDigest(IDigest digest, byte[] data)
        {
            if (digest == null)
                throw new ArgumentNullException("digest");

            if (data == null)
                throw new ArgumentNullException("data");

            // The buffer is sized by the digest: 20 bytes for SHA-1, 32 for SHA-256.
            byte[] contentHash = new byte[digest.GetDigestSize()];

            // Reset clears any earlier input, so even a reused instance hashes only this data.
            digest.Reset();
            digest.BlockUpdate(data, 0, data.Length);
            digest.DoFinal(contentHash, 0);

            return contentHash;
        }

        #endregion

        #region IDisposable

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing,
        /// or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases the unmanaged resources and optionally releases the managed resources
        /// </summary>
        /// <param name="disposing">
        /// Specify true to release both managed and unmanaged resources; false to release only unmanaged resources
        /// </param>
        protected virtual void Dispose(bool disposing)
        {
            // The flag makes repeated Dispose calls do nothing after the first.
            if (!_disposed)
            {
                if (disposing)
                {
                    if (_session != null)
                    {
                        try
                        {
                            // Logout errors are ignored so the session is still disposed even if
                            // it was already logged out.
                            _session.Logout();
                        }
                        catch { }

                        _session.Dispose();
                        _session = null;
                    }

                    // The slot is only dropped, not disposed; it belongs to the loaded PKCS#11
                    // library.
                    _slot = null;
                }

                _disposed = true;
            }
        }

        /// <summary>
        /// Disposer
        /// </summary>
        ~JsonSigner()
        {
            // With disposing false, only the flag is set; the session object is not touched, since
            // it may already have been finalized.
            Dispose(false);
        }

        #endregion
    }
}
