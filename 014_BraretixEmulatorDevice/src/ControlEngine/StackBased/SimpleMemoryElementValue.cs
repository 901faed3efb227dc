/*
 * Plain holder pairing a memory element type and index, fixed at construction, with a settable
 * float value that starts at 0 and is updated in place.
 */
#region Imports

using System;
#endregion

namespace Braretix.Emulator.Device.ControlEngine.StackBased
{
    /// <summary>
    /// A simple memory element value container
    /// </summary>
    public class SimpleMemoryElementValue : IMemoryElementValue
    {
        public int MemoryElementType { get; }

        public int Index { get; }

        public float Value { get; set; }


        public SimpleMemoryElementValue(int memoryElementType, int index)
        {
            MemoryElementType = memoryElementType;
            Index = index;
        }
    }
}
