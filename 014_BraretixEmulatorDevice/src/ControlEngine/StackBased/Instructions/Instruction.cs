/*
 * Base for stack-engine instructions: each keeps the engine and address it was built with, may
 * override ReadParameters to read operands from a stream, and must implement Execute. Code comes
 * from the class's InstructionCodeAttribute.
 */
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    public abstract class Instruction
    {
        StackBasedControlEngine m_Engine;
        int m_Address;

        public StackBasedControlEngine Engine { get { return m_Engine; } }
        public int Address { get { return m_Address; } }

        public int Code
        {
            get
            {
                // -1 marks "not yet read"; the first call reads the attribute (inherited ones
                // count) and caches it. A class without the attribute makes the [0] index throw.
                if (m_InstructionCode == -1)
                {
                    m_InstructionCode = ((InstructionCodeAttribute)GetType()
                        .GetCustomAttributes(typeof(InstructionCodeAttribute), true)[0]).Code;
                }

                return m_InstructionCode;
            }
        }

        public Instruction(StackBasedControlEngine engine, int address)
        {
            m_Engine = engine;
            m_Address = address;
        }

        /// <summary>
        /// Default reads nothing, so instructions without operands need not override it.
        /// </summary>
        public virtual void ReadParameters(Stream stream) { }
        public abstract void Execute();

        int m_InstructionCode = -1;
    }

    [System.AttributeUsage(System.AttributeTargets.Class)]
    public class InstructionCodeAttribute : System.Attribute
    {
        int m_Code;

        public int Code { get { return m_Code; } }

        public InstructionCodeAttribute(int code)
        {
            m_Code = code;
        }
    }
}
