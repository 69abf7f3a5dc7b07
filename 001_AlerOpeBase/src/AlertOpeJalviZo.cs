namespace AlerOpeBase
{
    using System;
    using System.ComponentModel;
    using System.Configuration;
    using System.Data;
    using System.Data.SqlClient;
    using System.Web.Configuration;
    using System.Web.Services;
    using Microsoft.VisualBasic.CompilerServices;

    [WebService(Namespace = "http://tempuri.org/"), WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1), ToolboxItem(false)]
    public class AlertOpeJalviZo : System.Web.Services.WebService
    {
        private string connectionString;
        private SqlCommand SqlCommand;
        private SqlDataAdapter da;

        public AlertOpeJalviZo()
        {
            this.connectionString = "";
            this.SqlCommand = new SqlCommand();
            this.da = new SqlDataAdapter();
        }

        [WebMethod]
        public DataSet ActualizaNotificacion(string Usuario)
        {
            System.Data.DataSet dataSet = null;
            System.Configuration.Configuration configuration = WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot");
            ConnectionStringSettings settings = configuration.ConnectionStrings.ConnectionStrings["AccesoJalviZo"];
            DataSet dataSet2 = new DataSet();
            try
            {
                using (SqlConnection connection = new SqlConnection(settings.ConnectionString))
                {
                    this.da = new SqlDataAdapter("BizAlertOrden_act_notificacion", connection);
                    this.da.SelectCommand.Parameters.AddWithValue("@NomUsuario", Usuario);
                    this.da.SelectCommand.CommandType = CommandType.StoredProcedure;
                    this.da.SelectCommand.CommandTimeout = 0;
                    this.da.Fill(dataSet2, "Tabla");
                    connection.Close();
                    dataSet = dataSet2;
                    return dataSet;
                }
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                ProjectData.ClearProjectError();
            }
            return dataSet;
        }

        [WebMethod]
        public DataSet ConsultaNotificacion(string Usuario)
        {
            System.Data.DataSet dataSet = null;
            System.Configuration.Configuration configuration = WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot");
            ConnectionStringSettings settings = configuration.ConnectionStrings.ConnectionStrings["AccesoJalviZo"];
            DataSet dataSet2 = new DataSet();
            try
            {
                using (SqlConnection connection = new SqlConnection(settings.ConnectionString))
                {
                    this.da = new SqlDataAdapter("BizAlertOrden_notificacion", connection);
                    this.da.SelectCommand.Parameters.AddWithValue("@NomUsuario", Usuario);
                    this.da.SelectCommand.CommandType = CommandType.StoredProcedure;
                    this.da.SelectCommand.CommandTimeout = 0;
                    this.da.Fill(dataSet2, "Tabla");
                    connection.Close();
                    dataSet = dataSet2;
                    return dataSet;
                }
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                ProjectData.ClearProjectError();
            }
            return dataSet;
        }

        [WebMethod]
        public DataSet ConsultaOrden(string Usuario, string FechaOrden, string NroOrden)
        {
            System.Data.DataSet dataSet = null;
            System.Configuration.Configuration configuration = WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot");
            ConnectionStringSettings settings = configuration.ConnectionStrings.ConnectionStrings["AccesoJalviZo"];
            DataSet dataSet2 = new DataSet();
            try
            {
                using (SqlConnection connection = new SqlConnection(settings.ConnectionString))
                {
                    this.da = new SqlDataAdapter("BizAlertOrden_Operacion", connection);
                    this.da.SelectCommand.Parameters.AddWithValue("@NomUsuario", Usuario);
                    this.da.SelectCommand.Parameters.AddWithValue("@ordnro", NroOrden);
                    this.da.SelectCommand.Parameters.AddWithValue("@fechaRegistro", FechaOrden);
                    this.da.SelectCommand.CommandType = CommandType.StoredProcedure;
                    this.da.SelectCommand.CommandTimeout = 0;
                    this.da.Fill(dataSet2, "Tabla");
                    connection.Close();
                    dataSet = dataSet2;
                    return dataSet;
                }
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                ProjectData.ClearProjectError();
            }
            return dataSet;
        }

        [WebMethod]
        public DataSet ExecutaConsulta(string sp)
        {
            System.Configuration.Configuration configuration = WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot");
            ConnectionStringSettings settings = configuration.ConnectionStrings.ConnectionStrings["AccesoIMGlobal"];
            DataSet dataSet = new DataSet();
            DataSet dataSet2;
            using (SqlConnection connection = new SqlConnection(settings.ConnectionString))
            {
                SqlDataAdapter adapter = new SqlDataAdapter();
                adapter.SelectCommand = new SqlCommand(sp, connection);
                adapter.SelectCommand.CommandType = CommandType.StoredProcedure;
                adapter.Fill(dataSet);
                dataSet2 = dataSet;
            }
            return dataSet2;
        }

        [WebMethod]
        public bool ExecutaNoQuery(string sp)
        {
            SqlConnection connection = new SqlConnection(WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot").ConnectionStrings.ConnectionStrings["AccesoIMGlobal"].ConnectionString);
            SqlCommand command = new SqlCommand(sp, connection);
            command.CommandType = CommandType.StoredProcedure;
            bool flag1;
            try
            {
                connection.Open();
                command.ExecuteNonQuery();
                flag1 = true;
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                flag1 = false;
                ProjectData.ClearProjectError();
            }
            finally
            {
                connection.Close();
            }
            return flag1;
        }

        [WebMethod]
        public DataSet ListarAnulaReemplaza(string Usuario, string Ord_nro)
        {
            System.Data.DataSet dataSet = null;
            System.Configuration.Configuration configuration = WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot");
            ConnectionStringSettings settings = configuration.ConnectionStrings.ConnectionStrings["AccesoJalviZo"];
            DataSet dataSet2 = new DataSet();
            try
            {
                using (SqlConnection connection = new SqlConnection(settings.ConnectionString))
                {
                    this.da = new SqlDataAdapter("BizAlertOrden_listarOrdenes", connection);
                    this.da.SelectCommand.Parameters.AddWithValue("@NomUsuario", Usuario);
                    this.da.SelectCommand.Parameters.AddWithValue("@Ord_nro", Ord_nro);
                    this.da.SelectCommand.CommandType = CommandType.StoredProcedure;
                    this.da.SelectCommand.CommandTimeout = 0;
                    this.da.Fill(dataSet2, "Tabla");
                    connection.Close();
                    dataSet = dataSet2;
                    return dataSet;
                }
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                ProjectData.ClearProjectError();
            }
            return dataSet;
        }

        [WebMethod]
        public bool RestaurarAnulaReemplaza(string Usuario, string NroOrdenAnt, string NroOrdenAR)
        {
            System.Configuration.Configuration configuration = WebConfigurationManager.OpenWebConfiguration("/MyWebSiteRoot");
            ConnectionStringSettings settings = configuration.ConnectionStrings.ConnectionStrings["AccesoJalviZo"];
            DataSet dataSet = new DataSet();
            bool flag1;
            try
            {
                using (SqlConnection connection = new SqlConnection(settings.ConnectionString))
                {
                    this.da = new SqlDataAdapter("BizAlertOrden_ActualizarAR", connection);
                    this.da.SelectCommand.Parameters.AddWithValue("@NomUsuario", Usuario);
                    this.da.SelectCommand.Parameters.AddWithValue("@ord_nro_ant", NroOrdenAnt);
                    this.da.SelectCommand.Parameters.AddWithValue("@ord_nro_ar", NroOrdenAR);
                    this.da.SelectCommand.CommandType = CommandType.StoredProcedure;
                    this.da.SelectCommand.CommandTimeout = 0;
                    this.da.Fill(dataSet, "Tabla");
                    connection.Close();
                    flag1 = true;
                }
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                flag1 = false;
                ProjectData.ClearProjectError();
            }
            return flag1;
        }
    }
}
