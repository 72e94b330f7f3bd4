using System;
using System.Collections.Generic;

namespace SellaVia.Data.Update
{
	/// <summary>
	/// Describes an implementation of <see cref="IOutdatedPositionUpdateProgressSummary"/>.
	/// </summary>
	public sealed class OutdatedPositionUpdateProgressSummary : IOutdatedPositionUpdateProgressSummary
	{
		/// <summary>
		/// Creates a new instance of type <see cref="OutdatedPositionUpdateProgressSummary"/>.
		/// </summary>
		/// <param name="successfull"></param>
		/// <param name="exceptions"></param>
		/// <param name="updatedPositions"></param>
		public OutdatedPositionUpdateProgressSummary(bool successfull, IEnumerable<Exception> exceptions, IEnumerable<IUpdatedPosition> updatedPositions)
		{
			Successfull = successfull;
			// Exceptions and UpdatedPositions are stored as given, without null checks or copying;
			// callers enumerating them must handle null themselves.
			Exceptions = exceptions;
			UpdatedPositions = updatedPositions;
		}

		/// <inheritdoc/>
		public bool Successfull { get; }

		/// <inheritdoc/>
		public IEnumerable<Exception> Exceptions { get; }

		/// <inheritdoc/>
		public IEnumerable<IUpdatedPosition> UpdatedPositions { get; }
	}
}
