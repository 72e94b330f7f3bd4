using System;

namespace SellaVia.Data.Update
{
	/// <summary>
	/// Provides an implementation of type <see cref="IUpdateProgressState"/>.
	/// </summary>
	public sealed class UpdateProgressState : IUpdateProgressState
	{
		/// <summary>
		/// Creates a new instance of type <see cref="UpdateProgressState"/>.
		/// </summary>
		public UpdateProgressState() { }

		/// <inheritdoc/>
		public int Index { get; set; }

		/// <inheritdoc/>
		public string Info { get; set; }

		/// <inheritdoc/>
		public bool Finished { get; set; }
	}
}
