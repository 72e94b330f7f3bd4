/*
 * Names eight corner-and-side positions on a perimeter, numbered implicitly 0 to 7.
 */
namespace SOLRITO.Perimeter.Calculation;

public enum EPerimeterLocation
{
	LeftTop,
	RightTop,
	TopRight,
	BottomRight,
	LeftBottom,
	RightBottom,
	TopLeft,
	BottomLeft
}
