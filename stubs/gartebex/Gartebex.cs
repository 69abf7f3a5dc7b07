// A replacement of the outside "Gartebex" SOAP services that 007 (COMUNES) and 009 (BRARETIX) call
// through their proxies; not part of the product. It serves only the called members, each under its
// proxy's SOAP namespace (HBASE/ for COMUNES, ServicioWebGeneral/ for BRARETIX). Agreements, users
// with their open sessions and the code lists come from gartebex.xml; the sessions' context values
// and checkpoint stacks are kept in memory. An unknown session or bad input answers with the <error>
// table (cod_error, gls_error, ws_error, met_error) that the callers check.
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Web.Services;
using System.Xml;

namespace Gartebex
{
    class Fallo : Exception { public Fallo(string m) : base(m) { } }

    static class Datos
    {
        static readonly DataSet ds = Cargar();

        static DataSet Cargar()
        {
            var d = new DataSet();
            d.ReadXml(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "gartebex.xml"));
            d.Tables.Add("contexto").Columns.AddRange(new[] { "sesID", "ctxID", "ctx_valor" }.Select(c => new DataColumn(c)).ToArray());
            d.Tables.Add("pila").Columns.AddRange(new[] { "sesID", "chkID", "chk_url", "chk_querystring" }.Select(c => new DataColumn(c)).ToArray());
            return d;
        }

        // Runs one call under the lock. p(name) reads a child of <parametros> (any case, "" when absent);
        // a Fallo (-1) or any other failure (-2) becomes the <error> table.
        public static DataSet Atender(string metodo, string xml, Func<Func<string, string>, DataTable[]> cuerpo)
        {
            var r = new DataSet();
            lock (ds)
                try
                {
                    var doc = new XmlDocument();
                    doc.LoadXml(xml);
                    if (doc.DocumentElement.Name != "parametros") throw new Fallo("Se esperaba <parametros>");
                    Func<string, string> p = n => doc.DocumentElement.ChildNodes.Cast<XmlNode>()
                        .Where(x => string.Equals(x.Name, n, StringComparison.OrdinalIgnoreCase)).Select(x => x.InnerText).FirstOrDefault() ?? "";
                    r.Tables.AddRange(cuerpo(p));
                }
                catch (Exception e)
                {
                    r = new DataSet();
                    var t = r.Tables.Add("error");
                    foreach (var c in new[] { "cod_error", "gls_error", "ws_error", "met_error" }) t.Columns.Add(c);
                    t.Rows.Add(e is Fallo ? "-1" : "-2", e.Message, "Gartebex", metodo);
                }
            return r;
        }

        // A filter from column/value pairs: F("sesID", s, "ctxID", c) is "sesID = 's' AND ctxID = 'c'".
        public static string F(params string[] cv) =>
            string.Join(" AND ", Enumerable.Range(0, cv.Length / 2).Select(i => cv[2 * i] + " = '" + cv[2 * i + 1].Replace("'", "''") + "'"));

        public static DataTable Tabla(string tabla) => ds.Tables[tabla];

        // The matching rows of a table, as a new table named for the reply.
        public static DataTable Filas(string tabla, string nombre, string filtro)
        {
            var t = ds.Tables[tabla].Clone();
            t.TableName = nombre;
            foreach (DataRow r in ds.Tables[tabla].Select(filtro)) t.ImportRow(r);
            return t;
        }

        public static void Borrar(string tabla, string filtro)
        {
            foreach (DataRow r in ds.Tables[tabla].Select(filtro)) r.Delete();
            ds.Tables[tabla].AcceptChanges();
        }

        public static DataRow Existe(string tabla, string columna, string valor, string que) =>
            ds.Tables[tabla].Select(F(columna, valor)).FirstOrDefault() ?? throw new Fallo(que + " inexistente: " + valor);

        public static string Sesion(string sesID) => (string)Existe("sesion", "sesID", sesID, "Sesión")["sesID"];

        // A list of one agreement (unknown agreement: Fallo), named as its table.
        public static DataTable PorConvenio(string tabla, string conID, params string[] mas)
        {
            Existe("convenio", "conID", conID, "Convenio");
            return Filas(tabla, tabla, F(new[] { "conID", conID }.Concat(mas).ToArray()));
        }
    }

    [WebService(Namespace = "http://tempuri.org/ServiciosWebBase/Gartebex_Navegador")]
    public class Navegador : WebService
    {
        // Pushes (url, querystring) on the session's stack under the next chkID, at most 1295 (the
        // caller keeps it as two base-36 digits).
        [WebMethod]
        public DataSet AgregarCheckpoint(string StrKeyConn, string StrXMLDatos) => Datos.Atender("AgregarCheckpoint", StrXMLDatos, p =>
        {
            var ses = Datos.Sesion(p("sesID"));
            var id = Datos.Tabla("pila").Select(Datos.F("sesID", ses)).Select(r => int.Parse((string)r["chkID"])).DefaultIfEmpty().Max() + 1;
            if (id > 1295) throw new Fallo("Pila de checkpoints llena");
            Datos.Tabla("pila").Rows.Add(ses, id.ToString(), p("url"), p("querystring"));
            return new[] { Datos.Filas("pila", "checkpoint", Datos.F("sesID", ses, "chkID", id.ToString())) };
        });

        // The checkpoint chkID of the session (no row when there is none); unless pop is "N" it also
        // leaves the stack.
        [WebMethod]
        public DataSet SacarCheckpoint(string StrKeyConn, string StrXMLDatos) => Datos.Atender("SacarCheckpoint", StrXMLDatos, p =>
        {
            var f = Datos.F("sesID", Datos.Sesion(p("sesID")), "chkID", p("chkID"));
            var t = Datos.Filas("pila", "checkpoint", f);
            if (p("pop") != "N") Datos.Borrar("pila", f);
            return new[] { t };
        });

        [WebMethod]
        public DataSet LimpiarCheckpoint(string StrKeyConn, string StrXMLDatos) => Datos.Atender("LimpiarCheckpoint", StrXMLDatos, p =>
        {
            var f = Datos.F("sesID", Datos.Sesion(p("sesID")));
            Datos.Borrar("pila", f);
            return new[] { Datos.Filas("pila", "checkpoint", f) };
        });
    }

    // Sessions: the user (table Usuario) and the context values (usuario1: ctxID, ctx_valor).
    [WebService(Namespace = "http://tempuri.org/ServiciosWebBase/Gartebex_Usuarios")]
    public class Usuarios : WebService
    {
        [WebMethod]
        public DataSet ValidarSesion(string StrKeyConn, string StrXMLDatos) => Datos.Atender("ValidarSesion", StrXMLDatos, p =>
        {
            var ses = Datos.Existe("sesion", "sesID", p("sesID"), "Sesión");
            return new[] { Datos.Filas("Usuario", "Usuario", Datos.F("usrID", (string)ses["usrID"])), Datos.Filas("contexto", "usuario1", Datos.F("sesID", p("sesID"))) };
        });

        [WebMethod]
        public DataSet ActualizarDatosSesion(string StrKeyConn, string StrXMLDatos) => Datos.Atender("ActualizarDatosSesion", StrXMLDatos, p =>
        {
            var ses = Datos.Sesion(p("sesID"));
            if (p("ctxID") == "") throw new Fallo("Falta ctxID");
            Datos.Borrar("contexto", Datos.F("sesID", ses, "ctxID", p("ctxID")));
            Datos.Tabla("contexto").Rows.Add(ses, p("ctxID"), p("ctx_valor"));
            return new[] { Datos.Filas("contexto", "usuario1", Datos.F("sesID", ses)) };
        });

        // Drops the context value named by param (all of them when param is empty).
        [WebMethod]
        public DataSet LimpiarContextoSesion(string StrKeyConn, string StrXMLDatos) => Datos.Atender("LimpiarContextoSesion", StrXMLDatos, p =>
        {
            var ses = Datos.Sesion(p("sesID"));
            Datos.Borrar("contexto", p("param") == "" ? Datos.F("sesID", ses) : Datos.F("sesID", ses, "ctxID", p("param")));
            return new[] { Datos.Filas("contexto", "usuario1", Datos.F("sesID", ses)) };
        });
    }

    // BRARETIX's SBGartebexUsuarios and SBGartebexUsuariosMiddle share this namespace.
    [WebService(Namespace = "http://tempuri.org/ServicioWebGeneral/Gartebex_Usuarios")]
    public class UsuariosGeneral : Usuarios { }

    // Code lists (table codigos: cod_codigo, cod_glosa) of one type, for a valid session.
    [WebService(Namespace = "http://tempuri.org/SBServiciosWeb/Gartebex_TablasCodigos")]
    public class Codigos : WebService
    {
        [WebMethod]
        public DataSet TablasCodigos(string StrKeyConn, string StrXMLDatos) => Datos.Atender("TablasCodigos", StrXMLDatos, p =>
        {
            Datos.Sesion(p("SesID"));
            Datos.Existe("codigo", "cod_tipo", p("TipoCodigo"), "Tipo de código");
            return new[] { Datos.Filas("codigo", "codigos", Datos.F("cod_tipo", p("TipoCodigo"))) };
        });
    }

    [WebService(Namespace = "http://tempuri.org/ServicioWebGeneral/Gartebex_TablasCodigos")]
    public class CodigosGeneral : Codigos
    {
        [WebMethod]
        public DataSet ListarComunas(string StrKeyConn, string StrXMLDatos) => Datos.Atender("ListarComunas", StrXMLDatos, p =>
        {
            Datos.Existe("ciudad", "ciu_codigo", p("ciu_codigo"), "Ciudad");
            return new[] { Datos.Filas("comuna", "comuna", Datos.F("ciu_codigo", p("ciu_codigo"))) };
        });

        [WebMethod]
        public DataSet ListarCuidad(string StrKeyConn, string StrXMLDatos) => Datos.Atender("ListarCuidad", StrXMLDatos, p => new[] { Datos.PorConvenio("ciudad", p("conID")) });

        [WebMethod]
        public DataSet ServiciosXConvenio(string StrKeyConn, string StrXMLDatos) => Datos.Atender("ServiciosXConvenio", StrXMLDatos, p => new[] { Datos.PorConvenio("servicio", p("conID")) });

        [WebMethod]
        public DataSet TiposDocumentosXConvenio(string StrKeyConn, string StrXMLDatos) => Datos.Atender("TiposDocumentosXConvenio", StrXMLDatos, p => new[] { Datos.PorConvenio("tipodoc", p("conID")) });

        // TipoCart, when given, keeps the templates of that portfolio type.
        [WebMethod]
        public DataSet PlantillaCapXConvenio(string StrKeyConn, string StrXMLDatos) => Datos.Atender("PlantillaCapXConvenio", StrXMLDatos, p =>
            new[] { p("TipoCart") == "" ? Datos.PorConvenio("plantilla", p("conID")) : Datos.PorConvenio("plantilla", p("conID"), "epc_tipo_cart", p("TipoCart")) });
    }

    [WebService(Namespace = "http://tempuri.org/ServiciosWebGeneral/Gartebex_Reglas")]
    public class Reglas : WebService
    {
        [WebMethod]
        public DataSet TiposReglasXConvenio(string StrKeyConn, string StrXMLDatos) => Datos.Atender("TiposReglasXConvenio", StrXMLDatos, p => new[] { Datos.PorConvenio("regla", p("conID")) });
    }
}
