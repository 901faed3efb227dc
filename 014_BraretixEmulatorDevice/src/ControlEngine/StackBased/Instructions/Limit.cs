using Braretix.Emulator.Device.ControlEngine.StackBased;
using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x2D)]
    public class Limit : Instruction
    {

        public Limit(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void Execute()
        {
            // The value is pushed first, then the maximum, with the minimum on top.
            var minimumValue = Engine.PopValueFromStack();
            var maximumValue = Engine.PopValueFromStack();
            var valueToLimit = Engine.PopValueFromStack();

            // NaN compares false, so without this check a NaN bound would be ignored.
            if (Single.IsNaN(minimumValue) || Single.IsNaN(maximumValue) || Single.IsNaN(valueToLimit))
            {
                Engine.PushValueToStack(Single.NaN);
                return;
            }


            // BAS Comment: BAS returns the minimum when the value to limit is less than the minimum.
            if (valueToLimit < minimumValue)
            {
                // The minimum is tested first. With min 10 and max 5, a value of 7 yields 10.
                Engine.PushValueToStack(minimumValue);
                return;
            }


            // BAS Comment: BAS returns the maximum when the value to limit is more than the maximum.
            if (valueToLimit > maximumValue)
            {
                Engine.PushValueToStack(maximumValue);
                return;
            }

            // BAS Comment: Note that BAS does not crash when the maximum value is less than the minimum value.

            Engine.PushValueToStack(valueToLimit);
        }

    }
}
