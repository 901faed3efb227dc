using Braretix.Emulator.Device.ControlEngine.StackBased;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    /// <summary>
    /// Pops Count values and pushes one average, so the stack shrinks by Count minus one.
    /// </summary>
    [InstructionCode(0x2C)]
    public class Average : Instruction
    {

        private Int32 m_Count;

        public Int32 Count => m_Count;

        public Average(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            var value = Engine.ReadStackPointerParameterFromStream(stream);
            m_Count = value;
        }

        public override void Execute()
        {
            var values = new List<Single>();
            // Exactly Count values are popped, NaN or not. A Count of zero or less pops nothing
            // and pushes NaN.
            for (Int32 i = 0; i <= Count - 1; ++i)
            {
                var value = Engine.PopValueFromStack();
                // BAS Comment: BAS counts up to the Count parameter, but ignores any NaN values.
                //              So in case any NaN values are found, they are not part of the values list used for calculating the average.
                if (!Single.IsNaN(value))
                {
                    values.Add(value);
                }
            }

            // BAS Comment: BAS returns a NaN after processing all values if no values (other than NaN) were found, making the calculation impossible
            //              (division by zero).
            if (values.Count == 0)
            {
                Engine.PushValueToStack(Single.NaN);
                return;
            }

            // Example: with Count 3 and values 2, NaN, 4, the result is 3, not 2.
            Engine.PushValueToStack(values.Average());

        }
    }
}
