/*
 * Builds one XML document string for a list of stud rails. The root is a noi DOCUMENT with a
 * single SECTION of type model. That section holds each rail's XML from XML_StudRail in list
 * order, all at the same point and angle and with the element placing given to the constructor.
 */
using System;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Common;
using SellaVia.Data;
using SellaVia.Math;
using SellaVia.Measurement;

namespace SOLRITO.AllPlan
{
    [Serializable]
    class XML_Arrangement
    {
        private IRailList _arrangement;
        private EElementPlacing _site;

        public XML_Arrangement(IRailList arrangement, EElementPlacing site)
        {
            _arrangement = arrangement;
            _site = site;
        }

        public string GetXMLNementschek(PointD point, double angle)
        {
            string template = string.Empty;

            #region Zugeschnitten 2015
            template = "<?xml version='1.0' encoding='ISO-8859-1'?>" +
                       "<noi:DOCUMENT xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance' xmlns:noi='NOISchema.xsd' xmlns='NOISchema.xsd' version='V17.1' xsi:schemaLocation='N_O_I_S_c_h_e_m_a.xsd N_O_I_S_c_h_e_m_a.xsd' >";
            template += "<noi:SECTION type='model' >";
            template = template.Replace("'", '"'.ToString());

            // A null rail list still produces a well-formed document with an empty SECTION.
            if (_arrangement != null)
            {
                foreach (IStudRail studRail in _arrangement)
                {
                    XML_StudRail xmlStudRail = new XML_StudRail(studRail, _site);
                    template += xmlStudRail.GetXMLNementschek(point, angle);
                }
            }

            template += "</noi:SECTION></noi:DOCUMENT>";
            #endregion
			
            // This replace also turns single quotes in the rail XML into double quotes, and each
            // '>' gets a CR LF after it.
            template = template.Replace("'", '"'.ToString());
            template = template.Replace(">", ">\r\n");

            return template;
        }
    }
}
