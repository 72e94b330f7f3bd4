using System.Collections.Generic;

namespace SellaVia.Movex
{
	/// <summary>
	/// Basis Schnittstelle für Movex Actions. 
	/// </summary>
	public interface IMovex
	{
		/// <summary>
		/// Reinitialisiert das interne Datenobjekt
		/// </summary>
		void Clear();

		/// <summary>
		/// Gibt eine Liste der für das MovexObjekt registrierten MovexPositionen gibt. 
		/// </summary>
		List<IMovexPosition> Positions { get; }

		/// <summary>
		/// Erzeugt die Interfacedaten im notwendigen XML Format
		/// </summary>
		/// <returns>XML Reprdsentation des Objektes.</returns>
		string GetXML();
	}
}
