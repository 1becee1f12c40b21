/*
 * Builds the SoftHSM2 token for a test class. The constructor walks up from the test output folder
 * to the directory holding scripts/make-token.sh and runs it with a fresh temporary folder and the
 * PIN. It then sets SOFTHSM2_CONF, which the token library and launched processes inherit.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace CAdESSigner.Tests
{
    /// <summary>A SoftHSM2 token of the tests' own, made by scripts/make-token.sh.</summary>
    public class TokenFixture
    {
        public const string Pin = "4321";
        public const string Library = "/usr/lib/softhsm/libsofthsm2.so";
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "cades-tests-" + Guid.NewGuid().ToString("N"));

        public TokenFixture()
        {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "scripts", "make-token.sh"))) root = Path.GetDirectoryName(root);
            Run("bash", "\"" + Path.Combine(root, "scripts", "make-token.sh") + "\" \"" + Folder + "\" " + Pin);
            Environment.SetEnvironmentVariable("SOFTHSM2_CONF", Path.Combine(Folder, "softhsm2.conf"));
        }

        public static string Run(string program, string arguments)
        {
            var info = new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardOutput = true };
            using (Process p = Process.Start(info))
            {
                string output = p.StandardOutput.ReadToEnd();
                // Standard output is read to the end before waiting, so a child that fills the
                // pipe cannot stall the wait.
                p.WaitForExit();
                return output;
            }
        }
    }
}
