/*
 * Sends Web API diagnostics to the NLog logger named "http". Unhandled exceptions arrive through
 * the ExceptionLogger override, and trace events arrive through ITraceWriter. Both paths begin the
 * message with the request method and URI when they are present. Trace builds a TraceRecord, lets
 * the caller's action fill it, then formats it and dispatches it by level through a lazily built
 * map of logger methods.
 */
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Text;
using System.Web.Http.ExceptionHandling;
using System.Web.Http.Tracing;
using NLog;
using NLog.Fluent;

namespace Braretix.Emulator.Device.Rest.Configuration
{
    internal class HttpLogger : ExceptionLogger, ITraceWriter
    {
        /// <summary>
        /// Used by both paths and by the delegates in m_LoggingMap, whose Lazy factory first reads
        /// it on the first trace.
        /// </summary>
        private static readonly Logger m_Logger = LogManager.GetLogger("http");

        /// <summary>
        /// Writes an Error-level entry whose text is only the method and URI; the exception goes to
        /// NLog as a separate argument.
        /// </summary>
        public override void Log(ExceptionLoggerContext context)
        {
            var messageBuilder = new StringBuilder();

            // Adding client method and URI
            if (context.Request.Method != null)
                messageBuilder.Append(context.Request.Method);
            if (context.Request.RequestUri != null)
                messageBuilder.Append(" ").Append(context.Request.RequestUri);

            var message = messageBuilder.ToString();

            m_Logger.Log(LogLevel.Error, message, context.Exception);
        }

        /// <summary>
        /// Maps all <see cref="TraceLevel"/> to Nlog logs <see cref="LogLevel"/>.
        /// </summary>
        private static readonly Lazy<Dictionary<TraceLevel, Action<string>>> m_LoggingMap =
            new Lazy<Dictionary<TraceLevel, Action<string>>>(() => new Dictionary<TraceLevel, Action<string>>
            {
               { TraceLevel.Info, m_Logger.Debug },
               { TraceLevel.Debug, m_Logger.Debug },
               { TraceLevel.Error, m_Logger.Error },
               { TraceLevel.Fatal, m_Logger.Fatal },
               { TraceLevel.Warn, m_Logger.Warn }
            });

        /// <inheritdoc />
        public void Trace(HttpRequestMessage request, string category, TraceLevel level, Action<TraceRecord> traceAction)
        {
            // Off records are dropped before the action runs, so traceAction is not invoked for
            // them.
            if (level == TraceLevel.Off)
                return;

            var traceRecord = new TraceRecord(request, category, level);
            // The caller's action populates the record, so formatting has to wait until it
            // returns.
            traceAction(traceRecord);
            Log(traceRecord);
        }

        /// <summary>
        /// Logs given <see cref="TraceRecord"/>.
        /// </summary>
        private void Log(TraceRecord record)
        {
            var messageBuilder = new StringBuilder();

            // Adding client method and URI
            if (record.Request != null)
            {
                if (record.Request.Method != null)
                    messageBuilder.Append(record.Request.Method);
                if (record.Request.RequestUri != null)
                    messageBuilder.Append(" ").Append(record.Request.RequestUri);
            }

            // Adding the trace category
            if (!string.IsNullOrWhiteSpace(record.Category))
                messageBuilder.Append(" ").Append(record.Category);

            // Adding trace operator and operation
            if (!string.IsNullOrWhiteSpace(record.Operator))
                messageBuilder.Append(" ").Append(record.Operator).Append(" ").Append(record.Operation);

            // Logging trace message
            if (!string.IsNullOrWhiteSpace(record.Message))
                messageBuilder.Append(" ").Append(record.Message);

            // Adding trace exception
            if (record.Exception != null && !string.IsNullOrWhiteSpace(record.Exception.GetBaseException().Message))
                messageBuilder.Append(" ").Append(record.Exception.GetBaseException().Message);

            //Map trace level to NLog log level
            var level = record.Level;
            // Info is logged at Debug. Every level except Off has an entry, and Off returns early
            // in Trace, so this lookup finds its key.
            m_LoggingMap.Value[level].Invoke(messageBuilder.ToString());
        }
    }
}
