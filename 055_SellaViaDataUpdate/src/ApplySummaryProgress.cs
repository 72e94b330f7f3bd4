using ASFrame.Extensions;
using SellaVia.Data;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SellaVia.Data.Update
{
	/// <summary>
	/// Provides an implementation of <see cref="IUpdatedPositionApplyProgress"/> which displays the changed positions
	/// on a view and afterwards updates all positions within their parents.
	/// </summary>
	public sealed class ApplySummaryProgress : IUpdatedPositionApplyProgress
	{
		private readonly IViewController m_viewController;
		private readonly IEqualityComparer<StructurePosition> m_positionComparer;

		/// <summary>
		/// Creates a new instance of type <see cref="ApplySummaryProgress"/>, provided with mandatory abstractions as well as an optional <see cref="IEqualityComparer{StructurePosition}"/>
		/// used for position comparison before position is passed to update view.
		/// </summary>
		/// <param name="viewController"></param>
		/// <param name="positionComparer"></param>
		public ApplySummaryProgress(IViewController viewController, IEqualityComparer<StructurePosition> positionComparer = null)
		{
			m_viewController = GuardExtensions.ThrowIfNull(() => viewController);
			m_positionComparer = positionComparer ?? EqualityComparer<StructurePosition>.Default;
		}

		/// <inheritdoc/>
		public void Apply(IOutdatedPositionUpdateProgressSummary updateProgressSummary)
		{
			// The comparer drops positions whose update left them equal, so the summary view lists
			// only real changes; with the default comparer that is reference equality unless
			// StructurePosition overrides Equals.
			var positionsToApply = updateProgressSummary.UpdatedPositions.Where(p => !m_positionComparer.Equals(p.Original, p.Updated));
			// Any() and the later enumeration each re-run the Where filter over UpdatedPositions.
			if (positionsToApply.Any())
			{
				m_viewController.ShowApplySummaryView(positionsToApply);
			}
			// All updated positions are swapped in, including unchanged ones and even when the
			// view was not shown.
			Apply(updateProgressSummary.UpdatedPositions);
		}

		/// <summary>
		/// Updates all positions within their parents.
		/// </summary>
		/// <param name="positionsToApply"></param>
		private void Apply(IEnumerable<IUpdatedPosition> positionsToApply)
		{
			foreach (var updatedPosition in positionsToApply)
			{
				// The index is read before removal so the updated position takes the same slot
				// among its siblings.
				var positionIndex = updatedPosition.Parent.List.IndexOf(updatedPosition.Original);
				updatedPosition.Parent.List.Remove(updatedPosition.Original);
				updatedPosition.Parent.Insert(positionIndex, updatedPosition.Updated);
			}
		}
	}
}
