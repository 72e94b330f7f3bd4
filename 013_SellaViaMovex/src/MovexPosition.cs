/*
 * Holds a marking and its item list, which Movex.GetXML writes out as one POSITION element.
 */
using System.Collections.Generic;

namespace SellaVia.Movex
{
	/// <summary>
	/// Movex Position
	/// </summary>
	class MovexPosition : IMovexPosition
	{

		private string marking = string.Empty;
		/// <summary>
		/// Callers fill this list in place through Items; its order sets the Item1, Item2 numbering
		/// in GetXML.
		/// </summary>
		private List<IMovexItem> items = new List<IMovexItem>();

		public MovexPosition(string marking)
		{
			this.marking = marking;
		}

		public string Marking
		{
			get { return marking; }
			set { marking = value; }
		}

		public List<IMovexItem> Items
		{
			get { return items; }
		}

	}
}
