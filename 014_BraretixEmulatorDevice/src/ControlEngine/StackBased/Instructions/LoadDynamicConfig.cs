using System;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    /// <summary>
    /// Loads the dynamic configuration whose number is on top of the stack, with the given count of
    /// dynamic input values below it. The emulator holds no dynamic configuration, so the result
    /// pushed is null (NaN).
    /// </summary>
    [InstructionCode(78)]
    public class LoadDynamicConfig : Instruction
    {
        private Int32 m_InputCount;

        public Int32 InputCount => m_InputCount;

        public LoadDynamicConfig(StackBasedControlEngine engine, int address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            m_InputCount = Engine.ReadStackByteValueParameterFromStream(stream);
        }

        public override void Execute()
        {
            // The configuration number, then the dynamic inputs
            Engine.RemoveValuesFromStack(InputCount + 1);
            Engine.PushValueToStack(float.NaN);
        }
    }
}
