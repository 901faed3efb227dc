/*
 * Maps a value from one range onto another along a straight line, popping the target range bounds
 * first, then the source range bounds, then the value itself.
 */
using Braretix.Emulator.Device.ControlEngine.StackBased;
using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x2E)]
    public class Linear : Instruction
    {

        public Linear(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void Execute()
        {
            // Example: value 5, source range 0..10, target range 100..200 gives slope 100 / 10 =
            // 10, intercept 100 - 10 * 0 = 100, result 10 * 5 + 100 = 150.
            var range2Maximum = Engine.PopValueFromStack();
            var range2Minimum = Engine.PopValueFromStack();
            var range1Maximum = Engine.PopValueFromStack();
            var range1Minimum = Engine.PopValueFromStack();
            var valueToConvert = Engine.PopValueFromStack();

            // Slope:      (Range2High - Range2Low) / (Range1High - Range1Low)
            var slope = (range2Maximum - range2Minimum) / (range1Maximum - range1Minimum);

            // Intercept:  Range2Low - slope * Range1Low
            var intercept = range2Minimum - slope * range1Minimum;

            // Result:     slope * Value + intercept
            Engine.PushValueToStack((slope * valueToConvert) + intercept);
        }

    }
}
