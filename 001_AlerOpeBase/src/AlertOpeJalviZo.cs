/*
 * Publishes SOAP web methods that run stored procedures on SQL Server and hand back either a
 * DataSet or a success flag. Most methods call a fixed procedure on the "AccesoJalviZo"
 * connection. ExecutaConsulta and ExecutaNoQuery instead run whatever procedure name the caller
 * passes, on "AccesoIMGlobal". Every call rereads the web configuration and opens its own
 * connection. The adapter field is the only shared state, and each method that uses it overwrites
 * it first.
 */
namespace AlerOpeBase
{
    using System;
    using System.ComponentModel;
    using System.Configuration;
    using System.Data;
    using System.Data.SqlClient;
    using System.Web.Configuration;
    using System.Web.Services;

    /// <summary>
    /// Declared as an ASMX service, so each method marked WebMethod becomes a SOAP operation and a
    /// new instance normally serves each request.
    /// </summary>
    [WebService(Namespace = "http://tempuri.org/"), WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1), ToolboxItem(false)]
    public class AlertOpeJalviZo : System.Web.Services.WebService
    {
        /// <summary>
        /// Reassigned at the start of each method that uses it. Its value only reflects the latest
        /// call on this instance, and ExecutaConsulta uses a local adapter instead.
        /// </summary>
        private SqlDataAdapter da;

        public AlertOpeJalviZo()
        {
            // Starts as an empty adapter with no command, and is replaced before any Fill runs.
            this.da = new SqlDataAdapter();
        }

        [WebMethod]
        public DataSet ActualizaNotificacion(string Usuario)
        {
            // The configuration is opened again on every call and never cached, so edits to the
            // connection strings take effect on the next request.
            System.Configuration.Configuration configuration = WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot");
            // A missing entry yields null here. The null dereference on the next lines happens
            // inside the try, so the method returns null.
            ConnectionStringSettings settings = configuration.ConnectionStrings.ConnectionStrings["AccesoJalviZo"];
            DataSet dataSet = new DataSet();
            try
            {
                using (SqlConnection connection = new SqlConnection(settings.ConnectionString))
                {
                    this.da = new SqlDataAdapter("BizAlertOrden_act_notificacion", connection);
                    this.da.SelectCommand.Parameters.AddWithValue("@NomUsuario", Usuario);
                    this.da.SelectCommand.CommandType = CommandType.StoredProcedure;
                    // A timeout of zero makes the command wait without limit for the procedure to
                    // finish.
                    this.da.SelectCommand.CommandTimeout = 0;
                    // Fill opens and closes the connection itself. The first result set lands in
                    // the table "Tabla", and any further result sets become "Tabla1", "Tabla2" and
                    // so on.
                    this.da.Fill(dataSet, "Tabla");
                    connection.Close();
                    return dataSet;
                }
            }
            catch (Exception)
            {
            }
            // Any exception, whether from configuration, connection or procedure, ends here.
            // Callers must test for null rather than for an empty DataSet.
            return null;
        }

        [WebMethod]
        public DataSet ConsultaNotificacion(string Usuario)
        {
            System.Configuration.Configuration configuration = WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot");
            ConnectionStringSettings settings = configuration.ConnectionStrings.ConnectionStrings["AccesoJalviZo"];
            DataSet dataSet = new DataSet();
            try
            {
                using (SqlConnection connection = new SqlConnection(settings.ConnectionString))
                {
                    // Same pattern as ActualizaNotificacion, with only the procedure name changed.
                    this.da = new SqlDataAdapter("BizAlertOrden_notificacion", connection);
                    this.da.SelectCommand.Parameters.AddWithValue("@NomUsuario", Usuario);
                    this.da.SelectCommand.CommandType = CommandType.StoredProcedure;
                    this.da.SelectCommand.CommandTimeout = 0;
                    this.da.Fill(dataSet, "Tabla");
                    connection.Close();
                    return dataSet;
                }
            }
            catch (Exception)
            {
            }
            return null;
        }

        [WebMethod]
        public DataSet ConsultaOrden(string Usuario, string FechaOrden, string NroOrden)
        {
            System.Configuration.Configuration configuration = WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot");
            ConnectionStringSettings settings = configuration.ConnectionStrings.ConnectionStrings["AccesoJalviZo"];
            DataSet dataSet = new DataSet();
            try
            {
                using (SqlConnection connection = new SqlConnection(settings.ConnectionString))
                {
                    this.da = new SqlDataAdapter("BizAlertOrden_Operacion", connection);
                    this.da.SelectCommand.Parameters.AddWithValue("@NomUsuario", Usuario);
                    // All three values are sent as strings, so AddWithValue types them as
                    // NVarChar. Any date conversion of FechaOrden happens inside the procedure.
                    this.da.SelectCommand.Parameters.AddWithValue("@ordnro", NroOrden);
                    this.da.SelectCommand.Parameters.AddWithValue("@fechaRegistro", FechaOrden);
                    this.da.SelectCommand.CommandType = CommandType.StoredProcedure;
                    this.da.SelectCommand.CommandTimeout = 0;
                    this.da.Fill(dataSet, "Tabla");
                    connection.Close();
                    return dataSet;
                }
            }
            catch (Exception)
            {
            }
            return null;
        }

        [WebMethod]
        public DataSet ExecutaConsulta(string sp)
        {
            System.Configuration.Configuration configuration = WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot");
            ConnectionStringSettings settings = configuration.ConnectionStrings.ConnectionStrings["AccesoIMGlobal"];
            DataSet dataSet = new DataSet();
            // There is no try here, so configuration or SQL errors reach the caller as a SOAP
            // fault instead of a null. The command keeps its default timeout.
            using (SqlConnection connection = new SqlConnection(settings.ConnectionString))
            {
                SqlDataAdapter adapter = new SqlDataAdapter();
                adapter.SelectCommand = new SqlCommand(sp, connection);
                adapter.SelectCommand.CommandType = CommandType.StoredProcedure;
                // No table name is given, so result sets are named "Table", "Table1" and so on.
                adapter.Fill(dataSet);
            }
            return dataSet;
        }

        [WebMethod]
        public bool ExecutaNoQuery(string sp)
        {
            // The connection is built outside the try, so a missing "AccesoIMGlobal" entry throws
            // to the caller instead of returning false.
            SqlConnection connection = new SqlConnection(WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot").ConnectionStrings.ConnectionStrings["AccesoIMGlobal"].ConnectionString);
            SqlCommand command = new SqlCommand(sp, connection);
            command.CommandType = CommandType.StoredProcedure;
            bool ejecutado;
            try
            {
                connection.Open();
                command.ExecuteNonQuery();
                // The flag becomes true only once the procedure finishes. The row count it returns
                // is ignored.
                ejecutado = true;
            }
            catch (Exception)
            {
                ejecutado = false;
            }
            finally
            {
                // This close runs on both success and failure, including when Open itself failed.
                connection.Close();
            }
            return ejecutado;
        }

        [WebMethod]
        public DataSet ListarAnulaReemplaza(string Usuario, string Ord_nro)
        {
            System.Configuration.Configuration configuration = WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot");
            ConnectionStringSettings settings = configuration.ConnectionStrings.ConnectionStrings["AccesoJalviZo"];
            DataSet dataSet = new DataSet();
            try
            {
                using (SqlConnection connection = new SqlConnection(settings.ConnectionString))
                {
                    this.da = new SqlDataAdapter("BizAlertOrden_listarOrdenes", connection);
                    this.da.SelectCommand.Parameters.AddWithValue("@NomUsuario", Usuario);
                    this.da.SelectCommand.Parameters.AddWithValue("@Ord_nro", Ord_nro);
                    this.da.SelectCommand.CommandType = CommandType.StoredProcedure;
                    this.da.SelectCommand.CommandTimeout = 0;
                    this.da.Fill(dataSet, "Tabla");
                    connection.Close();
                    return dataSet;
                }
            }
            catch (Exception)
            {
            }
            return null;
        }

        [WebMethod]
        public bool RestaurarAnulaReemplaza(string Usuario, string NroOrdenAnt, string NroOrdenAR)
        {
            System.Configuration.Configuration configuration = WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot");
            ConnectionStringSettings settings = configuration.ConnectionStrings.ConnectionStrings["AccesoJalviZo"];
            DataSet dataSet = new DataSet();
            bool ejecutado;
            try
            {
                using (SqlConnection connection = new SqlConnection(settings.ConnectionString))
                {
                    // An adapter and Fill run this procedure even though the method returns no
                    // rows. The filled DataSet is discarded, and only completion matters.
                    this.da = new SqlDataAdapter("BizAlertOrden_ActualizarAR", connection);
                    this.da.SelectCommand.Parameters.AddWithValue("@NomUsuario", Usuario);
                    this.da.SelectCommand.Parameters.AddWithValue("@ord_nro_ant", NroOrdenAnt);
                    this.da.SelectCommand.Parameters.AddWithValue("@ord_nro_ar", NroOrdenAR);
                    this.da.SelectCommand.CommandType = CommandType.StoredProcedure;
                    this.da.SelectCommand.CommandTimeout = 0;
                    this.da.Fill(dataSet, "Tabla");
                    connection.Close();
                    ejecutado = true;
                }
            }
            catch (Exception)
            {
                // Any failure, including a missing "AccesoJalviZo" entry, is reported only as
                // false, and no detail comes back.
                ejecutado = false;
            }
            return ejecutado;
        }
    }
}
