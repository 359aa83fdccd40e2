/*
 * Reads the command line, builds a command that saves a licence key to the registry (-r) or to the
 * machine config (-m), and runs it. It returns 0 on success, 1 when Execute throws (printing the
 * message) and 2 on bad usage.
 */
using System;

namespace SaveKey
{
    class Program
    {
        // savekey.exe -r|-m <type full name> <key>
        static int Main(string[] args)
        {
            if (args.Length != 3 || (args[0] != "-r" && args[0] != "-m"))
            {
                Console.Error.WriteLine("Usage: savekey.exe -r|-m <type full name> <key>");
                return 2;
            }
            SaveLicenseKeyCommand command;
            // Both constructors take the key first and the type name second, the reverse of the
            // command-line order.
            if (args[0] == "-r")
                command = new SaveLicenseKeyToRegistryCommand(args[2], args[1]);
            else
                command = new SaveLicenseKeyToMachineConfigCommand(args[2], args[1]);
            try
            {
                command.Execute();
                return 0;
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine(ex.Message);
                return 1;
            }
        }
    }
}
