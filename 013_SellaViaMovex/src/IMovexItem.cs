using System.Collections.Generic;

namespace SellaVia.Movex
{
	/// <summary>
	/// Schnittstelle eines MovexItems.
	/// </summary>
	public interface IMovexItem
	{
		/// <summary>
		/// Artikelnummer
		/// </summary>
		string ArtNum { get; set; }

		/// <summary>
		/// Artikelbezeichnung
		/// </summary>
		string Bezeichnung { get; set; }

		/// <summary>
		/// Anzahl
		/// </summary>
		int Stueck { get; set; }

		/// <summary>
		/// Zusätzliche Properties, bzw Bacode
		/// </summary>
		Dictionary<string, string> AppendProperties { get; }
	}
}
