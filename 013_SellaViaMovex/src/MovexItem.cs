/*
 * Holds one article's number, description, count and extra name/value pairs, which Movex.GetXML
 * writes out as one numbered Item element inside its position.
 */
using System.Collections.Generic;

namespace SellaVia.Movex
{

	/// <summary>
	/// Movex Item
	/// </summary>
	class MovexItem : IMovexItem
	{
		private string artNum = string.Empty;
		private string bezeichnung = string.Empty;
		private int stueck = 0;
		/// <summary>
		/// Created once and exposed without a setter, so callers add entries in place; GetXML turns
		/// each key into an element name, so keys must be valid XML names.
		/// </summary>
		private Dictionary<string, string> appendProperties = new Dictionary<string, string>();

		public MovexItem(string bezeichnung, string artNum, int stueck)
		{
			this.bezeichnung = bezeichnung;
			this.artNum = artNum;
			this.stueck = stueck;
		}

		public string ArtNum
		{
			get { return artNum; }
			set { artNum = value; }
		}

		public string Bezeichnung
		{
			get { return bezeichnung; }
			set { bezeichnung = value; }
		}

		public int Stueck
		{
			get { return stueck; }
			set { stueck = value; }
		}

		public Dictionary<string, string> AppendProperties
		{
			get { return appendProperties; }
		}

	}
}
