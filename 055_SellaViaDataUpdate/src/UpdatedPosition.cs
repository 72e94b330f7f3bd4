using ASFrame.Extensions;
using SellaVia.Data;

namespace SellaVia.Data.Update
{
	/// <summary>
	/// Describes an implementation of <see cref="IUpdatedPosition"/>.
	/// </summary>
	public sealed class UpdatedPosition : IUpdatedPosition
	{
		/// <summary>
		/// Creates a new instance of type <see cref="UpdatedPosition"/>.
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="original"></param>
		/// <param name="updated"></param>
		public UpdatedPosition(StructureComponent parent, StructurePosition original, StructurePosition updated)
		{
			Parent = GuardExtensions.ThrowIfNull(() => parent);
			Original = GuardExtensions.ThrowIfNull(() => original);
			Updated = GuardExtensions.ThrowIfNull(() => updated);
		}

		/// <summary>
		/// Creates a new instane of type <see cref="UpdatedPosition"/>.
		/// </summary>
		/// <param name="outdated"></param>
		/// <param name="updated"></param>
		public UpdatedPosition(IOutdatedPosition outdated, StructurePosition updated)
		{
			// The parent and original are taken from the outdated position, so the result refers
			// to the same slot that was surveyed; a null outdated throws before Original is read.
			Parent = GuardExtensions.ThrowIfNull(() => outdated).Parent;
			Original = outdated.Original;
			Updated = GuardExtensions.ThrowIfNull(() => updated);
		}

		/// <inheritdoc/>
		public StructureComponent Parent { get; }

		/// <inheritdoc/>
		public StructurePosition Original { get; }

		/// <inheritdoc/>
		public StructurePosition Updated { get; }
	}
}
