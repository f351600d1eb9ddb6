/*
 * Bit-flag enums in which each combined member is an OR of single-bit members.
 */
using System;

namespace crashreporting.jetbrains.annotations
{
	[Flags]
	public enum ImplicitUseKindFlags
	{
		/// <summary>
		/// Default sets bits 0 to 2, giving the value 7.
		/// </summary>
		Default = Access | Assign | InstantiatedWithFixedConstructorSignature,

		Access = 1 << 0,
		Assign = 1 << 1,
		InstantiatedWithFixedConstructorSignature = 1 << 2,
		InstantiatedNoFixedConstructorSignature = 1 << 3
	}

	[Flags]
	public enum ImplicitUseTargetFlags
	{
		Default = Itself,
		Itself = 1 << 0,
		Members = 1 << 1,
		/// <summary>
		/// WithMembers has the value 3.
		/// </summary>
		WithMembers = Itself | Members
	}
}
