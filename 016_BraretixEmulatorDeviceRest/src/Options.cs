/*
 * Command-line options for the listening host and port, with defaults localhost and 7995.
 */
using CommandLine;

namespace Braretix.Emulator.Device.Rest
{
    class Options
    {
        [Option('a', "host", Default = "localhost", HelpText = "The host where to listen on.")]
        public string Host { get; set; }

        [Option('p', "port", Default = 7995, HelpText = "The port int value to listen on.")]
        public int Port { get; set; }
    }
}
