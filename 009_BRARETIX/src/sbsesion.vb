Imports system.Data.SqlClient
Imports System.Web.UI

''' <summary>
''' Base page that validates the session whose ID is stored in Session on each Load and copies the
''' user's fields from the result into protected fields read through the properties below.
''' </summary>
Public Class SBSesionMiddle
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These settings are read when the page object is built, so a change to the configuration
    ''' applies from the next request.
    ''' </summary>
    Public StrKeyConn As String = System.Configuration.ConfigurationSettings.AppSettings.Get("BD")
    Public PagError As String = System.Configuration.ConfigurationSettings.AppSettings.Get("PagError")
    Public PagSinAcceso As String = System.Configuration.ConfigurationSettings.AppSettings.Get("PagSinAcceso")

    Protected idMsgError As Com_MsgError
    Public objLib As New Libreria
    Public objErrores As New Errores
    Public Param As New Parametros

    Protected _usrID As String
    Protected _RegsPag As String
    Protected _usuID As String
    Protected _empID As String
    Protected _emp_rut As String
    Protected _capa As String
    Protected _rolID As String
    Protected _conID As String

    ''' <summary>
    ''' Stored as text; the getter converts it with CInt, so non-numeric stored text throws
    ''' InvalidCastException.
    ''' </summary>
    Public Property RegsPag() As Integer
        Get
            Return CInt(_RegsPag)
        End Get
        Set(ByVal Value As Integer)
            _RegsPag = CStr(Value)
        End Set
    End Property
    Public Property empID() As Integer
        Get
            Return CInt(_empID)
        End Get
        Set(ByVal Value As Integer)
            _empID = CStr(Value)
        End Set
    End Property
    Public Property rolID() As String
        Get
            Return _rolID
        End Get
        Set(ByVal Value As String)
            _rolID = Value
        End Set
    End Property
    Public Property capa() As String
        Get
            Return _capa
        End Get
        Set(ByVal Value As String)
            _capa = Value
        End Set
    End Property
    Public Property emp_rut() As String
        Get
            Return _emp_rut
        End Get
        Set(ByVal Value As String)
            _emp_rut = Value
        End Set
    End Property
    Public Property usrID() As String
        Get
            Return _usrID
        End Get
        Set(ByVal Value As String)
            _usrID = Value
        End Set
    End Property
    Public Property usuID() As String
        Get
            Return _usuID
        End Get
        Set(ByVal Value As String)
            _usuID = Value
        End Set
    End Property
    Public Property conID() As String
        Get
            Return _conID
        End Get
        Set(ByVal Value As String)
            _conID = Value
        End Set
    End Property

    Private ObjSes As New SBGartebexUsuariosMiddle.GartebexUsuarios

    Public Sub onload(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
        Dim Ds As Data.DataSet
        Me.Page.EnableViewState = True

        ' Only a missing session ID calls MuestraPagSinAcceso; this method does not branch on that
        ' call and goes on to the validation below.
        If Not Session("SesID") Is Nothing Then
        Else
            objErrores.MuestraPagSinAcceso(Response, "AppFront", "RECAU")
        End If
        ' Param is a shared field, so it is cleared first to make the request hold only sesID,
        ' giving <parametros><sesID>…</sesID></parametros>.
        Param.Limpiar()
        Param.Agregar("sesID", CStr(Session.Item("SesID")))

        Ds = ObjSes.ValidarSesion(StrKeyConn, Param.GeneraDocXML("parametros"))
        ' The fields are filled only when RevisarErrores returns 0, and only from row 0 of the
        ' "Usuario" table.
        If objErrores.RevisarErrores(Ds, idMsgError, Response, "AppFront", "GRAL", True, True) = 0 Then
            _usrID = Ds.Tables("Usuario").Rows(0).Item("usrID").ToString
            _usuID = Ds.Tables("Usuario").Rows(0).Item("usuID").ToString
            _rolID = Ds.Tables("Usuario").Rows(0).Item("rolID").ToString
            _empID = Ds.Tables("Usuario").Rows(0).Item("empID").ToString
            _emp_rut = Ds.Tables("Usuario").Rows(0).Item("emp_rut").ToString
            _capa = Ds.Tables("Usuario").Rows(0).Item("usr_capa").ToString
            _conID = Ds.Tables("Usuario").Rows(0).Item("conID").ToString
            ' Rows per page comes from configuration, not from the user row.
            _RegsPag = System.Configuration.ConfigurationSettings.AppSettings.Get("RegsPag")
        End If

    End Sub

End Class
''' <summary>
''' Page base like SBSesionMiddle, but it can take the session ID from the request and fills only
''' usrID, rolID, capa, conID and RegsPag on Load.
''' </summary>
Public Class sbSesion
    Inherits System.Web.UI.Page

    Public StrKeyConn As String = System.Configuration.ConfigurationSettings.AppSettings.Get("BD")
    Public PagError As String = System.Configuration.ConfigurationSettings.AppSettings.Get("PagError")
    Public PagSinAcceso As String = System.Configuration.ConfigurationSettings.AppSettings.Get("PagSinAcceso")
    ''' <summary>
    ''' Parsed when the page is built, apart from _RegsPag, which Load fills with the raw setting
    ''' text.
    ''' </summary>
    Public RegsPag As Integer = CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("RegsPag"))
    ''' <summary>
    ''' Kept public so pages can read other columns from the validation result.
    ''' </summary>
    Public DsUsuario As Data.DataSet
    Public idMsgError As Com_MsgError
    Public objLib As New Libreria
    Public objErrores As New Errores
    Public Param As New Parametros

    Protected _usrID As String
    Protected _RegsPag As String
    Protected _usuID As String
    Protected _empID As String
    Protected _emp_rut As String
    Protected _capa As String
    Protected _rolID As String
    Protected _conID As String

    Public Property empID() As Integer
        Get
            Return CInt(_empID)
        End Get
        Set(ByVal Value As Integer)
            _empID = CStr(Value)
        End Set
    End Property
    Public Property rolID() As String
        Get
            Return _rolID
        End Get
        Set(ByVal Value As String)
            _rolID = Value
        End Set
    End Property
    Public Property capa() As String
        Get
            Return _capa
        End Get
        Set(ByVal Value As String)
            _capa = Value
        End Set
    End Property
    Public Property emp_rut() As String
        Get
            Return _emp_rut
        End Get
        Set(ByVal Value As String)
            _emp_rut = Value
        End Set
    End Property
    Public Property usrID() As String
        Get
            Return _usrID
        End Get
        Set(ByVal Value As String)
            _usrID = Value
        End Set
    End Property
    Public Property usuID() As String
        Get
            Return _usuID
        End Get
        Set(ByVal Value As String)
            _usuID = Value
        End Set
    End Property
    Public Property conID() As String
        Get
            Return _conID
        End Get
        Set(ByVal Value As String)
            _conID = Value
        End Set
    End Property

    Private ObjSes As New SBGartebexUsuarios.GartebexUsuarios

    Public Sub onload(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
        Me.Page.EnableViewState = True

        ' Request(...) looks through the query string, form, cookies and server variables; for
        ' example pasa=si&ex=abc stores "abc" as the session ID before validation.
        If Request("pasa") = "si" Then
            ' Session keys are case-insensitive, so "sesID" here and "SesID" below refer to the
            ' same item.
            If Session("sesID") <> Request("ex") Then
                Session("sesID") = Request("ex")
            End If
        End If

        Param.Limpiar()
        Param.Agregar("sesID", CStr(Session.Item("SesID")))
        ' Uses the session ID set just above, if the request supplied one, so one request can
        ' switch to another session.
        DsUsuario = ObjSes.ValidarSesion(StrKeyConn, Param.GeneraDocXML("parametros"))
        If objErrores.RevisarErrores(DsUsuario, idMsgError, Response, "AppFront", "GRAL", True, True) = 0 Then
            _usrID = DsUsuario.Tables("Usuario").Rows(0).Item("usrID").ToString
            _rolID = DsUsuario.Tables("Usuario").Rows(0).Item("rolID").ToString
            _capa = DsUsuario.Tables("Usuario").Rows(0).Item("usr_capa").ToString
            _conID = DsUsuario.Tables("Usuario").Rows(0).Item("conID").ToString
            ' Unlike SBSesionMiddle, usuID, empID and emp_rut are never set by this Load.
            _RegsPag = System.Configuration.ConfigurationSettings.AppSettings.Get("RegsPag")
        End If

    End Sub

End Class
