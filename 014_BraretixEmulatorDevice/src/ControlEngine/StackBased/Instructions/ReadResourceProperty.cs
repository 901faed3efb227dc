using System;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    /// <summary>
    /// Reads a property (the parameter) of the resource whose index is on top of the stack: a SmartSense
    /// module's or input's value, reliability or status flags. The emulator has no such device: the value
    /// last written to that property is pushed, else null (NaN).
    /// </summary>
    [InstructionCode(83)]
    public class ReadResourceProperty : Instruction
    {
        private Int32 m_Property;

        public Int32 Property => m_Property;

        public ReadResourceProperty(StackBasedControlEngine engine, int address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            m_Property = Engine.ReadInt16ValueParameterFromStream(stream);
        }

        public override void Execute()
        {
            var key = Tuple.Create((int)Engine.PopValueFromStack(), Property);
            Engine.PushValueToStack(Engine.ResourcePropertyValues.TryGetValue(key, out float value) ? value : float.NaN);
        }
    }
}
