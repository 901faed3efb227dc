/*
 * Handles instruction code 0x0E by doing nothing when executed, leaving the stack untouched; it
 * overrides no parameter reading of its own.
 */
using Braretix.Emulator.Device.ControlEngine.StackBased;
using System.ComponentModel.DataAnnotations;
using System.Runtime.InteropServices.ComTypes;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x0E)]
    public class NoOperation : Instruction
    {
        public NoOperation(StackBasedControlEngine engine, int address) : base(engine, address)
        {
        }

        public override void Execute()
        {
            // Do nothing.
        }
    }
}
