-- NegocioJalvizo (002) procedures, called through Coneccion.executeSPDatos with the one
-- parameter @StrXMLDatos (strxmldatos). The writers answer one row (iddb, mensaje, status):
-- status 0 done, 1 refused (the reason in mensaje; PublicarOrdenes then sends no details).

SET client_encoding = 'UTF8';

---------------------------------------------------------------------------------------------------
-- Clients
---------------------------------------------------------------------------------------------------

-- RegistrarClientes: <CLIENTE><CLT_RUT/><CLT_RAZON_SOCIAL/><COMPANIA/><EQUIVALENCIA/></CLIENTE>.
-- Registers the client of the company, or updates it; iddb is the client's id.
CREATE FUNCTION biztvscc_registrarclientes(strxmldatos text)
RETURNS TABLE (iddb integer, mensaje text, status integer)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    doc    xml;
    c      record;
    v_comp integer;
    v_id   integer;
    v_new  boolean;
BEGIN
    BEGIN
        doc := jz_doc(strxmldatos);
    EXCEPTION WHEN invalid_xml_document OR invalid_xml_content THEN
        RETURN QUERY SELECT 0, 'El XML del cliente no es válido'::text, 1;
        RETURN;
    END;
    SELECT * INTO c
      FROM XMLTABLE('/*' PASSING doc
                    COLUMNS clt_rut text PATH 'CLT_RUT',
                            clt_razon_social text PATH 'CLT_RAZON_SOCIAL',
                            compania text PATH 'COMPANIA',
                            equivalencia text PATH 'EQUIVALENCIA') x;
    v_comp := jz_int(c.compania);
    IF v_comp IS NULL THEN
        RETURN QUERY SELECT 0, 'COMPANIA no es un número'::text, 1;
        RETURN;
    ELSIF coalesce(btrim(c.clt_rut), '') = '' THEN
        RETURN QUERY SELECT 0, 'Falta CLT_RUT'::text, 1;
        RETURN;
    END IF;
    INSERT INTO cliente AS k (compania, clt_rut, clt_razon_social, equivalencia)
    VALUES (v_comp, btrim(c.clt_rut), coalesce(c.clt_razon_social, ''), coalesce(c.equivalencia, ''))
    ON CONFLICT (compania, clt_rut) DO UPDATE
        SET clt_razon_social = excluded.clt_razon_social, equivalencia = excluded.equivalencia
    RETURNING k.clt_id, (k.xmax = 0) INTO v_id, v_new;
    RETURN QUERY SELECT v_id,
                        CASE WHEN v_new THEN 'Cliente registrado' ELSE 'Cliente actualizado' END,
                        0;
END
$$;

---------------------------------------------------------------------------------------------------
-- Spots
---------------------------------------------------------------------------------------------------

-- PublicarTemas: <TEMA><TMA_ESTADO/><CLT_RUT/><CLT_RAZON_SOCIAL/><TMA_COD_AG_MEDIOS/><AGN_RUT/>
-- <TMA_DURACION/><TMA_GLOSA/><TMA_COOPERADO/><TMA_OBS/><TMA_CALIDAD/><TMA_FEC_DESDE/>
-- <TMA_RUBRO/><TMA_MARCA/><TMA_CAMPANA/><TMA_PRODUCTO/><COMPANIA/><CONTROL_ESTADO/>
-- <EQUIVALENCIA/><CODIGO_MATERIAL/></TEMA>. The spot waits to be coded in the state sent
-- ('1' when none); iddb is its IDTEMA.
CREATE FUNCTION biztvscc_registrartemas(strxmldatos text)
RETURNS TABLE (iddb integer, mensaje text, status integer)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    doc      xml;
    t        record;
    v_comp   integer;
    v_estado text;
    v_razon  text;
    v_id     integer;
BEGIN
    BEGIN
        doc := jz_doc(strxmldatos);
    EXCEPTION WHEN invalid_xml_document OR invalid_xml_content THEN
        RETURN QUERY SELECT 0, 'El XML del tema no es válido'::text, 1;
        RETURN;
    END;
    SELECT * INTO t
      FROM XMLTABLE('/*' PASSING doc
                    COLUMNS tma_estado text PATH 'TMA_ESTADO',
                            clt_rut text PATH 'CLT_RUT',
                            clt_razon_social text PATH 'CLT_RAZON_SOCIAL',
                            tma_cod_ag_medios text PATH 'TMA_COD_AG_MEDIOS',
                            agn_rut text PATH 'AGN_RUT',
                            tma_duracion text PATH 'TMA_DURACION',
                            tma_glosa text PATH 'TMA_GLOSA',
                            tma_cooperado text PATH 'TMA_COOPERADO',
                            tma_obs text PATH 'TMA_OBS',
                            tma_calidad text PATH 'TMA_CALIDAD',
                            tma_fec_desde text PATH 'TMA_FEC_DESDE',
                            tma_rubro text PATH 'TMA_RUBRO',
                            tma_marca text PATH 'TMA_MARCA',
                            tma_campana text PATH 'TMA_CAMPANA',
                            tma_producto text PATH 'TMA_PRODUCTO',
                            compania text PATH 'COMPANIA',
                            control_estado text PATH 'CONTROL_ESTADO',
                            equivalencia text PATH 'EQUIVALENCIA',
                            codigo_material text PATH 'CODIGO_MATERIAL') x;
    v_comp := jz_int(t.compania);
    v_estado := coalesce(nullif(btrim(t.tma_estado), ''), '1');
    IF v_comp IS NULL THEN
        RETURN QUERY SELECT 0, 'COMPANIA no es un número'::text, 1;
        RETURN;
    ELSIF jz_tema_final(v_estado) THEN
        RETURN QUERY SELECT 0, format('TMA_ESTADO %s no es un estado pendiente', v_estado), 1;
        RETURN;
    ELSIF (nullif(btrim(t.tma_duracion), '') IS NOT NULL AND jz_int(t.tma_duracion) IS NULL)
       OR (nullif(btrim(t.tma_cooperado), '') IS NOT NULL AND jz_int(t.tma_cooperado) IS NULL) THEN
        RETURN QUERY SELECT 0, 'TMA_DURACION y TMA_COOPERADO deben ser números'::text, 1;
        RETURN;
    END IF;
    v_razon := coalesce(nullif(t.clt_razon_social, ''),
                        (SELECT k.clt_razon_social FROM cliente k
                         WHERE k.compania = v_comp AND k.clt_rut = t.clt_rut), '');
    INSERT INTO tema AS s (compania, tma_estado, clt_rut, clt_razon_social, tma_cod_ag_medios,
                           agn_rut, tma_duracion, tma_glosa, tma_cooperado, tma_obs, tma_calidad,
                           tma_fec_desde, tma_rubro, tma_marca, tma_campana, tma_producto,
                           control_estado, equivalencia, codigo_material)
    VALUES (v_comp, v_estado, coalesce(t.clt_rut, ''), v_razon, coalesce(t.tma_cod_ag_medios, ''),
            coalesce(t.agn_rut, ''), jz_int(t.tma_duracion), coalesce(t.tma_glosa, ''),
            jz_int(t.tma_cooperado), coalesce(t.tma_obs, ''), coalesce(t.tma_calidad, ''),
            coalesce(t.tma_fec_desde, ''), coalesce(t.tma_rubro, ''), coalesce(t.tma_marca, ''),
            coalesce(t.tma_campana, ''), coalesce(t.tma_producto, ''),
            coalesce(t.control_estado, ''), coalesce(t.equivalencia, ''),
            coalesce(t.codigo_material, ''))
    RETURNING s.idtema INTO v_id;
    RETURN QUERY SELECT v_id, 'Tema registrado'::text, 0;
END
$$;

-- ConsultarEstadoTemas: <CONSULTA><IDCOMPANIA/></CONSULTA>. The company's spots already coded
-- (state 2, codmegatime the code) or rejected (state 5, codmegatime '0', the stored reason and
-- its date) and not yet acknowledged.
CREATE FUNCTION biztvscc_consultarestadotemas(strxmldatos text)
RETURNS TABLE (idtema integer, codmegatime text, equivalencia text, motivo_rechazo text,
               fecha_rechazo timestamp)
LANGUAGE sql STABLE AS $$
    SELECT t.idtema, t.tma_cod_megatime, t.equivalencia,
           CASE WHEN t.tma_estado = '5' THEN t.tma_motivo_rechazo ELSE '' END,
           CASE WHEN t.tma_estado = '5' THEN t.tma_fec_rechazo END
    FROM tema t
    WHERE t.compania = (SELECT jz_int(x.idcompania)
                        FROM XMLTABLE('/*' PASSING jz_doc($1)
                                      COLUMNS idcompania text PATH 'IDCOMPANIA') x)
      AND jz_tema_final(t.tma_estado)
      AND NOT t.notificado
    ORDER BY t.idtema
$$;

-- CambiarEstadoTemas: <TEMA><IDTEMA/></TEMA>. The spot's state is acknowledged.
CREATE FUNCTION biztvscc_cambiarestadotemas(strxmldatos text)
RETURNS TABLE (iddb integer, mensaje text, status integer)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    v_id integer;
BEGIN
    BEGIN
        SELECT jz_int(x.idtema) INTO v_id
          FROM XMLTABLE('/*' PASSING jz_doc(strxmldatos) COLUMNS idtema text PATH 'IDTEMA') x;
    EXCEPTION WHEN invalid_xml_document OR invalid_xml_content THEN
        RETURN QUERY SELECT 0, 'El XML no es válido'::text, 1;
        RETURN;
    END;
    UPDATE tema t SET notificado = true WHERE t.idtema = v_id;
    IF FOUND THEN
        RETURN QUERY SELECT v_id, 'Estado del tema recibido'::text, 0;
    ELSE
        RETURN QUERY SELECT coalesce(v_id, 0), 'No existe el tema'::text, 1;
    END IF;
END
$$;

---------------------------------------------------------------------------------------------------
-- Orders
---------------------------------------------------------------------------------------------------

-- PublicarOrdenes: <ORDEN><AGNID/><ORD_ESTADO/><ORD_NRO/><CLT_RUT/><AGNM_RUT/><ORD_AGNM_USR/>
-- <ORD_AGNM_RESP/><AGNC_RUT/><ORD_FEC/><ORD_CLIENTE/><ORD_MEDIO/><ORD_CANAL/><ORD_EJEC_CANAL/>
-- <ORD_PARR_ZONA/><ORD_SOPORTE/><ORD_OBSERVACIONES/><ORD_CONTRATO/><ORD_PERIODO/>
-- <ORD_PRESUPUESTO/><ORD_PRODUCTO/><ORD_CAMPANA/><ORD_TIPO_PUBLICIDAD/><ORD_GRUPO_OBJETIVO/>
-- <COMPANIA/><CONTROL_ESTADO/><ORD_NRO_AR/><MOTIVO_AR/><EXPLICACION/><CANTIDAD_DETALLE/>
-- </ORDEN>. The order waits to be sent in the state given ('1' when none), once its
-- CANTIDAD_DETALLE lines have arrived; iddb is its ORDID.
CREATE FUNCTION biztvscc_publicarordenes(strxmldatos text)
RETURNS TABLE (iddb integer, mensaje text, status integer)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    doc      xml;
    o        record;
    v_comp   integer;
    v_estado text;
    v_razon  text;
    v_id     integer;
BEGIN
    BEGIN
        doc := jz_doc(strxmldatos);
    EXCEPTION WHEN invalid_xml_document OR invalid_xml_content THEN
        RETURN QUERY SELECT 0, 'El XML de la orden no es válido'::text, 1;
        RETURN;
    END;
    SELECT * INTO o
      FROM XMLTABLE('/*' PASSING doc
                    COLUMNS agnid text PATH 'AGNID',
                            ord_estado text PATH 'ORD_ESTADO',
                            ord_nro text PATH 'ORD_NRO',
                            clt_rut text PATH 'CLT_RUT',
                            agnm_rut text PATH 'AGNM_RUT',
                            ord_agnm_usr text PATH 'ORD_AGNM_USR',
                            ord_agnm_resp text PATH 'ORD_AGNM_RESP',
                            agnc_rut text PATH 'AGNC_RUT',
                            ord_fec text PATH 'ORD_FEC',
                            ord_cliente text PATH 'ORD_CLIENTE',
                            ord_medio text PATH 'ORD_MEDIO',
                            ord_canal text PATH 'ORD_CANAL',
                            ord_ejec_canal text PATH 'ORD_EJEC_CANAL',
                            ord_parr_zona text PATH 'ORD_PARR_ZONA',
                            ord_soporte text PATH 'ORD_SOPORTE',
                            ord_observaciones text PATH 'ORD_OBSERVACIONES',
                            ord_contrato text PATH 'ORD_CONTRATO',
                            ord_periodo text PATH 'ORD_PERIODO',
                            ord_presupuesto text PATH 'ORD_PRESUPUESTO',
                            ord_producto text PATH 'ORD_PRODUCTO',
                            ord_campana text PATH 'ORD_CAMPANA',
                            ord_tipo_publicidad text PATH 'ORD_TIPO_PUBLICIDAD',
                            ord_grupo_objetivo text PATH 'ORD_GRUPO_OBJETIVO',
                            compania text PATH 'COMPANIA',
                            control_estado text PATH 'CONTROL_ESTADO',
                            ord_nro_ar text PATH 'ORD_NRO_AR',
                            motivo_ar text PATH 'MOTIVO_AR',
                            explicacion text PATH 'EXPLICACION',
                            cantidad_detalle text PATH 'CANTIDAD_DETALLE') x;
    v_comp := jz_int(o.compania);
    v_estado := coalesce(nullif(btrim(o.ord_estado), ''), '1');
    IF v_comp IS NULL THEN
        RETURN QUERY SELECT 0, 'COMPANIA no es un número'::text, 1;
        RETURN;
    ELSIF coalesce(btrim(o.ord_nro), '') = '' THEN
        RETURN QUERY SELECT 0, 'Falta ORD_NRO'::text, 1;
        RETURN;
    ELSIF jz_orden_final(v_estado) THEN
        RETURN QUERY SELECT 0, format('ORD_ESTADO %s no es un estado pendiente', v_estado), 1;
        RETURN;
    ELSIF (nullif(btrim(o.agnid), '') IS NOT NULL AND jz_bigint(o.agnid) IS NULL)
       OR (nullif(btrim(o.ord_tipo_publicidad), '') IS NOT NULL
           AND jz_int(o.ord_tipo_publicidad) IS NULL)
       OR (nullif(btrim(o.cantidad_detalle), '') IS NOT NULL
           AND jz_int(o.cantidad_detalle) IS NULL) THEN
        RETURN QUERY SELECT 0, 'AGNID, ORD_TIPO_PUBLICIDAD y CANTIDAD_DETALLE deben ser números'::text, 1;
        RETURN;
    END IF;
    v_razon := coalesce(nullif(o.ord_cliente, ''),
                        (SELECT k.clt_razon_social FROM cliente k
                         WHERE k.compania = v_comp AND k.clt_rut = o.clt_rut), '');
    INSERT INTO orden AS r (compania, agnid, ord_estado, ord_nro, clt_rut, agnm_rut, ord_agnm_usr,
                            ord_agnm_resp, agnc_rut, ord_fec, ord_cliente, ord_medio, ord_canal,
                            ord_ejec_canal, ord_parr_zona, ord_soporte, ord_observaciones,
                            ord_contrato, ord_periodo, ord_presupuesto, ord_producto, ord_campana,
                            ord_tipo_publicidad, ord_grupo_objetivo, control_estado, ord_nro_ar,
                            motivo_ar, explicacion, cantidad_detalle)
    VALUES (v_comp, jz_bigint(o.agnid), v_estado, btrim(o.ord_nro), coalesce(o.clt_rut, ''),
            coalesce(o.agnm_rut, ''), coalesce(o.ord_agnm_usr, ''), coalesce(o.ord_agnm_resp, ''),
            coalesce(o.agnc_rut, ''), coalesce(o.ord_fec, ''), v_razon, coalesce(o.ord_medio, ''),
            coalesce(o.ord_canal, ''), coalesce(o.ord_ejec_canal, ''),
            coalesce(o.ord_parr_zona, ''), coalesce(o.ord_soporte, ''),
            coalesce(o.ord_observaciones, ''), coalesce(o.ord_contrato, ''),
            coalesce(o.ord_periodo, ''), coalesce(o.ord_presupuesto, ''),
            coalesce(o.ord_producto, ''), coalesce(o.ord_campana, ''),
            jz_int(o.ord_tipo_publicidad), coalesce(o.ord_grupo_objetivo, ''),
            coalesce(o.control_estado, ''), coalesce(o.ord_nro_ar, ''), coalesce(o.motivo_ar, ''),
            coalesce(o.explicacion, ''), jz_int(o.cantidad_detalle))
    RETURNING r.ordid INTO v_id;
    RETURN QUERY SELECT v_id, 'Orden registrada'::text, 0;
END
$$;

-- PublicarDetalleOrdenes: <DETALLE><ORDID/><TMA_COD_MEGATIME/><PRG_CODMEGATIME/><DET_ORDIDAGM/>
-- <DET_ORD_FEC>2024/3/5</DET_ORD_FEC><DET_ORD_HORARIO>21:30:0</DET_ORD_HORARIO><DET_ORD_TARIFA/>
-- <DET_ORD_VALOR/><DET_ORD_UBICACION/><DET_PARRID_CANAL/></DETALLE>. A line that cannot be
-- stored raises an error (the caller's SOAP fault); iddb is the line's DET_ORDID.
CREATE FUNCTION biztvscc_publicardetalleordenes(strxmldatos text)
RETURNS TABLE (iddb integer, mensaje text, status integer)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    d      record;
    v_ord  integer;
    v_fec  date;
    v_hora time;
    v_id   integer;
BEGIN
    SELECT * INTO d
      FROM XMLTABLE('/*' PASSING jz_doc(strxmldatos)
                    COLUMNS ordid text PATH 'ORDID',
                            tma_cod_megatime text PATH 'TMA_COD_MEGATIME',
                            prg_codmegatime text PATH 'PRG_CODMEGATIME',
                            det_ordidagm text PATH 'DET_ORDIDAGM',
                            det_ord_fec text PATH 'DET_ORD_FEC',
                            det_ord_horario text PATH 'DET_ORD_HORARIO',
                            det_ord_tarifa text PATH 'DET_ORD_TARIFA',
                            det_ord_valor text PATH 'DET_ORD_VALOR',
                            det_ord_ubicacion text PATH 'DET_ORD_UBICACION',
                            det_parrid_canal text PATH 'DET_PARRID_CANAL') x;
    v_ord := jz_int(d.ordid);
    v_fec := jz_fecha(d.det_ord_fec);
    v_hora := jz_hora(d.det_ord_horario);
    IF v_ord IS NULL OR NOT EXISTS (SELECT 1 FROM orden r WHERE r.ordid = v_ord) THEN
        RAISE EXCEPTION 'biztvscc_publicarDetalleOrdenes: no existe la orden %', coalesce(d.ordid, '');
    ELSIF v_fec IS NULL OR v_hora IS NULL THEN
        RAISE EXCEPTION 'biztvscc_publicarDetalleOrdenes: fecha u hora inválida (%, %)',
            coalesce(d.det_ord_fec, ''), coalesce(d.det_ord_horario, '');
    ELSIF (nullif(btrim(d.det_ord_valor), '') IS NOT NULL AND jz_bigint(d.det_ord_valor) IS NULL)
       OR (nullif(btrim(d.det_ord_ubicacion), '') IS NOT NULL
           AND jz_bigint(d.det_ord_ubicacion) IS NULL) THEN
        RAISE EXCEPTION 'biztvscc_publicarDetalleOrdenes: DET_ORD_VALOR y DET_ORD_UBICACION deben ser números';
    END IF;
    INSERT INTO detalle_orden AS l (ordid, tma_cod_megatime, prg_codmegatime, det_ordidagm,
                                    det_ord_fec, det_ord_horario, det_ord_tarifa, det_ord_valor,
                                    det_ord_ubicacion, det_parrid_canal)
    VALUES (v_ord, btrim(coalesce(d.tma_cod_megatime, '')), btrim(coalesce(d.prg_codmegatime, '')),
            coalesce(d.det_ordidagm, ''), v_fec, v_hora, coalesce(d.det_ord_tarifa, ''),
            jz_bigint(d.det_ord_valor), jz_bigint(d.det_ord_ubicacion),
            coalesce(d.det_parrid_canal, ''))
    RETURNING l.det_ordid INTO v_id;
    RETURN QUERY SELECT v_id, 'Detalle registrado'::text, 0;
END
$$;

-- ConsultarEstadoOrdenes: <CONSULTA><IDCOMPANIA/></CONSULTA>. The company's orders whose state
-- the Windows service (or a channel) wrote and that it has not acknowledged, with the rss
-- configuration of the state (GetMotivo builds the explanation from it) and the date of the
-- state as fecha.
CREATE FUNCTION biztvscc_consultarestadoordenes(strxmldatos text)
RETURNS TABLE (iddb integer, orden text, estado text, compania integer, fecha timestamp,
               ord_cliente text, ord_soporte text, rss_tipo integer, rss_encabezado text,
               rss_pie text, rss_accion text)
LANGUAGE sql STABLE AS $$
    SELECT o.ordid, o.ord_nro, o.ord_estado, o.compania, o.fecha_estado, o.ord_cliente,
           o.ord_soporte, coalesce(r.rss_tipo, 0), coalesce(r.rss_encabezado, ''),
           coalesce(r.rss_pie, ''), coalesce(r.rss_accion, '')
    FROM orden o
    LEFT JOIN rss_estado r ON r.ord_estado = o.ord_estado
    WHERE o.compania = (SELECT jz_int(x.idcompania)
                        FROM XMLTABLE('/*' PASSING jz_doc($1)
                                      COLUMNS idcompania text PATH 'IDCOMPANIA') x)
      AND o.fecha_estado IS NOT NULL
      AND NOT o.notificado
    ORDER BY o.ordid
$$;

-- CambiarEstadoOrden: <ORDEN><COMPANIA/><IDORDEN/></ORDEN>, IDORDEN the order number sent by
-- the client (or, when no order has that number, its ORDID). The state is acknowledged.
CREATE FUNCTION biztvscc_cambiarestadoorden(strxmldatos text)
RETURNS TABLE (iddb integer, mensaje text, status integer)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    v_comp  integer;
    v_orden text;
    v_id    integer;
BEGIN
    BEGIN
        SELECT jz_int(x.compania), btrim(x.idorden) INTO v_comp, v_orden
          FROM XMLTABLE('/*' PASSING jz_doc(strxmldatos)
                        COLUMNS compania text PATH 'COMPANIA',
                                idorden text PATH 'IDORDEN') x;
    EXCEPTION WHEN invalid_xml_document OR invalid_xml_content THEN
        RETURN QUERY SELECT 0, 'El XML no es válido'::text, 1;
        RETURN;
    END;
    WITH hechas AS (
        UPDATE orden o SET notificado = true
         WHERE o.compania = v_comp AND o.ord_nro = v_orden
        RETURNING o.ordid)
    SELECT max(h.ordid) INTO v_id FROM hechas h;
    IF v_id IS NULL THEN
        WITH hechas AS (
            UPDATE orden o SET notificado = true
             WHERE o.compania = v_comp AND o.ordid = jz_int(v_orden)
            RETURNING o.ordid)
        SELECT max(h.ordid) INTO v_id FROM hechas h;
    END IF;
    IF v_id IS NULL THEN
        RETURN QUERY SELECT 0, format('No existe la orden %s', coalesce(v_orden, '')), 1;
    ELSE
        RETURN QUERY SELECT v_id, 'Estado de la orden recibido'::text, 0;
    END IF;
END
$$;

---------------------------------------------------------------------------------------------------
-- Programmes and grids
---------------------------------------------------------------------------------------------------

-- ConsultaProgramas: <parametros><compania/></parametros>. The company's programmes.
CREATE FUNCTION sp_buscaprogramas(strxmldatos text)
RETURNS TABLE (prg_codmegatime text, prg_genero text, prg_subgenero text, prg_padre text,
               prg_idcanal text, canal text, prg_nombre text, prg_fondo text, prg_titulo text,
               prg_comentarios text, prg_logo text)
LANGUAGE sql STABLE AS $$
    SELECT p.prg_codmegatime, p.prg_genero, p.prg_subgenero, p.prg_padre, p.prg_idcanal, p.canal,
           p.prg_nombre, p.prg_fondo, p.prg_titulo, p.prg_comentarios, p.prg_logo
    FROM programa p
    WHERE p.compania = (SELECT jz_int(x.compania)
                        FROM XMLTABLE('/*' PASSING jz_doc($1)
                                      COLUMNS compania text PATH 'compania') x)
    ORDER BY p.canal, p.prg_nombre, p.prg_codmegatime
$$;

-- ConsultarEstadoParrillas: <CONSULTA><IDCOMPANIA/></CONSULTA>. Four result sets over the
-- company's grids not yet acknowledged: (0) the grids, (1) their lines, (2) each line's
-- programme, (3) each line's classifications. Dates are also given as text: dd/mm/yyyy, hh24:mi.
CREATE FUNCTION biztvscc_consultarestadoparrillas(strxmldatos text)
RETURNS SETOF refcursor
LANGUAGE plpgsql AS $$
DECLARE
    v_comp integer;
    c0     refcursor;
    c1     refcursor;
    c2     refcursor;
    c3     refcursor;
BEGIN
    SELECT jz_int(x.idcompania) INTO v_comp
      FROM XMLTABLE('/*' PASSING jz_doc(strxmldatos) COLUMNS idcompania text PATH 'IDCOMPANIA') x;

    OPEN c0 FOR
        SELECT p.parrid, p.parr_estado, p.parrid_canal, p.parrid::text AS parrid_agm,
               p.parr_canal, p.parr_zona, p.parr_periodo, p.parr_fec_desde, p.parr_fec_hasta,
               to_char(p.parr_fec_desde, 'DD/MM/YYYY') AS strparr_fec_desde,
               to_char(p.parr_fec_hasta, 'DD/MM/YYYY') AS strparr_fec_hasta,
               p.parr_comentarios, p.parr_contactos
        FROM parrilla p
        WHERE p.compania = v_comp AND NOT p.notificado
        ORDER BY p.parrid;
    RETURN NEXT c0;

    OPEN c1 FOR
        SELECT d.det_parrid, d.parrid, d.prg_codmegatime, d.det_parrid_canal,
               d.det_parrid::text AS det_parrid_agm, d.det_parr_fec, d.det_parr_hora_ini,
               d.det_parr_hora_fin,
               to_char(d.det_parr_fec, 'DD/MM/YYYY') AS strdet_parr_fec,
               to_char(d.det_parr_hora_ini, 'HH24:MI') AS strdet_parr_hora_ini,
               to_char(d.det_parr_hora_fin, 'HH24:MI') AS strdet_parr_hora_fin,
               d.det_parr_bloque_horario, d.det_parr_dia_semana
        FROM det_parrilla d
        JOIN parrilla p ON p.parrid = d.parrid
        WHERE p.compania = v_comp AND NOT p.notificado
        ORDER BY d.parrid, d.det_parr_fec, d.det_parr_hora_ini, d.det_parrid;
    RETURN NEXT c1;

    OPEN c2 FOR
        SELECT d.det_parrid, g.prg_codmegatime, g.prg_genero, g.prg_subgenero, g.prg_padre,
               g.prg_idcanal, g.canal, g.prg_nombre, g.prg_fondo, g.prg_titulo, g.prg_comentarios,
               g.prg_logo
        FROM det_parrilla d
        JOIN parrilla p ON p.parrid = d.parrid
        JOIN programa g ON g.prg_codmegatime = d.prg_codmegatime
        WHERE p.compania = v_comp AND NOT p.notificado
        ORDER BY d.det_parrid;
    RETURN NEXT c2;

    OPEN c3 FOR
        SELECT c.cla_id, c.det_parrid, c.cla_tarifa, c.cla_valor_base, c.cla_id_canal,
               d.det_parrid_canal, c.cla_canal
        FROM clasificacion c
        JOIN det_parrilla d ON d.det_parrid = c.det_parrid
        JOIN parrilla p ON p.parrid = d.parrid
        WHERE p.compania = v_comp AND NOT p.notificado
        ORDER BY c.det_parrid, c.cla_id;
    RETURN NEXT c3;
END
$$;

-- CambiarEstadoParrilla: <TEMA><COMPANIA/><PARRID/></TEMA> (root TEMA as the code sends it).
-- The grid is acknowledged.
CREATE FUNCTION biztvscc_cambiarestadoparrillas(strxmldatos text)
RETURNS TABLE (iddb integer, mensaje text, status integer)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    v_comp integer;
    v_id   integer;
BEGIN
    BEGIN
        SELECT jz_int(x.compania), jz_int(x.parrid) INTO v_comp, v_id
          FROM XMLTABLE('/*' PASSING jz_doc(strxmldatos)
                        COLUMNS compania text PATH 'COMPANIA',
                                parrid text PATH 'PARRID') x;
    EXCEPTION WHEN invalid_xml_document OR invalid_xml_content THEN
        RETURN QUERY SELECT 0, 'El XML no es válido'::text, 1;
        RETURN;
    END;
    UPDATE parrilla p SET notificado = true WHERE p.parrid = v_id AND p.compania = v_comp;
    IF FOUND THEN
        RETURN QUERY SELECT v_id, 'Estado de la parrilla recibido'::text, 0;
    ELSE
        RETURN QUERY SELECT coalesce(v_id, 0), 'No existe la parrilla para la compañía'::text, 1;
    END IF;
END
$$;
