// A replacement of the agencies' SOAP service "Servicios", which is outside this project and not
// part of the product. It serves only the two members the Windows service (010) calls:
// EXTRAE_CODIFICAR_AVISO codes a spot it accepts, EXTRAE_ORDEN checks an order and its detail lines.
// Each checks the message against plain rules of its own and answers in the positional shapes
// 010's Funciones reads (contracts/services.md section 4); ERRORID 99 means it could not read it.
using System;
using System.Collections.Generic;
using System.Threading;
using System.Web.Services;
using System.Web.Services.Description;
using System.Web.Services.Protocols;
using System.Xml;

namespace Agencias
{
    [WebService(Namespace = Ns)]
    [WebServiceBinding(Name = "ServiciosSoap", Namespace = Ns)]
    public class Servicios : WebService
    {
        const string Ns = "http://tempuri.org/ServicioAgencias/Servicios";

        // Codes handed out to accepted spots: a counter started from the clock, so a restart does
        // not hand out a code again.
        static long ultimoCodigo = (DateTime.UtcNow.Ticks - new DateTime(2000, 1, 1).Ticks) / TimeSpan.TicksPerMillisecond;

        // Reply: <MENSAJE><COD_MEGATIME/><COD_AG_MEDIOS/><ERROR><ERRORID/><GLOSAERROR/></ERROR>*</MENSAJE>,
        // one ERROR per broken rule, or one with ERRORID 0 when the spot is accepted and coded.
        [WebMethod]
        [SoapDocumentMethod(Ns + "/EXTRAE_CODIFICAR_AVISO", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string EXTRAE_CODIFICAR_AVISO(string StrXMLDatos)
        {
            string ilegible;
            XmlNode aviso = Leer(StrXMLDatos, "/MENSAJE/SOLICITUD", out ilegible);
            if (aviso == null)
                return Error99(ilegible);

            var errores = new List<Error>();
            if (Texto(aviso, "CLT_RUT") == "")
                errores.Add(new Error(1, "Aviso sin cliente"));
            if (Texto(aviso, "COD_AG_MEDIOS") == "")
                errores.Add(new Error(2, "Aviso sin codigo de la agencia de medios"));
            if (Texto(aviso, "GLOSA") == "")
                errores.Add(new Error(3, "Aviso sin glosa"));
            int duracion;
            if (!int.TryParse(Texto(aviso, "DURACION"), out duracion) || duracion <= 0)
                errores.Add(new Error(4, "Duracion del aviso invalida"));

            var doc = new XmlDocument();
            XmlElement mensaje = Hijo(doc, "MENSAJE", null);
            Hijo(mensaje, "COD_MEGATIME", errores.Count == 0 ? "AV" + Interlocked.Increment(ref ultimoCodigo) : "");
            Hijo(mensaje, "COD_AG_MEDIOS", Texto(aviso, "COD_AG_MEDIOS"));
            if (errores.Count == 0)
                errores.Add(new Error(0, ""));
            foreach (Error e in errores)
                e.Escribir(mensaje);
            return doc.OuterXml;
        }

        // Reply: <MENSAJE> [0] ORD_NRO, [1] ORD_CANAL, [2] DETALLE with one REGISTRODETALLE per line
        // ([0] IDDETALLE, [1] TEMA, [2] ERROR), [3] ERROR of the order itself </MENSAJE>.
        // Codes: 20 a line that cannot be aired, 21 no client, 22 no media agency, 24 missing data.
        [WebMethod]
        [SoapDocumentMethod(Ns + "/EXTRAE_ORDEN", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string EXTRAE_ORDEN(string StrXMLDatos)
        {
            string ilegible;
            XmlNode orden = Leer(StrXMLDatos, "/MENSAJE/ORDEN", out ilegible);
            if (orden == null)
                return Error99(ilegible);
            // The reply names the order by its number; without one there is nothing to answer to.
            if (Texto(orden, "ORD_NRO") == "")
                return Error99("Orden sin numero");

            XmlNodeList lineas = orden.SelectNodes("DETALLE/REGISTRODETALLE");
            var enc = new Error(0, "");
            if (Texto(orden, "RUT_CLIENTE") == "")
                enc.Agregar(21, "Orden sin cliente");
            if (Texto(orden, "ORD_AGNM_RUT") == "")
                enc.Agregar(22, "Orden sin agencia de medios");
            if (lineas.Count == 0)
                enc.Agregar(24, "Orden sin detalle");
            int cantidad;
            if (int.TryParse(Texto(orden, "ORD_CANT_DET"), out cantidad) && cantidad != lineas.Count)
                enc.Agregar(24, "La cantidad de detalle no coincide con las lineas enviadas");

            var doc = new XmlDocument();
            XmlElement mensaje = Hijo(doc, "MENSAJE", null);
            Hijo(mensaje, "ORD_NRO", Texto(orden, "ORD_NRO"));
            Hijo(mensaje, "ORD_CANAL", Texto(orden, "ORD_CANAL"));
            XmlElement detalle = Hijo(mensaje, "DETALLE", null);
            foreach (XmlNode linea in lineas)
            {
                var det = new Error(0, "");
                if (Texto(linea, "PROGRAMA") == "")
                    det.Agregar(20, "Detalle sin programa");
                if (Texto(linea, "TEMA") == "")
                    det.Agregar(20, "Detalle sin codigo de aviso");
                if (Texto(linea, "FECHA") == "")
                    det.Agregar(24, "Detalle sin fecha");
                XmlElement registro = Hijo(detalle, "REGISTRODETALLE", null);
                Hijo(registro, "IDDETALLE", Texto(linea, "IDDETALLE"));
                Hijo(registro, "TEMA", Texto(linea, "TEMA"));
                det.Escribir(registro);
            }
            enc.Escribir(mensaje);
            return doc.OuterXml;
        }

        // The element at path in the message, or null with the reason it cannot be read.
        static XmlNode Leer(string xml, string ruta, out string ilegible)
        {
            ilegible = "Mensaje sin " + ruta.Substring(ruta.LastIndexOf('/') + 1);
            var doc = new XmlDocument();
            doc.XmlResolver = null;
            try
            {
                doc.LoadXml(xml ?? "");
            }
            catch (XmlException ex)
            {
                ilegible = string.Format("Mensaje ilegible en linea {0} posicion {1}", ex.LineNumber, ex.LinePosition);
                return null;
            }
            return doc.SelectSingleNode(ruta);
        }

        static string Error99(string glosa)
        {
            var doc = new XmlDocument();
            new Error(99, glosa).Escribir(Hijo(doc, "MENSAJE", null));
            return doc.OuterXml;
        }

        static string Texto(XmlNode padre, string nombre)
        {
            XmlNode nodo = padre.SelectSingleNode(nombre);
            return nodo == null ? "" : nodo.InnerText.Trim();
        }

        static XmlElement Hijo(XmlNode padre, string nombre, string texto)
        {
            XmlDocument doc = padre as XmlDocument ?? padre.OwnerDocument;
            XmlElement e = doc.CreateElement(nombre);
            if (texto != null)
                e.InnerText = texto;
            padre.AppendChild(e);
            return e;
        }

        // One ERROR element: the lowest code of the rules broken, with their reasons joined.
        class Error
        {
            int codigo;
            string glosa;

            public Error(int codigo, string glosa)
            {
                this.codigo = codigo;
                this.glosa = glosa;
            }

            public void Agregar(int codigo, string glosa)
            {
                this.codigo = this.codigo == 0 ? codigo : Math.Min(this.codigo, codigo);
                this.glosa = this.glosa == "" ? glosa : this.glosa + ", " + glosa;
            }

            public void Escribir(XmlNode padre)
            {
                XmlElement error = Hijo(padre, "ERROR", null);
                Hijo(error, "ERRORID", codigo.ToString());
                Hijo(error, "GLOSAERROR", glosa);
            }
        }
    }
}
