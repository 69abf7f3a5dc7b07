/*
 * Reads an XML rejection string and returns either the text of its first mot_rechazo element or
 * the detid values found under it, joined by commas.
 */
using System.Collections.Generic;
using System.Xml;

namespace Notificaciones
{
    public static class TranslateMotivoRechazo
    {
        public static string GetMotivoRechazo(string motivo) 
        {
            XmlDocument xmldoc = new XmlDocument();
            // Without a resolver, DTDs and other external references in the input are not fetched.
            xmldoc.XmlResolver = null;
            xmldoc.LoadXml(motivo);
            // Searches all descendants; if none is found, the next line throws.
            XmlNode node = xmldoc.SelectSingleNode("./descendant::mot_rechazo");
            return node.InnerText;
        }
        public static string GetDetOrdIdFromMotivoRechazo(string motivo)
        {
            XmlDocument xmldoc = new XmlDocument();
            xmldoc.XmlResolver = null;
            string detord_id="";
            string detalles="";
            xmldoc.LoadXml(motivo);

            XmlNode node =xmldoc.SelectSingleNode("./descendant::rechazo");

            // Only detalles inside the first rechazo element are read.
            XmlNodeList elemList = node.SelectNodes("./descendant::detalles");
            foreach (XmlNode detallesNode in elemList)
            {
                foreach (XmlNode childNode in detallesNode.ChildNodes)
                {
                    // Only direct children named detid count; for detalles holding detid 5 and 7,
                    // this builds "5,7,".
                    if (childNode.Name == "detid")
                    { 
                        detord_id = childNode.InnerText;
                        detalles = detalles+detord_id+",";
                    }
                }
            }
            // Drops the trailing comma, giving "5,7"; with no detid found, an empty string is
            // returned.
            if (detalles.Length > 0)
            { detalles = detalles.Remove(detalles.Length-1); }
            return detalles;
        }
    }
}
