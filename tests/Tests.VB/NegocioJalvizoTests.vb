Imports System.Data.SqlClient
Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Xml
Imports System.Xml.Serialization
Imports NegocioJalvizo
Imports SWI = ServWinJalviZoInitiative.SWInitiative

' What NegocioJalvizoTests and RssTests share on the running host (./start): 002's Service by a
' plain SOAP 1.1 POST, SymeLio through the Windows service's own proxy (as 010 reaches it), and
' the tests' own statements on the database.
Friend Module Negocio
    Friend Const Sitio As String = "http://127.0.0.1:8020"
    Private Const Ns As String = "http://tempuri.org/"
    Friend Const Conexion As String = "Data Source=127.0.0.1,1433;Initial Catalog=jalvizo;User ID=jalvizo;Password=jalvizo"

    ' Calls a web method of Service with its arguments as name/value pairs, each written as
    ' XmlSerializer writes it, and reads the method's result as T.
    Friend Function Llamar(Of T)(ByVal metodo As String, ByVal ParamArray args() As Object) As T
        ' Collects the serialized arguments in the order given; the finished text becomes the
        ' inner XML of the method element in the envelope.
        Dim cuerpo As New Text.StringBuilder()
        ' The arguments alternate name and value, so i visits 0, 2, 4 and so on. ("orden", o) is
        ' one argument. An odd count makes args(i + 1) fall outside the array.
        For i As Integer = 0 To args.Length - 1 Step 2
            ' Each argument gets its own XmlWriter on the same StringBuilder, with no XML
            ' declaration. The fragments therefore join into one body. Disposing each writer
            ' flushes it before the next argument is written.
            Using w As XmlWriter = XmlWriter.Create(cuerpo, New XmlWriterSettings With {.OmitXmlDeclaration = True})
                ' The root element is named after the argument and placed in Ns, and its content
                ' is the value as XmlSerializer writes its runtime type. The type is taken from
                ' the value, so the value must not be Nothing.
                Call New XmlSerializer(args(i + 1).GetType(), New XmlRootAttribute(args(i)) With {.Namespace = Ns}).Serialize(w, args(i + 1))
            End Using
        Next
        Dim doc As New XmlDocument()
        Using wc As New WebClient()
            wc.Headers("Content-Type") = "text/xml; charset=utf-8"
            wc.Headers("SOAPAction") = """" & Ns & metodo & """"
            Try
                ' The envelope is sent as UTF-8 bytes, which matches the charset in the header.
                ' The method element, in Ns, wraps the argument fragments. The reply is loaded
                ' into doc.
                doc.Load(New MemoryStream(wc.UploadData(Sitio & "/NegocioJalvizo/Service.asmx", Text.Encoding.UTF8.GetBytes(
                    "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><" & metodo & " xmlns=""" & Ns & """>" &
                    cuerpo.ToString() & "</" & metodo & "></soap:Body></soap:Envelope>"))))
            Catch ex As WebException When ex.Response IsNot Nothing
                ' A SOAP fault comes back with an error status, and WebClient raises that as a
                ' WebException that carries the response. The fault text becomes the message, so a
                ' failing test shows the server's own explanation. The When filter lets errors
                ' with no response, such as a refused connection, pass through unchanged.
                Throw New Exception(New StreamReader(ex.Response.GetResponseStream()).ReadToEnd(), ex)
            End Try
        End Using
        ' The result element is named after the method plus "Result" and sits in Ns. The first one
        ' found is read.
        Dim res As XmlNode = doc.GetElementsByTagName(metodo & "Result", Ns)(0)
        ' The root override is set to the element's own name. This lets XmlSerializer read, for
        ' example, <PublicarOrdenesResult> as a Resultado when T is Resultado.
        Return CType(New XmlSerializer(GetType(T), New XmlRootAttribute(res.LocalName) With {.Namespace = Ns}).Deserialize(New XmlNodeReader(res)), T)
    End Function

    ' A statement on the database with its values as parameters @p0, @p1, ... (sent as text).
    Friend Function Sql(ByVal q As String, ByVal ParamArray valores() As Object) As DataTable
        ' Both the connection and the adapter are disposed here. Fill opens and closes the
        ' connection by itself.
        Using c As New SqlConnection(Conexion), a As New SqlDataAdapter(q, c)
            For i As Integer = 0 To valores.Length - 1
                ' Each value goes through CStr, so every parameter is sent as text, and the server
                ' converts it where it is compared. For example, ordid = @p0 with the value 42
                ' sends "42". The index gives the names @p0, @p1 and so on used in the queries.
                a.SelectCommand.Parameters.AddWithValue("@p" & i, CStr(valores(i)))
            Next
            ' The DataTable holds the rows apart from the connection, so it is still usable after
            ' the Using block closes the connection.
            Dim t As New DataTable()
            a.Fill(t)
            Return t
        End Using
    End Function

    Friend Function Valor(ByVal q As String, ByVal ParamArray valores() As Object) As Object
        ' Returns the first column of the first row, for scalar queries such as count(*). An empty
        ' result throws, because Rows(0) does not exist.
        Return Sql(q, valores).Rows(0)(0)
    End Function

    Friend Function Unico() As String
        ' Ten hex characters from a new GUID. They are a suffix that keeps names, numbers and
        ' users apart between tests and runs, so rows left by earlier runs never match an
        ' assertion.
        Return Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ' A company of its own for each test, so that what ConsultarEstado* reports is the test's.
    Friend Function NuevaCompania() As Integer
        ' The first four bytes of a GUID are read as an Int32 and masked to 28 bits (0 to
        ' 268435455), then 100000 is added. For example, bytes that read as -1 give 268435455 +
        ' 100000 = 268535455. The result is always positive and fits in Integer, and it stays
        ' above small fixed values such as the 5010 that ServWinTests uses.
        Return 100000 + (BitConverter.ToInt32(Guid.NewGuid().ToByteArray(), 0) And &HFFFFFFF)
    End Function

    ' The XML the Windows service sends SymeLio: BRARETIX.Parametros under root "parametros".
    Friend Function Parametros(ByVal ParamArray pares() As String) As String
        Dim p As New BRARETIX.Parametros()
        ' The pairs alternate name and value and are added in that order. As ParametrosTests
        ' shows, GeneraDocXML escapes each value, so a Rechazo string travels as text and not as
        ' markup.
        For i As Integer = 0 To pares.Length - 1 Step 2
            p.Agregar(pares(i), pares(i + 1))
        Next
        Return p.GeneraDocXML("parametros")
    End Function

    Friend Function Linea(ByVal marca As String, ByVal programa As String, ByVal hora As Integer) As DetalleOrden
        ' The time of day is set on 0001-01-01, so only the hour matters. Each line airs at
        ' hora:05 on 2024-03-05, so hora 21 is stored as 21:05. The spot code is "MT-" plus marca.
        Return New DetalleOrden With {.tema = New Tema With {.TMA_COD_MEGATIME = "MT-" & marca}, .programa = New Programa With {.PRG_CODMEGATIME = programa},
            .DET_ORDIDAGM = marca, .DET_ORD_FEC = New Date(2024, 3, 5), .DET_ORD_HORARIO = New Date(1, 1, 1, hora, 5, 0), .DET_ORD_TARIFA = "A", .DET_ORD_VALOR = 1500, .DET_ORD_UBICACION = 2}
    End Function

    ' The order goes with one nil line more: CANTIDAD_DETALLE counts it but no line is stored for it,
    ' so the Windows service, which waits for every announced line, leaves the order alone and the
    ' answers a test writes through SymeLio are the only ones.
    Friend Function PublicarOrden(ByVal compania As Integer, ByVal usuario As String, ByVal nro As String, ByVal estado As String, ByVal ParamArray lineas() As DetalleOrden) As Resultado
        ' Two lines given become three entries in Detalles. Client, representative and support are
        ' built from nro, and the feed and explanation assertions look for them. ORD_FEC is fixed,
        ' and feed 003 reports it as the publish date. An estado of "" publishes a new order.
        Return Llamar(Of Resultado)("PublicarOrdenes", "orden", New orden With {.ORD_NRO = nro, .ORD_ESTADO = estado, .COMPANIA = compania,
            .Cliente = New cliente With {.CLT_RUT = "11111111-1", .CLT_RAZON_SOCIAL = "Cliente " & nro}, .Agencia = New Agencia With {.AGNID = 1, .AGN_RUT = "76543210-K"},
            .ORD_AGNM_USR = usuario, .ORD_AGNM_RESP = "Resp " & nro, .ORD_FEC = "2025-12-15 10:30:00", .ORD_CANAL = "Canal " & nro, .ORD_SOPORTE = "Soporte " & nro,
            .Detalles = New List(Of DetalleOrden)(lineas.Concat(New DetalleOrden() {Nothing}))})
    End Function

    ' What the Windows service writes through SymeLio once the channel answered: the order's state,
    ' then (for a rejection) its reason.
    Friend Sub Responder(ByVal ordid As Long, ByVal estado As String, Optional ByVal motivo As String = Nothing)
        Dim ws As New SWI.SWInitiative()
        ' NORDEN and CANAL are sent empty. Only the order id and its state matter to these tests.
        ws.ACTUALIZA_ORDENES("JalviZo", Parametros("ORDID", ordid.ToString(), "NORDEN", "", "CANAL", "", "ESTADO", estado))
        ' The reason is written only after the state, and only when one is given.
        If motivo IsNot Nothing Then ws.ACTUALIZA_RECHAZO("JalviZo", Parametros("ORDID", ordid.ToString(), "MOTIVO", motivo))
    End Sub

    ' A reason as the Windows service stores it: the channel's reasons for the order, then for lines.
    Friend Function Rechazo(ByVal enc As String, ByVal ParamArray detalles() As String) As String
        ' A Nothing enc leaves out the <enc> element. detalles alternates line id and reason, and
        ' an odd trailing value is dropped by the integer division. For example, Rechazo(Nothing,
        ' "7", "x") gives
        ' <rechazo><detalles><detid>7</detid><cod_rechazo>20</cod_rechazo><mot_rechazo>x</mot_rechazo></detalles></rechazo>.
        ' Values are joined unescaped, so a caller escapes "&" itself.
        Return "<rechazo>" & If(enc Is Nothing, "", "<enc><ord_nro>1</ord_nro><cod_rechazo>21</cod_rechazo><mot_rechazo>" & enc & "</mot_rechazo></enc>") &
            String.Concat(Enumerable.Range(0, detalles.Length \ 2).Select(Function(i) "<detalles><detid>" & detalles(2 * i) & "</detid><cod_rechazo>20</cod_rechazo><mot_rechazo>" & detalles(2 * i + 1) & "</mot_rechazo></detalles>")) & "</rechazo>"
    End Function

    Friend Function DetIds(ByVal ordid As Long) As String()
        ' Returns the stored line ids of an order in ascending order, as strings. The extra nil
        ' line is never stored, so the count equals the lines that were published.
        Return Sql("SELECT det_ordid FROM detalle_orden WHERE ordid = @p0 ORDER BY det_ordid", ordid).Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToArray()
    End Function
End Module

' 002's Service over HTTP, each web method on data of a company of its own.
Public Class NegocioJalvizoTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own suffix and its own
    ''' company.
    ''' </summary>
    Private ReadOnly u As String = Unico()
    Private ReadOnly compania As Integer = NuevaCompania()
    Private ReadOnly ws As New SWI.SWInitiative()

    Private Function DespacharPrograma(ByVal nombre As String) As String
        Dim r As New XmlDocument()
        ' nombre serves as both the channel's programme id and the programme name. The text is
        ' joined without escaping, so callers pass plain names.
        r.LoadXml(ws.DESPACHAR_PROGRAMA("<PROGRAMA><COMPANIA>" & compania & "</COMPANIA><PRG_IDCANAL>" & nombre & "</PRG_IDCANAL><CANAL>Canal " & u &
            "</CANAL><PRG_NOMBRE>" & nombre & "</PRG_NOMBRE><PRG_GENERO>Informativo</PRG_GENERO></PROGRAMA>"))
        ' Returns the first PRG_CODMEGATIME anywhere in the reply. This is the code the programme
        ' was given, and the programme and grid tests use it.
        Return r.SelectSingleNode("//PRG_CODMEGATIME").InnerText
    End Function

    <Fact>
    Public Sub RegistrarClientesGuardaElCliente()
        ' Estado 0 means the call succeeded, and r.ID is the new clt_id.
        Dim r As Resultado = Llamar(Of Resultado)("RegistrarClientes", "cliente", New cliente With {.CLT_RUT = u, .CLT_RAZON_SOCIAL = "Razón " & u, .COMPANIA = compania, .EQUIVALENCIA = "EQ" & u})
        Assert.Equal(0, r.Estado)
        Dim fila As DataRow = Sql("SELECT compania, clt_razon_social, equivalencia FROM cliente WHERE clt_id = @p0", r.ID).Rows(0)
        ' CObj makes the expected array an Object array, so it compares item by item with
        ' ItemArray. The compania column must come back as an Integer for the test to pass.
        Assert.Equal({CObj(compania), "Razón " & u, "EQ" & u}, fila.ItemArray)
    End Sub

    <Fact>
    Public Sub PublicarOrdenesGuardaSusDetallesSalvoSiSeRechaza()
        Dim r As Resultado = PublicarOrden(compania, "usr" & u, "O" & u, "", Linea("A" & u, "P1", 21), Linea("B" & u, "P2", 9))
        Assert.Equal(0, r.Estado)
        Dim lineas As DataTable = Sql("SELECT det_ordidagm, prg_codmegatime, det_ord_fec, det_ord_horario, det_ord_valor FROM detalle_orden WHERE ordid = @p0 ORDER BY det_ordid", r.ID)
        Assert.Equal(2, lineas.Rows.Count)
        ' The date and the time of day are stored in separate columns and joined here. 2024-03-05
        ' plus 21:05 gives "2024-03-05 21:05". The value has to print as "1500", with no decimals.
        Assert.Equal({"A" & u, "P1", "2024-03-05 21:05", "1500"}, {lineas.Rows(0)(0).ToString(), lineas.Rows(0)(1).ToString(), CDate(lineas.Rows(0)(2)).Add(CDate(lineas.Rows(0)(3)).TimeOfDay).ToString("yyyy-MM-dd HH:mm"), lineas.Rows(0)(4).ToString()})
        ' The second line was published with hora 9, so it reads "09:05".
        Assert.Equal({"B" & u, "09:05"}, {lineas.Rows(1)(0).ToString(), CDate(lineas.Rows(1)(3)).ToString("HH:mm")})
        ' status 1 (here an order sent in a final state): refused, and its lines are not published.
        r = PublicarOrden(compania, "usr" & u, "R" & u, "10", Linea("C" & u, "P1", 21), Linea("D" & u, "P1", 22))
        Assert.Equal(1, r.Estado)
        Assert.NotEmpty(r.DESCRIPCION)
        ' Counting by the lines' own marks shows that nothing of the refused order reached
        ' detalle_orden.
        Assert.Equal(0L, CLng(Valor("SELECT count(*) FROM detalle_orden WHERE det_ordidagm IN (@p0, @p1)", "C" & u, "D" & u)))
    End Sub

    <Fact>
    Public Sub TemasQueElServicioCodificaORechazaSeConsultanHastaCambiarSuEstado()
        ' The media code carries the test's suffix, but EQUIVALENCIA does not ("EQC", "EQR"). The
        ' later assertion compares it as it stands.
        Dim publicar = Function(m As String, duracion As Integer) Llamar(Of Resultado)("PublicarTemas", "tema", New Tema With {.Cliente = New cliente With {.CLT_RUT = "11111111-1"},
            .Agencia = New Agencia With {.AGN_RUT = "76543210-K"}, .TMA_COD_AG_MEDIOS = m & u, .TMA_FEC_DESDE = "2024-03-01", .TMA_DURACION = duracion, .TMA_GLOSA = "Aviso " & m,
            .COMPANIA = compania, .EQUIVALENCIA = "EQ" & m}).ID
        ' The Windows service that ./start runs sends both to the agencies' replacement, which codes
        ' the first and rejects the second (no duration), and writes the answers through SymeLio.
        Dim codificado As Long = publicar("C", 30), rechazado As Long = publicar("R", 0)
        ' When no spot is pending, Temas comes back as Nothing. It is replaced by an empty array
        ' so that Length and Assert.Empty still work.
        Dim consultar = Function() If(Llamar(Of Respuesta_tema)("ConsultarEstadoTemas", "consulta", New Consulta With {.IDCOMPANIA = compania}).Temas, New Tema() {})
        Dim temas() As Tema = consultar()
        ' The test polls once a second for up to two minutes until both answers appear. After the
        ' limit, the assertions run on whatever came back.
        Dim limite As Date = Now.AddMinutes(2)
        Do While temas.Length < 2 AndAlso Now < limite
            Threading.Thread.Sleep(1000)
            temas = consultar()
        Loop
        ' Both spots are expected in the order they were published, coded before rejected.
        Assert.Equal({codificado, rechazado}, temas.Select(Function(t) CLng(t.IDTEMA)))
        Assert.Matches("^AV[0-9]+$", temas(0).TMA_COD_MEGATIME)
        ' A coded spot comes back with a code of the form AV plus digits and an empty glosa. A
        ' rejected one comes back with code "0" and its reason in TMA_GLOSA.
        Assert.Equal({"EQC", "", CStr(compania)}, {temas(0).EQUIVALENCIA, temas(0).TMA_GLOSA, CStr(temas(0).COMPANIA)})
        Assert.Equal({"0", "EQR"}, {temas(1).TMA_COD_MEGATIME, temas(1).EQUIVALENCIA})
        Assert.Contains("Duracion del aviso invalida", temas(1).TMA_GLOSA)
        Assert.NotEmpty(temas(1).TMA_FEC_DESDE)
        For Each id As Long In {codificado, rechazado}
            Dim r As Resultado = Llamar(Of Resultado)("CambiarEstadoTemas", "TEMA", New Tema With {.IDTEMA = id})
            ' Each change echoes the spot id with Estado 0. After both changes, no spot of the
            ' company is pending.
            Assert.Equal({id, 0L}, {r.ID, CLng(r.Estado)})
        Next
        Assert.Empty(consultar())
    End Sub

    <Fact>
    Public Sub ConsultarEstadoOrdenesExplicaElRechazoHastaCambiarSuEstado()
        Dim sinExhibir As Long = PublicarOrden(compania, "usr" & u, "X" & u, "", Linea("A" & u, "P1", 21), Linea("B" & u, "P2", 22)).ID
        Dim conMotivo As Long = PublicarOrden(compania, "usr" & u, "M" & u, "").ID
        ' Order P is never answered. Its absence from the query shows that only answered orders
        ' are reported.
        PublicarOrden(compania, "usr" & u, "P" & u, "")
        Dim ids() As String = DetIds(sinExhibir)
        Responder(sinExhibir, "20", Rechazo(Nothing, ids(0), "No exhibido uno", ids(1), "No exhibido dos"))
        ' The "&amp;" keeps the Rechazo XML well-formed, and the explanation gives it back as a
        ' plain "&".
        Responder(conMotivo, "21", Rechazo("Tarifa &amp; horario no vigentes"))
        Dim consultar = Function() If(Llamar(Of Respuesta_Orden)("ConsultarEstadoOrdenes", "consulta", New Consulta With {.IDCOMPANIA = compania}).Ordenes, New orden() {})
        Dim ordenes() As orden = consultar()
        Assert.Equal({sinExhibir, conMotivo}, ordenes.Select(Function(o) o.ORDENID))
        Assert.Equal({"X" & u, "20", "M" & u, "21"}, {ordenes(0).ORD_NRO, ordenes(0).ORD_ESTADO, ordenes(1).ORD_NRO, ordenes(1).ORD_ESTADO})
        Assert.NotEmpty(ordenes(0).ORD_FEC)
        ' rss_tipo 1: the header, a line per line not aired, the foot; rss_tipo 2: the reason translated.
        Dim lineas() As String = ordenes(0).EXPLICACION.Replace(vbCr, "").Split(CChar(vbLf))
        Assert.Equal(4, lineas.Length)
        Assert.Contains("X" & u, lineas(0))
        Assert.Contains("Soporte X" & u, lineas(0))
        ' The order of the two line reasons is not fixed. Each is cut from "No exhibido" onward
        ' and the results are sorted before comparing.
        Assert.Equal({"No exhibido dos", "No exhibido uno"}, lineas.Skip(1).Take(2).Select(Function(l) l.Substring(l.IndexOf("No exhibido"))).OrderBy(Function(l) l))
        Assert.Contains("Anula/Reemplaza", lineas(3))
        Assert.Contains("Cliente M" & u, ordenes(1).EXPLICACION)
        Assert.EndsWith("Tarifa & horario no vigentes", ordenes(1).EXPLICACION.TrimEnd())
        ' The order is found by company and order number. The reply carries its id and Estado 0,
        ' and after that only conMotivo is still reported.
        Dim r As Resultado = Llamar(Of Resultado)("CambiarEstadoOrden", "ORDEN", New orden With {.COMPANIA = compania, .ORD_NRO = "X" & u})
        Assert.Equal({sinExhibir, 0L}, {r.ID, CLng(r.Estado)})
        Assert.Equal({conMotivo}, consultar().Select(Function(o) o.ORDENID))
    End Sub

    <Fact>
    Public Sub ConsultaProgramasDaLosDeLaCompania()
        Dim codigo As String = DespacharPrograma("Noticias " & u)
        ' A plain Integer argument is serialized as <compania>n</compania>. Single passes only
        ' because the company is new and has exactly one programme.
        Dim t As DataTable = Llamar(Of DataSet)("ConsultaProgramas", "compania", compania).Tables(0)
        Assert.Equal({codigo, "Noticias " & u, "Canal " & u}, {t.Rows.Cast(Of DataRow)().Single()("PRG_CODMEGATIME").ToString(), t.Rows(0)("PRG_NOMBRE").ToString(), t.Rows(0)("CANAL").ToString()})
    End Sub

    <Fact>
    Public Sub ParrillaDespachadaSeConsultaConSusLineasHastaCambiarSuEstado()
        Dim noticias As String = DespacharPrograma("Noticias " & u), matinal As String = DespacharPrograma("Matinal " & u)
        ' A line such as hora "21" airs from 21:00 to 21:30 on 2024-03-05. clases holds the
        ' CLASIFICACION elements that belong to it.
        Dim linea = Function(id As Integer, prg As String, hora As String, clases As String) "<REGISTRODETALLE><DET_PARRID_CANAL>" & id & "</DET_PARRID_CANAL><PRG_CODMEGATIME>" & prg &
            "</PRG_CODMEGATIME><DET_PARR_FEC>2024-03-05</DET_PARR_FEC><DET_PARR_HORA_INI>" & hora & ":00</DET_PARR_HORA_INI><DET_PARR_HORA_FIN>" & hora & ":30</DET_PARR_HORA_FIN>" & clases & "</REGISTRODETALLE>"
        Dim clasif = Function(id As Integer, valor As Long) "<CLASIFICACION><CLA_ID_CANAL>" & id & "</CLA_ID_CANAL><CLA_TARIFA>T" & id & "</CLA_TARIFA><CLA_VALOR_BASE>" & valor & "</CLA_VALOR_BASE><CLA_CANAL>13</CLA_CANAL></CLASIFICACION>"
        ' Noticias gets two classifications (T1 and T2) and Matinal gets one (T3). All of them
        ' carry CLA_CANAL 13.
        ws.DESPACHAR_PARRILLA("<PARRILLA><COMPANIA>" & compania & "</COMPANIA><PARRID_CANAL>G" & u & "</PARRID_CANAL><PARR_ZONA>Santiago</PARR_ZONA><PARR_FEC_DESDE>2024-03-01</PARR_FEC_DESDE>" &
            "<PARR_FEC_HASTA>2024-03-31</PARR_FEC_HASTA><DETALLE>" & linea(1001, noticias, "21", clasif(1, 1500000) & clasif(2, 900000)) & linea(1002, matinal, "08", clasif(3, 300000)) & "</DETALLE></PARRILLA>")
        Dim consulta As New Consulta With {.IDCOMPANIA = compania}
        Dim consultar = Function() If(Llamar(Of Respuesta_Parrilla)("ConsultarEstadoParrillas", "consulta", consulta).parrillas, New PARRILLA() {})
        Dim p As PARRILLA = consultar().Single()
        Assert.Equal({"G" & u, "Santiago", "2024-03-01", "2024-03-31"}, {p.PARRID_CANAL, p.PARR_ZONA, p.PARR_FEC_DESDE.ToString("yyyy-MM-dd"), p.PARR_FEC_HASTA.ToString("yyyy-MM-dd")})
        ' The details are sorted by start time, so Matinal at 08:00 comes first and Noticias at
        ' 21:00 second.
        Dim d() As DETALLE_PARRILLA = p.Det_parrilla.OrderBy(Function(x) x.DET_PARR_HORA_INI.TimeOfDay).ToArray()
        Assert.Equal({"1002", "Matinal " & u, "08:00", "08:30", "1001", "Noticias " & u, "21:00"},
                     {d(0).DET_PARRID_CANAL, d(0).Programa.PRG_NOMBRE, d(0).DET_PARR_HORA_INI.ToString("HH:mm"), d(0).DET_PARR_HORA_FIN.ToString("HH:mm"), d(1).DET_PARRID_CANAL, d(1).Programa.PRG_NOMBRE, d(1).DET_PARR_HORA_INI.ToString("HH:mm")})
        ' Both details carry the id of the grid they belong to.
        Assert.Equal({CLng(p.PARRID), CLng(p.PARRID)}, d.Select(Function(x) CLng(x.PARRID)))
        ' Matinal's single classification reports the channel id of its own detail, 1002.
        ' Noticias's two are compared as sorted text because their order is not fixed.
        Assert.Equal({"T3:300000:1002"}, d(0).PRG_CLASIFICACION.Select(Function(c) c.CLA_TARIFA & ":" & c.CLA_VALOR_BASE & ":" & c.DET_PARRID_CANAL))
        Assert.Equal({"T1:1500000:13", "T2:900000:13"}, d(1).PRG_CLASIFICACION.Select(Function(c) c.CLA_TARIFA & ":" & c.CLA_VALOR_BASE & ":" & c.CLA_CANAL).OrderBy(Function(s) s))
        ' This method takes two arguments, the grid by its id and the query, passed as two
        ' name/value pairs.
        Dim r As Resultado = Llamar(Of Resultado)("CambiarEstadoParrilla", "PARR", New PARRILLA With {.PARRID = p.PARRID}, "consul", consulta)
        Assert.Equal({p.PARRID, 0L}, {r.ID, CLng(r.Estado)})
        Assert.Empty(consultar())
    End Sub
End Class
