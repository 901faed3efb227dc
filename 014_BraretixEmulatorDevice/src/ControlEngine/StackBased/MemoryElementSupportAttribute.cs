/*
 * Repeatable class attribute that records which memory element numbers a class handles, normalised
 * to an int array whether given as an int, a single object such as an enum member, or several
 * objects.
 */
#region Imports

using System;
#endregion

namespace Braretix.Emulator.Device.ControlEngine.StackBased
{
    /// <summary>
    /// Attribute to specify that a class supports a specific memory element.
    /// </summary>
    [AttributeUsage (AttributeTargets.Class, AllowMultiple = true)]
    public class MemoryElementSupportAttribute : Attribute
    {
        #region Constructor

        public MemoryElementSupportAttribute (int memoryElement)
        {
            MemoryElements = new []
                {
                    memoryElement
                };
        }

        public MemoryElementSupportAttribute (object memoryElement)
        {
            MemoryElements = new int[1];
            // Convert.ToInt32 turns an enum member into its underlying number, so a member whose
            // value is 5 is stored as 5.
            MemoryElements[0] = Convert.ToInt32 (memoryElement);
        }

        public MemoryElementSupportAttribute (params object[] memoryElements)
        {
            // Only the first element's type picks the conversion; an empty array or a first
            // element that is neither an enum nor an int leaves MemoryElements null.
            if (memoryElements.Length > 0 && memoryElements[0].GetType ().IsEnum)
            {
                MemoryElements = Array.ConvertAll (memoryElements, x => Convert.ToInt32 (x));
            }

            if (memoryElements.Length > 0 && memoryElements[0].GetType () == typeof (int))
            {
                MemoryElements = Array.ConvertAll (memoryElements, x => (int)x);
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the list of memory elements supported by the attribute user.
        /// </summary>
        public int[] MemoryElements { get; }
        #endregion
    }
}
