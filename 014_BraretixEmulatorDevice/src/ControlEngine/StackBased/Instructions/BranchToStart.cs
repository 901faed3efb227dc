using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(65)]
	public class BranchToStart : Instruction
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

		public BranchToStart(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void ReadParameters(Stream stream)
		{
			// The target is read from the parameter, not fixed.
			this.m_BranchAddress = this.Engine.ReadInstructionPointerParameterFromStream(stream);
		}

		/// <summary>
		/// Jumps unconditionally like Branch, leaving the stack untouched.
		/// </summary>
		public override void Execute()
		{
			this.Engine.GoToInstructionAddress(this.BranchAddress);
		}
	}
}
