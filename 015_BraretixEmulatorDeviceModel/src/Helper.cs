using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Braretix.Emulator.Device.Model
{
    /// <summary>
    /// Helper class to manipulate BACnet values, in particular enum values. 
    /// BACnet values are always represented as specific lists of values (boolean for bitfields)
    /// </summary>
    public sealed class Helper
    {
        /// <summary>
        /// Service base route
        /// </summary>
        public const string BaseApiRoute = "api/rest/v1";

        /// <summary>
        /// API route for versionless services
        /// </summary>
        public const string VersionlessApiRoute = "api/rest";

        /// <summary>
        /// Supported services list name
        /// </summary>
        public const string DeviceSupportedServiceListName = "SupportedServices";

        /// <summary>
        /// File object name
        /// </summary>
        public const string FileObjectName = "File";
        /// <summary>
        /// List of files object name
        /// </summary>
        public const string FileObjectListName = "Files";

        /// <summary>
        /// Folder object name
        /// </summary>
        public const string FolderObjectName = "FileFolder";
        /// <summary>
        /// List of folders object name
        /// </summary>
        public const string FolderObjectListName = "FileFolders";


        /// <summary>
        /// Caches the value-ordered list per enum type, so each type is reflected and sorted only
        /// once. Every access goes through a lock on this dictionary.
        /// </summary>
        private Dictionary<Type, IList> m_EnumOrderedValues = new Dictionary<Type, IList>();

        /// <summary>
        /// Singleton instance
        /// </summary>
        public static Helper Instance { get; private set; } = new Helper();

        // private for singleton
        private Helper()
        {
        }

        /// <summary>
        /// Reads a list of enumerated values from a comma-separated list of boolean strings.
        /// The value for position i in the list represent the enum value for index i 
        /// in an enumeration of values given by <see cref="GetEnumOrderedValues"/>
        /// </summary>
        /// <typeparam name="T">An enumerated type</typeparam>
        /// <param name="enumElement">The element containing the comma-separated list of booleans</param>
        /// <returns>A list of enum values</returns>
        public List<T> ReadEnumValues<T>(XElement enumElement) where T : struct, System.IConvertible
        {
            if (!typeof(T).IsEnum)
            {
                throw new ArgumentException("Type must be an enumerated type");
            }
            List<T> destinationList = new List<T>();
            // A null element or a null value gives an empty list. An empty string splits into one
            // empty entry, which Convert.ToBoolean rejects with a FormatException.
            var splitValues = enumElement?.Value?.Split(',');
            if (splitValues == null || splitValues.Length == 0)
                return destinationList;
            var enumValues = GetEnumOrderedValues<T>();
            // Position i maps to the i-th enum value in numeric order. More entries than enum
            // values would throw ArgumentOutOfRangeException.
            for (var i = 0; i < splitValues.Length; i++)
            {
                if (Convert.ToBoolean(splitValues[i]))
                {
                    destinationList.Add(enumValues[i]);
                }
            }
            return destinationList;
        }

        /// <summary>
        /// Gets the list of enumerated values for a given enumerated type. The list is ordered
        /// by enumerated value, so that index i in the returned list corresponds to the 
        /// enumerated value i.
        /// </summary>
        /// <typeparam name="T">An enumerated type</typeparam>
        /// <returns>A list of enumerated values</returns>
        public List<T> GetEnumOrderedValues<T>() where T : struct, System.IConvertible
        {
            if (!typeof(T).IsEnum)
            {
                throw new ArgumentException("Type must be an enumerated type");
            }
            lock (m_EnumOrderedValues)
            {
                if (!m_EnumOrderedValues.ContainsKey(typeof(T)))
                {
                    // The values are sorted numerically, not by declaration order. For example,
                    // with A = 2 and B = 0 the list is [B, A], so index 0 is B.
                    m_EnumOrderedValues[typeof(T)] = Enum.GetValues(typeof(T))
                        .OfType<T>()
                        .OrderBy(enumValue => (int)Enum.Parse(typeof(T), enumValue.ToString()))
                        .ToList();
                }
                // The cast always succeeds, because the entry for typeof(T) is only ever stored as
                // a List<T>.
                return m_EnumOrderedValues[typeof(T)] as List<T>;
            }
        }

        /// <summary>
        /// Gets the bit mask value for a given list of enum values
        /// </summary>
        /// <typeparam name="T">An enumerated type</typeparam>
        /// <param name="list">A list of values of enumerated type T</param>
        /// <returns>An int corresponding to the combination of values - as given by <see cref="GetEnumOrderedValues"/></returns>
        public int GetBitMaskValue<T>(List<T> list) where T : struct, System.IConvertible
        {
            if (!typeof(T).IsEnum)
            {
                throw new ArgumentException("Type must be an enumerated type");
            }
            int result = 0;
            var orderedEnumValues = Instance.GetEnumOrderedValues<T>();
            foreach (var enumValue in list)
            {
                // Each value sets the bit at its ordered index. For example, the indices 0 and 2
                // give 1 + 4 = 5. A duplicate is added twice and carries into a higher bit. A
                // value that is not found has index -1, and 1 << -1 equals int.MinValue.
                result += (1 << orderedEnumValues.IndexOf(enumValue));
            }
            return result;
        }
    }
}
