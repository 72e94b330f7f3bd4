/*
 * Fills its anchor, the X offset and a private value from an ape object, and reports its
 * marshalled byte size.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

internal struct Placement : aq
{
	public ia Anchor;

	public float OffsetX;

	private float value;

	private float padding1;

	private float padding2;

	public void Update(ape A_0)
	{
		Anchor.__n4c3b175d21af7c3585de428e(A_0);
		OffsetX = A_0.nwb;
		value = A_0.nwe;
	}

	[SpecialName]
	public int GetSize()
	{
		// Boxes the struct, so all three private floats are counted.
		return Marshal.SizeOf((object)this);
	}
}
