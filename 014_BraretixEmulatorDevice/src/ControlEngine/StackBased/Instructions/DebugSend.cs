namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    /// <summary>
    /// Debug instruction to send the recorded debug values.
    /// </summary>
    [InstructionCode(40)]
    public class DebugSend : Instruction
    {
        public DebugSend(StackBasedControlEngine engine, int address)
            : base(engine, address)
        {
        }

        public override void Execute()
        {
            // Nothing to do: the engine writes the recorded debug values itself at the end of the
            // loop, at most every 250 ms.
        }
    }
}
