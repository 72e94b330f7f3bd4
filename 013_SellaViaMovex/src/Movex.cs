using System.Collections.Generic;
using System.Security;
using System.Text;

namespace SellaVia.Movex
{
	/// <summary>
	/// Factory zum ermitteln von Movex Interface Objekten. Movex ist eine Singleton Klase.
	/// </summary>
	public class MovexFactory
	{
		/// <summary>
		/// One shared instance for all callers, so positions added by one caller stay visible to
		/// every other until Clear is called.
		/// </summary>
		private static IMovex movex = null;

		/// <summary>
		/// Holt das exisitierende Movex Objekt welches als Basis für alle Movex Operationen dient
		/// </summary>
		/// <returns>Movex Basis Objekt, basierend auf der das Interface zugriff besteht</returns> 
		public static IMovex GetMovex()
		{
			// Created on the first call; every later call returns the same object.
			if (movex == null)
			{
				movex = new Movex();
			}
			return movex;
		}

		/// <summary>
		/// Holt ein neues MovexPosition Objekt. Eine MovexPosition liegt im Normalfall auf einem Movex Config File.
		/// </summary>
		/// <param name="marking">Markingname</param>
		/// <returns>Neues MovexPosition Objekt</returns>
		public static IMovexPosition GetNewMovexPosition(string marking)
		{
			return new MovexPosition(marking);
		}

		/// <summary>
		/// Holt ein neues MovexItem Objekt. Ein MovexItem bezeichnet einen einzelnen Artikel
		/// </summary>
		/// <param name="bezeichnung">Bezeichnung der Artikel</param>
		/// <param name="artNum">Artikelnummer</param>
		/// <param name="stueck">Anzahl</param>
		/// <returns>Neues MovexItem Objekt</returns>
		public static IMovexItem GetNewMovexItem(string bezeichnung, string artNum, int stueck)
		{
			return new MovexItem(bezeichnung, artNum, stueck);
		}

	}

	/// <summary>
	/// Hands the one Movex object to the program's services as its IMovexService.
	/// </summary>
	public class MovexServiceFactory : SellaVia.Common.IServiceFactory
	{
		public SellaVia.Common.IService CreateService()
		{
			return (SellaVia.Common.IService)MovexFactory.GetMovex();
		}
	}

	/// <summary>
	/// Movex Basis Objekt
	/// </summary>
	class Movex : IMovex, SOLRITO.Contracts.IMovexService
	{
		/// <summary>
		/// Returned directly by Positions, so callers add positions to this list and GetXML writes
		/// them in list order.
		/// </summary>
		private List<IMovexPosition> positions = new List<IMovexPosition>();

		/// <summary>
		/// Nothing to set up or free: the object lives as long as the program.
		/// </summary>
		public void OnApplicationServiceLoadFinished(SOLRITO.Contracts.IApplicationService sender)
		{
		}

		public void Dispose()
		{
		}

		/// <summary>
		/// Reinitialisiert das interne Datenobjekt
		/// </summary>
		public void Clear()
		{
			// Only empties the list; position objects held elsewhere are not changed.
			positions.Clear();
		}

		/// <summary>
		/// Gibt eine Liste der für das MovexObjekt registrierten MovexPositionen gibt.
		/// </summary>
		public List<IMovexPosition> Positions
		{
			get
			{
				return positions;
			}
		}

		/// <summary>
		/// Erzeugt die Interfacedaten im notwendigen XML Format
		/// </summary>
		/// <returns>XML Repräsentation des Objektes.</returns>
		public string GetXML()
		{
			StringBuilder config = new StringBuilder();
			config.Append("<MOVEX_CONFIG>");

			for (int i = 0; i < positions.Count; i++)
			{
				config.Append("<POSITION>");
				// The marking passes through XML.RemoveNotAllowXMLChars before it is put into the
				// attribute.
				config.Append($"<Position value=\"{XML.RemoveNotAllowXMLChars(positions[i].Marking)}\"/>");

				for (int j = 0; j < positions[i].Items.Count; j++)
				{
					// Element names are numbered from 1 by list index, e.g. the third item becomes
					// <Item3>...</Item3>.
					config.Append($"<Item{j + 1}>");
					config.Append($"<ArtNum value=\"{SecurityElement.Escape(positions[i].Items[j].ArtNum)}\" />");
					config.Append($"<Bezeichnung value=\"{SecurityElement.Escape(positions[i].Items[j].Bezeichnung)}\" />");
					config.Append($"<Stueck value=\"{positions[i].Items[j].Stueck}\" />");

					foreach (var item in positions[i].Items[j].AppendProperties)
					{
						// Each dictionary key becomes an element name, written after Stueck.
						config.Append($"<{item.Key} value=\"{SecurityElement.Escape(item.Value)}\" />");
					}
					// The closing tag must use the same j + 1 as the opening tag.
					config.Append($"</Item{j + 1}>");
				}

				config.Append("</POSITION>");
			}

			config.Append("</MOVEX_CONFIG>");
			return config.ToString();
		}
	}
}
