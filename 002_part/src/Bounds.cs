/*
 * Copies an anchor and two float offsets out of an ape object and reports the struct's marshalled
 * byte size.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

internal struct Bounds : aq
{
	public ia Anchor;

	public float OffsetX;

	public float OffsetY;

	private float padding1;

	private float padding2;

	public void Update(ape A_0)
	{
		Anchor.__n4c3b175d21af7c3585de428e(A_0);
		OffsetX = A_0.nvz;
		OffsetY = A_0.nwa;
	}

	[SpecialName]
	public int GetSize()
	{
		// Boxes the struct, so the size also counts both private floats.
		return Marshal.SizeOf((object)this);
	}
}
