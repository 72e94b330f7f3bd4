using System.Collections.Generic;

namespace SellaVia.Movex
{
	/// <summary>
	/// Schnittstelle einer MovexConfig Position
	/// </summary>
	public interface IMovexPosition
	{

		/// <summary>
		/// Holt den Markingnamen
		/// </summary>
		string Marking { get; set; }

		/// <summary>
		/// MovIntegrator Objektitems
		/// </summary>
		List<IMovexItem> Items { get; }
	}
}
