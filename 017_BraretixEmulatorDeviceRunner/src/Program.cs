/*
 * Parses the command line for a required model type, takes a named mutex for that model, builds
 * the matching emulator through DeviceEmulator.CreateEmulator and starts it. Parse failures and
 * startup exceptions are logged rather than rethrown, and the process then waits on console input
 * before exiting.
 */
using CommandLine;
using Braretix.Emulator.Device.DeviceEmulators;
using NLog;
using System;
using System.Globalization;
using System.Threading;

namespace Braretix.Emulator.DeviceRunner
{
    class Program
    {
        static readonly Logger m_DefaultLogger = LogManager.GetLogger("default");

        public static void Main(string[] args)
        {
            try
            {
                // Applies to threads without their own culture, so formatting does not follow the
                // machine locale.
                CultureInfo.DefaultThreadCurrentCulture = CultureInfo.InvariantCulture;

                var arguments = new StartupArguments();

                m_DefaultLogger.Debug("Parsing process arguments " + string.Join(" ", args));

                var parser = new Parser(settings =>
                {
                    // Unknown switches are skipped instead of failing the parse.
                    settings.IgnoreUnknownArguments = true;
                });

                if (parser.ParseArguments(() => arguments, args) is Parsed<StartupArguments>)
                {
                    try
                    {
                        // Named per model type; an error here is only logged and startup
                        // continues.
                        var mutex = new Mutex(true, $"Braretix_Gfx_Emulator_{arguments.ModelType}");
                    }
                    catch (Exception ex)
                    {
                        m_DefaultLogger.Debug($"Could not find mutex for {arguments.ModelType}", ex);
                    }
                    var emulator = DeviceEmulator.CreateEmulator(arguments.ModelType);
                    emulator.Start();
                }
                else
                {
                    m_DefaultLogger.Error($"Could not parse arguments {string.Join(" ", args)}");
                }
            }
            catch (Exception ex)
            {
                m_DefaultLogger.Error($"An error occured while starting emulator services", ex);
            }
            // Reached on success and failure alike, blocking until console input arrives.
            Console.Read();
        }
    }

    public class StartupArguments
    {
        [Option('m', "modelType", Required = true)]
        public string ModelType { get; set; }
    }
}
