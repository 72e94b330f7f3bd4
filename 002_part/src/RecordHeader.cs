/*
 * Fixed sequential record header of code, group, shape, layer, owner and priority, packed to
 * two-byte boundaries, with one shared default.
 */
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Pack = 2)]
internal struct RecordHeader
{
	public short Code;

	public short Group;

	public aue Shape;

	public anz Layer;

	public hj Owner;

	public byte Priority;

	public static readonly RecordHeader Default;

	static RecordHeader()
	{
		// The default sets code 255 and shape 17, with every other field zero.
		Default = new RecordHeader(255, 0, (aue)17, (anz)0, (hj)0, 0);
	}

	public RecordHeader(short code, short group, aue shape, anz layer, hj owner, byte priority)
	{
		Code = code;
		Group = group;
		Shape = shape;
		Layer = layer;
		Owner = owner;
		Priority = priority;
	}
}
