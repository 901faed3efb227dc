/*
 * Attribute that tags a default value with a set of indexes. ContainsIndex compares only the low
 * 16 bits of its argument, so 0x10005 matches an entry of 5.
 */
using System;

namespace Braretix.Emulator.Device.Configuration
{
	[AttributeUsage(AttributeTargets.Field | AttributeTargets.Enum, AllowMultiple = true)]
	public class DefaultValueOfGroupAttribute : Attribute
	{
		public object DefaultValue { get; private set; }
		public int[] Indexes { get; private set; }

		public DefaultValueOfGroupAttribute (object defaultValue, params int[] index)
		{
			DefaultValue = defaultValue;
			Indexes = index;
		}

		public bool ContainsIndex(int index)
		{
			if (Indexes == null || Indexes.Length == 0)
			{
				return false;
			}

			foreach (var prefixIndex in Indexes)
			{
				if (prefixIndex == (index & 0xFFFF))
				{
					return true;
				}
			}

			return false;
		}
	}
}
