' Loads a fixed-width or delimited text file into DataSet tables, following a template that the
' objPlantilla and ObjTablasCodigos services supply, and returns the result as XML. Cargar runs
' the whole process. It fetches code lists, template settings and a field list for each record
' level. It then checks the first data line, matches every later line to a level by its
' record-type code, and passes it to CargarLineaFijo or CargarLineaDelimitado. Those build one row
' through AplicarValidacion and AplicarFuncionEspecial, and ConfirmaCondicional decides whether
' the row is kept. Problems go into DsErrores, and any error row makes Cargar return that table
' instead of the data.
Imports System.Web
Imports System.Web.Services
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Configuration
Imports System.IO
Imports System.Text.RegularExpressions
Imports torbeRo.Web.Comunes.General.Error

''' <summary>
''' Several methods read lookup tables and the error table that Cargar fills into fields. They give
''' meaningful results only after Cargar has reached that point on the same instance.
''' </summary>
Public Class CargaPlantilla

    Protected idMsgError As Com_MsgError

    ''' <summary>
    ''' This parameter builder is shared by every service call. Each method that calls a service
    ''' clears it and adds its own values first. CreaClavesYRelaciones does not clear it, so it
    ''' sends whatever the previous caller left.
    ''' </summary>
    Dim Param As New Parametros
    ''' <summary>
    ''' The connection key is read once from the BD application setting when the instance is
    ''' created, and is passed to every service call.
    ''' </summary>
    Dim StrKeyConn As String = ConfigurationSettings.AppSettings.Get("BD")
    ''' <summary>
    ''' ObjLib is used only for the RUT rule in AplicarValidacion.
    ''' </summary>
    Dim ObjLib As New Libreria
    Dim objErrores As New Errores
    ''' <summary>
    ''' Error rows from every method are collected here through AgregarError. Its TablaErrores table
    ''' exists only after CrearDatasetErrores runs in Cargar.
    ''' </summary>
    Dim DsErrores As New Data.DataSet
    Dim objPlantilla As New GartebexPlantillas.Gartebex_Plantillas
    Dim ObjTablasCodigos As New GartebexTablasCodigos.TablasCodigos
    ''' <summary>
    ''' These code lists are loaded at the start of Cargar and searched by cod_codigo in
    ''' ConfirmaCondicional, always in their first table.
    ''' </summary>
    Dim DsBancos As New Data.DataSet
    Dim DsSucursales As New Data.DataSet
    Dim DsSectoresFinancieros As New Data.DataSet
    ''' <summary>
    ''' This matrix maps an srp_tipo_cuenta value to product codes. The TIPOCUENTA function reads it
    ''' through ObtValorMatriz.
    ''' </summary>
    Dim DsMatriz As New Data.DataSet


    ''' <summary>
    ''' Returns one of two documents: the output parameters with the loaded data attached, or, when
    ''' any error row exists, only the XML of DsErrores. Response, Aplicacion, servicio and
    ''' idMsgError go only to RevisarErrores. IdentificadorNomina goes only into the output
    ''' parameters. The idMsgError parameter hides the field of the same name inside this method.
    ''' </summary>
    Public Function Cargar(ByVal ConID As Integer, ByVal PlantillaID As Integer, ByVal Sesion As String, ByVal FilePath As String, ByVal Response As HttpResponse, ByRef idMsgError As Com_MsgError, ByVal Aplicacion As String, ByVal servicio As String, Optional ByVal IdentificadorNomina As Integer = 0, Optional ByVal serID As String = "") As System.Xml.XmlDocument

        Dim DatasetGrupos As New Data.DataSet
        Dim EncabezadoEscribir As String
        ' DetalleHijo and EncabezadoPadre hold the most recent accepted detail key and header key.
        ' They serve as parent values for the child rows that follow, and both start at 0.
        Dim DetalleHijo As Integer
        Dim EncabezadoPadre As Integer
        Dim DetalleEscribir As String
        Dim SubDetalleEscribir As String
        Dim DsEncabezado As New Data.DataSet
        Dim DsDetalle As New Data.DataSet
        Dim DsSubDetalle As New Data.DataSet
        Dim TipoNomina As String
        Dim OrganizacionPlantilla As String
        Dim ClaveForaneaEnc As String 'Para detalle la clave del encabezado
        Dim ClaveForaneaDet As String 'Para subdetalle la clave del detalle
        Dim ClaveForaneaSubDet As String
        ' These template detail IDs, one per record level, are filled by ObtIdAndValor. They stay
        ' 0 for a level the template does not define, and they select which field list is fetched
        ' for that level.
        Dim IdentifCabecera As Integer
        Dim IdentifEncabezado As Integer
        Dim IdentifDetalle As Integer
        Dim IdentifSubDetalle As Integer
        Dim IdentifTotal As Integer
        ' The counter is the physical line number written into error rows. It advances for blank
        ' lines too, so a reported number matches the line's position in the reopened file.
        Dim Contador As Integer
        ' This holds the header line of HD and HDT files. It is read only to step past it before
        ' the first line is checked.
        Dim EncabezadoArchivo As String
        Dim StrArea As String
        Dim IniTipReg As Integer
        Dim FinTipReg As Integer
        ' UbicTipReg is used for DL lines, and IniTipReg and FinTipReg for LF lines. The one that
        ' does not apply stays 0.
        Dim UbicTipReg As Integer

        ' These are the record-type codes for header (H), heading (E), detail (D), subdetail (S)
        ' and total (T) lines. The record-type area of each line is compared against them.
        Dim TipoCab As String
        Dim TipoEnc As String
        Dim TipoDet As String
        Dim TipoSubDet As String
        Dim TipoTot As String

        Dim XMLRetorno As XmlDocument = New XmlDocument

        ' This DataSet receives the output tables, one per level, filled row by row and serialized
        ' at the end.
        Dim datasetdatosfijos As New System.Data.DataSet
        ' This is the result of the first-line check. Any value other than True rejects the whole
        ' file.
        Dim esnobinario As Boolean
        Dim TipoLinea As String
        ' The three code lists and the product matrix are loaded before the template, because
        ' ConfirmaCondicional and the TIPOCUENTA function read them while rows are built.
        Param.Limpiar()

        Param.Agregar("tipocodigo", "BANCOS")
        Param.Agregar("orden", "G")
        Param.Agregar("inicio", "N")
        Param.Agregar("TipoIncluirExcluir", "C")
        Param.Agregar("NoVan", "")
        Param.Agregar("SoloVan", "")
        Param.Agregar("sesID", Sesion)
        DsBancos = ObjTablasCodigos.Buscar(StrKeyConn, Param.GeneraDocXML("parametros"))

        Param.Limpiar()
        Param.Agregar("serID", serID)
        Param.Agregar("sesID", Sesion)
        ' serID is the only filter besides the session. With its default empty value, an empty
        ' serID is sent.
        DsMatriz = objPlantilla.ObtenerMatrizPlantillas(StrKeyConn, Param.GeneraDocXML("parametros"))

        Param.Limpiar()
        Param.Agregar("tipocodigo", "SUCURSAL")
        Param.Agregar("orden", "O")
        Param.Agregar("inicio", "N")
        Param.Agregar("TipoIncluirExcluir", "O")
        Param.Agregar("NoVan", "")
        Param.Agregar("SoloVan", "")
        Param.Agregar("sesID", Sesion)
        DsSucursales = ObjTablasCodigos.Buscar(StrKeyConn, Param.GeneraDocXML("parametros"))

        Param.Limpiar()
        Param.Agregar("tipocodigo", "TIPSECFIN")
        Param.Agregar("orden", "O")
        Param.Agregar("inicio", "N")
        Param.Agregar("TipoIncluirExcluir", "O")
        Param.Agregar("NoVan", "")
        Param.Agregar("SoloVan", "")
        Param.Agregar("sesID", Sesion)
        DsSectoresFinancieros = ObjTablasCodigos.Buscar(StrKeyConn, Param.GeneraDocXML("parametros"))


        'Obtengo datos de la plantilla
        Param.Limpiar()
        Param.Agregar("conID", CType(ConID, String))
        Param.Agregar("plaID", CType(PlantillaID, String))
        Param.Agregar("ConDetalle", "S")
        Param.Agregar("sesID", Sesion)

        ' The error table must exist before anything calls AgregarError, so it is created before
        ' the template query.
        CrearDatasetErrores(DsErrores)

        ' The result is read as Plantilla1, one row of template settings, and Plantilla2, one row
        ' per record level with tip_reg, tip_valor and detID.
        DatasetGrupos = objPlantilla.ConsultarPlantilla(StrKeyConn, Param.GeneraDocXML("parametros"))
        ' Loading runs only when RevisarErrores returns zero. Otherwise the whole block is
        ' skipped, and the output below is still built with TipoNomina and OrganizacionPlantilla
        ' unset.
        If objErrores.RevisarErrores(DatasetGrupos, idMsgError, Response, Aplicacion, servicio, True, False, Sesion) = 0 Then
            'Asigno los valores de la plantilla a pasar a OFS
            OrganizacionPlantilla = DatasetGrupos.Tables("Plantilla1").Rows(0).Item("pla_organizacion").ToString
            TipoNomina = DatasetGrupos.Tables("Plantilla1").Rows(0).Item("tnoID").ToString
            TipoLinea = DatasetGrupos.Tables("Plantilla1").Rows(0).Item("pla_formato").ToString
            Dim Separador As String = DatasetGrupos.Tables("Plantilla1").Rows(0).Item("pla_separador").ToString

            ' Each call looks up one level by its tip_reg letter. A letter with no row leaves the
            ' code and ID unset. If several rows share a letter, the last one wins.
            ObtIdAndValor(DatasetGrupos.Tables("Plantilla2"), "H", TipoCab, IdentifCabecera)
            ObtIdAndValor(DatasetGrupos.Tables("Plantilla2"), "E", TipoEnc, IdentifEncabezado)
            ObtIdAndValor(DatasetGrupos.Tables("Plantilla2"), "D", TipoDet, IdentifDetalle)
            ObtIdAndValor(DatasetGrupos.Tables("Plantilla2"), "S", TipoSubDet, IdentifSubDetalle)
            ObtIdAndValor(DatasetGrupos.Tables("Plantilla2"), "T", TipoTot, IdentifTotal)

            'Obtengo los campos del Encabezado
            ObtieneCamposPlantilla(DsEncabezado, IdentifEncabezado, TipoNomina, "E", Sesion)
            'Obtengo los campos del Detalle
            ObtieneCamposPlantilla(DsDetalle, IdentifDetalle, TipoNomina, "D", Sesion)
            'Obtengo los campos del SubDetalle
            ObtieneCamposPlantilla(DsSubDetalle, IdentifSubDetalle, TipoNomina, "S", Sesion)

            Select Case TipoLinea
                Case "LF"
                    ' The record type is Mid(line, IniTipReg, FinTipReg - IniTipReg + 1), so
                    ' positions 1 and 2 give the first two characters.
                    IniTipReg = CType(DatasetGrupos.Tables("Plantilla1").Rows(0).Item("pla_posini_tipreg").ToString, Integer)
                    FinTipReg = CType(DatasetGrupos.Tables("Plantilla1").Rows(0).Item("pla_posfin_tipreg").ToString, Integer)
                ' UbicTipReg is the 1-based index of the record-type field in a delimited line, so
                ' 1 means the first field.
                Case "DL"
                    UbicTipReg = CType(DatasetGrupos.Tables("Plantilla1").Rows(0).Item("pla_ubic_tipreg").ToString, Integer)
                ' For any other format no position is read. The first-line check then tests only
                ' the characters, and the loading loops skip every line.
                Case Else
            End Select

            Param.Limpiar()
            Param.Agregar("TipoNomina", TipoNomina)

            ' HD and HDT files hold only detail rows as data, so they request the detail tables
            ' just as D does. The output parameters at the end apply the same mapping.
            Select Case OrganizacionPlantilla
                Case "HDT", "HD"
                    Param.Agregar("TipoReg", "D")
                Case Else
                    Param.Agregar("TipoReg", OrganizacionPlantilla)
            End Select

            Param.Agregar("sesID", Sesion)

            datasetdatosfijos.Clear()
            ' The code below uses Plantilla1, Plantilla3 and Plantilla5 of this result as output
            ' tables. It reads the database table name for each of them from NombreTabla in
            ' Plantilla, Plantilla2 and Plantilla4.
            datasetdatosfijos = objPlantilla.ObtenerTablasPlantilla(StrKeyConn, Param.GeneraDocXML("parametros"))
            Dim myFile As StreamReader = File.OpenText(FilePath)

            ' For HD and HDT, the only handled organizations that begin with H, the first line is
            ' the file header. It is set aside so the check below sees the first data line.
            If Left(OrganizacionPlantilla, 1) = "H" Then
                'Si es Multiarchivo Separo el encabezado
                EncabezadoArchivo = myFile.ReadLine()
            End If

            ' Only this one line is checked before loading. Later lines are checked one by one as
            ' they are loaded.
            StrArea = myFile.ReadLine()
            'Validar NO Binario
            esnobinario = False
            ' In VB, comparing a String with Nothing treats Nothing as an empty string. An empty
            ' first line therefore skips the check just as end of file does, and the file stays
            ' rejected.
            If StrArea <> Nothing Then
                Try
                    ' The check first requires printable ASCII characters. It then tests the
                    ' line's shape against the field list of the level this organization begins
                    ' with: total length for LF, field count for DL.
                    esnobinario = ProbarNoBinario(StrArea)
                    If esnobinario Then
                        Select Case TipoLinea
                            Case "LF"
                                Select Case OrganizacionPlantilla
                                    ' ED and EDS files begin with a heading line, so their first
                                    ' line is measured against the heading fields. HD and HDT are
                                    ' checked as detail because their header line was already
                                    ' skipped.
                                    Case "E", "ED", "EDS"
                                        esnobinario = ProbarLineaFijo(StrArea, DsEncabezado)
                                    Case "D", "DS", "HDT", "HD"
                                        esnobinario = ProbarLineaFijo(StrArea, DsDetalle)
                                    Case "S"
                                        esnobinario = ProbarLineaFijo(StrArea, DsSubDetalle)
                                    Case Else
                                End Select
                            Case "DL"
                                ' The number of parts in the split line is compared with the
                                ' number of template fields for that level.
                                Dim Lineausada() As String = StrArea.Split(Separador)
                                Select Case OrganizacionPlantilla
                                    Case "E", "ED", "EDS"
                                        esnobinario = ProbarLineaDelimitado(StrArea, DsEncabezado, Lineausada.Length)

                                    Case "D", "DS", "HDT", "HD"
                                        esnobinario = ProbarLineaDelimitado(StrArea, DsDetalle, Lineausada.Length)

                                    Case "S"
                                        esnobinario = ProbarLineaDelimitado(StrArea, DsSubDetalle, Lineausada.Length)
                                    Case Else
                                End Select
                            Case Else
                        End Select
                    End If
                Catch ex As Exception
                    esnobinario = False
                End Try
            End If
            ' This reader is closed and a new one is opened below, so loading starts again from
            ' the first line, header included.
            myFile.Close()

            If esnobinario = False Then
                AgregarError(DsErrores, 0, "", "", "Formato de Archivo no válido")
                XMLRetorno.LoadXml(DsErrores.GetXml)
                Return XMLRetorno
            End If

            myFile = File.OpenText(FilePath)

            ' Each branch reads every remaining line; blank lines are skipped. A line whose record
            ' type matches no case is recorded as an error and loading goes on. A line that throws
            ' is recorded as an error and ends loading; the file is closed either way.
            Try
            ' Each organization prepares its keys once and then sends every line to the first Case
            ' whose code equals the line's record type. If two levels share a code, the earlier
            ' Case wins.
            Select Case OrganizacionPlantilla
                Case "E"
                    'Creo el datatable con las claves foraneas y relaciones
                    CreaClavesYRelaciones(OrganizacionPlantilla, datasetdatosfijos, ClaveForaneaEnc)

                    Contador = 1

                    Do
                        EncabezadoEscribir = myFile.ReadLine()
                        ' In VB a blank line compares equal to Nothing, so it is skipped here. The
                        ' loop condition uses Is Nothing and stops only at end of file.
                        If Not EncabezadoEscribir = Nothing Then
                            Select Case TipoLinea
                                Case "LF"
                                    ' Example: with IniTipReg 3, FinTipReg 4 and the line AB01XYZ,
                                    ' Mid takes 2 characters from position 3, giving 01 after
                                    ' trimming.
                                    StrArea = Trim(Mid(EncabezadoEscribir, IniTipReg, (FinTipReg - IniTipReg + 1)))
                                    Select Case StrArea
                                        Case TipoEnc
                                            'Carga Encabezados
                                            CargarLineaFijo(ConID, Sesion, Contador, "Plantilla1", EncabezadoEscribir, datasetdatosfijos, DsEncabezado, IniTipReg, FinTipReg)
                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select
                                Case "DL"
                                    Dim TextoSplitEnc() As String = EncabezadoEscribir.Split(Separador)
                                    ' The index is UbicTipReg - 1 because split arrays are
                                    ' 0-based. With UbicTipReg 2 and the line X;02;Y split on a
                                    ' semicolon, the record type is 02.
                                    StrArea = TextoSplitEnc(UbicTipReg - 1)
                                    Select Case StrArea
                                        Case TipoEnc
                                            ' Heading-only files load each heading into Plantilla1
                                            ' with no parent key.
                                            CargarLineaDelimitado(ConID, Sesion, Contador, "Plantilla1", datasetdatosfijos, DsEncabezado, TextoSplitEnc)
                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select
                                Case Else

                            End Select
                        End If
                        Contador = Contador + 1
                    Loop While Not EncabezadoEscribir Is Nothing
                Case "D"
                    ' Only the fourth argument is passed, so only the detail key name comes back.
                    CreaClavesYRelaciones(OrganizacionPlantilla, datasetdatosfijos, , ClaveForaneaDet)
                    Contador = 1
                    Do
                        DetalleEscribir = myFile.ReadLine()
                        If Not DetalleEscribir = Nothing Then
                            Select Case TipoLinea
                                Case "LF"
                                    StrArea = Trim(Mid(DetalleEscribir, IniTipReg, (FinTipReg - IniTipReg + 1)))
                                    Select Case StrArea
                                        Case TipoDet
                                            CargarLineaFijo(ConID, Sesion, Contador, "Plantilla1", DetalleEscribir, datasetdatosfijos, DsDetalle, IniTipReg, FinTipReg)
                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select
                                Case "DL"
                                    Dim TextoSplitDet() As String = DetalleEscribir.Split(Separador)
                                    StrArea = TextoSplitDet(UbicTipReg - 1)
                                    Select Case StrArea
                                        Case TipoDet
                                            CargarLineaDelimitado(ConID, Sesion, Contador, "Plantilla1", datasetdatosfijos, DsDetalle, TextoSplitDet)
                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select
                                Case Else

                            End Select
                        End If
                        Contador = Contador + 1
                    Loop While Not DetalleEscribir Is Nothing

                Case "HDT", "HD"
                    ' HD and HDT are keyed as D because their only data rows are details kept in
                    ' Plantilla1.
                    CreaClavesYRelaciones("D", datasetdatosfijos, , ClaveForaneaDet)
                    Contador = 1
                    Do
                        DetalleEscribir = myFile.ReadLine()
                        If Not DetalleEscribir = Nothing Then
                            Select Case TipoLinea
                                Case "LF"
                                    StrArea = Trim(Mid(DetalleEscribir, IniTipReg, (FinTipReg - IniTipReg + 1)))
                                    Select Case StrArea
                                        Case TipoDet
                                            CargarLineaFijo(ConID, Sesion, Contador, "Plantilla1", DetalleEscribir, datasetdatosfijos, DsDetalle, IniTipReg, FinTipReg)
                                        ' Header and total lines are accepted and ignored. This
                                        ' keeps the re-read header line and any total line from
                                        ' being reported as mismatches.
                                        Case TipoCab, TipoTot
                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select
                                Case "DL"
                                    Dim TextoSplitDet() As String = DetalleEscribir.Split(Separador)
                                    StrArea = TextoSplitDet(UbicTipReg - 1)
                                    Select Case StrArea
                                        Case TipoDet
                                            CargarLineaDelimitado(ConID, Sesion, Contador, "Plantilla1", datasetdatosfijos, DsDetalle, TextoSplitDet)
                                        Case TipoCab, TipoTot
                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select
                                Case Else

                            End Select
                        End If
                        Contador = Contador + 1
                    Loop While Not DetalleEscribir Is Nothing
                Case "S"
                    'Creo el datatable con las claves foraneas y relaciones
                    CreaClavesYRelaciones(OrganizacionPlantilla, datasetdatosfijos, , , ClaveForaneaSubDet)
                    Contador = 1

                    Do
                        SubDetalleEscribir = myFile.ReadLine()
                        If Not SubDetalleEscribir = Nothing Then
                            Select Case TipoLinea
                                Case "LF"
                                    StrArea = Trim(Mid(SubDetalleEscribir, IniTipReg, (FinTipReg - IniTipReg + 1)))
                                    Select Case StrArea
                                        Case TipoSubDet
                                            'Carga SubDetalle
                                            CargarLineaFijo(ConID, Sesion, Contador, "Plantilla1", SubDetalleEscribir, datasetdatosfijos, DsSubDetalle, IniTipReg, FinTipReg)
                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select
                                Case "DL"
                                    Dim TextoSplitSubDet() As String = SubDetalleEscribir.Split(Separador)
                                    StrArea = TextoSplitSubDet(UbicTipReg - 1)
                                    Select Case StrArea
                                        Case TipoSubDet
                                            CargarLineaDelimitado(ConID, Sesion, Contador, "Plantilla1", datasetdatosfijos, DsSubDetalle, TextoSplitSubDet)
                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select
                                Case Else

                            End Select
                        End If
                        Contador = Contador + 1
                    Loop While Not SubDetalleEscribir Is Nothing
                Case "ED"
                    'Creo el datatable con las claves foraneas y relaciones
                    CreaClavesYRelaciones(OrganizacionPlantilla, datasetdatosfijos, ClaveForaneaEnc, ClaveForaneaDet)
                    Contador = 1
                    Do
                        DetalleEscribir = myFile.ReadLine()
                        If Not DetalleEscribir = Nothing Then
                            Select Case TipoLinea
                                Case "LF"
                                    StrArea = Trim(Mid(DetalleEscribir, IniTipReg, (FinTipReg - IniTipReg + 1)))
                                    Select Case StrArea
                                        Case TipoEnc
                                            CargarLineaFijo(ConID, Sesion, Contador, "Plantilla1", DetalleEscribir, datasetdatosfijos, DsEncabezado, IniTipReg, FinTipReg)
                                            ' The parent key is read from the last row in
                                            ' Plantilla1, if there is one. That is the header just
                                            ' read only if ConfirmaCondicional accepted it. Detail
                                            ' lines that come before any header get parent 0.
                                            If datasetdatosfijos.Tables("Plantilla1").Rows.Count > 0 Then EncabezadoPadre = datasetdatosfijos.Tables("Plantilla1").Rows(datasetdatosfijos.Tables("Plantilla1").Rows.Count - 1)(ClaveForaneaEnc).ToString
                                        Case TipoDet
                                            'Carga Detalle
                                            CargarLineaFijo(ConID, Sesion, Contador, "Plantilla3", DetalleEscribir, datasetdatosfijos, DsDetalle, IniTipReg, FinTipReg, ClaveForaneaEnc, EncabezadoPadre)
                                            If datasetdatosfijos.Tables("Plantilla3").Rows.Count > 0 Then DetalleHijo = datasetdatosfijos.Tables("Plantilla3").Rows(datasetdatosfijos.Tables("Plantilla3").Rows.Count - 1)(ClaveForaneaDet).ToString

                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select
                                Case "DL"
                                    Dim TextoSplitEncDet() As String = DetalleEscribir.Split(Separador)
                                    StrArea = TextoSplitEncDet(UbicTipReg - 1)
                                    Select Case StrArea
                                        Case TipoEnc
                                            CargarLineaDelimitado(ConID, Sesion, Contador, "Plantilla1", datasetdatosfijos, DsEncabezado, TextoSplitEncDet)
                                            If datasetdatosfijos.Tables("Plantilla1").Rows.Count > 0 Then EncabezadoPadre = datasetdatosfijos.Tables("Plantilla1").Rows(datasetdatosfijos.Tables("Plantilla1").Rows.Count - 1)(ClaveForaneaEnc).ToString
                                        Case TipoDet
                                            ' The parent handling matches the fixed-width branch:
                                            ' the delimited detail row gets EncabezadoPadre in
                                            ' ClaveForaneaEnc.
                                            CargarLineaDelimitado(ConID, Sesion, Contador, "Plantilla3", datasetdatosfijos, DsDetalle, TextoSplitEncDet, ClaveForaneaEnc, EncabezadoPadre)
                                            If datasetdatosfijos.Tables("Plantilla3").Rows.Count > 0 Then DetalleHijo = datasetdatosfijos.Tables("Plantilla3").Rows(datasetdatosfijos.Tables("Plantilla3").Rows.Count - 1)(ClaveForaneaDet).ToString
                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select
                                Case Else

                            End Select
                        End If
                        Contador = Contador + 1
                    Loop While Not DetalleEscribir Is Nothing

                Case "EDS"
                    ' EDS fills all three key names and adds two relations, heading to detail and
                    ' detail to subdetail.
                    CreaClavesYRelaciones(OrganizacionPlantilla, datasetdatosfijos, ClaveForaneaEnc, ClaveForaneaDet, ClaveForaneaSubDet)
                    Contador = 1

                    Do
                        DetalleEscribir = myFile.ReadLine()
                        If Not DetalleEscribir = Nothing Then
                            Select Case TipoLinea
                                Case "LF"
                                    StrArea = Trim(Mid(DetalleEscribir, IniTipReg, (FinTipReg - IniTipReg + 1)))
                                    Select Case StrArea
                                        Case TipoEnc
                                            CargarLineaFijo(ConID, Sesion, Contador, "Plantilla1", DetalleEscribir, datasetdatosfijos, DsEncabezado, IniTipReg, FinTipReg)
                                            If datasetdatosfijos.Tables("Plantilla1").Rows.Count > 0 Then EncabezadoPadre = datasetdatosfijos.Tables("Plantilla1").Rows(datasetdatosfijos.Tables("Plantilla1").Rows.Count - 1)(ClaveForaneaEnc).ToString
                                        Case TipoDet
                                            'Carga Detalle
                                            CargarLineaFijo(ConID, Sesion, Contador, "Plantilla3", DetalleEscribir, datasetdatosfijos, DsDetalle, IniTipReg, FinTipReg, ClaveForaneaEnc, EncabezadoPadre)
                                            If datasetdatosfijos.Tables("Plantilla3").Rows.Count > 0 Then DetalleHijo = datasetdatosfijos.Tables("Plantilla3").Rows(datasetdatosfijos.Tables("Plantilla3").Rows.Count - 1)(ClaveForaneaDet).ToString
                                        Case TipoSubDet
                                            'Carga SubDetalle
                                            CargarLineaFijo(ConID, Sesion, Contador, "Plantilla5", DetalleEscribir, datasetdatosfijos, DsSubDetalle, IniTipReg, FinTipReg, ClaveForaneaDet, DetalleHijo)
                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select
                                Case "DL"
                                    Dim TextoSplitEncDet() As String = DetalleEscribir.Split(Separador)
                                    StrArea = TextoSplitEncDet(UbicTipReg - 1)
                                    Select Case StrArea
                                        Case TipoEnc
                                            CargarLineaDelimitado(ConID, Sesion, Contador, "Plantilla1", datasetdatosfijos, DsEncabezado, TextoSplitEncDet)
                                            If datasetdatosfijos.Tables("Plantilla1").Rows.Count > 0 Then EncabezadoPadre = datasetdatosfijos.Tables("Plantilla1").Rows(datasetdatosfijos.Tables("Plantilla1").Rows.Count - 1)(ClaveForaneaEnc).ToString
                                        Case TipoDet
                                            CargarLineaDelimitado(ConID, Sesion, Contador, "Plantilla3", datasetdatosfijos, DsDetalle, TextoSplitEncDet, ClaveForaneaEnc, EncabezadoPadre)
                                            If datasetdatosfijos.Tables("Plantilla3").Rows.Count > 0 Then DetalleHijo = datasetdatosfijos.Tables("Plantilla3").Rows(datasetdatosfijos.Tables("Plantilla3").Rows.Count - 1)(ClaveForaneaDet).ToString
                                        Case TipoSubDet
                                            ' The delimited subdetail takes its parent the same
                                            ' way, from DetalleHijo.
                                            CargarLineaDelimitado(ConID, Sesion, Contador, "Plantilla5", datasetdatosfijos, DsSubDetalle, TextoSplitEncDet, ClaveForaneaDet, DetalleHijo)

                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select

                            End Select
                        End If
                        Contador = Contador + 1
                    Loop While Not DetalleEscribir Is Nothing
                Case "DS"
                    'Creo el datatable con las claves foraneas y relaciones
                    CreaClavesYRelaciones(OrganizacionPlantilla, datasetdatosfijos, ClaveForaneaEnc, ClaveForaneaDet, ClaveForaneaSubDet)
                    Contador = 1

                    Do
                        SubDetalleEscribir = myFile.ReadLine()
                        If Not SubDetalleEscribir = Nothing Then
                            Select Case TipoLinea
                                Case "LF"
                                    StrArea = Trim(Mid(SubDetalleEscribir, IniTipReg, (FinTipReg - IniTipReg + 1)))

                                    Select Case StrArea
                                        Case TipoDet
                                            'Carga Detalle
                                            CargarLineaFijo(ConID, Sesion, Contador, "Plantilla1", SubDetalleEscribir, datasetdatosfijos, DsDetalle, IniTipReg, FinTipReg)
                                            ' Here the detail key is read from Plantilla1, because
                                            ' details are the top level in DS.
                                            If datasetdatosfijos.Tables("Plantilla1").Rows.Count > 0 Then DetalleHijo = datasetdatosfijos.Tables("Plantilla1").Rows(datasetdatosfijos.Tables("Plantilla1").Rows.Count - 1)(ClaveForaneaDet).ToString
                                        Case TipoSubDet
                                            'Carga SubDetalle
                                            CargarLineaFijo(ConID, Sesion, Contador, "Plantilla3", SubDetalleEscribir, datasetdatosfijos, DsSubDetalle, IniTipReg, FinTipReg, ClaveForaneaDet, DetalleHijo)
                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select
                                Case "DL"
                                    Dim TextoSplitEncDet() As String = SubDetalleEscribir.Split(Separador)
                                    StrArea = TextoSplitEncDet(UbicTipReg - 1)

                                    Select Case StrArea
                                        Case TipoDet
                                            'Carga Detalle
                                            CargarLineaDelimitado(ConID, Sesion, Contador, "Plantilla1", datasetdatosfijos, DsDetalle, TextoSplitEncDet)
                                            If datasetdatosfijos.Tables("Plantilla1").Rows.Count > 0 Then DetalleHijo = datasetdatosfijos.Tables("Plantilla1").Rows(datasetdatosfijos.Tables("Plantilla1").Rows.Count - 1)(ClaveForaneaDet).ToString
                                        Case TipoSubDet
                                            'Carga SubDetalle
                                            CargarLineaDelimitado(ConID, Sesion, Contador, "Plantilla3", datasetdatosfijos, DsSubDetalle, TextoSplitEncDet, ClaveForaneaDet, DetalleHijo)
                                        Case Else
                                            'Tipo de Registro No Coincide
                                            AgregarError(DsErrores, Contador, "Tipo de Registro", StrArea, "El Tipo de Registro no coincide con la plantilla")
                                    End Select
                                Case Else

                            End Select
                        End If
                        Contador = Contador + 1
                    Loop While Not SubDetalleEscribir Is Nothing
                ' An unknown organization loads nothing and records no error, so the output below
                ' carries no rows.
                Case Else
                    'Respuesta invalida de la SQL
            End Select
            Catch ex As Exception
                ' The error row carries the counter value reached, which is the line that raised
                ' the exception.
                AgregarError(DsErrores, Contador, "", "", ex.Message)
            Finally
                myFile.Close()
            End Try
        End If

        Dim retorno As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim strxml As String
        'Inserto el dataset en el xml de salida
        strxml = datasetdatosfijos.GetXml()

        Param.Limpiar()
        Param.Agregar("conID", CType(ConID, String))
        Param.Agregar("TipoNomina", TipoNomina)


        ' As in the table query above, HD and HDT are reported as D.
        Select Case OrganizacionPlantilla
            Case "HDT", "HD"
                Param.Agregar("Organizacion", "D")
            Case Else
                Param.Agregar("Organizacion", OrganizacionPlantilla)
        End Select

        Param.Agregar("IDEncabezado", CType(IdentificadorNomina, String))
        Param.Agregar("sesID", Sesion)

        ' XMLRetorno becomes the parameters document. retorno is built from the data XML, and both
        ' are passed to AgregaArbolXML with the element names parametros and NewDataSet.
        XMLRetorno = Param.GeneraXML("parametros")
        Param.GeneraArbolXML(retorno, strxml)
        Param.AgregaArbolXML(XMLRetorno, "parametros", retorno, "NewDataSet")

        ' Any error row replaces the data output with the error table's XML, even when it came
        ' from a row that was still added. The caller therefore receives either data or errors,
        ' never both.
        If DsErrores.Tables("TablaErrores").Rows.Count = 0 Then
            Return XMLRetorno
        Else
            XMLRetorno.LoadXml(DsErrores.GetXml)
            Return XMLRetorno
        End If

    End Function

    ''' <summary>
    ''' For each level, finds the primary-key column of its database table. In the matching output
    ''' table it makes that column unique, auto-increment, read-only and the primary key, so every
    ''' added row gets its own key that child rows can refer to. Key names come back through the
    ''' ByRef arguments the caller passes. E, D and S key one table. ED, EDS and DS also add
    ''' relations, which require each child table to have a column named after the parent's key.
    ''' </summary>
    Public Sub CreaClavesYRelaciones(ByVal Organizacion As String, ByRef DsTablas As Data.DataSet, Optional ByRef ClEncabezado As String = "", Optional ByRef ClDetalle As String = "", Optional ByRef ClSubdetalle As String = "")
        Dim DatasetPrimaryKeys As New Data.DataSet
        Dim relatable As Data.DataRelation
        Dim NombreColumna As String
        DatasetPrimaryKeys.Clear()
        ' Param is not cleared here. In Cargar the request therefore carries the TipoNomina,
        ' TipoReg and sesID values set for ObtenerTablasPlantilla.
        DatasetPrimaryKeys = objPlantilla.ObtenerPrimaryKeys(StrKeyConn, Param.GeneraDocXML("parametros"))

        Select Case Organizacion
            Case "E", "D", "S"
                'Solo encabezado o detalle
                NombreColumna = ObtClavePrimaria(DatasetPrimaryKeys.Tables("Plantilla"), DsTablas.Tables("Plantilla").Rows(0).Item("NombreTabla").ToString)
                DsTablas.Tables("Plantilla1").Columns(NombreColumna).Unique = True
                ' With AutoIncrement, the DataTable assigns the key when a row is added, starting
                ' at 0 in steps of 1 by default. Cargar reads that value back from the last row.
                DsTablas.Tables("Plantilla1").Columns(NombreColumna).AutoIncrement = True
                DsTablas.Tables("Plantilla1").Columns(NombreColumna).ReadOnly = True
                DsTablas.Tables("Plantilla1").PrimaryKey = New DataColumn() {DsTablas.Tables("Plantilla1").Columns(NombreColumna)}

                ' The column name is returned under the level this organization holds, so the
                ' caller receives it in the matching argument.
                Select Case Organizacion
                    Case "E"
                        'El identificador va en el encabezado
                        ClEncabezado = NombreColumna
                    Case "D"
                        'El identificador va en el detalle
                        ClDetalle = NombreColumna
                    Case "S"
                        'El identificador va en el subdetalle
                        ClSubdetalle = NombreColumna
                End Select
            Case "ED"
                'Encabezado Detalle
                ClEncabezado = ObtClavePrimaria(DatasetPrimaryKeys.Tables("Plantilla"), DsTablas.Tables("Plantilla").Rows(0).Item("NombreTabla").ToString)
                DsTablas.Tables("Plantilla1").Columns(ClEncabezado).Unique = True
                DsTablas.Tables("Plantilla1").Columns(ClEncabezado).AutoIncrement = True
                DsTablas.Tables("Plantilla1").Columns(ClEncabezado).ReadOnly = True
                DsTablas.Tables("Plantilla1").PrimaryKey = New DataColumn() {DsTablas.Tables("Plantilla1").Columns(ClEncabezado)}


                ClDetalle = ObtClavePrimaria(DatasetPrimaryKeys.Tables("Plantilla"), DsTablas.Tables("Plantilla2").Rows(0).Item("NombreTabla").ToString)
                DsTablas.Tables("Plantilla3").Columns(ClDetalle).Unique = True
                DsTablas.Tables("Plantilla3").Columns(ClDetalle).AutoIncrement = True
                DsTablas.Tables("Plantilla3").Columns(ClDetalle).ReadOnly = True
                DsTablas.Tables("Plantilla3").PrimaryKey = New DataColumn() {DsTablas.Tables("Plantilla3").Columns(ClDetalle)}

                ' The relation joins the key of Plantilla1 to the column of the same name in
                ' Plantilla3. Nested makes GetXml write each detail inside its heading element.
                ' The relation also creates a constraint, so Rows.Add throws for a detail whose
                ' key value has no matching heading row.
                relatable = DsTablas.Relations.Add("EncDetRel", DsTablas.Tables("Plantilla1").Columns(ClEncabezado), DsTablas.Tables("Plantilla3").Columns(ClEncabezado))
                relatable.Nested = True
            Case "EDS"
                'Encabezado Detalle Subdetalle
                ClEncabezado = ObtClavePrimaria(DatasetPrimaryKeys.Tables("Plantilla"), DsTablas.Tables("Plantilla").Rows(0).Item("NombreTabla").ToString)
                DsTablas.Tables("Plantilla1").Columns(ClEncabezado).Unique = True
                DsTablas.Tables("Plantilla1").Columns(ClEncabezado).AutoIncrement = True
                DsTablas.Tables("Plantilla1").Columns(ClEncabezado).ReadOnly = True
                DsTablas.Tables("Plantilla1").PrimaryKey = New DataColumn() {DsTablas.Tables("Plantilla1").Columns(ClEncabezado)}

                ClDetalle = ObtClavePrimaria(DatasetPrimaryKeys.Tables("Plantilla"), DsTablas.Tables("Plantilla2").Rows(0).Item("NombreTabla").ToString)
                DsTablas.Tables("Plantilla3").Columns(ClDetalle).Unique = True
                DsTablas.Tables("Plantilla3").Columns(ClDetalle).AutoIncrement = True
                DsTablas.Tables("Plantilla3").Columns(ClDetalle).ReadOnly = True
                DsTablas.Tables("Plantilla3").PrimaryKey = New DataColumn() {DsTablas.Tables("Plantilla3").Columns(ClDetalle)}

                ClSubdetalle = ObtClavePrimaria(DatasetPrimaryKeys.Tables("Plantilla"), DsTablas.Tables("Plantilla4").Rows(0).Item("NombreTabla").ToString)
                DsTablas.Tables("Plantilla5").Columns(ClSubdetalle).Unique = True
                DsTablas.Tables("Plantilla5").Columns(ClSubdetalle).AutoIncrement = True
                DsTablas.Tables("Plantilla5").Columns(ClSubdetalle).ReadOnly = True
                DsTablas.Tables("Plantilla5").PrimaryKey = New DataColumn() {DsTablas.Tables("Plantilla5").Columns(ClSubdetalle)}

                ' EDS leaves both relations unnested, so GetXml writes the three tables side by
                ' side, linked only by key values.
                relatable = DsTablas.Relations.Add("EncDetRel", DsTablas.Tables("Plantilla1").Columns(ClEncabezado), DsTablas.Tables("Plantilla3").Columns(ClEncabezado))
                DsTablas.Relations.Add("DetSubRel", DsTablas.Tables("Plantilla3").Columns(ClDetalle), DsTablas.Tables("Plantilla5").Columns(ClDetalle))


            Case "DS"
                'Detalle Subdetalle
                ClDetalle = ObtClavePrimaria(DatasetPrimaryKeys.Tables("Plantilla"), DsTablas.Tables("Plantilla").Rows(0).Item("NombreTabla").ToString)
                DsTablas.Tables("Plantilla1").Columns(ClDetalle).Unique = True
                DsTablas.Tables("Plantilla1").Columns(ClDetalle).AutoIncrement = True
                DsTablas.Tables("Plantilla1").Columns(ClDetalle).ReadOnly = True
                DsTablas.Tables("Plantilla1").PrimaryKey = New DataColumn() {DsTablas.Tables("Plantilla1").Columns(ClDetalle)}

                ClSubdetalle = ObtClavePrimaria(DatasetPrimaryKeys.Tables("Plantilla"), DsTablas.Tables("Plantilla2").Rows(0).Item("NombreTabla").ToString)
                DsTablas.Tables("Plantilla3").Columns(ClSubdetalle).Unique = True
                DsTablas.Tables("Plantilla3").Columns(ClSubdetalle).AutoIncrement = True
                DsTablas.Tables("Plantilla3").Columns(ClSubdetalle).ReadOnly = True
                DsTablas.Tables("Plantilla3").PrimaryKey = New DataColumn() {DsTablas.Tables("Plantilla3").Columns(ClSubdetalle)}

                ' DS links details to subdetails through a relation named EncDetRel, which is not
                ' nested.
                DsTablas.Relations.Add("EncDetRel", DsTablas.Tables("Plantilla1").Columns(ClDetalle), DsTablas.Tables("Plantilla3").Columns(ClDetalle))


        End Select
    End Sub

    ''' <summary>
    ''' Finds the rows whose tip_reg equals ValorBuscar and returns their tip_valor and detID. With
    ''' several matches the loop keeps the values of the last one. With none, the ByRef arguments
    ''' are left as they were. Cargar passes only single letters here.
    ''' </summary>
    Public Sub ObtIdAndValor(ByRef Tabla As DataTable, ByVal ValorBuscar As String, ByRef Valor As String, ByRef ID As Integer)
        Dim foundRows() As DataRow
        foundRows = Tabla.Select("tip_reg = '" & ValorBuscar & "'")

        If foundRows.Length > 0 Then
            Dim drw As DataRow
            For Each drw In foundRows
                Valor = drw.Item("tip_valor")
                ID = drw.Item("detID")
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns the Column_Name of the last row whose Table_Name equals ValorBuscar. When no row
    ''' matches, it returns Nothing, because the result is never assigned.
    ''' </summary>
    Public Function ObtClavePrimaria(ByRef Tabla As DataTable, ByVal ValorBuscar As String) As String
        Dim foundRows() As DataRow
        foundRows = Tabla.Select("Table_Name = '" & ValorBuscar & "'")
        If foundRows.Length > 0 Then
            Dim drw As DataRow
            For Each drw In foundRows
                ObtClavePrimaria = drw.Item("Column_Name")
            Next
        End If

    End Function

    ''' <summary>
    ''' Fetches one level's field list, read later as table campo1. DatasetCampos is ByRef because
    ''' the variable is replaced by the service result, and Clear empties only the DataSet it held
    ''' before. An ID of 0, from a level the template lacks, is still sent.
    ''' </summary>
    Public Sub ObtieneCamposPlantilla(ByRef DatasetCampos As Data.DataSet, ByVal ID As Integer, ByVal TipoNomina As String, ByVal TipoReg As String, ByVal Sesion As String)
        Param.Limpiar()
        Param.Agregar("detID", CType(ID, String))
        Param.Agregar("TipoNomina", TipoNomina)
        Param.Agregar("TipoReg", TipoReg)
        Param.Agregar("sesID", Sesion)
        DatasetCampos.Clear()
        DatasetCampos = objPlantilla.ConsultarCampos(StrKeyConn, Param.GeneraDocXML("parametros"))
    End Sub
    ''' <summary>
    ''' Builds one output row from a fixed-width line, walking the level's campo1 rows in order. A
    ''' function that writes another column, such as COMPUESTO or TIPOCUENTA, can therefore be
    ''' overwritten by a later field mapped to that column. Validation and function errors are
    ''' logged but do not stop the row; only ConfirmaCondicional can keep it out.
    ''' </summary>
    Public Sub CargarLineaFijo(ByVal ConID As Integer, ByVal Sesion As String, ByVal Linea As Integer, ByVal Tabla As String, ByVal TextoLinea As String, ByRef DsTablas As Data.DataSet, ByRef DsCampos As Data.DataSet, ByVal PosIniTipReg As Integer, ByVal PosFinTipReg As Integer, Optional ByVal claveforanea As String = "", Optional ByVal valclaveforanea As Integer = 0)
        Dim FilaNueva As Data.DataRow
        Dim i As Integer
        Dim CampoAValidar As String
        Dim Resultado As String
        FilaNueva = DsTablas.Tables(Tabla).NewRow
        For i = 0 To DsCampos.Tables("campo1").Rows.Count - 1
            ' Positions are 1-based and inclusive. For example, cpl_posini 5 and cpl_posfin 12
            ' take 8 characters starting at the fifth, trimmed of spaces.
            Dim PosIniCampo As Integer = CType(DsCampos.Tables("campo1").Rows(i).Item("cpl_posini").ToString, Integer)
            Dim PosFinCampo As Integer = CType(DsCampos.Tables("campo1").Rows(i).Item("cpl_posfin").ToString, Integer)
            Dim ValorFijo As String = DsCampos.Tables("campo1").Rows(i).Item("cpl_valorfijo").ToString
            Dim ValorALeer As String
            ' A non-empty fixed value takes the place of the file content for that field.
            If Not ValorFijo = "" Then
                ValorALeer = ValorFijo
            Else
                ValorALeer = Trim(Mid(TextoLinea, PosIniCampo, (PosFinCampo - PosIniCampo + 1)))
            End If

            Dim Funcion As String = DsCampos.Tables("campo1").Rows(i).Item("Funcion").ToString
            Dim ValorBase As String
            CampoAValidar = DsCampos.Tables("campo1").Rows(i).Item("cpl_campo").ToString
            Dim Validacion As String
            Validacion = DsCampos.Tables("campo1").Rows(i).Item("cpl_regla_valid").ToString

            ' A field with no target column is read but neither validated nor stored.
            If Not CampoAValidar = "" Then
                If Not Validacion = "" Then

                    ' A failed rule is logged, and the value is still stored. An unknown rule name
                    ' returns ERROR and is logged in the same way.
                    Resultado = AplicarValidacion(Validacion, ValorALeer)
                    If Not Resultado = "OK" Then
                        'Agregar error si no Es OK
                        AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorALeer, Resultado)
                    End If

                End If
                If Funcion = "" Then
                    Try
                        ' The assignment converts the text to the column's type. If that fails,
                        ' for example letters into a numeric column, the error names the type and
                        ' the column stays unset.
                        FilaNueva(CampoAValidar) = ValorALeer
                    Catch
                        AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorALeer, "Valor no es de tipo " + DsTablas.Tables(Tabla).Columns(DsCampos.Tables("campo1").Rows(i).Item("cpl_campo").ToString).DataType.Name)
                    End Try
                Else
                    'Debe primero sacarle a valor leido la funcion especial
                    Dim VariosFuncionEspecial As Array = Funcion.Split(";")
                    Dim PrimeraVuelta As Boolean = True
                    For Each FuncionEspecial As String In VariosFuncionEspecial
                        Try
                            Dim PartesFuncion As Array = FuncionEspecial.Split("|")
                            Resultado = ""
                            If PrimeraVuelta = True Then
                                ValorBase = ValorALeer
                                PrimeraVuelta = False
                            Else
                                'Debera traerse el valor del resultado accedido al datatable nuevamente
                                ValorBase = FilaNueva(CampoAValidar)
                            End If

                            ' The function writes its result straight into FilaNueva. Resultado
                            ' receives any message it sets.
                            AplicarFuncionEspecial(FilaNueva, PartesFuncion, CampoAValidar, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorBase, ConID, Sesion, Resultado)
                            'Agregar error si no Es Nothing
                            If Not Resultado = "" Then
                                ' Errors report the value read from the line, not the intermediate
                                ' value the function received.
                                AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorALeer, Resultado)
                            End If
                        Catch
                            ' Any exception inside a function, such as a non-numeric input to
                            ' DECIMAL, is logged with the column's type name. The chain then
                            ' continues with the next function.
                            AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorALeer, "Valor no es de tipo " + DsTablas.Tables(Tabla).Columns(DsCampos.Tables("campo1").Rows(i).Item("cpl_campo").ToString).DataType.Name)

                        End Try
                    Next
                End If
            End If
        Next i

        If Not claveforanea = "" Then
            ' The parent key is written after all fields, so it overrides any template field
            ' mapped to the same column.
            FilaNueva(claveforanea) = valclaveforanea
        End If

        ' The row is added only when the conditional checks pass. Rows.Add can still throw on a
        ' relation constraint, and that exception reaches the Catch in Cargar.
        If ConfirmaCondicional(DsErrores, Linea, DsCampos, FilaNueva) Then
            DsTablas.Tables(Tabla).Rows.Add(FilaNueva)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same steps as CargarLineaFijo, except that each value comes from the already
    ''' split line and is not trimmed.
    ''' </summary>
    Public Sub CargarLineaDelimitado(ByVal ConID As Integer, ByVal Sesion As String, ByVal Linea As Integer, ByVal Tabla As String, ByRef DsTablas As Data.DataSet, ByRef DsCampos As Data.DataSet, ByRef CamposArchivo As Array, Optional ByVal claveforanea As String = "", Optional ByVal valclaveforanea As Integer = 0)
        Dim FilaNueva As Data.DataRow
        Dim i As Integer
        Dim CampoAValidar As String
        Dim Resultado As String

        FilaNueva = DsTablas.Tables(Tabla).NewRow
        For i = 0 To DsCampos.Tables("campo1").Rows.Count - 1

            Dim ValorFijo As String = DsCampos.Tables("campo1").Rows(i).Item("cpl_valorfijo").ToString
            Dim ValorALeer As String
            If Not ValorFijo = "" Then

                ValorALeer = ValorFijo
            Else
                ' cpl_orden is 1-based, so 3 reads CamposArchivo(2), the third field. An order
                ' beyond the field count throws out of this method into Cargar.
                ValorALeer = CamposArchivo(DsCampos.Tables("campo1").Rows(i).Item("cpl_orden").ToString - 1)
            End If

            Dim Funcion As String = DsCampos.Tables("campo1").Rows(i).Item("Funcion").ToString
            Dim ValorBase As String
            CampoAValidar = DsCampos.Tables("campo1").Rows(i).Item("cpl_campo").ToString

            Dim Validacion As String
            Validacion = DsCampos.Tables("campo1").Rows(i).Item("cpl_regla_valid").ToString

            If Not CampoAValidar = "" Then

                If Not Validacion = "" Then

                    Resultado = AplicarValidacion(Validacion, ValorALeer)
                    If Not Resultado = "OK" Then
                        'Agregar error si no Es OK
                        AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorALeer, Resultado)
                    End If

                End If

                If Funcion = "" Then
                    Try
                        FilaNueva(CampoAValidar) = ValorALeer
                    Catch
                        AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorALeer, "Valor no es de tipo " + DsTablas.Tables(Tabla).Columns(DsCampos.Tables("campo1").Rows(i).Item("cpl_campo").ToString).DataType.Name)


                    End Try
                Else
                    Dim VariosFuncionEspecial As Array = Funcion.Split(";")
                    Dim PrimeraVuelta As Boolean = True
                    For Each FuncionEspecial As String In VariosFuncionEspecial

                        'Debe primero sacarle a valor leido la funcion especial
                        Try
                            Dim PartesFuncion As Array = FuncionEspecial.Split("|")
                            Resultado = ""
                            If PrimeraVuelta = True Then
                                ValorBase = ValorALeer
                                PrimeraVuelta = False
                            Else
                                'Debera traerse el valor del resultado accedido al datatable nuevamente
                                ValorBase = FilaNueva(CampoAValidar)
                            End If
                            AplicarFuncionEspecial(FilaNueva, PartesFuncion, CampoAValidar, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorBase, ConID, Sesion, Resultado)
                            If Not Resultado = "" Then
                                AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorALeer, Resultado)
                            End If
                        Catch ex As Exception
                            ' Unlike the fixed-width version, this message also includes the
                            ' exception text.
                            AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorALeer, "Valor no es de tipo " + DsTablas.Tables(Tabla).Columns(DsCampos.Tables("campo1").Rows(i).Item("cpl_campo").ToString).DataType.Name + " " + ex.Message)
                        End Try
                    Next
                End If
            End If
        Next i
        If Not claveforanea = "" Then
            FilaNueva(claveforanea) = valclaveforanea
        End If

        If ConfirmaCondicional(DsErrores, Linea, DsCampos, FilaNueva) Then
            DsTablas.Tables(Tabla).Rows.Add(FilaNueva)
        End If
    End Sub

    ''' <summary>
    ''' Runs cross-field rules for each field whose Funcion is exactly CONFIRMACONDICIONAL. They run
    ''' here, after the whole row is built, because every rule depends on det_forma_pago, which a
    ''' later field may fill. During loading that function name reaches Case Else of
    ''' AplicarFuncionEspecial and only stores the value. Every failing field is logged, not just
    ''' the first, and any failure returns False.
    ''' </summary>
    Public Function ConfirmaCondicional(ByRef DsErrores As Data.DataSet, ByVal Linea As Integer, ByRef DsCampos As Data.DataSet, ByVal MiFila As Data.DataRow) As Boolean
        ConfirmaCondicional = True
        Dim Funcion As String

        Dim MensajeError As String

        For i As Integer = 0 To DsCampos.Tables("campo1").Rows.Count - 1
            Funcion = DsCampos.Tables("campo1").Rows(i).Item("Funcion").ToString

            Dim CampoAValidar As String = DsCampos.Tables("campo1").Rows(i).Item("cpl_campo").ToString
            Dim NombreCampo As String = DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString
            If Not CampoAValidar = "" Then

                ' Values are compared as the text of what is stored, so leading zeros count: 012
                ' passes where 12 fails. A numeric column would already have dropped them.
                Dim ValorIngresado As String = MiFila(CampoAValidar).ToString
                ' This message uses the HTML entity for á, as do the other messages built the same
                ' way.
                MensajeError = "El valor '" & ValorIngresado & "' no es v&aacute;lido para el campo " & NombreCampo

                If Funcion = "CONFIRMACONDICIONAL" Then
                    'estan condicionados para que valide los campos siguientes
                    '008-Cod Banco rec
                    '010-Nro Cta Cte receptor
                    '222-Cod sucursal Banco
                    '223-cod sector financiero
                    Select Case CampoAValidar
                        ' det_cta_cte_ben must convert with CLng. For det_forma_pago 20 or 23 it
                        ' must equal 0, as 0000 does; for any other value it must be nonzero. Text
                        ' that does not convert fails in both cases through the Catch.
                        Case "det_cta_cte_ben"
                            Select Case MiFila("det_forma_pago").ToString
                                Case "20", "23"
                                    Try
                                        If Not CLng(MiFila(CampoAValidar)) = 0 Then
                                            Throw New Exception()
                                        End If
                                    Catch
                                        ConfirmaCondicional = False
                                        AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorIngresado, MensajeError)
                                    End Try
                                Case Else
                                    Try
                                        If CLng(MiFila(CampoAValidar)) = 0 Then
                                            Throw New Exception()
                                        End If
                                    Catch
                                        ConfirmaCondicional = False
                                        AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorIngresado, MensajeError)
                                    End Try
                            End Select

                        Case "det_bco_ben"
                            ' 008-Campo Cod BANCO cta rec
                            'SI es Abono de Cta CTE (20) se requiere codigo de banco De lo contrario valor=0 
                            Select Case MiFila("det_forma_pago").ToString
                                ' For 20, 23 and 25 the bank code must be exactly 012.
                                Case "20", "23", "25"
                                    If MiFila(CampoAValidar).ToString <> "012" Then
                                        ConfirmaCondicional = False
                                        AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorIngresado, MensajeError)
                                    End If
                                ' For 26 the value is overwritten with 000 and not checked, and
                                ' the row keeps that value.
                                Case "26"
                                    MiFila(CampoAValidar) = "000"
                                Case Else
                                    ' si tiene valor 20 el codigo de banco debe validarse de las obsoletas
                                    Dim foundRows() As DataRow
                                    ' For other payment types the code must match a cod_codigo in
                                    ' DsBancos. Quotes are doubled so that an apostrophe in the
                                    ' value cannot break the filter expression.
                                    foundRows = DsBancos.Tables(0).Select("cod_codigo='" & Replace(MiFila(CampoAValidar).ToString, "'", "''") & "'")
                                    If foundRows.Length <= 0 Then
                                        'Si es Abono de Cta CTE (20) De lo contrario valor=0
                                        ConfirmaCondicional = False
                                        AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorIngresado, MensajeError)
                                    End If
                            End Select
                        Case "det_cod_sucursal"
                            ' 222-Campo Cod SUCURSAL cta rec
                            ' dejarlo como esta de lo contrario 1 si es caja vecina (23) de lo contrario =0
                            Select Case MiFila("det_forma_pago").ToString
                                ' For 20 the branch code must appear in DsSucursales. For 23 it
                                ' must be exactly 001. For any other type it must be exactly 000.
                                Case "20"
                                    ' debe estar entre los codigos
                                    Dim foundRows() As DataRow
                                    foundRows = DsSucursales.Tables(0).Select("cod_codigo='" & Replace(MiFila(CampoAValidar).ToString, "'", "''") & "'")
                                    If foundRows.Length <= 0 Then
                                        'Si es Abono de Cta CTE (20) De lo contrario valor=0
                                        ConfirmaCondicional = False
                                        AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorIngresado, MensajeError)
                                    End If

                                Case "23"
                                    'Si es Abono de Caja vecina 0001 De lo contrario valor=0
                                    If MiFila(CampoAValidar).ToString <> "001" Then
                                        ConfirmaCondicional = False
                                        AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorIngresado, MensajeError)
                                    End If

                                Case Else
                                    'Si es Abono de Caja vecina 0001 De lo contrario valor=0
                                    If MiFila(CampoAValidar).ToString <> "000" Then
                                        ConfirmaCondicional = False
                                        AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorIngresado, MensajeError)
                                    End If
                            End Select

                        Case "det_cod_sectorfinanciero"
                            ' 223 Cod SECTOR FINANCIERO
                            ' se requiere si es abono en cta cte (01), chequera (02) , vale vista (22)
                            ' si no es asi, no se requiere
                            Select Case MiFila("det_forma_pago").ToString
                                ' For 01, 02 and 22 the sector code must be exactly 00. For other
                                ' payment types it must match a code in DsSectoresFinancieros.
                                Case "01", "02", "22"
                                    ' si se ingresan obligatorios se deben ingresar los codigos del sector financiero
                                    If MiFila(CampoAValidar).ToString <> "00" Then
                                        ConfirmaCondicional = False
                                        AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorIngresado, MensajeError)
                                    End If
                                Case Else
                                    ' si es opcional debe estar entre las obsoletas de sector financiero
                                    Dim foundRows() As DataRow
                                    foundRows = DsSectoresFinancieros.Tables(0).Select("cod_codigo='" & Replace(MiFila(CampoAValidar).ToString, "'", "''") & "'")
                                    If foundRows.Length <= 0 Then
                                        'Si es Abono de Cta CTE (20) De lo contrario valor=0
                                        ConfirmaCondicional = False
                                        AgregarError(DsErrores, Linea, DsCampos.Tables("campo1").Rows(i).Item("cpl_nombre").ToString, ValorIngresado, MensajeError)
                                    End If
                            End Select

                        Case Else

                    End Select


                End If

            End If
        Next

    End Function


    ''' <summary>
    ''' Accepts a line only if the Asc code of every character is between 32 and 127 inclusive, so a
    ''' tab (9) rejects it. An empty string passes, but Cargar never passes one.
    ''' </summary>
    Public Function ProbarNoBinario(ByVal TextoLinea As String) As Boolean
        For i As Integer = 0 To TextoLinea.Length - 1
            If Asc(TextoLinea.Substring(i, 1)) > 127 Or Asc(TextoLinea.Substring(i, 1)) < 32 Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' A fixed-width line must be exactly as long as the largest cpl_posfin among the fields. With
    ''' fields ending at 10, 25 and 40, only lines of 40 characters pass, trailing spaces included.
    ''' With no fields the required length is 0, which only an empty line meets.
    ''' </summary>
    Public Function ProbarLineaFijo(ByVal TextoLinea As String, ByRef DsCampos As Data.DataSet) As Boolean
        Dim LargoRegistro As Integer = 0
        For i As Integer = 0 To DsCampos.Tables("campo1").Rows.Count - 1
            If DsCampos.Tables("campo1").Rows(i).Item("cpl_posfin") > LargoRegistro Then
                LargoRegistro = DsCampos.Tables("campo1").Rows(i).Item("cpl_posfin")
            End If
        Next

        If Not TextoLinea.Length = LargoRegistro Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Example: A;B;C split on a semicolon gives 3 parts, so the level needs exactly 3 campo1 rows.
    ''' </summary>
    Public Function ProbarLineaDelimitado(ByVal TextoLinea As String, ByRef DsCampos As Data.DataSet, ByVal CantCamposArchivo As Integer) As Boolean
        'Necesito la plantilla y la linea leida
        'Considerar solo que la cantidad de campos en la plantilla sea la misma que la cantidad de campos en la linea

        If Not CantCamposArchivo = DsCampos.Tables("campo1").Rows.Count Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Builds TablaErrores with an auto-increment ID plus columns for line number, field name, file
    ''' value and message. Its GetXml output is what Cargar returns on failure. The DataSet is
    ''' changed in place and also returned.
    ''' </summary>
    Private Function CrearDatasetErrores(ByRef DsErrores As Data.DataSet) As System.Data.DataSet
        Dim columna As Data.DataColumn
        Dim Tabla As Data.DataTable = New DataTable("TablaErrores")


        columna = New DataColumn()
        columna.DataType = System.Type.GetType("System.Int32")
        columna.ColumnName = "ID"
        columna.Unique = True
        columna.AutoIncrement = True
        Tabla.Columns.Add(columna)

        columna = New DataColumn()
        columna.DataType = System.Type.GetType("System.Int32")
        columna.ColumnName = "Linea"
        Tabla.Columns.Add(columna)

        columna = New DataColumn()
        columna.DataType = System.Type.GetType("System.String")
        columna.ColumnName = "CampoPlantilla"
        Tabla.Columns.Add(columna)

        columna = New DataColumn()
        columna.DataType = System.Type.GetType("System.String")
        columna.ColumnName = "ValorArchivo"
        Tabla.Columns.Add(columna)

        columna = New DataColumn()
        columna.DataType = System.Type.GetType("System.String")
        columna.ColumnName = "Error"
        Tabla.Columns.Add(columna)

        DsErrores.Tables.Add(Tabla)
        Return DsErrores
    End Function

    Private Sub AgregarError(ByRef DsErrores As Data.DataSet, ByVal Linea As Integer, ByVal Campo As String, ByVal Valor As String, ByVal Descripcion As String)
        Dim FilaNueva As Data.DataRow
        FilaNueva = DsErrores.Tables("TablaErrores").NewRow()

        FilaNueva.Item("Linea") = Linea
        FilaNueva.Item("CampoPlantilla") = Campo
        FilaNueva.Item("ValorArchivo") = Valor
        FilaNueva.Item("Error") = Descripcion
        DsErrores.Tables("TablaErrores").Rows.Add(FilaNueva)
    End Sub
    ''' <summary>
    ''' Cuts part of ValorOriginal according to a code made of a letter and a length. L4 on ABCD123
    ''' gives ABCD, and R3 gives 123. A negative L length such as L-2 drops only the last character,
    ''' whatever the number. Any other letter returns Nothing.
    ''' </summary>
    Private Function ObtieneValorParte(ByVal Division As String, ByVal ValorOriginal As String) As String
        'L4 Izquierdo longitud 4
        'R3 Derecho logitud 3


        Dim largo As Integer = CInt(Mid(Division, 2, Len(Division)))

        Select Case Left(Division, 1)
            Case "L"
                If largo < 0 Then
                    ObtieneValorParte = Mid(ValorOriginal, 1, ValorOriginal.Length - 1)
                Else
                    ObtieneValorParte = Left(ValorOriginal, largo)
                End If
            Case "R"
                ObtieneValorParte = Right(ValorOriginal, largo)
                Exit Select
        End Select
    End Function
    ''' <summary>
    ''' Applies one function, named in Arreglo(0) and followed by its arguments, and writes the
    ''' result into Fila instead of returning it. Failures that are not exceptions come back in
    ''' MensajeError, which the caller clears before each call. An unknown name, CONFIRMACONDICIONAL
    ''' included, stores Valor unchanged.
    ''' </summary>
    Private Sub AplicarFuncionEspecial(ByRef Fila As Data.DataRow, ByRef Arreglo As Array, ByVal Campo As String, ByVal CampoLeible As String, ByVal Valor As String, ByVal ConID As Integer, ByVal Sesion As String, ByRef MensajeError As String)
        'Campo a que corresponde Campo1, ValorLeido a lo que vale el Campo


        Select Case Arreglo(0)
            Case "SOLONUMEROS"
                'Arreglo(2)=todos
                Fila.Item(Campo) = System.Text.RegularExpressions.Regex.Replace(Valor, "[^0-9]", "")
            Case "COMPUESTO"
                Dim entero As Integer
                ' COMPUESTO|Other|L4|R3 splits one value across two columns. From ABCD123 this
                ' column gets ABCD and the column named Other gets 123.
                Fila.Item(Campo) = ObtieneValorParte(Arreglo(2), Valor)
                Fila.Item(Arreglo(1)) = ObtieneValorParte(Arreglo(3), Valor)
            Case "TIPOCUENTA"
                Dim TipoProducto As String
                Dim CodigoProducto As String
                Dim CodigoSubProducto As String
                ' The account type is looked up in the matrix. On a match this column gets the
                ' product type, and det_cod_prod and det_cod_subprod get the product codes. On no
                ' match nothing is written.
                ObtValorMatriz(DsMatriz.Tables(0), "srp_tipo_cuenta", Valor, TipoProducto, CodigoProducto, CodigoSubProducto, MensajeError)

                If MensajeError = "" Then
                    Fila.Item(Campo) = TipoProducto
                    Fila.Item("det_cod_prod") = CodigoProducto
                    Fila.Item("det_cod_subprod") = CodigoSubProducto

                End If

            Case "DECIMAL"
                Dim ParteDecimal As Integer
                Dim ParteEntera As Decimal
                ' DECIMAL|n treats the last n characters as the fraction. With 0012345 and n 2,
                ' the integer part comes from 00123 and Val reads 0.45, giving the Double 123.45.
                ' Val always reads a period as the decimal separator. A value shorter than n
                ' throws.
                ParteEntera = CDec(Left(Valor, Len(Valor) - CInt(Arreglo(1))))
                ParteDecimal = CInt(Right(Valor, CInt(Arreglo(1))))
                Fila.Item(Campo) = Convert.ToDouble(ParteEntera) + Val("0." & Right(Valor, CInt(Arreglo(1))))


            Case "TRADUCE"
                Param.Limpiar()
                Param.Agregar("tbaID", Arreglo(1))
                Param.Agregar("tqe_codigo", Valor)
                Param.Agregar("conID", CType(ConID, String))
                Param.Agregar("sesID", Sesion)
            ' CONFIRMA|type|NUMERO checks Valor against the code list of that type. On a match the
            ' value is stored; otherwise MensajeError is set and the column is left as it was.
            Case "CONFIRMA"

                Param.Limpiar()
                Param.Agregar("TipoCodigo", Arreglo(1))
                Param.Agregar("Orden", "ORDEN")
                Param.Agregar("sesID", Sesion)

                Dim DsConfirma As DataSet = ObjTablasCodigos.Buscar(StrKeyConn, Param.GeneraDocXML("parametros"))
                ' The list is used only if its first column is cod_codigo. Any other shape counts
                ' as no match.
                If DsConfirma.Tables(0).Columns(0).ColumnName = "cod_codigo" Then
                    'Verifica como debe ser la columna cod_codigo en la tabla de codigos
                    If Arreglo(2) = "NUMERO" Then
                        'Verificar que corresponda a numeros
                        If IsNumeric(Valor) Then
                            Dim foundRows() As DataRow
                            ' In NUMERO mode the value is matched after CLng, so leading zeros do
                            ' not matter: 007 is searched as 7 but stored as 007. A CONFIRMA entry
                            ' with only two parts throws on Arreglo(2), and the caller logs it.
                            foundRows = DsConfirma.Tables("codigos").Select("cod_codigo='" & CLng(Valor) & "'")

                            If foundRows.Length > 0 Then
                                Fila.Item(Campo) = Valor
                            Else
                                MensajeError = "El valor '" & Valor & "' no es v&aacute;lido para el campo " & CampoLeible
                            End If
                        Else
                            MensajeError = "El valor '" & Valor & "' no es v&aacute;lido para el campo " & CampoLeible
                        End If


                    Else
                        Dim foundRows() As DataRow
                        ' Without NUMERO the match is on the exact text, with quotes doubled for
                        ' the filter.
                        foundRows = DsConfirma.Tables("codigos").Select("cod_codigo='" & Replace(Valor, "'", "''") & "'")

                        If foundRows.Length > 0 Then
                            Fila.Item(Campo) = Valor
                        Else
                            MensajeError = "El valor '" & Valor & "' no es v&aacute;lido para el campo " & CampoLeible
                        End If
                    End If
                Else
                    MensajeError = "El valor '" & Valor & "' no es v&aacute;lido para el campo " & CampoLeible
                End If


            Case Else
                Fila.Item(Campo) = Valor
        End Select


    End Sub

    ''' <summary>
    ''' Returns the destination product type and codes from the first row whose Campo column equals
    ''' ValorBuscar. Unlike ObtIdAndValor, it stops at the first match. MensajeError is cleared
    ''' first, so an empty message means success. On no match the three outputs are left untouched.
    ''' </summary>
    Public Sub ObtValorMatriz(ByRef Tabla As DataTable, ByVal Campo As String, ByVal ValorBuscar As String, ByRef TipoProducto As String, ByRef CodigoProducto As String, ByRef CodigoSubProducto As String, ByRef MensajeError As String)
        Dim foundRows() As DataRow
        foundRows = Tabla.Select(Campo & "='" & Replace(ValorBuscar, "'", "''") & "'")
        MensajeError = ""
        If foundRows.Length > 0 Then
            Dim drw As DataRow
            For Each drw In foundRows
                TipoProducto = drw.Item("srp_tipo_prod_dest")
                CodigoProducto = drw.Item("srp_cod_prod_dest")
                CodigoSubProducto = drw.Item("srp_cod_subprod_dest")
                Exit For
            Next
        Else
            MensajeError = "El valor '" & ValorBuscar & "' no es v&aacute;lido para el campo Tipo Producto"
        End If

    End Sub

    ''' <summary>
    ''' Returns the text OK when the value passes the named rule; otherwise it returns a message
    ''' that the callers store as the error.
    ''' </summary>
    Private Function AplicarValidacion(ByVal TipoValidacion As String, ByVal ValoraValidar As String) As String
        Select Case TipoValidacion
            Case "RUT"
                'si es true todo bien
                If ObjLib.ValidarRut(ValoraValidar) Then
                    Return "OK"
                Else
                    Return "Rut No Válido"
                End If
            Case "NUMERIC"
                ' IsNumeric follows VB numeric parsing, so it accepts signs and decimal
                ' separators, not only digits.
                If IsNumeric(ValoraValidar) Then
                    Return "OK"
                Else
                    Return "No es un valor numérico"
                End If

            Case "FECHA"
                If IsDate(ValoraValidar) Then
                    Dim fec As Date = CDate(ValoraValidar)
                    ' Dates must fall after 1990: 1990-12-31 fails and 1991-01-01 passes. IsDate
                    ' and CDate parse using the current culture.
                    If Year(fec) > 1990 Then
                        ' The function name serves as a scratch variable here before the final
                        ' Return.
                        AplicarValidacion = "OK"
                    Else
                        AplicarValidacion = "ERR"
                    End If
                Else
                    AplicarValidacion = "ERR"
                End If
                If AplicarValidacion = "OK" Then
                    Return "OK"
                Else
                    Return "El valor no es una fecha válida"
                End If

            ' An unrecognized rule name fails every value with the text ERROR.
            Case Else
                'Si no tiene validación debiera dar error de todas formas
                Return "ERROR"
        End Select
    End Function

End Class
