using System;
using System.Collections.Specialized;
using System.Data.SqlClient;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml;
using Xunit;

// 001 AlertOpeJalviZo on the running host (./start), called over HTTP on orders of a user of its own.
// The orders are in final states, which the Windows service leaves alone.
public class AlertOpeJalviZoTests
{
    const string Url = "http://127.0.0.1:8020/MyWebSiteRoot/AlertOpeJalviZo.asmx/";
    const string Conexion = "Data Source=127.0.0.1,1433;Initial Catalog=jalvizo;User ID=jalvizo;Password=jalvizo";
    readonly string u = "alerta" + Guid.NewGuid().ToString("N").Substring(0, 10);

    // An order of user u; fechaEstado is empty (null) until the Windows service or a channel writes a state.
    void Orden(string nro, string fechaEstado = "", string nroAr = "")
    {
        using (SqlConnection c = new SqlConnection(Conexion))
        {
            c.Open();
            SqlCommand cmd = new SqlCommand("INSERT INTO orden (compania, ord_estado, ord_nro, ord_agnm_usr, ord_nro_ar, fecha_registro, fecha_estado) "
                + "VALUES (7001, '20', @nro, @usuario, @nroAr, '2026-03-05 10:00', NULLIF(@fechaEstado, '')::timestamp)", c);
            cmd.Parameters.AddWithValue("@nro", nro + u);
            cmd.Parameters.AddWithValue("@usuario", u);
            cmd.Parameters.AddWithValue("@nroAr", nroAr);
            cmd.Parameters.AddWithValue("@fechaEstado", fechaEstado);
            cmd.ExecuteNonQuery();
        }
    }

    static XmlDocument Llamar(string metodo, params string[] pares)
    {
        NameValueCollection form = new NameValueCollection();
        for (int i = 0; i < pares.Length; i += 2) form.Add(pares[i], pares[i + 1]);
        using (WebClient web = new WebClient())
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(Encoding.UTF8.GetString(web.UploadValues(Url + metodo, form)));
            return doc;
        }
    }

    // The ord_nro of the rows the procedure answered (table "Tabla"), without the user's suffix.
    string[] Ordenes(XmlDocument ds)
    {
        return ds.SelectNodes("//Tabla/ord_nro").Cast<XmlNode>().Select(n => n.InnerText.Replace(u, "")).ToArray();
    }

    [Fact]
    public void ConsultaNotificacionDaLasAlertasYActualizaNotificacionLasQuita()
    {
        Orden("A", "2026-03-05 11:00");
        Orden("B");
        Assert.Equal(new[] { "A" }, Ordenes(Llamar("ConsultaNotificacion", "Usuario", u)));
        Llamar("ActualizaNotificacion", "Usuario", u);
        Assert.Empty(Ordenes(Llamar("ConsultaNotificacion", "Usuario", u)));
    }

    [Fact]
    public void ConsultaOrdenPorNumeroYFechaDeRegistro()
    {
        Orden("C");
        Assert.Equal(new[] { "C" }, Ordenes(Llamar("ConsultaOrden", "Usuario", u, "FechaOrden", "05/03/2026", "NroOrden", "C" + u)));
        Assert.Empty(Ordenes(Llamar("ConsultaOrden", "Usuario", u, "FechaOrden", "06/03/2026", "NroOrden", "C" + u)));
    }

    [Fact]
    public void RestaurarAnulaReemplazaYListarAnulaReemplaza()
    {
        Orden("D");
        Orden("E");
        Orden("F", nroAr: "D" + u);
        Assert.Equal("true", Llamar("RestaurarAnulaReemplaza", "Usuario", u, "NroOrdenAnt", "D" + u, "NroOrdenAR", "E" + u).DocumentElement.InnerText);
        Assert.Equal(new[] { "E", "F" }, Ordenes(Llamar("ListarAnulaReemplaza", "Usuario", u, "Ord_nro", "D" + u)));
    }

    // Both take the name of a procedure without parameters; here two of the test's own, on its orders "G".
    [Fact]
    public void ExecutaNoQueryYExecutaConsultaLlamanUnProcedimiento()
    {
        using (SqlConnection c = new SqlConnection(Conexion))
        {
            c.Open();
            new SqlCommand("CREATE OR REPLACE FUNCTION prueba_revisar() RETURNS TABLE (ord_nro text) LANGUAGE sql AS "
                + "'UPDATE orden SET explicacion = ''revisada'' WHERE ord_nro = ''G'' || ord_agnm_usr RETURNING ord_nro'", c).ExecuteNonQuery();
            new SqlCommand("CREATE OR REPLACE FUNCTION prueba_revisadas() RETURNS TABLE (ord_nro text, explicacion text) LANGUAGE sql AS "
                + "'SELECT ord_nro, explicacion FROM orden WHERE ord_nro = ''G'' || ord_agnm_usr'", c).ExecuteNonQuery();
        }
        Orden("G");
        string donde = " WHERE ord_nro = 'G" + u + "'";
        // SQL text is no procedure: it is not run.
        Assert.Equal("false", Llamar("ExecutaNoQuery", "sp", "UPDATE orden SET explicacion = 'cambiada'" + donde).DocumentElement.InnerText);
        Assert.Throws<WebException>(() => Llamar("ExecutaConsulta", "sp", "SELECT explicacion FROM orden" + donde));
        Assert.Equal("true", Llamar("ExecutaNoQuery", "sp", "prueba_revisar").DocumentElement.InnerText);
        Assert.Equal("revisada", Llamar("ExecutaConsulta", "sp", "prueba_revisadas").SelectSingleNode("//Table[ord_nro='G" + u + "']/explicacion").InnerText);
    }
}
