''' <summary>
''' Reads pending ad themes and media orders from the SWInitiative service, turns each row into an
''' XML message for the ServicioAgencias service, and writes each outcome back to SWInitiative as a
''' status code and, where there is one, a rejection document. GenerarExtraccionAvisos and
''' GenerarExtraccionOrdenes share one module-level parameter builder. Every service call clears it,
''' fills it and serializes it right before use, so those three steps must stay together. Order
''' messages pass their text fields through reemplazarRespuesta and the whole message through
''' reemplazar, while VerificaErrorXML picks the status stored for a rejected order. Both entry
''' points log their progress and catch exceptions themselves, so results show only in the service
''' updates and the log.
''' </summary>
Module Funciones
    ''' <summary>
    ''' Shared by every method. Each call site runs Limpiar, then Agregar for its named values, then
    ''' GeneraDocXML("parametros") as the argument, so no values carry over from an earlier call.
    ''' </summary>
    Private param As New BRARETIX.Parametros
    ''' <summary>
    ''' Read once from the "BD" app setting when the module is first used, and passed as the first
    ''' argument to every SWInitiative call.
    ''' </summary>
    Private strKeyConn As String = System.Configuration.ConfigurationSettings.AppSettings.Get("BD")
    Private hLogs As New Log
    Private objLib As New BRARETIX.Libreria
    ''' <summary>
    ''' Converted with CInt when the module initializes. A missing key gives 0, and a non-numeric
    ''' value throws at that point. It is applied only to the order call; the aviso call keeps the
    ''' proxy's default timeout.
    ''' </summary>
    Private intTimeout As Integer = CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("intTimeOut"))

    ''' <summary>
    ''' These error slots are handed to objLib.RevisaErrores after each listing call and are reset
    ''' and refilled by HayErrores. Only GlsError is read back, in the log line written when the
    ''' order listing fails.
    ''' </summary>
    Private GlsError As String
    Private SrcError As String
    Private WsError As String
    Private MetError As String
    Private NumError As String

    ''' <summary>
    ''' Lists pending avisos and sends each one to EXTRAE_CODIFICAR_AVISO. If no ERROR has a nonzero
    ''' ERRORID, the theme is set to state 2 with the returned COD_MEGATIME. If there are nonzero
    ''' errors but none is 99, the theme is set to state 5 with code 0 and a rejection list. If an
    ''' ERRORID of 99 appears, the row is left untouched. An exception anywhere ends the whole run.
    ''' </summary>
    Public Function GenerarExtraccionAvisos()
        Try

            Dim strXML As String
            Dim dsInitiative As System.Data.DataSet
            Dim Error_conexion As String
            Dim REC As Integer

            ' Serv sends the generated messages and ServIni reads and updates the pending records;
            ' both are disposed after the loop.
            Dim Serv As New ServWinJalviZoInitiative.ServicioAgencias.Servicios
            Dim ServIni As New ServWinJalviZoInitiative.SWInitiative.SWInitiative
            strXML = ""
            Error_conexion = "NO"
            Dim resultado As String = ""

            ' The listing request goes out with an empty parameter set, because nothing is added
            ' between the clear and the call.
            param.Limpiar()
            dsInitiative = ServIni.LISTAR_AVISOS(strKeyConn, param.GeneraDocXML("parametros"))

            ' Rows are processed only when RevisaErrores returns 0 for the listing dataset; any
            ' other result skips the loop.
            If objLib.RevisaErrores(dsInitiative, GlsError, SrcError, WsError, MetError, NumError) = 0 Then

                hLogs.MarcaLog("ENCUENTRA PROGRAMAS", "")

                ' When the first table has zero rows, the body never runs. Each pass handles one
                ' theme from start to finish, including its update calls, before moving to the
                ' next.
                For REC = 0 To dsInitiative.Tables(0).Rows.Count - 1

                    ' Each message starts over with its own ISO-8859-1 declaration, so nothing
                    ' from the previous row carries into it.
                    strXML = "<?xml version='1.0' encoding='iso-8859-1'?>"

                    strXML &= "<MENSAJE>"
                    strXML &= "<SOLICITUD>"
                    strXML &= "<CLT_RUT>" & dsInitiative.Tables(0).Rows(REC)("CLT_RUT").ToString & "</CLT_RUT>"
                    ' Free-text fields are wrapped in CDATA so characters like & and < pass
                    ' without escaping, while identifier and code fields are inserted raw. Unlike
                    ' the order message, these values do not go through reemplazarRespuesta.
                    strXML &= "<CLT_RAZON_SOCIAL><![CDATA[" & dsInitiative.Tables(0).Rows(REC)("CLT_RAZON_SOCIAL").ToString & "]]></CLT_RAZON_SOCIAL>"
                    strXML &= "<AGNM_RUT>" & dsInitiative.Tables(0).Rows(REC)("AGNM_RUT").ToString & "</AGNM_RUT>"
                    ' The element names differ from the source columns (TMA_COD_AG_MEDIOS becomes
                    ' COD_AG_MEDIOS); the receiving service sees only the element names.
                    strXML &= "<COD_AG_MEDIOS><![CDATA[" & dsInitiative.Tables(0).Rows(REC)("TMA_COD_AG_MEDIOS").ToString & "]]></COD_AG_MEDIOS>"
                    strXML &= "<COD_AGENMEDIO><![CDATA[" & dsInitiative.Tables(0).Rows(REC)("COD_AGENMEDIO").ToString & "]]></COD_AGENMEDIO>"
                    strXML &= "<NOM_AGENMEDIO><![CDATA[" & dsInitiative.Tables(0).Rows(REC)("NOM_AGENMEDIO").ToString & "]]></NOM_AGENMEDIO>"
                    strXML &= "<COD_AG_CREATIVA><![CDATA[" & dsInitiative.Tables(0).Rows(REC)("TMA_COD_AG_CREATIVA").ToString & "]]></COD_AG_CREATIVA>"
                    strXML &= "<NOM_AGENCREATIVA><![CDATA[" & dsInitiative.Tables(0).Rows(REC)("NOM_AGENCREATIVA").ToString & "]]></NOM_AGENCREATIVA>"
                    strXML &= "<DURACION>" & dsInitiative.Tables(0).Rows(REC)("TMA_DURACION").ToString & "</DURACION>"
                    strXML &= "<GLOSA><![CDATA[" & dsInitiative.Tables(0).Rows(REC)("TMA_GLOSA").ToString & "]]></GLOSA>"
                    strXML &= "<COOPERADO>" & dsInitiative.Tables(0).Rows(REC)("TMA_COOPERADO").ToString & "</COOPERADO>"
                    strXML &= "<OBS><![CDATA[" & dsInitiative.Tables(0).Rows(REC)("TMA_OBS").ToString & "]]></OBS>"
                    strXML &= "<CALIDAD>" & dsInitiative.Tables(0).Rows(REC)("TMA_CALIDAD").ToString & "</CALIDAD>"
                    ' Every '/' in the value's text becomes '-', so a value shaped dd/mm/yyyy is
                    ' sent as dd-mm-yyyy. If the column holds a date, its text follows the current
                    ' culture and includes the time part.
                    strXML &= "<FEC_DESDE>" & dsInitiative.Tables(0).Rows(REC)("TMA_FEC_DESDE").ToString.Replace("/", "-") & "</FEC_DESDE>"
                    strXML &= "<RUBRO><![CDATA[" & dsInitiative.Tables(0).Rows(REC)("TMA_RUBRO").ToString & "]]></RUBRO>"
                    strXML &= "<MARCA><![CDATA[" & dsInitiative.Tables(0).Rows(REC)("TMA_MARCA").ToString & "]]></MARCA>"
                    strXML &= "<CAMPANA><![CDATA[" & dsInitiative.Tables(0).Rows(REC)("TMA_CAMPANA").ToString & "]]></CAMPANA>"
                    strXML &= "<PRODUCTO><![CDATA[" & dsInitiative.Tables(0).Rows(REC)("TMA_PRODUCTO").ToString & "]]></PRODUCTO>"

                    strXML &= "</SOLICITUD>"
                    strXML &= "</MENSAJE>"

                    ' The log records the media agency code and the exact XML sent, which lets a
                    ' rejected theme be matched to its request.
                    hLogs.MarcaLog("ENVIA XML|Tema|VALOR XML", "|" & dsInitiative.Tables(0).Rows(REC)("TMA_COD_AG_MEDIOS").ToString & "|" & strXML)

                    resultado = Serv.EXTRAE_CODIFICAR_AVISO(strXML)

                    Dim xmldoc As New System.Xml.XmlDataDocument()
                    Dim xmlnode As System.Xml.XmlNodeList

                    ' The reply is parsed only after a declaration is prepended, so it must arrive
                    ' without one of its own; otherwise LoadXml throws and the outer Catch ends
                    ' the run.
                    resultado = "<?xml version=""1.0"" encoding=""iso-8859-1""?>" & resultado

                    ' With no resolver, LoadXml does not fetch external DTDs or entities named in
                    ' the reply.
                    xmldoc.XmlResolver = Nothing
                    xmldoc.LoadXml(resultado)
                    ' This collects every ERROR element in the reply, including those with ERRORID
                    ' 0. It is used only to build the rejection list.
                    xmlnode = xmldoc.SelectNodes("//ERROR")


                    hLogs.MarcaLog("Retorno XML", resultado)

                    Dim dsIniResult As System.Data.DataSet

                    ' XPath compares ERRORID numerically, so the count is zero when there are no
                    ' ERROR elements or when every ERRORID is 0. For example, a single ERROR with
                    ' ERRORID 0 takes the success branch.
                    If xmldoc.SelectNodes("//ERROR[ERRORID!=0]").Count = 0 Then
                        param.Limpiar()
                        ' This takes the first COD_MEGATIME in the reply. If there is none,
                        ' Item(0) is Nothing, the InnerText access throws, and the outer Catch
                        ' stops all remaining rows.
                        param.Agregar("COD_MEGATIME", xmldoc.SelectNodes("//COD_MEGATIME").Item(0).InnerText)
                        param.Agregar("ESTADO", "2")
                        ' IDTEMA is converted with CInt for this call, so a non-numeric IDTEMA
                        ' throws and ends the run.
                        param.Agregar("IDTEMA", CInt(dsInitiative.Tables(0).Rows(REC)("IDTEMA").ToString))
                        dsIniResult = ServIni.ACTUALIZA_AVISOS(strKeyConn, param.GeneraDocXML("parametros"))
                    Else
                        ' When any ERRORID is 99, this row gets neither a status update nor a
                        ' rejection record.
                        If xmldoc.SelectNodes("//ERROR[ERRORID=99]").Count = 0 Then
                            param.Limpiar()
                            param.Agregar("COD_MEGATIME", "0")
                            param.Agregar("ESTADO", "5")
                            param.Agregar("IDTEMA", CInt(dsInitiative.Tables(0).Rows(REC)("IDTEMA").ToString))
                            dsIniResult = ServIni.ACTUALIZA_AVISOS(strKeyConn, param.GeneraDocXML("parametros"))
                            Dim mensajerechazo As String = "<rechazo>"

                            ' ERROR elements are read by position. The first child's text is the
                            ' error code and the second child's text is the reason, so reordered
                            ' or empty child elements shift or break the lookup.
                            For Each nodeerror As Xml.XmlNode In xmlnode

                                    ' Zero-code entries are filtered here. For example, errors 0
                                    ' and 7 give one Tema entry with cod_rechazo 7.
                                    If nodeerror.ChildNodes.Item(0).ChildNodes.Item(0).InnerText <> "0" Then
                                        mensajerechazo &= "<Tema>"
                                        mensajerechazo &= "<tma_id>" & dsInitiative.Tables(0).Rows(REC)("IDTEMA").ToString & "</tma_id>"
                                        mensajerechazo &= "<cod_rechazo>" & nodeerror.ChildNodes.Item(0).ChildNodes.Item(0).InnerText & "</cod_rechazo>"
                                        mensajerechazo &= "<mot_rechazo><![CDATA[" & nodeerror.ChildNodes.Item(1).ChildNodes.Item(0).InnerText & "]]></mot_rechazo>"
                                        mensajerechazo &= "</Tema>"
                                    End If
                            Next

                            mensajerechazo &= "</rechazo>"

                            Dim dsMensajeRechazo As System.Data.DataSet
                            param.Limpiar()
                            ' The rejection call takes the key "tmaID" with IDTEMA as text,
                            ' whereas ACTUALIZA_AVISOS takes "IDTEMA" as an integer. Each service
                            ' method has its own parameter names.
                            param.Agregar("tmaID", dsInitiative.Tables(0).Rows(REC)("IDTEMA").ToString)

                            param.Agregar("MOTIVO", mensajerechazo)

                            ' The rejection document is stored after the state-5 update, even when
                            ' every ERROR was filtered out and it is just <rechazo></rechazo>.
                            dsMensajeRechazo = ServIni.ACTUALIZA_RECHAZO_TEMA(strKeyConn, param.GeneraDocXML("parametros"))
                        End If
                    End If
                Next
            Else
                Error_conexion = "SI"
            End If

            Serv.Dispose()
            ServIni.Dispose()
        Catch ex As Exception
            ' Because this Catch wraps the whole loop, one failing theme stops every theme after
            ' it, and only the exception message is logged.
            hLogs.MarcaLog("Error Avisos|Mensaje Error|", "|" & ex.Message & "|")
        End Try
    End Function


    ''' <summary>
    ''' Lists pending orders, loads each order's detail lines and sends the combined XML to
    ''' EXTRAE_ORDEN using the configured timeout. A clean reply sets status 10. Nonzero errors
    ''' without a 99 set the status from VerificaErrorXML, a 99 sets 23, an exception inside the
    ''' send block sets 25, and a failed detail listing uses the detail error code (default 24).
    ''' Each non-clean outcome also stores a rejection document.
    ''' </summary>
    Public Function GenerarExtraccionOrdenes()
        Try
            Dim strXML As String
            Dim dsInitiative As System.Data.DataSet
            Dim Error_conexion As String
            Dim REC As Integer
            Dim RecDet As Integer

            Dim Serv As New ServWinJalviZoInitiative.ServicioAgencias.Servicios
            Dim ServIni As New ServWinJalviZoInitiative.SWInitiative.SWInitiative
            strXML = ""
            Error_conexion = "NO"
            Dim resultado As String = ""

            param.Limpiar()
            dsInitiative = ServIni.LISTAR_ORDENES(strKeyConn, param.GeneraDocXML("parametros"))

            If objLib.RevisaErrores(dsInitiative, GlsError, SrcError, WsError, MetError, NumError) = 0 Then

                hLogs.MarcaLog("ENCUENTRA Ordenes", "")

                For REC = 0 To dsInitiative.Tables(0).Rows.Count - 1
                    ' Unlike the aviso message, the order message starts with no XML declaration.
                    strXML = ""
                    strXML &= "<MENSAJE>"
                    strXML &= "<ORDEN>"
                    strXML &= "<ORD_NRO>" & dsInitiative.Tables(0).Rows(REC)("ORD_NRO").ToString & "</ORD_NRO>"
                    strXML &= "<ORD_FEC>" & dsInitiative.Tables(0).Rows(REC)("ORD_FEC").ToString & "</ORD_FEC>"
                    strXML &= "<ANULAREEMPLAZA>" & dsInitiative.Tables(0).Rows(REC)("ANULAREEMPLAZA").ToString & "</ANULAREEMPLAZA>"
                    ' reemplazarRespuesta turns punctuation into spaces, so the text the service
                    ' receives differs from the stored value. For example, "Anulada: error."
                    ' arrives as "Anulada  error ".
                    strXML &= "<MOTIVOANULA><![CDATA[" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("MOTIVOANULA").ToString) & "]]></MOTIVOANULA>"
                    strXML &= "<ORD_AGNM_RUT>" & dsInitiative.Tables(0).Rows(REC)("AGNM_RUT").ToString & "</ORD_AGNM_RUT>"
                    strXML &= "<ORD_AGNM_NOMBRE><![CDATA[" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("ORD_AGNM_NOMBRE").ToString) & "]]></ORD_AGNM_NOMBRE>"
                    strXML &= "<ORD_AGNM_USR><![CDATA[" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("ORD_AGNM_USR").ToString) & "]]></ORD_AGNM_USR>"
                    strXML &= "<ORD_AGNC_RUT>" & dsInitiative.Tables(0).Rows(REC)("AGNC_RUT").ToString & "</ORD_AGNC_RUT>"
                    strXML &= "<ORD_AGNC_NOMBRE><![CDATA[" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("AGN_NOMBRE").ToString) & "]]></ORD_AGNC_NOMBRE>"
                    strXML &= "<RUT_CLIENTE>" & dsInitiative.Tables(0).Rows(REC)("CLT_RUT").ToString & "</RUT_CLIENTE>"
                    strXML &= "<NOMBRE_CLIENTE><![CDATA[" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("CLT_RAZON_SOCIAL").ToString) & "]]></NOMBRE_CLIENTE>"
                    strXML &= "<ORD_MEDIO>" & dsInitiative.Tables(0).Rows(REC)("ORD_MEDIO").ToString & "</ORD_MEDIO>"
                    strXML &= "<ORD_CANAL>" & dsInitiative.Tables(0).Rows(REC)("ORD_CANAL").ToString & "</ORD_CANAL>"
                    ' ORD_EJEC_CANAL and EJECUTIVO_CANAL carry the same column, so the service
                    ' gets the value under both tags.
                    strXML &= "<ORD_EJEC_CANAL>" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("ORD_EJEC_CANAL").ToString) & "</ORD_EJEC_CANAL>"
                    strXML &= "<EJECUTIVO_CANAL>" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("ORD_EJEC_CANAL").ToString) & "</EJECUTIVO_CANAL>"
                    strXML &= "<ORD_SOPORTE>" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("ORD_SOPORTE").ToString) & "</ORD_SOPORTE>"
                    strXML &= "<ORD_OBSERVACIONES><![CDATA[" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("ORD_OBSERVACIONES").ToString) & "]]></ORD_OBSERVACIONES>"
                    strXML &= "<ORD_CONTRATO>" & dsInitiative.Tables(0).Rows(REC)("ORD_CONTRATO").ToString & "</ORD_CONTRATO>"
                    strXML &= "<ORD_PERIODO>" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("ORD_PERIODO").ToString) & "</ORD_PERIODO>"
                    strXML &= "<ORD_PRESUPUESTO>" & dsInitiative.Tables(0).Rows(REC)("ORD_PRESUPUESTO").ToString & "</ORD_PRESUPUESTO>"
                    strXML &= "<ORD_PRODUCTO><![CDATA[" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("ORD_PRODUCTO").ToString) & "]]></ORD_PRODUCTO>"
                    strXML &= "<ORD_CAMPANA><![CDATA[" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("ORD_CAMPANA").ToString) & "]]></ORD_CAMPANA>"
                    strXML &= "<ORD_TIPO_PUBLICIDAD>" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("ORD_TIPO_PUBLICIDAD").ToString) & "</ORD_TIPO_PUBLICIDAD>"
                    strXML &= "<ORD_PARR_ZONA>" & dsInitiative.Tables(0).Rows(REC)("ORD_PARR_ZONA").ToString & "</ORD_PARR_ZONA>"
                    ' The detail count is taken from the header's CANTIDAD_DETALLE column, not
                    ' from the number of detail rows loaded below, so the two can disagree.
                    strXML &= "<ORD_CANT_DET>" & dsInitiative.Tables(0).Rows(REC)("CANTIDAD_DETALLE").ToString & "</ORD_CANT_DET>"
                    strXML &= "<ORD_GRUPO_OBJETIVO>" & reemplazarRespuesta(dsInitiative.Tables(0).Rows(REC)("ORD_GRUPO_OBJETIVO").ToString) & "</ORD_GRUPO_OBJETIVO>"

                    ' DETALLE is opened before the detail listing but closed only when that
                    ' listing succeeds. On failure the partial strXML is discarded and never sent.
                    strXML &= "<DETALLE>"
                    ' The shared builder is cleared again here, so the header-level parameters are
                    ' gone before the detail listing call.
                    param.Limpiar()
                    param.Agregar("ORDID", dsInitiative.Tables(0).Rows(REC)("ORDID").ToString)
                    hLogs.MarcaLog("Entrando al de agencia", "")
                    Dim dsDetalleOrdenes As System.Data.DataSet
                    dsDetalleOrdenes = ServIni.LISTAR_DETALLEORDENES(strKeyConn, param.GeneraDocXML("parametros"))

                    ' A nonzero result from RevisaErrores sends the order to the Else branch,
                    ' which marks it rejected without calling EXTRAE_ORDEN.
                    If objLib.RevisaErrores(dsDetalleOrdenes, GlsError, SrcError, WsError, MetError, NumError) = 0 Then

                        hLogs.MarcaLog("ENCUENTRA DETALLES DE Ordenes|ORDID", "|" & dsInitiative.Tables(0).Rows(REC)("ORDID").ToString)

                        ' With zero detail rows the message still goes out, with an empty DETALLE
                        ' element.
                        For RecDet = 0 To dsDetalleOrdenes.Tables(0).Rows.Count - 1
                            strXML &= "<REGISTRODETALLE>"
                            ' IDDETALE and IDDETALLE both carry DET_ORDID, so the service receives
                            ' the identifier under both spellings.
                            strXML &= "<IDDETALE>" & dsDetalleOrdenes.Tables(0).Rows(RecDet)("DET_ORDID").ToString & "</IDDETALE>"
                            strXML &= "<IDDETALLE>" & dsDetalleOrdenes.Tables(0).Rows(RecDet)("DET_ORDID").ToString & "</IDDETALLE>"
                            strXML &= "<TEMA><![CDATA[" & reemplazarRespuesta(dsDetalleOrdenes.Tables(0).Rows(RecDet)("TMA_COD_MEGATIME").ToString) & "]]></TEMA>"
                            strXML &= "<TMA_NOMBRE><![CDATA[" & reemplazarRespuesta(dsDetalleOrdenes.Tables(0).Rows(RecDet)("TMA_GLOSA").ToString) & "]]></TMA_NOMBRE>"
                            strXML &= "<TMA_DURACION>" & dsDetalleOrdenes.Tables(0).Rows(RecDet)("TMA_DURACION").ToString & "</TMA_DURACION>"
                            strXML &= "<TMA_COOPERADO>" & dsDetalleOrdenes.Tables(0).Rows(RecDet)("TMA_COOPERADO").ToString & "</TMA_COOPERADO>"
                            strXML &= "<TMA_CALIDAD><![CDATA[" & reemplazarRespuesta(dsDetalleOrdenes.Tables(0).Rows(RecDet)("TMA_CALIDAD").ToString) & "]]></TMA_CALIDAD>"
                            strXML &= "<PROGRAMA>" & dsDetalleOrdenes.Tables(0).Rows(RecDet)("PRG_CODMEGATIME").ToString & "</PROGRAMA>"
                            ' FECHA is sent as the column's plain text, with slashes kept, unlike
                            ' FEC_DESDE in the aviso message.
                            strXML &= "<FECHA>" & dsDetalleOrdenes.Tables(0).Rows(RecDet)("DET_ORD_FEC").ToString & "</FECHA>"
                            strXML &= "<HORA>" & dsDetalleOrdenes.Tables(0).Rows(RecDet)("DET_ORD_HORARIO").ToString & "</HORA>"
                            strXML &= "<TARIFA>" & dsDetalleOrdenes.Tables(0).Rows(RecDet)("DET_ORD_TARIFA").ToString & "</TARIFA>"
                            strXML &= "<VALOR>" & dsDetalleOrdenes.Tables(0).Rows(RecDet)("DET_ORD_VALOR").ToString & "</VALOR>"
                            strXML &= "<UBICACION>" & dsDetalleOrdenes.Tables(0).Rows(RecDet)("DET_ORD_UBICACION").ToString & "</UBICACION>"
                            strXML &= "<DET_PARRID_CANAL>" & dsDetalleOrdenes.Tables(0).Rows(RecDet)("DET_PARRID_CANAL").ToString & "</DET_PARRID_CANAL>"
                            strXML &= "<TMA_COD_MATERIAL_INTERNO>" & dsDetalleOrdenes.Tables(0).Rows(RecDet)("TMA_COD_MATERIAL_INTERNO").ToString & "</TMA_COD_MATERIAL_INTERNO>"

                            strXML &= "</REGISTRODETALLE>"
                        Next
                        strXML &= "</DETALLE>"

                        strXML &= "</ORDEN></MENSAJE>"

                        'REEMPLAZAMOS CARACTERES QUE CAUSEN ERROR DEL WS
                        strXML = reemplazar(strXML)
                        ' The log is written after reemplazar, so it shows exactly the text that
                        ' is sent.
                        hLogs.MarcaLog("ENVIA XML|ORDID|VALOR XML", "|" & dsInitiative.Tables(0).Rows(REC)("ORDID").ToString & "|" & strXML)

                        ' Any exception inside this block, whether from the send, the parse or the
                        ' status writes that follow, is handled per order: the order is marked 25
                        ' and the loop continues. An exception outside it still ends the run.
                        Try
                            ' The timeout is set again before every send, using the configured
                            ' value.
                            Serv.Timeout = intTimeout
                            resultado = Serv.EXTRAE_ORDEN(strXML)

                            Dim xmldoc As New System.Xml.XmlDataDocument()

                            xmldoc.XmlResolver = Nothing
                            ' Here the reply is parsed as it arrives, with no declaration
                            ' prepended. A reply that fails to parse is caught below before it
                            ' reaches the log.
                            xmldoc.LoadXml(resultado)
                            hLogs.MarcaLog("Retorno XML", resultado)

                            Dim dsIniResult As System.Data.DataSet
                            If xmldoc.SelectNodes("//ERROR[ERRORID!=0]").Count = 0 Then
                                '' Sin errores la orden se proceso OK
                                param.Limpiar()
                                param.Agregar("ORDID", dsInitiative.Tables(0).Rows(REC)("ORDID").ToString)
                                param.Agregar("NORDEN", dsInitiative.Tables(0).Rows(REC)("ORD_NRO").ToString)
                                param.Agregar("CANAL", dsInitiative.Tables(0).Rows(REC)("ORD_CANAL").ToString)
                                param.Agregar("ESTADO", "10")
                                dsIniResult = ServIni.ACTUALIZA_ORDENES(strKeyConn, param.GeneraDocXML("parametros"))

                            Else

                                If xmldoc.SelectNodes("//ERROR[ERRORID=99]").Count = 0 Then
                                    ' Error en grabacion de orden
                                    param.Limpiar()
                                    param.Agregar("ORDID", dsInitiative.Tables(0).Rows(REC)("ORDID").ToString)
                                    param.Agregar("NORDEN", dsInitiative.Tables(0).Rows(REC)("ORD_NRO").ToString)
                                    param.Agregar("CANAL", dsInitiative.Tables(0).Rows(REC)("ORD_CANAL").ToString)
                                    ' The stored status is the lowest of the codes 20 through 24
                                    ' found in the reply, or 24 when none of them appears.
                                    param.Agregar("ESTADO", VerificaErrorXML(xmldoc))
                                    dsIniResult = ServIni.ACTUALIZA_ORDENES(strKeyConn, param.GeneraDocXML("parametros"))
                                    Dim xmlnode As System.Xml.XmlNodeList
                                    Dim xmlnodeMensaje As System.Xml.XmlNodeList
                                    Dim nodedetail As System.Xml.XmlNode
                                    Dim nodemensaje As System.Xml.XmlNode

                                    ' xmlnode holds the DETALLE elements that contain records, and
                                    ' xmlnodeMensaje holds the MENSAJE elements that carry an
                                    ' ERROR child.
                                    xmlnode = xmldoc.SelectNodes("//DETALLE[REGISTRODETALLE]")
                                    xmlnodeMensaje = xmldoc.SelectNodes("//MENSAJE[ERROR]")

                                    Dim i As Integer = 0
                                    Dim TotDetalles As Integer

                                    ' This counts REGISTRODETALLE across the whole reply minus
                                    ' one, giving the last index; three records give indexes 0 to
                                    ' 2. The inner loop assumes one DETALLE holds all records, and
                                    ' an index past a DETALLE's children throws into the Catch,
                                    ' which sets status 25.
                                    TotDetalles = xmldoc.SelectNodes("//REGISTRODETALLE").Count - 1

                                    Dim mensajerechazo As String

                                    ' XPath is case-sensitive, so this looks for lowercase
                                    ' error/cod_error elements, which are distinct from
                                    ' ERROR/ERRORID. When code -2 is present, the whole reply
                                    ' without carriage returns becomes the rejection text instead
                                    ' of the built list.
                                    If xmldoc.SelectNodes("//error[cod_error=-2]").Count > 0 Then
                                        mensajerechazo = resultado.Replace(vbCr, "")
                                    Else
                                        ' Generamos nueva estructura para adjuntar en el campo detalle 
                                        ' del SWInitiative.PD_ACTUALIZA_ORDEN_INITIATIVE

                                        mensajerechazo = "<rechazo>"
                                        For Each nodemensaje In xmlnodeMensaje

                                                ' The header is read by position. Child 0 holds the
                                                ' order number, and child 3 is the error element,
                                                ' whose children are the code and then the reason.
                                                ' Codes of "0" add no enc entry.
                                                If nodemensaje.ChildNodes.Item(3).ChildNodes.Item(0).InnerText <> "0" Then
                                                    mensajerechazo &= "<enc>"
                                                    mensajerechazo &= "<ord_nro>" & nodemensaje.ChildNodes.Item(0).ChildNodes.Item(0).InnerText & "</ord_nro>"
                                                    mensajerechazo &= "<cod_rechazo>" & nodemensaje.ChildNodes.Item(3).ChildNodes.Item(0).InnerText & "</cod_rechazo>"
                                                    mensajerechazo &= "<mot_rechazo>" & nodemensaje.ChildNodes.Item(3).ChildNodes.Item(1).InnerText & "</mot_rechazo>"
                                                    mensajerechazo &= "</enc>"
                                                End If
                                        Next

                                        For Each nodedetail In xmlnode
                                            For i = 0 To TotDetalles
                                                ' Each record is read by position. Child 0 is the
                                                ' detail id and child 2 is its error element, with
                                                ' the code and then the reason. Only records with a
                                                ' nonzero code produce a detalles entry.
                                                If nodedetail.ChildNodes.Item(i).ChildNodes.Item(2).ChildNodes.Item(0).InnerText <> "0" Then
                                                    mensajerechazo &= "<detalles>"
                                                    mensajerechazo &= "<detid>" & nodedetail.ChildNodes.Item(i).ChildNodes.Item(0).InnerText & "</detid>"
                                                    mensajerechazo &= "<cod_rechazo>" & nodedetail.ChildNodes.Item(i).ChildNodes.Item(2).ChildNodes.Item(0).InnerText & "</cod_rechazo>"
                                                    mensajerechazo &= "<mot_rechazo>" & nodedetail.ChildNodes.Item(i).ChildNodes.Item(2).ChildNodes.Item(1).InnerText & "</mot_rechazo>"
                                                    mensajerechazo &= "</detalles>"
                                                End If
                                            Next
                                        Next
                                        mensajerechazo &= "</rechazo>"

                                    End If

                                    Dim dsMensajeRechazo As System.Data.DataSet
                                    param.Limpiar()
                                    param.Agregar("ORDID", dsInitiative.Tables(0).Rows(REC)("ORDID").ToString)
                                    param.Agregar("MOTIVO", mensajerechazo)
                                    ' The rejection text is stored after the status update, keyed
                                    ' by ORDID alone.
                                    dsMensajeRechazo = ServIni.ACTUALIZA_RECHAZO(strKeyConn, param.GeneraDocXML("parametros"))
                                Else
                                    hLogs.MarcaLog("Error tecnico - Actualizando orden", dsInitiative.Tables(0).Rows(REC)("ORD_NRO").ToString)
                                    param.Limpiar()
                                    param.Agregar("ORDID", dsInitiative.Tables(0).Rows(REC)("ORDID").ToString)
                                    param.Agregar("NORDEN", dsInitiative.Tables(0).Rows(REC)("ORD_NRO").ToString)
                                    param.Agregar("CANAL", dsInitiative.Tables(0).Rows(REC)("ORD_CANAL").ToString)
                                    param.Agregar("ESTADO", "23")
                                    dsIniResult = ServIni.ACTUALIZA_ORDENES(strKeyConn, param.GeneraDocXML("parametros"))
                                    hLogs.MarcaLog("Error tecnico - Fin Actualizacion orden", dsInitiative.Tables(0).Rows(REC)("ORD_NRO").ToString)

                                    Dim TotRechazos As Integer
                                    Dim i As Integer = 0
                                    TotRechazos = xmldoc.SelectNodes("//MENSAJE[ERROR]").Count - 1
                                    Dim xmlnodeMensaje As System.Xml.XmlNodeList
                                    Dim MensajeRechazo As String
                                    Dim nodemensaje As System.Xml.XmlNode

                                    xmlnodeMensaje = xmldoc.SelectNodes("//MENSAJE[ERROR]")
                                    MensajeRechazo = "<rechazo>"
                                    ' Only the first MENSAJE that has an ERROR is examined. If
                                    ' there is none, nodemensaje is Nothing, the next line throws,
                                    ' and the Catch marks the order 25.
                                    nodemensaje = xmlnodeMensaje(0)

                                    ' In this branch, child 0 is read as the error element, not
                                    ' child 3 as in the branch above. An enc entry is added only
                                    ' when its code is exactly "99"; otherwise an empty
                                    ' <rechazo></rechazo> is stored.
                                    If nodemensaje.ChildNodes.Item(0).ChildNodes.Item(0).InnerText = "99" Then
                                        MensajeRechazo &= "<enc>"
                                        MensajeRechazo &= "<ord_nro>" & dsInitiative.Tables(0).Rows(REC)("ORD_NRO").ToString & "</ord_nro>"
                                        ' The stored code is 23, matching the status just written,
                                        ' not the 99 the service returned.
                                        MensajeRechazo &= "<cod_rechazo>23</cod_rechazo>"
                                        MensajeRechazo &= "<mot_rechazo>" & nodemensaje.ChildNodes.Item(0).ChildNodes.Item(1).InnerText & "</mot_rechazo>"
                                        MensajeRechazo &= "</enc>"
                                    End If
                                    MensajeRechazo &= "</rechazo>"
                                    hLogs.MarcaLog("Error tecnico - Se actualizara tabla rechazo con", MensajeRechazo)
                                    Dim dsMensajeRechazo As System.Data.DataSet
                                    param.Limpiar()
                                    param.Agregar("ORDID", dsInitiative.Tables(0).Rows(REC)("ORDID").ToString)
                                    param.Agregar("MOTIVO", MensajeRechazo)
                                    dsMensajeRechazo = ServIni.ACTUALIZA_RECHAZO(strKeyConn, param.GeneraDocXML("parametros"))
                                    hLogs.MarcaLog("Error tecnico - Fin actualizacion rechazo", "")

                                End If
                            End If
                        Catch exCatchWs As Exception
                            ' The order is recorded with status 25, and the exception message is
                            ' used as the reason. If these update calls throw as well, the outer
                            ' Catch ends the whole run.
                            hLogs.MarcaLog("Error tecnico - Actualizando orden", dsInitiative.Tables(0).Rows(REC)("ORD_NRO").ToString)
                            param.Limpiar()
                            param.Agregar("ORDID", dsInitiative.Tables(0).Rows(REC)("ORDID").ToString)
                            param.Agregar("NORDEN", dsInitiative.Tables(0).Rows(REC)("ORD_NRO").ToString)
                            param.Agregar("CANAL", dsInitiative.Tables(0).Rows(REC)("ORD_CANAL").ToString)
                            param.Agregar("ESTADO", "25")
                            Dim dsIniResult As System.Data.DataSet
                            dsIniResult = ServIni.ACTUALIZA_ORDENES(strKeyConn, param.GeneraDocXML("parametros"))
                            hLogs.MarcaLog("Error tecnico - Fin Actualizacion orden", dsInitiative.Tables(0).Rows(REC)("ORD_NRO").ToString)

                            Dim MensajeRechazo As String

                            '' Error en orden, Error Tecnico
                            MensajeRechazo = "<rechazo>"
                            MensajeRechazo &= "<enc>"
                            MensajeRechazo &= "<ord_nro>" & dsInitiative.Tables(0).Rows(REC)("ORD_NRO").ToString & "</ord_nro>"
                            MensajeRechazo &= "<cod_rechazo>25</cod_rechazo>"
                            ' The exception text goes into mot_rechazo as is, without CDATA or
                            ' character replacement.
                            MensajeRechazo &= "<mot_rechazo>" & exCatchWs.Message & "</mot_rechazo>"
                            MensajeRechazo &= "</enc>"
                            MensajeRechazo &= "</rechazo>"
                            Dim dsMensajeRechazo As System.Data.DataSet
                            param.Limpiar()
                            param.Agregar("ORDID", dsInitiative.Tables(0).Rows(REC)("ORDID").ToString)
                            param.Agregar("MOTIVO", MensajeRechazo)
                            dsMensajeRechazo = ServIni.ACTUALIZA_RECHAZO(strKeyConn, param.GeneraDocXML("parametros"))
                            hLogs.MarcaLog("Error tecnico - Fin actualizacion rechazo", "")


                        End Try

                    Else

                        ' The detail listing failed, so the error rows are read back by turning
                        ' that dataset into XML with GetXml. In that XML each row is an element
                        ' named after its table, which is what the "//usuario1" query matches.
                        Dim xmldoc As New System.Xml.XmlDataDocument()
                        Dim xmlnodeMensaje As System.Xml.XmlNodeList
                        Dim nodemensaje As System.Xml.XmlNode

                        xmldoc.LoadXml(dsDetalleOrdenes.GetXml)
                        xmlnodeMensaje = xmldoc.SelectNodes("//usuario1")

                        ' Status 24 stays in place only when the dataset has no usuario1 rows.
                        Dim febos_estado As String = "24"
                        Dim MensajeRechazo As String
                        MensajeRechazo = "<rechazo>"
                        For Each nodemensaje In xmlnodeMensaje
                                ' Every row overwrites febos_estado with its code minus any '-',
                                ' so the last row wins, even one with code 0. For example, rows
                                ' "-5" then "0" store status "0" and one detalles entry with code
                                ' 5.
                                febos_estado = nodemensaje.ChildNodes.Item(0).ChildNodes.Item(0).InnerText.Replace("-", "")
                                If nodemensaje.ChildNodes.Item(0).ChildNodes.Item(0).InnerText <> "0" Then
                                    MensajeRechazo &= "<detalles>"
                                    MensajeRechazo &= "<cod_rechazo>" & febos_estado & "</cod_rechazo>"
                                    MensajeRechazo &= "<mot_rechazo>" & nodemensaje.ChildNodes.Item(1).ChildNodes.Item(0).InnerText & "</mot_rechazo>"
                                    MensajeRechazo &= "</detalles>"
                                End If
                        Next
                        MensajeRechazo &= "</rechazo>"

                        param.Limpiar()
                        param.Agregar("ORDID", dsInitiative.Tables(0).Rows(REC)("ORDID").ToString)
                        param.Agregar("NORDEN", dsInitiative.Tables(0).Rows(REC)("ORD_NRO").ToString)
                        param.Agregar("CANAL", dsInitiative.Tables(0).Rows(REC)("ORD_CANAL").ToString)
                        ' The order status comes straight from the detail error code computed
                        ' above, not from VerificaErrorXML.
                        param.Agregar("ESTADO", febos_estado)
                        Dim dsIniResult As System.Data.DataSet

                        dsIniResult = ServIni.ACTUALIZA_ORDENES(strKeyConn, param.GeneraDocXML("parametros"))

                        param.Limpiar()
                        param.Agregar("ORDID", dsInitiative.Tables(0).Rows(REC)("ORDID").ToString)
                        param.Agregar("MOTIVO", MensajeRechazo)
                        Dim dsMensajeRechazo As System.Data.DataSet
                        ' The rejection document is stored even when no row had a nonzero code and
                        ' it is just <rechazo></rechazo>.
                        dsMensajeRechazo = ServIni.ACTUALIZA_RECHAZO(strKeyConn, param.GeneraDocXML("parametros"))
                    End If
                Next
            Else
                ' A failed order listing logs GlsError and skips the loop; the proxies are still
                ' disposed below.
                hLogs.MarcaLog("Error Ordenes|Mensaje Error|", "|" & GlsError & "|")
            End If

            Serv.Dispose()
            ServIni.Dispose()
        Catch ex As Exception
            hLogs.MarcaLog("Error Ordenes|Mensaje Error|", "|" & ex.Message & "|")
        End Try
    End Function

    ''' <summary>
    ''' Checks run from 24 down to 20, and each match overwrites the previous one, so the lowest
    ''' code present wins. For example, a reply with errors 22 and 24 returns "22". Codes outside
    ''' 20–24 leave the default.
    ''' </summary>
    Private Function VerificaErrorXML(ByVal DocXML As System.Xml.XmlDataDocument) As String
        Dim strRet As String = "24"
        ' Sino encuentra otro motivo, lo rechaza por datos insuficientes

        If DocXML.SelectNodes("//ERROR[ERRORID=24]").Count > 0 Then
            strRet = "24"
        End If

        If DocXML.SelectNodes("//ERROR[ERRORID=23]").Count > 0 Then
            strRet = "23"
        End If

        If DocXML.SelectNodes("//ERROR[ERRORID=22]").Count > 0 Then
            strRet = "22"
        End If

        If DocXML.SelectNodes("//ERROR[ERRORID=21]").Count > 0 Then
            strRet = "21"
        End If

        If DocXML.SelectNodes("//ERROR[ERRORID=20]").Count > 0 Then
            strRet = "20"
        End If


        Return strRet

    End Function

    ''' <summary>
    ''' Resets the five error slots and finds the first table whose first row has an ERRORID column.
    ''' It returns "0" for a null dataset or when no table qualifies. Otherwise it returns cod_error
    ''' if that column exists, or else the ERRORID value, and fills each detail slot whose column
    ''' exists.
    ''' </summary>
    Public Function HayErrores(ByVal DsError As DataSet) As String
        Dim i As Integer
        Dim ntab As Long
        Dim TabError As String
        Dim Tabla As DataTable
        Dim Fila As DataRow
        Dim CodError As String

        GlsError = ""
        SrcError = ""
        WsError = ""
        MetError = ""
        NumError = ""

        If DsError Is Nothing Then
            Return "0"
        End If
            ' Ubica la fila que contiene el codigo de retorno
            For i = 0 To DsError.Tables.Count - 1
                Tabla = DsError.Tables(i)
                TabError = LCase(Tabla.TableName)

                ntab = Tabla.Rows.Count

                If ntab = 0 Then
                    ' Empty tables are skipped and do not change Fila, so Fila stays Nothing
                    ' unless some table has an ERRORID row.
                    Continue For
                Else
                    ' Encontramos el error 
                    Fila = Tabla.Rows(0)
                    Try
                        ' The DataRow indexer throws for a missing column, and assigning DBNull to
                        ' a String throws as well. Either way the table is treated as having no
                        ' error row and the search moves on.
                        CodError = Fila("ERRORID")
                    Catch ex As Exception
                        Fila = Nothing
                        Continue For
                    End Try
                        Exit For
                End If
            Next i

            ' Fila is Nothing here exactly when no non-empty table had a usable ERRORID, so the
            ' dataset counts as error-free.
            If Fila Is Nothing Then
                Return "0"
            End If

            ' Tabla is still the table where Exit For stopped, so this re-reads the same row.
            Fila = Tabla.Rows(0)

            Try
                ' Each column below is optional. A missing column or a DBNull value is swallowed,
                ' leaving the slot as "" (or CodError as the ERRORID value).
                CodError = Fila("cod_error")
            Catch ex As Exception
            End Try

            Try
                GlsError = Fila("gls_error")
            Catch ex As Exception
            End Try

            Try
                SrcError = Fila("src_error")
            Catch ex As Exception
            End Try

            Try
                WsError = Fila("ws_error")
            Catch ex As Exception
            End Try

            Try
                MetError = Fila("met_error")
            Catch ex As Exception
            End Try

            Try
                NumError = Fila("num_error")
            Catch ex As Exception
            End Try

            Return CodError

    End Function

    ''' <summary>
    ''' Converts an XML string into a DataSet, with the schema inferred by ReadXml. Any parse
    ''' failure returns Nothing.
    ''' </summary>
    Public Function LeerXml(ByVal StrXML As String) As DataSet
        Dim objByte() As Byte
        Try
            Dim objDataSet As New DataSet()
            Dim objStream As System.IO.MemoryStream

            ' ASCII encoding replaces each non-ASCII character with '?', so accented text does not
            ' survive; "Peña" is read back as "Pe?a".
            objByte = System.Text.Encoding.ASCII.GetBytes(StrXML)
            objStream = New System.IO.MemoryStream(objByte)
            objDataSet.ReadXml(objStream)

            Return objDataSet

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Replaces punctuation and Latin-1 symbols with spaces, deletes double quotes, and folds
    ''' accented vowels, ñ and ý/ÿ to plain letters. Every output is a space or an ASCII letter that
    ''' no later step targets, so the order of the steps does not affect the result. For example,
    ''' "Niño (TV)" becomes "Nino  TV ". The characters &lt;, &gt;, / and _ are left unchanged.
    ''' </summary>
    Public Function reemplazarRespuesta(ByVal inputline As String) As String
        inputline = inputline.Replace(":", " ")
        inputline = inputline.Replace("&", " ")
        inputline = inputline.Replace(".", " ")
        ' Double quotes are removed rather than turned into spaces, so this is the only step that
        ' shortens the string.
        inputline = inputline.Replace("""", "")
        inputline = inputline.Replace("]", " ")
        inputline = inputline.Replace("-", " ")
        inputline = inputline.Replace("!", " ")
        inputline = inputline.Replace("#", " ")
        inputline = inputline.Replace("$", " ")
        inputline = inputline.Replace("%", " ")
        inputline = inputline.Replace("'", " ")
        inputline = inputline.Replace("(", " ")
        inputline = inputline.Replace(")", " ")
        inputline = inputline.Replace("+", " ")
        inputline = inputline.Replace("´", " ")
        inputline = inputline.Replace(";", " ")
        inputline = inputline.Replace("?", " ")
        inputline = inputline.Replace("@", " ")
        inputline = inputline.Replace("^", " ")
        inputline = inputline.Replace("`", " ")

        inputline = inputline.Replace("{", " ")
        inputline = inputline.Replace("}", " ")
        inputline = inputline.Replace("|", " ")
        inputline = inputline.Replace("~", " ")

        inputline = inputline.Replace("¡", " ")
        inputline = inputline.Replace("¢", " ")
        inputline = inputline.Replace("£", " ")
        inputline = inputline.Replace("¤", " ")
        inputline = inputline.Replace("¥", " ")
        inputline = inputline.Replace(ChrW(&H90).ToString, " ")
        inputline = inputline.Replace("¦", " ")
        inputline = inputline.Replace("§", " ")
        inputline = inputline.Replace("¨", " ")
        inputline = inputline.Replace("©", " ")
        inputline = inputline.Replace("ª", " ")
        inputline = inputline.Replace("«", " ")
        inputline = inputline.Replace("¬", " ")
        inputline = inputline.Replace("®", " ")
        inputline = inputline.Replace("¯", " ")
        inputline = inputline.Replace("°", " ")
        inputline = inputline.Replace("±", " ")
        inputline = inputline.Replace("²", " ")
        inputline = inputline.Replace("³", " ")
        inputline = inputline.Replace("´", " ")
        inputline = inputline.Replace("µ", " ")
        inputline = inputline.Replace("¶", " ")
        inputline = inputline.Replace("·", " ")
        inputline = inputline.Replace("¹", " ")
        inputline = inputline.Replace("º", " ")
        inputline = inputline.Replace("»", " ")
        inputline = inputline.Replace("¼", " ")
        inputline = inputline.Replace("½", " ")
        inputline = inputline.Replace("¾", " ")
        inputline = inputline.Replace("¿", " ")
        inputline = inputline.Replace("Æ", " ")
        inputline = inputline.Replace("Ç", " ")
        inputline = inputline.Replace("Ð", " ")
        inputline = inputline.Replace("×", " ")
        inputline = inputline.Replace("Ø", " ")
        ' Ý, ý and ÿ become Y or y, unlike the other symbols in this block, which become spaces.
        inputline = inputline.Replace("Ý", "Y")
        inputline = inputline.Replace("Þ", " ")
        inputline = inputline.Replace("ß", " ")
        inputline = inputline.Replace("æ", " ")
        inputline = inputline.Replace("ç", " ")
        inputline = inputline.Replace("ð", " ")
        inputline = inputline.Replace("÷", " ")
        inputline = inputline.Replace("ø", " ")
        inputline = inputline.Replace("ý", "y")
        inputline = inputline.Replace("þ", " ")
        inputline = inputline.Replace("ÿ", "y")
        inputline = inputline.Replace("ñ", "n")
        inputline = inputline.Replace("Ñ", "N")
        inputline = inputline.Replace("á", "a")
        inputline = inputline.Replace("é", "e")
        inputline = inputline.Replace("í", "i")
        inputline = inputline.Replace("ó", "o")
        inputline = inputline.Replace("ú", "u")
        inputline = inputline.Replace("Á", "A")
        inputline = inputline.Replace("É", "E")
        inputline = inputline.Replace("Í", "I")
        inputline = inputline.Replace("Ó", "O")
        inputline = inputline.Replace("Ú", "U")
        inputline = inputline.Replace("Ä", "A")
        inputline = inputline.Replace("Ë", "E")
        inputline = inputline.Replace("Ï", "I")
        inputline = inputline.Replace("Ö", "O")
        inputline = inputline.Replace("Ü", "U")
        inputline = inputline.Replace("ä", "a")
        inputline = inputline.Replace("ë", "e")
        inputline = inputline.Replace("ï", "i")
        inputline = inputline.Replace("ö", "o")
        inputline = inputline.Replace("ü", "u")
        inputline = inputline.Replace("à", "a")
        inputline = inputline.Replace("è", "e")
        inputline = inputline.Replace("ì", "i")
        inputline = inputline.Replace("ò", "o")
        inputline = inputline.Replace("ù", "u")
        inputline = inputline.Replace("À", "A")
        inputline = inputline.Replace("È", "E")
        inputline = inputline.Replace("Ì", "I")
        inputline = inputline.Replace("Ò", "O")
        inputline = inputline.Replace("Ù", "U")
        inputline = inputline.Replace("â", "a")
        inputline = inputline.Replace("ê", "e")
        inputline = inputline.Replace("î", "i")
        inputline = inputline.Replace("ô", "o")
        inputline = inputline.Replace("û", "u")
        inputline = inputline.Replace("Â", "A")
        inputline = inputline.Replace("Ê", "E")
        inputline = inputline.Replace("Î", "I")
        inputline = inputline.Replace("Ô", "O")
        inputline = inputline.Replace("Û", "U")
        inputline = inputline.Replace("Ã", "A")
        inputline = inputline.Replace("ã", "a")
        inputline = inputline.Replace("õ", "o")
        inputline = inputline.Replace("Õ", "O")
        inputline = inputline.Replace("å", "a")
        inputline = inputline.Replace("Å", "A")

        Return inputline
    End Function
    ''' <summary>
    ''' Folds only accented vowels and ñ/Ñ to plain ASCII letters, using the same mapping as the end
    ''' of reemplazarRespuesta. Markup characters are not in its list, so it can run over a whole
    ''' message, tags included, without changing the structure.
    ''' </summary>
    Public Function reemplazar(ByVal xmldatos As String) As String
        xmldatos = xmldatos.Replace("ñ", "n")
        xmldatos = xmldatos.Replace("Ñ", "N")
        xmldatos = xmldatos.Replace("á", "a")
        xmldatos = xmldatos.Replace("é", "e")
        xmldatos = xmldatos.Replace("í", "i")
        xmldatos = xmldatos.Replace("ó", "o")
        xmldatos = xmldatos.Replace("ú", "u")
        xmldatos = xmldatos.Replace("Á", "A")
        xmldatos = xmldatos.Replace("É", "E")
        xmldatos = xmldatos.Replace("Í", "I")
        xmldatos = xmldatos.Replace("Ó", "O")
        xmldatos = xmldatos.Replace("Ú", "U")
        xmldatos = xmldatos.Replace("Ä", "A")
        xmldatos = xmldatos.Replace("Ë", "E")
        xmldatos = xmldatos.Replace("Ï", "I")
        xmldatos = xmldatos.Replace("Ö", "O")
        xmldatos = xmldatos.Replace("Ü", "U")
        xmldatos = xmldatos.Replace("ä", "a")
        xmldatos = xmldatos.Replace("ë", "e")
        xmldatos = xmldatos.Replace("ï", "i")
        xmldatos = xmldatos.Replace("ö", "o")
        xmldatos = xmldatos.Replace("ü", "u")
        xmldatos = xmldatos.Replace("à", "a")
        xmldatos = xmldatos.Replace("è", "e")
        xmldatos = xmldatos.Replace("ì", "i")
        xmldatos = xmldatos.Replace("ò", "o")
        xmldatos = xmldatos.Replace("ù", "u")
        xmldatos = xmldatos.Replace("À", "A")
        xmldatos = xmldatos.Replace("È", "E")
        xmldatos = xmldatos.Replace("Ì", "I")
        xmldatos = xmldatos.Replace("Ò", "O")
        xmldatos = xmldatos.Replace("Ù", "U")
        xmldatos = xmldatos.Replace("â", "a")
        xmldatos = xmldatos.Replace("ê", "e")
        xmldatos = xmldatos.Replace("î", "i")
        xmldatos = xmldatos.Replace("ô", "o")
        xmldatos = xmldatos.Replace("û", "u")
        xmldatos = xmldatos.Replace("Â", "A")
        xmldatos = xmldatos.Replace("Ê", "E")
        xmldatos = xmldatos.Replace("Î", "I")
        xmldatos = xmldatos.Replace("Ô", "O")
        xmldatos = xmldatos.Replace("Û", "U")
        xmldatos = xmldatos.Replace("Ã", "A")
        xmldatos = xmldatos.Replace("ã", "a")
        xmldatos = xmldatos.Replace("õ", "o")
        xmldatos = xmldatos.Replace("Õ", "O")
        xmldatos = xmldatos.Replace("å", "a")
        xmldatos = xmldatos.Replace("Å", "A")
        Return xmldatos
    End Function
End Module
