/*
 * Holds the OID strings for SHA-1 and SHA-256 used in DigestInfo, the exception raised when a key
 * search finds zero or several keys, and the hash algorithm enum that JsonSigner's hash helpers
 * switch on.
 */
namespace CAdESSigner
{
    public static class OID
    {
        public static string SHA1 = "1.3.14.3.2.26";

        public static string SHA256 = "2.16.840.1.101.3.4.2.1";
    }

    public class ObjectNotFoundException : System.Exception
    {
        public ObjectNotFoundException()
        {
        }

        public ObjectNotFoundException(string message)
            : base(message)
        {
        }

        public ObjectNotFoundException(string message, System.Exception innerException)
            : base(message, innerException)
        {
        }
    }

    #region HashAlgorithm

    public enum HashAlgorithm
    {
        SHA1,
        SHA256
    }
    #endregion
}
