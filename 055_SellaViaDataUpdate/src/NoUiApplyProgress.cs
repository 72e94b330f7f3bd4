using SellaVia.Data;
using System;

namespace SellaVia.Data.Update
{
	/// <summary>
	/// Provided an implementation of <see cref="IUpdatedPositionApplyProgress"/> which does not show any view and
	/// simply updates all positions within their parents.
	/// </summary>
	public sealed class NoUiApplyProgress : IUpdatedPositionApplyProgress
	{
		/// <summary>
		/// Creates a new instance of type <see cref="NoUiApplyProgress"/>.
		/// </summary>
		public NoUiApplyProgress() { }

		/// <inheritdoc/>
		public void Apply(IOutdatedPositionUpdateProgressSummary updateProgressSummary)
		{
			// Unlike ApplySummaryProgress, nothing is filtered or shown; every entry is swapped.
			foreach (var updatedPosition in updateProgressSummary.UpdatedPositions)
			{
				// Reading the index first keeps sibling order: the updated position goes back into
				// the slot the original held.
				var positionIndex = updatedPosition.Parent.List.IndexOf(updatedPosition.Original);
				updatedPosition.Parent.List.Remove(updatedPosition.Original);
				updatedPosition.Parent.Insert(positionIndex, updatedPosition.Updated);
			}
		}
	}
}
