/*
 * Walks a structure tree depth-first and collects an OutdatedPosition for each position that the
 * held survey says needs an update, pairing it with its parent. Components recurse into their
 * children, and elements that are neither components nor positions add nothing.
 */
using ASFrame.Extensions;
using SellaVia.Data;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SellaVia.Data.Update
{
	/// <summary>
	/// Provides an implementation of type <see cref="IOutdatedPositionProvider"/>, holding an <see cref="IOutdatedPositionSurvey"/>
	/// which enables update checks.
	/// </summary>
	public sealed class OutdatedPositionProvider : IOutdatedPositionProvider
	{
		private readonly IOutdatedPositionSurvey m_outdatedPositionResultSurvey;

		/// <summary>
		/// Creates a new instance of type <see cref="OutdatedPositionProvider"/>.
		/// </summary>
		/// <param name="outdatedPositionResultSurvey"></param>
		public OutdatedPositionProvider(IOutdatedPositionSurvey outdatedPositionResultSurvey)
		{
			m_outdatedPositionResultSurvey = GuardExtensions.ThrowIfNull(() => outdatedPositionResultSurvey);
		}

		/// <inheritdoc/>
		public IEnumerable<IOutdatedPosition> ProvideFrom(StructureElement element)
		{
			if (element is null)
				throw new ArgumentNullException(nameof(element));

			var outdatedPositions = new List<IOutdatedPosition>();
			// IsAssignableFrom on the runtime type also matches subclasses, so derived component
			// types recurse too.
			if (typeof(StructureComponent).IsAssignableFrom(element.GetType()))
			{
				foreach (var child in ((StructureComponent)element).List.Cast<StructureElement>())
				{
					// Child order is kept, so with children A and B, A's outdated positions come
					// before B's.
					outdatedPositions.AddRange(ProvideFrom(child));
				}
			}
			else if (typeof(StructurePosition).IsAssignableFrom(element.GetType()))
			{
				var position = (StructurePosition)element;
				if (m_outdatedPositionResultSurvey.UpdateNecessary(position))
				{
					// The parent is recorded so the apply step can find and replace this position
					// in the parent's list.
					outdatedPositions.Add(new OutdatedPosition(element.Parent, (StructurePosition)element));
				}
			}
			// An empty component, or a position needing no update, gives an empty list rather than
			// null.
			return outdatedPositions;
		}
	}
}
