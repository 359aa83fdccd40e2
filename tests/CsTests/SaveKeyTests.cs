/*
 * Tests the savekey console tool under Mono. Store's static constructor points MONO_REGISTRY_PATH
 * at an emptied folder beside the test assembly, and each test class calls Store.Init in its
 * constructor only to force that constructor to run before any registry access. Registry tests run
 * savekey.exe as a child process and then search HKLM\Software recursively for the stored value.
 * The machine.config tests run it inside a private mount namespace over a copied config folder,
 * then read the copy back before deleting it.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using Xunit;

namespace CsTests
{
    // Mono keeps HKLM in files under MONO_REGISTRY_PATH: point it at a fresh dir beside the tests before
    // any registry use, so the machine's store (/etc/mono/registry) is never touched. Children inherit it.
    static class Store
    {
        static Store()
        {
            // The folder is deleted with its contents, so values left by an earlier run cannot
            // satisfy a Read.
            string dir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "registry");
            if (Directory.Exists(dir))
                Directory.Delete(dir, true);
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", dir);
        }

        /// <summary>
        /// Has no body; calling it makes the runtime run the static constructor first.
        /// </summary>
        public static void Init() { }

        public static string TempDir()
        {
            string dir = Path.Combine(Path.GetTempPath(), "cstests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        // The value <type>.LicenseKey wherever savekey put it under HKLM\Software.
        public static string Read(string type)
        {
            using (RegistryKey software = Registry.LocalMachine.OpenSubKey("Software"))
                return software == null ? null : Find(software, type + ".LicenseKey");
        }

        /// <summary>
        /// Searches depth-first: the key's own value wins, then each subkey is tried in the order
        /// GetSubKeyNames returns them. The first string value found is returned, and values of any
        /// other type fail the is-pattern and are passed over.
        /// </summary>
        static string Find(RegistryKey key, string name)
        {
            if (key.GetValue(name) is string value)
                return value;
            foreach (string subName in key.GetSubKeyNames())
                using (RegistryKey sub = key.OpenSubKey(subName))
                {
                    string found = Find(sub, name);
                    if (found != null)
                        return found;
                }
            return null;
        }

        /// <summary>
        /// A key has three dash-separated groups. The first group must be stored as typed, while
        /// the stored second and third groups must be 28 and 4 uppercase hex digits and must differ
        /// from the typed ones even after uppercasing. For example, the typed key
        /// MN123-0123456789ABCDEF0123456789AB-CDEF must be stored with MN123 unchanged and a
        /// different 28-digit middle group.
        /// </summary>
        public static void AssertSecured(string typed, string stored)
        {
            string[] t = typed.Split('-'), s = stored.Split('-');
            Assert.Equal(t[0], s[0]);
            Assert.Matches("^[0-9A-F]{28}$", s[1]);
            Assert.Matches("^[0-9A-F]{4}$", s[2]);
            Assert.NotEqual(t[1].ToUpperInvariant(), s[1]);
            Assert.NotEqual(t[2].ToUpperInvariant(), s[2]);
        }

        public static int Run(string file, string args, out string stderr)
        {
            ProcessStartInfo psi = new ProcessStartInfo(file, args) { UseShellExecute = false, RedirectStandardError = true };
            using (Process p = Process.Start(psi))
            {
                // Stderr is read to the end before WaitForExit. Stdout is not redirected, so the
                // child's output goes to the test's own console.
                stderr = p.StandardError.ReadToEnd();
                p.WaitForExit();
                return p.ExitCode;
            }
        }
    }

    public class SaveKeyTests
    {
        const string Key = "MN123-0123456789ABCDEF0123456789AB-CDEF";
        static readonly string SaveKeyExe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "savekey.exe");

        public SaveKeyTests() { Store.Init(); }

        static int SaveKey(string args, out string stderr)
        {
            // The exe path is quoted so that a base directory containing spaces stays a single
            // argument for mono.
            return Store.Run("mono", "\"" + SaveKeyExe + "\" " + args, out stderr);
        }

        [Fact]
        public void RegistrySwitch_StoresKeyWithGroups2And3Xored()
        {
            Assert.Equal(0, SaveKey("-r MailBee.SmtpMail.Smtp " + Key, out _));
            Store.AssertSecured(Key, Store.Read("MailBee.SmtpMail.Smtp"));
        }

        [Fact]
        public void RegistrySwitch_EmptyKeyRemovesValue()
        {
            Assert.Equal(0, SaveKey("-r MailBee.Pop3Mail.Pop3 " + Key, out _));
            Assert.NotNull(Store.Read("MailBee.Pop3Mail.Pop3"));
            // The empty quoted argument passes an empty key, which must remove the value rather
            // than store an empty string.
            Assert.Equal(0, SaveKey("-r MailBee.Pop3Mail.Pop3 \"\"", out _));
            Assert.Null(Store.Read("MailBee.Pop3Mail.Pop3"));
        }

        [Fact]
        public void RegistrySwitch_KeyNotOfThatFormStoredUnchanged()
        {
            Assert.Equal(0, SaveKey("-r MailBee.ImapMail.Imap trial-key", out _));
            // A key that is not in the three-group form is stored exactly as given.
            Assert.Equal("trial-key", Store.Read("MailBee.ImapMail.Imap"));
        }

        [Fact]
        public void WrongArguments_FailWithUsage()
        {
            Assert.NotEqual(0, SaveKey("-x MailBee.SmtpMail.Smtp", out string err));
            Assert.Contains("Usage", err);
        }

        // Runs savekey -m in a private mount namespace where a copy of the folder of the machine.config that Mono
        // reads, with or without that file, is bound over the real one; hands back the copy's machine.config and .bak.
        static int SaveToMachineConfig(bool withFile, out string stderr, out string saved, out string backup)
        {
            // SystemConfigurationFile is the machine.config path of the running runtime; its
            // folder is the one copied and bound over.
            string configDir = Path.GetDirectoryName(RuntimeEnvironment.SystemConfigurationFile);
            string temp = Store.TempDir(), copy = Path.Combine(temp, "config");
            try
            {
                // cp -a keeps the permissions and ownership of the original files in the copy.
                Assert.Equal(0, Store.Run("cp", "-a \"" + configDir + "\" \"" + copy + "\"", out _));
                if (!withFile)
                    File.Delete(Path.Combine(copy, "machine.config"));
                // unshare -m gives the shell its own mount namespace, so only the shell sees the
                // bind mount. Through exec, savekey replaces the shell and therefore reads and
                // writes the copy at the real path.
                int exit = Store.Run("unshare", "-m sh -c \"mount --bind '" + copy + "' '" + configDir + "' && exec mono '"
                    + SaveKeyExe + "' -m MailBee.SmtpMail.Smtp " + Key + "\"", out stderr);
                // machine.config is read back only when it was present, and the .bak file only
                // when savekey left one.
                saved = withFile ? File.ReadAllText(Path.Combine(copy, "machine.config")) : null;
                backup = File.Exists(Path.Combine(copy, "machine.config.bak")) ? File.ReadAllText(Path.Combine(copy, "machine.config.bak")) : null;
                return exit;
            }
            finally
            {
                // The rm runs in finally, so the copy is removed even when an assertion above
                // throws.
                Store.Run("rm", "-rf \"" + temp + "\"", out _);
            }
        }

        [Fact]
        public void MachineConfigSwitch_AddsAppSettingAndBackup()
        {
            int exit = SaveToMachineConfig(true, out string err, out string saved, out string backup);
            Assert.True(exit == 0, err);
            Assert.Contains("<add key=\"MailBee.SmtpMail.Smtp\" value=\"" + Key + "\" />", saved);
            // The copy started identical to the real file, which the bind mount left untouched, so
            // the backup must equal the real machine.config.
            Assert.Equal(File.ReadAllText(RuntimeEnvironment.SystemConfigurationFile), backup);
        }

        [Fact]
        public void MachineConfigSwitch_NoMachineConfig_Fails()
        {
            Assert.NotEqual(0, SaveToMachineConfig(false, out string err, out _, out string backup));
            Assert.Null(backup);
            // The expected message names the real config folder, since that is the path savekey
            // sees through the bind.
            Assert.Contains("Machine.config file not found in directory '" + Path.GetDirectoryName(RuntimeEnvironment.SystemConfigurationFile) + "'", err);
        }
    }
}
