namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    /// <summary>
    /// Debug instruction to record the value on top of the stack as a debug value.
    /// </summary>
    [InstructionCode(39)]
    public class DebugSet : Instruction
    {
        public DebugSet(StackBasedControlEngine engine, int address)
            : base(engine, address)
        {
        }

        public override void Execute()
        {
            // Reads without popping, so the stack is unchanged; the value is keyed by this
            // instruction's address.
            this.Engine.SetDebugValue(this.Address, this.Engine.GetValueFromStack(0));
        }
    }
}
