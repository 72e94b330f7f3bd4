/*
 * Turns one stud rail element into an XML fragment that places a catalog macro. The position is
 * the element's insert point, rotated by the host angle and shifted by the host point. The
 * orientation adds the rail's own angle, given in degrees, and rails on the UP side are also
 * turned half a turn about the x axis. The article number lookup fixes the taxonomy code. That
 * code then decides whether a spacing value or start and end overhangs are written as parameters.
 */
using System;



using System.Xml.Linq;

using System.Windows;




using System.Text.RegularExpressions;

using System.Linq;





using SellaVia.Math;

using SOLRITO.Contracts;

using SOLRITO.Project;









namespace SOLRITO.AllPlan

{
	[Serializable]

	class XML_StudRailElement

	{

		private IStudRailElement _studRailElement;

		private EElementPlacing _site;

		/// <summary>
		/// The lookup object is built only when the first fragment is generated.
		/// </summary>
		private Lazy<ArticleNumber> articleNumber = new Lazy<ArticleNumber>();



		public XML_StudRailElement(IStudRailElement studRailElement, EElementPlacing site)

		{

			_studRailElement = studRailElement;

			_site = site;

		}

		

		public string GetXMLNementschek(PointD point, double angle, PointD insertPoint, double alfa)

		{

			string studRail = string.Empty;



			double derx, dery, derz;

			double cosA, sinA, cosB, sinB;

			double rx;



            string articleNumberMarking = articleNumber.Value.Get_ArticleNumber(_studRailElement.Marking);



			string taxonomyCode = string.Empty;



			int idd = 0;



			// Diameter and height come from the first anchor and fall back to 0 when the rail has
			// no anchors. spac likewise needs a second anchor.
			int da = _studRailElement.Anchors.Count > 0 ? _studRailElement.Anchors[0].da : 0, ha = _studRailElement.Anchors.Count > 0 ? _studRailElement.Anchors[0].ha : 0;



			double spac = _studRailElement.Anchors.Count > 1 ? _studRailElement.Anchors[1].Distance : 0;



			// Rotates insertPoint by angle and adds point: angle π/2, insertPoint (10, 0) and
			// point (100, 200) give derx ≈ 100 and dery = 210.
			derx = System.Math.Cos(angle) * insertPoint.X - System.Math.Sin(angle) * insertPoint.Y + point.X;

			dery = System.Math.Sin(angle) * insertPoint.X + System.Math.Cos(angle) * insertPoint.Y + point.Y;



			// alfa is converted from degrees to radians before the host angle is added.
			double RO = alfa * Math.PI / 180.0 + angle;



			// UP rails get rx = π and are lowered by the anchor height ha.
			if ( _site.ToString() == EElementPlacing.UP.ToString() ) {



				rx = System.Math.PI;

				derz = point.Z - ha;



			} else {



				rx = 0;

				derz = point.Z;



			}



			// Rounding to 8 places turns residues such as sin(π) ≈ 1.2e-16 into exact 0, so the
			// matrix carries clean 0 and ±1 entries.
			cosA = System.Math.Round(Math.Cos(RO), 8);

			sinA = System.Math.Round(Math.Sin(RO), 8);

			cosB = System.Math.Round(Math.Cos(rx), 8);

			sinB = System.Math.Round(Math.Sin(rx), 8);



			// An empty lookup result chooses a placeholder article text based on whether the
			// marking contains HDB-F. Either way, the taxonomy code then differs from the one used
			// for found articles.
			if (articleNumberMarking.Length == 0)

			{

				if (Regex.IsMatch(_studRailElement.Marking, "HDB-F"))

				{



					// Abgleich der neuen Positionen im Dehnugskatalog



                    taxonomyCode = "Durchstanzbewehrung HDB-F";

                    articleNumberMarking = "auf Anfrage HDB-F";



				}

				else

				{



					// Abgleich der neuen Positionen im Dehnugskatalog



					taxonomyCode = "HDB Sonderkonstruktionen";

					articleNumberMarking = "auf Anfrage HDB - SK";



				}



			}

			else

			{

				// Abgleich der neuen Positionen im Dehnugskatalog



                taxonomyCode = "Durchstanzbewehrung HDB";



			}



            // The matrix is the rotation about z by RO times the rotation about x by rx, with the
            // translation in the fourth column. For an UP rail with RO = 0, the upper 3×3 block is
            // diag(1, -1, -1). idd is always 0, and each call draws a new GUID.
            studRail = "" +

                "<noi:BIE_MACROCATALOGREFERENCE>" +

                "<noi:UUID drawingId='" + System.Guid.NewGuid().ToString() + "' elementId='" + idd.ToString() + "' />" +

                "<noi:BIE_MACROCATALOGREFERENCE_STYLE catalogPath='DALNONO-LANLADEX' taxonomyCode='" + taxonomyCode + "' taxonomySubCode='' articleCode='" + articleNumberMarking + "'>" +



                "<noi:GEO_MATRIX_4X4 m11='" + cosA + "' m12='" + (-sinA * cosB).ToString() + "' m13='" + (-sinA * -sinB).ToString() + "' m14='" + derx + "'" +

                " m21='" + sinA + "' m22='" + (cosA * cosB).ToString() + "' m23='" + (cosA * -sinB).ToString() + "' m24='" + dery + "'" +

                " m31='0' m32='" + sinB + "' m33='" + cosB + "' m34='" + derz + "'" +

                " m41='0' m42='0' m43='0' m44='1' />" +

                "<noi:PARAMETERS>";



            // Only rails with a found article write the second anchor's spacing as a single value.
            // All others describe their layout through overhangs.
            if (taxonomyCode =="Durchstanzbewehrung HDB")

            {

                studRail += "<noi:PARAMETER name='Anker pro Element' value='" + _studRailElement.Anchors.Count.ToString() + "' />" +

                    "<noi:PARAMETER name='Ankerdurchmesser' value='" + da.ToString() + "' />" +

                    "<noi:PARAMETER name='Ankerhöhe' value='" + ha.ToString() + "' />" +

                    "<noi:PARAMETER name='Ankerabstand' value='" + spac.ToString() + "' />";



                // Every anchor after the first adds its own numbered distance entry, so three
                // anchors give entries 1 and 2.
                for (int i = 1; i < _studRailElement.Anchors.Count; i++)

                {

                    studRail += "<noi:PARAMETER name='Ankerabstand " + i.ToString() + " ' value='" + _studRailElement.Anchors[i].Distance.ToString() + "' />";



                }

            }

            else

            {



                studRail += "<noi:PARAMETER name='Anker pro Element' value='" + _studRailElement.Anchors.Count.ToString() + "' />" +

                    "<noi:PARAMETER name='Ankerdurchmesser' value='" + da.ToString() + "' />" +

                    "<noi:PARAMETER name='Ankerhöhe' value='" + ha.ToString() + "' />";



                // The first anchor's distance is written as the start overhang.
                double startdist = _studRailElement.Anchors.Count > 0 ? _studRailElement.Anchors[0].Distance : 0;

                studRail += "<noi:PARAMETER name='Überstand Anfang' value='" + startdist.ToString() + "' />";



                for (int i = 1; i < _studRailElement.Anchors.Count; i++)

                {

                    studRail += "<noi:PARAMETER name='Ankerabstand " + i.ToString() + " ' value='" + _studRailElement.Anchors[i].Distance.ToString() + "' />";

                }



                string m = _studRailElement.Marking;



                if (_studRailElement.Marking.Contains("HDB-F"))

                {

                    studRail += "<noi:PARAMETER name='Überstand Ende' value='" + (75).ToString() + "' />";

                    // Reads the text between '=' and 'cm', skipping one character after '=' and
                    // one before 'cm'. For '= 30 cm' the text starts 2 after '=' and runs 2
                    // characters, giving 30.
                    studRail += "<noi:PARAMETER name='Betondeckung unten' value='" + m.Substring((m.IndexOf("=") + 2), (m.IndexOf("cm") - m.IndexOf("=") - 3)) + "' />";

                }

                else

                {

                    // The end overhang is the rail length minus the sum of all anchor distances:
                    // length 500 with distances 50, 100 and 100 leaves 250.
                    studRail += "<noi:PARAMETER name='Überstand Ende' value='" + (_studRailElement.Length - _studRailElement.Anchors.Sum(n => n.Distance)).ToString() + "' />";

                }

            }

            studRail = studRail + "</noi:PARAMETERS></noi:BIE_MACROCATALOGREFERENCE_STYLE></noi:BIE_MACROCATALOGREFERENCE>";



			// The numbers were concatenated with the current culture, so decimal commas become
			// dots here. Any comma in the article or marking text is replaced too.
			studRail = studRail.Replace(",", ".");



			return studRail;



		}

	}

}
