using System;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    /// <summary>
    /// Writes the value below the top of the stack to a property (the parameter) of the resource whose
    /// index is on top: a SmartSense module's enable or value, an input's alarm setpoint. The emulator
    /// keeps it for ReadResourceProperty.
    /// </summary>
    [InstructionCode(84)]
    public class WriteResourceProperty : Instruction
    {
        private Int32 m_Property;

        public Int32 Property => m_Property;

        public WriteResourceProperty(StackBasedControlEngine engine, int address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            m_Property = Engine.ReadInt16ValueParameterFromStream(stream);
        }

        public override void Execute()
        {
            var key = Tuple.Create((int)Engine.PopValueFromStack(), Property);
            Engine.ResourcePropertyValues[key] = Engine.PopValueFromStack();
        }
    }
}
