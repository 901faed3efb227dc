using Braretix.Emulator.Device.ControlEngine.StackBased;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x2B)]
    public class MinMax : Instruction
    {

        private Int32 m_Count;
        private Boolean m_PerformMinimum;

        public Int32 Count => m_Count;

        public Boolean PerformMinimum => m_PerformMinimum;

        public MinMax(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            var value = Engine.ReadStackPointerParameterFromStream(stream);
            // With a two-byte stack pointer, the low byte is the count and bit 15 selects minimum,
            // so 0x8005 means minimum of 5. Bits 8 to 14 are ignored. With one byte, the low seven
            // bits are the count and bit 7 selects minimum, so 0x85 means the same.
            if (Engine.StackPointerSize == 2)
            {
                m_Count = value & 0xFF;
                m_PerformMinimum = Convert.ToBoolean(value & 0x8000);
            }
            else
            {
                m_Count = value & 0x7F;
                m_PerformMinimum = Convert.ToBoolean(value & 0x80);
            }
        }

        public override void Execute()
        {
            var values = new List<Single>();
            // Exactly Count values are popped, NaN or not, so the stack shrinks by Count minus
            // one.
            for (Int32 i = 0; i <= Count - 1; ++i)
            {
                var value = Engine.PopValueFromStack();
                // BAS Comment: BAS counts up to the Count parameter, but ignores any NaN values.
                //              So in case any NaN values are found, they are not part of the values list used for determining the minimum or maximum.
                if (!Single.IsNaN(value))
                {
                    values.Add(value);
                }
            }

            // BAS Comment: BAS returns a NaN after processing all values if no values (other than NaN) were found.
            if (values.Count == 0)
            {
                Engine.PushValueToStack(Single.NaN);
                return;
            }


            if (PerformMinimum)
            {
                Engine.PushValueToStack(values.Min());
                return;
            }

            // A clear flag bit selects the maximum.
            Engine.PushValueToStack(values.Max());

        }
    }
}
