using System;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(3)]
	public class BranchNotZero : Instruction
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

		public BranchNotZero(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void ReadParameters(Stream stream)
		{
			this.m_BranchAddress = this.Engine.ReadInstructionPointerParameterFromStream(stream);
		}

		/// <summary>
		/// The condition is popped whether or not the branch is taken.
		/// </summary>
		public override void Execute()
		{
			// Any nonzero value branches, including NaN and negatives.
			if (Convert.ToBoolean(this.Engine.PopValueFromStack()))
			{
				this.Engine.GoToInstructionAddress(this.BranchAddress);
			}
		}
	}
}
