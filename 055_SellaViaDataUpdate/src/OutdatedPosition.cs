using ASFrame.Extensions;
using SellaVia.Data;

namespace SellaVia.Data.Update
{
	/// <summary>
	/// Describes an out dated position, holding all mandatory information.
	/// </summary>
	public sealed class OutdatedPosition : IOutdatedPosition
	{
		/// <summary>
		/// Creates a new instance of type <see cref="OutdatedPosition"/>.
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="original"></param>
		public OutdatedPosition(StructureComponent parent, StructurePosition original)
		{
			// Both values are required; a null parent or original throws at construction.
			Parent = GuardExtensions.ThrowIfNull(() => parent);
			Original = GuardExtensions.ThrowIfNull(() => original);
		}

		/// <inheritdoc/>
		public StructureComponent Parent { get; }

		/// <inheritdoc/>
		public StructurePosition Original { get; }
	}
}
