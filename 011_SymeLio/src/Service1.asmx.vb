Imports System.Web.Services
Imports System.ComponentModel
Imports System.Web
Imports System.Web.SessionState
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.HttpContext
Imports System.Text

''' <summary>
''' Exposes SOAP web methods that each pass one XML string to a SQL Server stored procedure. Most
''' return the resulting DataSet, while the DESPACHAR_ methods return an XML MENSAJE string built
''' from its first rows. The working objects below are instance fields, so every method on an
''' instance writes to the same connection, adapter, DataSet and Retorno.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/SymeLio/Service1")> Public Class SWInitiative
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Collects the error fields added in each catch block below and renders them as XML. The same
    ''' instance is reused by every catch on this object.
    ''' </summary>
    Private myError As New BRARETIX.Parametros
    Private ConnectionString As String
    Private myConnection As SqlConnection
    Private myDataAdapter As SqlDataAdapter
    Private myCommand As SqlCommand
    Private myDataset As DataSet
    Private myString As String
    Private myStringReader As StringReader

    Private myDatasetLog As DataSet
    Private Param As New BRARETIX.Parametros
    Private myStringAnt As String
    Private myStringPost As String
    Private myStringSesion As String

    Private GlsError As String = ""
    Private SrcError As String = ""
    Private WsError As String = ""
    Private MetError As String = ""
    Private NumError As String = ""
    ''' <summary>
    ''' Holds the reply string built by the DESPACHAR_ methods. Each of them assigns it from scratch
    ''' before appending.
    ''' </summary>
    Private Retorno As String = ""
    Private objLib As New BRARETIX.Libreria

    Private StatusLog As String

    Private nombreArchivo As String
    ''' <summary>
    ''' Writer for the daily text log, called only from DESPACHAR_PARRILLA.
    ''' </summary>
    Dim hLogs As New Log

#Region " Código generado por el Diseñador de componentes "

    Public Sub New()
        MyBase.New()

        'El Diseñador de componentes requiere esta llamada.
        InitializeComponent()

    End Sub

    'El Diseñador de componentes requiere esta declaración.
    Private components As System.ComponentModel.IContainer

    'El Diseñador de componentes requiere esta llamada.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'Limpiar los recursos que haya utilizado
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    Public Function Ejecutar(ByVal StrKeyConn As String, ByVal StrXMLDatos As String, ByVal sp As String, Optional ByVal Tipo As String = "VARCHAR") As System.Data.DataSet
        Try
            ' A key missing from appSettings yields Nothing here, so the connection gets no
            ' connection string and Fill fails into the catch block.
            ConnectionString = System.Configuration.ConfigurationSettings.AppSettings.Get(StrKeyConn)
            myConnection = New SqlConnection(ConnectionString)
            myDataAdapter = New SqlDataAdapter(sp, myConnection)
            myDataAdapter.SelectCommand.CommandType = CommandType.StoredProcedure


            ' Tipo picks the SQL type of the parameter: VARCHAR declares a length of 8000, while
            ' TEXT and NTEXT declare none, and NTEXT is Unicode. The comparison is case-sensitive.
            ' Any other value adds no parameter, so the lookup by name on the next step throws and
            ' the catch answers.
            If Tipo = "VARCHAR" Then
                myDataAdapter.SelectCommand.Parameters.Add(New SqlParameter("@StrXMLDatos", SqlDbType.VarChar, 8000))
            ElseIf Tipo = "TEXT" Then
                myDataAdapter.SelectCommand.Parameters.Add(New SqlParameter("@StrXMLDatos", SqlDbType.Text))
            ElseIf Tipo = "NTEXT" Then
                myDataAdapter.SelectCommand.Parameters.Add(New SqlParameter("@StrXMLDatos", SqlDbType.NText))
            End If
            myDataAdapter.SelectCommand.Parameters("@StrXMLDatos").Value = StrXMLDatos
            myDataset = New DataSet()


            ' Fill opens and closes the connection itself. Each result set becomes its own table:
            ' the first is named usuario, a second usuario1, and so on, so callers index tables by
            ' position.
            myDataAdapter.Fill(myDataset, "usuario")
            Return myDataset
        Catch ex As Exception
            ' The error fields are rendered by GeneraXML and read back into a DataSet, so the
            ' caller gets the same return type whether the call worked or not.
            myError.Agregar("cod_error", "-2")
            myError.Agregar("gls_error", ex.Message)
            myError.Agregar("src_error", ex.Source)
            myError.Agregar("tgt_error", ex.TargetSite.Name)
            myError.Agregar("ws_error", "Ejecutar.asmx")
            myError.Agregar("met_error", "Canales")
            myString = myError.GeneraXML("error").InnerXml
            myStringReader = New StringReader(myString)
            myDataset = New DataSet()
            myDataset.ReadXml(myStringReader)
            Return myDataset
        End Try
    End Function

    ''' <summary>
    ''' Sends the XML to SpServ_DespacharParrilla and reshapes the reply. Table 0 row 0 is the
    ''' header with PARRID_CANAL, PARRID_AGM and its own error flag, and table 1 holds one row per
    ''' detail line. The input, the raw result and the reply are all logged.
    ''' </summary>
    <WebMethod()> Public Function DESPACHAR_PARRILLA(ByVal StrXMLDatos As String) As String
        Try
            Dim objLib As New BRARETIX.Libreria
            hLogs.MarcaLog("xmlEnvio", StrXMLDatos)
            Dim dtsagencias As System.Data.DataSet
            dtsagencias = Ejecutar("JalviZo", StrXMLDatos, "SpServ_DespacharParrilla", "TEXT")


            hLogs.MarcaLog("dtsagencias", dtsagencias.GetXml)

            ' When RevisaErrores returns True, the raw DataSet XML is sent back unchanged instead
            ' of a MENSAJE.
            If objLib.RevisaErrores(dtsagencias, GlsError, SrcError, WsError, MetError, NumError) Then
                Return dtsagencias.GetXml
            Else
                If dtsagencias.Tables(0).Rows.Count > 0 And dtsagencias.Tables(0).Rows.Count > 0 Then
                    Retorno = ""
                    Retorno += "<MENSAJE>"
                    Retorno += "<PARRID_CANAL>" & dtsagencias.Tables(0).Rows(0).Item("PARRID_CANAL").ToString() & "</PARRID_CANAL>"
                    Retorno += "<PARRID_AGM>" & dtsagencias.Tables(0).Rows(0).Item("PARRID_AGM").ToString() & "</PARRID_AGM>"
                    Retorno += "<DETALLE>"
                    ' Each detail row becomes a REGISTRODETALLE. A row flagged DetError = SI
                    ' reports its ids as DET_PARRID_CANAL and DET_PARRID_AGM plus IDError and
                    ' Glosa. Any other row uses IDDETALLE and DET_ORDID with ERRORID 0, so
                    ' consumers must expect both shapes.
                    For i As Integer = 0 To dtsagencias.Tables(1).Rows.Count - 1
                        If dtsagencias.Tables(1).Rows(i).Item("DetError") = "SI" Then
                            Retorno += "<REGISTRODETALLE>"
                            Retorno += "<DET_PARRID_CANAL>" & dtsagencias.Tables(1).Rows(i).Item("detID") & "</DET_PARRID_CANAL>"
                            Retorno += "<DET_PARRID_AGM>" & dtsagencias.Tables(1).Rows(i).Item("DET_PARRID_AGM") & "</DET_PARRID_AGM>"
                            Retorno += "<ERROR>"
                            Retorno += "<ERRORID>" & dtsagencias.Tables(1).Rows(i).Item("IDError") & "</ERRORID>"
                            Retorno += "<GLOSAERROR>" & dtsagencias.Tables(1).Rows(i).Item("Glosa") & "</GLOSAERROR>"
                            Retorno += "</ERROR>"
                            Retorno += "</REGISTRODETALLE>"
                        Else
                            Retorno += "<REGISTRODETALLE>"
                            Retorno += "<IDDETALLE>" & dtsagencias.Tables(1).Rows(i).Item("detID") & "</IDDETALLE>"
                            Retorno += "<DET_ORDID>" & dtsagencias.Tables(1).Rows(i).Item("DET_PARRID_AGM") & "</DET_ORDID>"
                            Retorno += "<ERROR>"
                            Retorno += "<ERRORID>0</ERRORID>"
                            Retorno += "<GLOSAERROR></GLOSAERROR>"
                            Retorno += "</ERROR>"
                            Retorno += "</REGISTRODETALLE>"
                        End If
                    Next
                    Retorno += "</DETALLE>"
                    'el maestro tiene error

                    If dtsagencias.Tables(0).Rows(0).Item("DetError").ToString = "SI" Then
                        Retorno += "<ERROR>"
                        Retorno += "<ERRORID>" & dtsagencias.Tables(0).Rows(0).Item("ErrorID").ToString & "</ERRORID>"
                        Retorno += "<GLOSAERROR>" & dtsagencias.Tables(0).Rows(0).Item("Glosa").ToString & "</GLOSAERROR>"
                        Retorno += "</ERROR>"
                    Else
                        Retorno += "<ERROR>"
                        Retorno += "<ERRORID>0</ERRORID>"
                        Retorno += "<GLOSAERROR></GLOSAERROR>"
                        Retorno += "</ERROR>"
                    End If

                    Retorno += "</MENSAJE>"
                Else
                    ' An empty header table gives the generic code 99 reply, the same code the
                    ' catch block uses.
                    Retorno = "<MENSAJE><ERROR><ERRORID>99</ERRORID>" & "<GLOSAERROR>Ocurrio un error en el sistema, comuniquese con el administrador</GLOSAERROR></ERROR></MENSAJE>"

                End If


                hLogs.MarcaLog("Retorno", Retorno)
                Return Retorno
            End If
        Catch ex As Exception
            ' Any exception, including a missing column or table in the result, ends here. The
            ' message is appended to the glosa and the reply is logged.
            Retorno = "<MENSAJE><ERROR><ERRORID>99</ERRORID>" & "<GLOSAERROR>Ocurrio un error en el sistema, comuniquese con el administrador error:" & ex.Message & "</GLOSAERROR></ERROR></MENSAJE>"
            hLogs.MarcaLog("Error", Retorno)
            Return Retorno
        End Try
    End Function

    ''' <summary>
    ''' Sends the XML to SpServ_DespacharCodigoAviso and returns only the first row of table 0 as a
    ''' MENSAJE carrying COD_MEGATIME, COD_AG_MEDIOS and the procedure's ErrorID and Glosa. Nothing
    ''' is logged here.
    ''' </summary>
    <WebMethod()> Public Function DESPACHAR_CODIGO_AVISO(ByVal StrXMLDatos As String) As String
        Try
            Dim dts As System.Data.DataSet

            dts = Ejecutar("JalviZo", StrXMLDatos, "SpServ_DespacharCodigoAviso", "TEXT")
            ' The result is not passed through RevisaErrores here. If row 0 lacks any of the four
            ' columns read below, the lookup throws and the catch answers with code 99.
            If dts.Tables(0).Rows.Count > 0 Then
                Retorno = "<MENSAJE><COD_MEGATIME>" + dts.Tables(0).Rows(0).Item("COD_MEGATIME").ToString + "</COD_MEGATIME><COD_AG_MEDIOS>" + dts.Tables(0).Rows(0).Item("COD_AG_MEDIOS").ToString + "</COD_AG_MEDIOS><ERROR><ERRORID>" & dts.Tables(0).Rows(0).Item("ErrorID").ToString & "</ERRORID><GLOSAERROR>" & dts.Tables(0).Rows(0).Item("Glosa").ToString & "</GLOSAERROR></ERROR></MENSAJE>"
            Else
                Retorno = "<MENSAJE><ERROR><ERRORID>99</ERRORID>" & "<GLOSAERROR>Ocurrio un error en el sistema, comuniquese con el administrador</GLOSAERROR></ERROR></MENSAJE>"
            End If
            Return Retorno
        Catch ex As Exception
            Retorno = "<MENSAJE><ERROR><ERRORID>99</ERRORID>" & "<GLOSAERROR>Ocurrio un error en el sistema, comuniquese con el administrador error:" & ex.Message & "</GLOSAERROR></ERROR></MENSAJE>"
            Return Retorno
        End Try
    End Function
    ''' <summary>
    ''' Same flow as DESPACHAR_CODIGO_AVISO, but for SpServ_DespacharPrograma, returning
    ''' PRG_CODMEGATIME and PRG_IDCANAL from the first row.
    ''' </summary>
    <WebMethod()> Public Function DESPACHAR_PROGRAMA(ByVal StrXMLDatos As String) As String
        Try
            Dim dts As System.Data.DataSet

            dts = Ejecutar("JalviZo", StrXMLDatos, "SpServ_DespacharPrograma", "TEXT")
            If dts.Tables(0).Rows.Count > 0 Then
                Retorno = "<MENSAJE><PRG_CODMEGATIME>" + dts.Tables(0).Rows(0).Item("PRG_CODMEGATIME").ToString + "</PRG_CODMEGATIME><PRG_IDCANAL>" + dts.Tables(0).Rows(0).Item("PRG_IDCANAL").ToString + "</PRG_IDCANAL><ERROR><ERRORID>" & dts.Tables(0).Rows(0).Item("ErrorID").ToString & "</ERRORID><GLOSAERROR>" & dts.Tables(0).Rows(0).Item("Glosa").ToString & "</GLOSAERROR></ERROR></MENSAJE>"
            Else
                Retorno = "<MENSAJE><ERROR><ERRORID>99</ERRORID>" & "<GLOSAERROR>Ocurrio un error en el sistema, comuniquese con el administrador</GLOSAERROR></ERROR></MENSAJE>"
            End If
            Return Retorno
        Catch ex As Exception
            Retorno = "<MENSAJE><ERROR><ERRORID>99</ERRORID>" & "<GLOSAERROR>Ocurrio un error en el sistema, comuniquese con el administrador error:" & ex.Message & "</GLOSAERROR></ERROR></MENSAJE>"
            Return Retorno
        End Try
    End Function
    ''' <summary>
    ''' Repeats the body of Ejecutar inline for SpServ_ActualizaEstadoTemas with the VARCHAR 8000
    ''' parameter. The caller names the appSettings key, and the catch builds the same error
    ''' DataSet.
    ''' </summary>
    <WebMethod()> Public Function ACTUALIZA_AVISOS(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
        Try
            ConnectionString = System.Configuration.ConfigurationSettings.AppSettings.Get(StrKeyConn)
            myConnection = New SqlConnection(ConnectionString)
            myDataAdapter = New SqlDataAdapter("SpServ_ActualizaEstadoTemas", myConnection)
            myDataAdapter.SelectCommand.CommandType = CommandType.StoredProcedure
            myDataAdapter.SelectCommand.Parameters.Add(New SqlParameter("@StrXMLDatos", SqlDbType.VarChar, 8000))
            myDataAdapter.SelectCommand.Parameters("@StrXMLDatos").Value = StrXMLDatos


            myDataset = New DataSet()
            myDataAdapter.Fill(myDataset, "usuario")

            Return myDataset
        Catch ex As Exception
            myError.Agregar("cod_error", "-2")
            myError.Agregar("gls_error", ex.Message)
            myError.Agregar("src_error", ex.Source)
            myError.Agregar("tgt_error", ex.TargetSite.Name)
            myError.Agregar("ws_error", "Ejecutar.asmx")
            myError.Agregar("met_error", "Canales")
            myString = myError.GeneraXML("error").InnerXml
            myStringReader = New StringReader(myString)
            myDataset = New DataSet()
            myDataset.ReadXml(myStringReader)
            Return myDataset
        End Try
    End Function
    ''' <summary>
    ''' Same inline pattern as ACTUALIZA_AVISOS, but for SpServ_ListarTemas.
    ''' </summary>
    <WebMethod()> Public Function LISTAR_AVISOS(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
        Try
            ConnectionString = System.Configuration.ConfigurationSettings.AppSettings.Get(StrKeyConn)
            myConnection = New SqlConnection(ConnectionString)
            myDataAdapter = New SqlDataAdapter("SpServ_ListarTemas", myConnection)
            myDataAdapter.SelectCommand.CommandType = CommandType.StoredProcedure
            myDataAdapter.SelectCommand.Parameters.Add(New SqlParameter("@StrXMLDatos", SqlDbType.VarChar, 8000))
            myDataAdapter.SelectCommand.Parameters("@StrXMLDatos").Value = StrXMLDatos


            myDataset = New DataSet()
            myDataAdapter.Fill(myDataset, "usuario")

            Return myDataset
        Catch ex As Exception
            myError.Agregar("cod_error", "-2")
            myError.Agregar("gls_error", ex.Message)
            myError.Agregar("src_error", ex.Source)
            myError.Agregar("tgt_error", ex.TargetSite.Name)
            myError.Agregar("ws_error", "Ejecutar.asmx")
            myError.Agregar("met_error", "Canales")
            myString = myError.GeneraXML("error").InnerXml
            myStringReader = New StringReader(myString)
            myDataset = New DataSet()
            myDataset.ReadXml(myStringReader)
            Return myDataset
        End Try
    End Function
    ''' <summary>
    ''' The wrappers from here down differ only in procedure and parameter type. The caller names
    ''' the appSettings key, and Tipo keeps its VARCHAR default unless given.
    ''' </summary>
    <WebMethod()> Public Function LISTAR_ORDENES(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
        Return Ejecutar(StrKeyConn, StrXMLDatos, "SpServ_ListarOrdenesPublicidad")
    End Function
    <WebMethod()> Public Function LISTAR_DETALLEORDENES(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
        Return Ejecutar(StrKeyConn, StrXMLDatos, "SpServ_ListarDetalleOrdenes")
    End Function
    <WebMethod()> Public Function ACTUALIZA_ORDENES(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
        Return Ejecutar(StrKeyConn, StrXMLDatos, "SpServ_ActualizaEstadoOrdenes")
    End Function

    <WebMethod()> Public Function ACTUALIZA_RECHAZO(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
        ' NTEXT sends the rejection XML as Unicode text with no declared length.
        Return Ejecutar(StrKeyConn, StrXMLDatos, "SpServ_ActualizaRechazoOrdenes", "NTEXT")
    End Function

    <WebMethod()> Public Function ACTUALIZA_RECHAZO_TEMA(ByVal StrKeyConn As String, ByVal StrXMLDatos As String) As System.Data.DataSet
        Return Ejecutar(StrKeyConn, StrXMLDatos, "SpServ_ActualizaRechazoTemas")
    End Function
    ''' <summary>
    ''' Unlike the other wrappers, the connection key is fixed to JalviZo, as in the DESPACHAR_
    ''' methods, and the XML is sent as TEXT.
    ''' </summary>
    <WebMethod()> Public Function ACTUALIZAR_ORDENES_PUBLICIDAD(ByVal StrXMLDatos As String) As System.Data.DataSet
        Return Ejecutar("JalviZo", StrXMLDatos, "SpServActualizar_OrdenesPublicidad", "TEXT")
    End Function

End Class

''' <summary>
''' Appends labelled entries to a text file that rolls over daily by putting the day in its name.
''' </summary>
Public Class Log


    '-----------------------------------------------
    'Fecha:29/10/2005
    'Objetivo: Generacion de Archivo Log
    'Función: Grabar
    'Ultima Modificacion:29/10/2005
    '-----------------------------------------------
    Public Function MarcaLog(ByVal Campos As String, ByVal Valores As String)
        ' Campos and Valores are parallel lists split on |, and the nth label is written with the
        ' nth value. Both catch blocks swallow every error, so logging never makes a web method
        ' fail. Being a Function with no return type, it returns Nothing.
        Try
            Dim nombreArchivo As String
            nombreArchivo = "C:\temp\webservice.txt"

            'Seteamos valores
            Dim intpos As Integer
            Dim nom_archivo As String
            Dim nom_archivo_base As String
            Dim nom_archivo_fecha As String


            ' Removing the last four characters drops .txt, and Split takes the text after the
            ' first dot as the extension. The file therefore becomes C:\temp\webservice, then an
            ' eight-digit yyyyMMdd stamp, then .txt.
            nom_archivo_base = nombreArchivo.Remove(nombreArchivo.Length - 4, 4)
            nom_archivo_fecha = Format(Now(), "yyyyMMdd")
            nom_archivo = nom_archivo_base + nom_archivo_fecha + "." + nombreArchivo.Split(".")(1)

            ' True opens the file in append mode, creating it if needed. If C:\temp is missing,
            ' the constructor throws into the outer catch.
            Dim objFileAccess As New System.IO.StreamWriter(nom_archivo, True)

            Try
                'Escribimos el encabezado del Log
                objFileAccess.WriteLine("-----------------------------------------------------------------------------------------")
                objFileAccess.WriteLine("Fecha Hora  :   " & Now.ToString)

                'Escribimos Inicio del Log
                For intpos = 0 To Campos.Split("|").Length - 1
                    ' Split is recomputed for every label. A label with no matching value throws
                    ' IndexOutOfRangeException, ending the entry early without its closing rule. A
                    ' value that itself contains | is cut at that character.
                    objFileAccess.WriteLine(Campos.Split("|")(intpos) & "    :   " & Valores.Split("|")(intpos))
                Next
                'Escribimos el pie del Log
                objFileAccess.WriteLine("-----------------------------------------------------------------------------------------")

            Catch objError As Exception
            End Try
            ' Close runs after the inner catch, so the file is released even when writing failed.
            objFileAccess.Close()
        Catch Ex As Exception

        End Try
    End Function

End Class
