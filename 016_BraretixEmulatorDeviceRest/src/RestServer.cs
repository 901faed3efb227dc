/*
 * Starts and stops the self-hosted OWIN web server for the emulator. Run works out the host and
 * port from the command line, or from application settings when no arguments are given, and then
 * starts the pipeline defined by Startup on that address. Stop disposes the running host. m_WebApp
 * is the only state shared between the two methods.
 */
using CommandLine;
using Braretix.Emulator.Device.Rest.Configuration;
using NLog;
using System;
using System.Configuration;
using System.Diagnostics;
using System.Linq;
using System.Security.Authentication;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;
using System.Web.Http.Dispatcher;
using Microsoft.Owin;
using Microsoft.Owin.Hosting;
using Owin;

namespace Braretix.Emulator.Device.Rest
{
    public class RestServer
    {
        private IDisposable m_WebApp;

        /// <summary>
        /// Logger is used to log the information or errors 
        /// </summary>
        private Logger Logger { get { return Helper.Instance.DefaultLogger; } }

        public void Run()
        {
            // Startup runs on a thread-pool task, so Run returns at once, and failures are
            // reported only to the console and the log.
            Task.Run(() =>
            {
                Logger.Debug("Starting device emulator with arguments: " + Environment.CommandLine);
                // The first command-line entry is the program path, so it is skipped; a null
                // result means parsing failed, and nothing is started.
                var options = SetupServerParameters(Environment.GetCommandLineArgs().Skip(1).ToArray());
                if (options == null)
                {
                    return;
                }

                string baseAddress = string.Format("http://{0}:{1}", options.Host, options.Port);
                try
                {
                    m_WebApp = WebApp.Start<Startup>(baseAddress);
                    Logger.Info("Device emulator started on {0}", baseAddress);
                }
                catch (Exception e)
                {
                    Console.WriteLine(e.ToString());
                    Logger.Error(string.Format("Device emulator service could not be started on {0}:{1}", options.Host, options.Port));
                }
            });
        }

        public void Stop()
        {
            if (m_WebApp != null)
            {
                m_WebApp.Dispose();
                // Clearing the field makes a second Stop do nothing.
                m_WebApp = null;
            }
        }

        private Options SetupServerParameters(string[] args)
        {
            string fullArgsLine = string.Join(" ", args);
            Options options = new Options { Host = "localhost", Port = 7995 }; // Default values
            // With no arguments the application settings are read instead; any exception from a
            // missing or non-numeric value is logged as a warning, and the options are still
            // returned, so startup goes ahead.
            if (args.Length == 0)
            {
                try
                {
                    options.Host = ConfigurationManager.AppSettings["host"];
                    options.Port = int.Parse(ConfigurationManager.AppSettings["port"]);
                }
                catch (Exception)
                {
                    Logger.Warn("Some parameters are not properly set in application settings. Using their default values instead");
                }
                return options;
            }

            // Unknown arguments are ignored rather than failing the parse, and the factory gives
            // the parser the already filled options object.
            Parser parser = new Parser((settings) => { settings.IgnoreUnknownArguments = true; });
            if (!(parser.ParseArguments(() => options, args) is Parsed<Options>))
            {
                Logger.Error("Emulator service could not be started with arguments " + fullArgsLine);
                return null;
            }
            Logger.Debug(string.Format("Options are {0} {1} [{2}]", options.Host, options.Port, fullArgsLine));
            return options;
        }
    }
}
