using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion.Extensions
{
    /// <summary>
    /// Contains extension methods for the <see cref="ResourceConverter"/> class
    /// </summary>
    public static class ResourceConversionExtensions
    {
        /// <summary>
        /// Builds an array of XElements containing the state text from the root XML document
        /// </summary>
        /// <param name="converter">The <see cref="ResourceConverter"/> instance</param>
        /// <param name="defaultValue">The default value for state texts in case the emulator's firmware does not provide the information</param>
        /// <param name="enumId">The identifier for the enumeration in the state text helper</param>
        /// <returns>An array of XElements containing the loaded state text</returns>
        public static XElement[] BuildStateTextList(this ISupportStateText converter, int defaultValue, int enumId)
        {
            // Items are numbered from 1, so the third text gets item="3"; an empty list yields an
            // empty array.
            return GetStateTextList(converter, defaultValue, enumId).Select((text, i) => new XElement("CharacterString", text, new XAttribute("item", i + 1))).ToArray();
        }

        /// <summary>
        /// Gets the list of state text in the state text helper object for the specified enumeration identifier
        /// </summary>
        /// <param name="converter">The <see cref="ResourceConverter"/> instance</param>
        /// <param name="defaultValue">The default value for state texts in case the emulator's firmware does not provide the information</param>
        /// <param name="enumId">The identifier for the enumeration in the state text helper</param>
        /// <returns>The list of state texts in the state text helper object for the specified enumeration identifier</returns>
        private static List<string> GetStateTextList(this ISupportStateText converter, int defaultValue, int enumId)
        {
            if (converter.StateTextHelper != null)
            {
                try
                {
                    var helper = converter.StateTextHelper;
                    // Skip and Take clamp at the list end, so an enumeration running past the
                    // texts yields a shorter list rather than an exception; an unknown enumId
                    // throws and falls back below.
                    return helper.StateTextList.Skip(helper.StateTextEnumerationList[enumId].StartIndex).Take(helper.StateTextEnumerationList[enumId].Length).ToList();
                }
                catch (Exception ex)
                {
                    // The failure is logged at Debug level and the numbered defaults are used
                    // instead.
                    LoggingProvider.BacnetMSTP.Debug($"** ERROR ** Could not load state text from state text helper for BacnetBinaryValue index={converter.Index}", ex);
                }
            }

            var stateTextList = new List<string>();
            // Fallback texts are "1" to defaultValue, e.g. 3 gives "1","2","3"; zero or a negative
            // count gives an empty list.
            for (int i = 0; i < defaultValue; ++i)
                stateTextList.Add((i + 1).ToString());

            return stateTextList;
        }
    }
}
