using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(2)]
	public class Branch : Instruction
	{
		/// <summary>
		/// Gets the address to branch to.
		/// </summary>
		/// <value>The address to branch to.</value>
		public int BranchAddress => this.m_BranchAddress;

		/// <summary>
		/// The address to branch to.
		/// </summary>
		private int m_BranchAddress;

		public Branch(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void ReadParameters(Stream stream)
		{
			// The target is read as an instruction pointer parameter.
			this.m_BranchAddress = this.Engine.ReadInstructionPointerParameterFromStream(stream);
		}

		/// <summary>
		/// Jumps unconditionally and neither pops nor pushes.
		/// </summary>
		public override void Execute()
		{
			this.Engine.GoToInstructionAddress(this.BranchAddress);
		}
	}
}
