' Runs SQL Server stored procedures and plain SQL text and returns the rows as DataSets. It also
' declares public-field data classes for orders, temas, parrillas, clients, agencies and programs.
' Each Coneccion method builds its own connection from the connection string it is given, fills a
' new DataSet, closes the connection and returns the DataSet, so no state carries from one call to
' the next. The data classes nest: an orden holds a cliente, an Agencia and DetalleOrden rows that
' point to a Tema and a Programa. A PARRILLA holds DETALLE_PARRILLA rows, and each of those
' carries CLASIFICACION entries.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports System.Collections.Generic

Imports Notificaciones.Notificador
Imports COMUNES.Funciones

Public Class Coneccion
    Private ConnectionString As String
    Private myConnection As SqlConnection
    Private myDataAdapter As SqlDataAdapter
    Private myCommand As SqlCommand
    Private myDataset As DataSet
    Private myString As String
    Private myStringBuilder As StringBuilder
    Private myStringReader As StringReader
    Private myDatasetLog As DataSet
    Private myStringAnt As String
    Private myStringPost As String
    Private myStringSesion As String
    Dim GlsError As String = ""
    Dim SrcError As String = ""
    Dim WsError As String = ""
    Dim MetError As String = ""
    Dim NumError As String = ""

    Dim Retorno As String = ""

    Public Function executeSPDatos(ByVal spName, ByVal StrXMLDatos, ByVal Connec)

        Dim myDataAdapter As SqlDataAdapter = New SqlDataAdapter()
        Dim myDataset As DataSet = New DataSet()

        Dim myConnection As SqlConnection = New SqlConnection(Connec)

        ' If Open throws, the exception goes straight to the caller and there is no connection
        ' left to close.
        myConnection.Open()

        myDataAdapter.SelectCommand = New SqlCommand(spName, myConnection)
        ' A timeout of zero makes the command wait with no limit, so a slow procedure blocks the
        ' caller until it finishes.
        myDataAdapter.SelectCommand.CommandTimeout = 0
        myDataAdapter.SelectCommand.CommandType = CommandType.StoredProcedure
        myDataAdapter.SelectCommand.Parameters.Clear()
        ' The parameter is declared as VarChar with a size of 8000. A longer string is cut to that
        ' size when it is sent, so the procedure never sees the text after it.
        myDataAdapter.SelectCommand.Parameters.Add(New SqlParameter("@StrXMLDatos", SqlDbType.VarChar, 8000))
        myDataAdapter.SelectCommand.Parameters("@StrXMLDatos").Value = StrXMLDatos
        myDataAdapter.SelectCommand.Connection = myConnection
        ' The first result set becomes table "Datos"; if the procedure returns more, they are
        ' added as "Datos1", "Datos2" and so on, so callers read them by those names or by index.
        ' Fill leaves a connection it did not open itself still open, so this Close is needed
        ' after the explicit Open, also when the procedure fails.
        Try
            myDataAdapter.Fill(myDataset, "Datos")
        Finally
            myConnection.Close()
        End Try
        Return myDataset
    End Function


    ''' <summary>
    ''' Runs strQuery exactly as given, as a text command with no parameters, so every value must
    ''' already be written into the string. It uses the same Datos table naming, the same unlimited
    ''' timeout and the same close-in-Finally as executeSPDatos.
    ''' </summary>
    Public Function executeQuery(ByVal strQuery, ByVal Connec)

        Dim myDataAdapter As SqlDataAdapter = New SqlDataAdapter()
        Dim myDataset As DataSet = New DataSet()


        Dim myConnection As SqlConnection = New SqlConnection(Connec)

        myConnection.Open()
        myDataAdapter.SelectCommand = New SqlCommand(strQuery, myConnection)

        myDataAdapter.SelectCommand.CommandTimeout = 0
        myDataAdapter.SelectCommand.CommandType = CommandType.Text
        myDataAdapter.SelectCommand.Parameters.Clear()
        myDataAdapter.SelectCommand.Connection = myConnection
        Try
            myDataAdapter.Fill(myDataset, "Datos")
        Finally
            myConnection.Close()
        End Try
        Return myDataset
    End Function
End Class

''' <summary>
''' Each Respuesta class only wraps an array of one entity type, giving a single object that stands
''' for a whole list. The array stays Nothing until it is assigned.
''' </summary>
Public Class Respuesta_tema
    Public Temas() As Tema
End Class
Public Class Respuesta_Parrilla
    Public parrillas() As PARRILLA
End Class
Public Class Respuesta_Orden
    Public Ordenes() As orden
End Class
''' <summary>
''' Holds an ID, a DESCRIPCION and an Integer Estado. No code here sets or reads these values.
''' </summary>
Public Class Resultado
    Public ID As Long
    Public DESCRIPCION As String
    Public Estado As Integer
End Class
Public Class Consulta
    Public IDCOMPANIA As Integer
End Class
Public Class orden
    Public ORDENID As Long
    Public Cliente As cliente
    Public Agencia As Agencia
    Public ORD_ESTADO As String
    Public ORD_NRO As String
    Public AGNM_RUT As String
    Public ORD_AGNM_USR As String
    Public ORD_AGNM_RESP As String
    Public ORD_FEC As String
    Public ORD_CLIENTE As String
    Public ORD_MEDIO As String
    Public ORD_CANAL As String
    Public ORD_EJEC_CANAL As String
    Public ORD_PARR_ZONA As String
    Public ORD_SOPORTE As String
    Public ORD_OBSERVACIONES As String
    Public ORD_CONTRATO As String
    Public ORD_PERIODO As String
    Public ORD_PRESUPUESTO As String
    Public ORD_PRODUCTO As String
    Public ORD_CAMPANA As String
    Public ORD_TIPO_PUBLICIDAD As Integer
    Public ORD_GRUPO_OBJETIVO As String
    Public COMPANIA As Integer
    Public CONTROL_ESTADO As String
    ''' <summary>
    ''' Detalles is Nothing on a new orden, so the list must be created before any detail is added.
    ''' </summary>
    Public Detalles As List(Of DetalleOrden)

    Public ORD_NRO_AR As String
    Public MOTIVO_AR As String
    Public EXPLICACION As String


End Class

Public Class DetalleOrden

    Public ORDID As Long
    Public tema As Tema
    Public ORD_NRO As String
    Public programa As Programa
    Public DET_ORDIDAGM As String
    ''' <summary>
    ''' Both Date fields default to Date.MinValue (1 January of year 1) when they are never set, and
    ''' that value is not Nothing.
    ''' </summary>
    Public DET_ORD_FEC As Date
    Public DET_ORD_HORARIO As Date
    Public DET_ORD_TARIFA As String
    Public DET_ORD_VALOR As Long
    Public DET_ORD_UBICACION As Long
    Public DET_PARRID_CANAL As String
End Class
Public Class Tema

    Public IDTEMA As Integer
    Public TMA_COD_MEGATIME As String
    Public TMA_ESTADO As String
    Public Cliente As cliente
    Public AGNM_RUT As String                    'se usa este campo como id del cliente
    Public TMA_COD_AG_MEDIOS As String
    Public Agencia As Agencia
    Public TMA_COD_AG_CREATIVA As String
    Public TMA_DURACION As Integer
    Public TMA_GLOSA As String
    Public TMA_COOPERADO As Integer
    Public TMA_OBS As String
    Public TMA_CALIDAD As String
    Public TMA_FEC_DESDE As String
    Public TMA_RUBRO As String
    Public TMA_MARCA As String
    Public TMA_CAMPANA As String
    Public TMA_PRODUCTO As String
    Public COMPANIA As Integer
    Public CONTROL_ESTADO As String
    Public EQUIVALENCIA As String
    Public CODIGO_MATERIAL As String
End Class

Public Class cliente
    Public CLT_RUT As String
    Public CLT_RAZON_SOCIAL As String
    Public COMPANIA As Integer
    Public EQUIVALENCIA As String
End Class

Public Class Programa
    Public DET_PARRID As Integer
    Public PRG_CODMEGATIME As String
    Public PRG_GENERO As String
    Public PRG_SUBGENERO As String
    Public PRG_PADRE As String
    Public PRG_IDCANAL As String
    Public CANAL As String
    Public PRG_NOMBRE As String
    Public PRG_FONDO As String
    Public PRG_TITULO As String
    Public PRG_COMENTARIOS As String
    Public PRG_LOGO As String
End Class

''' <summary>
''' An orden and a Tema each carry an Agencia object and also flat fields such as AGNM_RUT. Nothing
''' here keeps the object and the flat fields in step.
''' </summary>
Public Class Agencia       'Megatime
    Public AGNID As Long
    Public CODIGOMEGATIME As String
    Public AGN_RUT As String            'se usa este campo como id del AgenciaMegatime
    Public AGN_NOMBRE As String
End Class


''' <summary>
''' The validity dates exist twice, as Date in PARR_FEC_DESDE/HASTA and as text in
''' STRPARR_FEC_DESDE/HASTA. No code here converts one to the other, so each pair must be filled on
''' its own.
''' </summary>
Public Class PARRILLA
    Public PARRID As Long
    Public PARR_ESTADO As String
    Public PARRID_CANAL As String
    Public PARRID_AGM As String
    Public PARR_CANAL As String
    Public PARR_ZONA As String
    Public PARR_PERIODO As String
    Public PARR_FEC_DESDE As Date
    Public PARR_FEC_HASTA As Date
    Public PARR_COMENTARIOS As String
    Public PARR_CONTACTOS As String
    ''' <summary>
    ''' Det_parrilla is an array that is Nothing until assigned, so code must check it before
    ''' looping over it.
    ''' </summary>
    Public Det_parrilla() As DETALLE_PARRILLA

    Public STRPARR_FEC_DESDE As String
    Public STRPARR_FEC_HASTA As String

End Class
Public Class DETALLE_PARRILLA
    Public DET_PARRID As Integer
    Public PARRID As Integer
    Public PRG_CODMEGATIME As String 'codigo del programa
    Public Programa As Programa
    Public PRG_CLASIFICACION() As CLASIFICACION

    Public DET_PARRID_CANAL As String 'Id del canal
    Public DET_PARRID_AGM As String
    Public DET_PARR_FEC As Date
    Public DET_PARR_HORA_INI As Date
    Public DET_PARR_HORA_FIN As Date
    ''' <summary>
    ''' Like the PARRILLA dates, the day and the start and end hours are kept both as Date and as
    ''' strings. The two forms are filled separately.
    ''' </summary>
    Public STRDET_PARR_FEC As String
    Public STRDET_PARR_HORA_INI As String
    Public STRDET_PARR_HORA_FIN As String
    Public DET_PARR_BLOQUE_HORARIO As String
    Public DET_PARR_DIA_SEMANA As String

End Class

''' <summary>
''' Uses Integer for the ids and the canal fields and Long for CLA_VALOR_BASE. CLA_TARIFA, however,
''' stays a String.
''' </summary>
Public Class CLASIFICACION
    Public CLA_ID As Integer
    Public DET_PARRID As Integer
    Public CLA_TARIFA As String
    Public CLA_VALOR_BASE As Long
    Public CLA_ID_CANAL As Integer
    Public DET_PARRID_CANAL As Integer
    Public CLA_CANAL As Integer 'Id del canal

End Class
