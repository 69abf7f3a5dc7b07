-- SymeLio (011) procedures: SWInitiative's LISTAR_*/ACTUALIZA_* (called by the Windows service,
-- 010) and the channels' DESPACHAR_*/ACTUALIZAR_ORDENES_PUBLICIDAD. Each takes the one
-- parameter @StrXMLDatos (strxmldatos) and reads its values from that XML.

SET client_encoding = 'UTF8';

---------------------------------------------------------------------------------------------------
-- Spots
---------------------------------------------------------------------------------------------------

-- LISTAR_AVISOS: the spots still waiting to be coded. The argument is ignored: the Windows
-- service sends whatever its shared Parametros still holds from the previous run.
CREATE FUNCTION spserv_listartemas(strxmldatos text)
RETURNS TABLE (
    clt_rut text, clt_razon_social text, agnm_rut text, tma_cod_ag_medios text,
    cod_agenmedio text, nom_agenmedio text, tma_cod_ag_creativa text, nom_agencreativa text,
    tma_duracion integer, tma_glosa text, tma_cooperado integer, tma_obs text, tma_calidad text,
    tma_fec_desde text, tma_rubro text, tma_marca text, tma_campana text, tma_producto text,
    idtema integer)
LANGUAGE sql STABLE AS $$
    SELECT t.clt_rut, t.clt_razon_social, t.agn_rut, t.tma_cod_ag_medios,
           ''::text, ''::text, ''::text, ''::text,           -- agency codes/names: never published
           t.tma_duracion, t.tma_glosa, t.tma_cooperado, t.tma_obs, t.tma_calidad,
           t.tma_fec_desde, t.tma_rubro, t.tma_marca, t.tma_campana, t.tma_producto,
           t.idtema
    FROM tema t
    WHERE NOT jz_tema_final(t.tma_estado)
    ORDER BY t.idtema
$$;

-- ACTUALIZA_AVISOS: <parametros><COD_MEGATIME/><ESTADO/><IDTEMA/></parametros>
-- (state 2 with the code given, or 5 with code 0).
CREATE FUNCTION spserv_actualizaestadotemas(strxmldatos text)
RETURNS TABLE (idtema integer, tma_estado text, tma_cod_megatime text)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    v_id     integer;
    v_estado text;
    v_codigo text;
BEGIN
    SELECT jz_int(x.idtema), nullif(btrim(x.estado), ''), coalesce(x.cod_megatime, '')
      INTO v_id, v_estado, v_codigo
      FROM XMLTABLE('/*' PASSING jz_doc(strxmldatos)
                    COLUMNS idtema text PATH 'IDTEMA',
                            estado text PATH 'ESTADO',
                            cod_megatime text PATH 'COD_MEGATIME') x;
    IF v_id IS NULL OR v_estado IS NULL THEN
        RAISE EXCEPTION 'SpServ_ActualizaEstadoTemas: IDTEMA y ESTADO son obligatorios';
    END IF;
    RETURN QUERY
        UPDATE tema t
           SET tma_estado = v_estado,
               tma_cod_megatime = v_codigo,
               fecha_estado = now(),
               tma_fec_rechazo = CASE WHEN v_estado = '5' THEN now() END,
               notificado = false
         WHERE t.idtema = v_id
        RETURNING t.idtema, t.tma_estado, t.tma_cod_megatime;
END
$$;

-- ACTUALIZA_RECHAZO_TEMA: <parametros><tmaID/><MOTIVO/></parametros>, MOTIVO the
-- <rechazo><Tema>...</Tema></rechazo> text, stored as it comes.
CREATE FUNCTION spserv_actualizarechazotemas(strxmldatos text)
RETURNS TABLE (idtema integer, tma_fec_rechazo timestamp)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    v_id     integer;
    v_motivo text;
BEGIN
    SELECT jz_int(x.tmaid), coalesce(x.motivo, '')
      INTO v_id, v_motivo
      FROM XMLTABLE('/*' PASSING jz_doc(strxmldatos)
                    COLUMNS tmaid text PATH 'tmaID',
                            motivo text PATH 'MOTIVO') x;
    IF v_id IS NULL THEN
        RAISE EXCEPTION 'SpServ_ActualizaRechazoTemas: tmaID es obligatorio';
    END IF;
    RETURN QUERY
        UPDATE tema t
           SET tma_motivo_rechazo = v_motivo,
               tma_fec_rechazo = coalesce(t.tma_fec_rechazo, now())
         WHERE t.idtema = v_id
        RETURNING t.idtema, t.tma_fec_rechazo;
END
$$;

---------------------------------------------------------------------------------------------------
-- Orders
---------------------------------------------------------------------------------------------------

-- LISTAR_ORDENES: the orders still waiting to be sent, once all the detail lines the client
-- announced (CANTIDAD_DETALLE) have arrived. The argument is ignored (<parametros />).
CREATE FUNCTION spserv_listarordenespublicidad(strxmldatos text)
RETURNS TABLE (
    ord_nro text, ord_fec text, anulareemplaza text, motivoanula text, agnm_rut text,
    ord_agnm_nombre text, ord_agnm_usr text, agnc_rut text, agn_nombre text, clt_rut text,
    clt_razon_social text, ord_medio text, ord_canal text, ord_ejec_canal text, ord_soporte text,
    ord_observaciones text, ord_contrato text, ord_periodo text, ord_presupuesto text,
    ord_producto text, ord_campana text, ord_tipo_publicidad integer, ord_parr_zona text,
    cantidad_detalle integer, ord_grupo_objetivo text, ordid integer)
LANGUAGE sql STABLE AS $$
    SELECT o.ord_nro, o.ord_fec, o.ord_nro_ar, o.motivo_ar, o.agnm_rut,
           ''::text,                                          -- agency names: never published
           o.ord_agnm_usr, o.agnc_rut,
           ''::text,
           o.clt_rut, o.ord_cliente, o.ord_medio, o.ord_canal, o.ord_ejec_canal, o.ord_soporte,
           o.ord_observaciones, o.ord_contrato, o.ord_periodo, o.ord_presupuesto,
           o.ord_producto, o.ord_campana, o.ord_tipo_publicidad, o.ord_parr_zona,
           n.lineas, o.ord_grupo_objetivo, o.ordid
    FROM orden o
    CROSS JOIN LATERAL (SELECT count(*)::integer AS lineas
                        FROM detalle_orden d WHERE d.ordid = o.ordid) n
    WHERE NOT jz_orden_final(o.ord_estado)
      AND n.lineas >= coalesce(o.cantidad_detalle, 0)
    ORDER BY o.ordid
$$;

-- LISTAR_DETALLEORDENES: <parametros><ORDID/></parametros>. First result set: the order's
-- detail lines with their spots. When a line cannot be sent (its spot has no code yet), or the
-- order does not exist, a second result set (cod_error, gls_error) follows: the Windows service
-- then takes the last code without '-' as the order's state (21 / 24) and the messages as the
-- reasons.
CREATE FUNCTION spserv_listardetalleordenes(strxmldatos text)
RETURNS SETOF refcursor
LANGUAGE plpgsql AS $$
DECLARE
    v_id    integer;
    lineas  refcursor;
    errores refcursor;
BEGIN
    SELECT jz_int(x.ordid) INTO v_id
      FROM XMLTABLE('/*' PASSING jz_doc(strxmldatos) COLUMNS ordid text PATH 'ORDID') x;

    OPEN lineas FOR
        SELECT d.det_ordid, d.tma_cod_megatime, t.tma_glosa, t.tma_duracion, t.tma_cooperado,
               t.tma_calidad, d.prg_codmegatime,
               to_char(d.det_ord_fec, 'YYYY-MM-DD') AS det_ord_fec,
               to_char(d.det_ord_horario, 'HH24:MI:SS') AS det_ord_horario,
               d.det_ord_tarifa, d.det_ord_valor, d.det_ord_ubicacion, d.det_parrid_canal,
               t.codigo_material AS tma_cod_material_interno
        FROM detalle_orden d
        JOIN orden o ON o.ordid = d.ordid
        LEFT JOIN LATERAL (
            SELECT s.tma_glosa, s.tma_duracion, s.tma_cooperado, s.tma_calidad, s.codigo_material
            FROM tema s
            WHERE s.tma_estado = '2' AND s.tma_cod_megatime = d.tma_cod_megatime
              AND d.tma_cod_megatime <> ''
            ORDER BY (s.compania = o.compania) DESC, s.idtema DESC
            LIMIT 1) t ON true
        WHERE d.ordid = v_id
        ORDER BY d.det_ordid;
    RETURN NEXT lineas;

    IF v_id IS NULL OR NOT EXISTS (SELECT 1 FROM orden o WHERE o.ordid = v_id) THEN
        OPEN errores FOR
            SELECT -24 AS cod_error,
                   format('La orden %s no existe', coalesce(v_id::text, '(sin ORDID)')) AS gls_error;
        RETURN NEXT errores;
    ELSIF EXISTS (
            SELECT 1 FROM detalle_orden d
            WHERE d.ordid = v_id
              AND NOT EXISTS (SELECT 1 FROM tema s
                              WHERE s.tma_estado = '2' AND d.tma_cod_megatime <> ''
                                AND s.tma_cod_megatime = d.tma_cod_megatime)) THEN
        OPEN errores FOR
            SELECT -21 AS cod_error,
                   CASE WHEN d.tma_cod_megatime = ''
                        THEN format('Detalle %s: no indica el código del tema', d.det_ordid)
                        ELSE format('Detalle %s: el tema %s no está codificado',
                                    d.det_ordid, d.tma_cod_megatime)
                   END AS gls_error
            FROM detalle_orden d
            WHERE d.ordid = v_id
              AND NOT EXISTS (SELECT 1 FROM tema s
                              WHERE s.tma_estado = '2' AND d.tma_cod_megatime <> ''
                                AND s.tma_cod_megatime = d.tma_cod_megatime)
            ORDER BY d.det_ordid;
        RETURN NEXT errores;
    END IF;
END
$$;

-- ACTUALIZA_ORDENES: <parametros><ORDID/><NORDEN/><CANAL/><ESTADO/></parametros>.
-- A new state is reported again to the company (002) and to the user (001).
CREATE FUNCTION spserv_actualizaestadoordenes(strxmldatos text)
RETURNS TABLE (ordid integer, ord_nro text, ord_estado text)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    v_id     integer;
    v_estado text;
BEGIN
    SELECT jz_int(x.ordid), nullif(btrim(x.estado), '')
      INTO v_id, v_estado
      FROM XMLTABLE('/*' PASSING jz_doc(strxmldatos)
                    COLUMNS ordid text PATH 'ORDID',
                            estado text PATH 'ESTADO') x;
    IF v_id IS NULL OR v_estado IS NULL THEN
        RAISE EXCEPTION 'SpServ_ActualizaEstadoOrdenes: ORDID y ESTADO son obligatorios';
    END IF;
    RETURN QUERY
        UPDATE orden o
           SET ord_estado = v_estado,
               fecha_estado = now(),
               ord_fec_rechazo = CASE WHEN v_estado <> '10' THEN now() END,
               notificado = false,
               notificado_usr = false
         WHERE o.ordid = v_id
        RETURNING o.ordid, o.ord_nro, o.ord_estado;
END
$$;

-- ACTUALIZA_RECHAZO: <parametros><ORDID/><MOTIVO/></parametros>; MOTIVO (the <rechazo>
-- document, or the agencies' whole answer) replaces the order's stored reason.
CREATE FUNCTION spserv_actualizarechazoordenes(strxmldatos text)
RETURNS TABLE (id integer, ordid integer, fecha_rechazo timestamp)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    v_id     integer;
    v_motivo text;
BEGIN
    SELECT jz_int(x.ordid), coalesce(x.motivo, '')
      INTO v_id, v_motivo
      FROM XMLTABLE('/*' PASSING jz_doc(strxmldatos)
                    COLUMNS ordid text PATH 'ORDID',
                            motivo text PATH 'MOTIVO') x;
    IF v_id IS NULL THEN
        RAISE EXCEPTION 'SpServ_ActualizaRechazoOrdenes: ORDID es obligatorio';
    END IF;
    DELETE FROM orden_rechazo r WHERE r.ordid = v_id;
    RETURN QUERY
        INSERT INTO orden_rechazo AS r (ordid, ord_motivo_rechazo)
        VALUES (v_id, v_motivo)
        RETURNING r.id, r.ordid, r.fecha_rechazo;
END
$$;

---------------------------------------------------------------------------------------------------
-- Channels (DESPACHAR_*, ACTUALIZAR_ORDENES_PUBLICIDAD): the XML comes from the channel, with
-- any root element and the element names of SymeLio's replies.
---------------------------------------------------------------------------------------------------

-- DESPACHAR_PARRILLA: a channel loads a programme grid for a company.
--   <PARRILLA>
--     <COMPANIA>1</COMPANIA> <PARRID_CANAL>G-1</PARRID_CANAL> [<PARR_ESTADO/>] [<PARR_CANAL/>]
--     [<PARR_ZONA/>] [<PARR_PERIODO/>] <PARR_FEC_DESDE>2024-03-01</PARR_FEC_DESDE>
--     <PARR_FEC_HASTA>2024-03-31</PARR_FEC_HASTA> [<PARR_COMENTARIOS/>] [<PARR_CONTACTOS/>]
--     <DETALLE>
--       <REGISTRODETALLE>
--         <DET_PARRID_CANAL>1001</DET_PARRID_CANAL>          (a whole number)
--         <PRG_CODMEGATIME>..</PRG_CODMEGATIME>              (from DESPACHAR_PROGRAMA)
--         <DET_PARR_FEC>2024-03-05</DET_PARR_FEC> <DET_PARR_HORA_INI>21:00</DET_PARR_HORA_INI>
--         <DET_PARR_HORA_FIN>22:00</DET_PARR_HORA_FIN>
--         [<DET_PARR_BLOQUE_HORARIO/>] [<DET_PARR_DIA_SEMANA/>]
--         <CLASIFICACION><CLA_ID_CANAL>1</CLA_ID_CANAL><CLA_TARIFA>A</CLA_TARIFA>
--           <CLA_VALOR_BASE>1500000</CLA_VALOR_BASE><CLA_CANAL>13</CLA_CANAL></CLASIFICACION>*
--       </REGISTRODETALLE>*
--     </DETALLE>
--   </PARRILLA>
-- Sending a grid again (same COMPANIA and PARRID_CANAL) replaces its lines.
-- Result sets: (1) one row parrid_canal, parrid_agm, deterror ('SI'/'NO'), errorid, glosa for
-- the grid; (2) one row detid, det_parrid_agm, deterror, iderror, glosa per line, in order.
-- A grid in error stores nothing; a line in error is left out.
CREATE FUNCTION spserv_despacharparrilla(strxmldatos text)
RETURNS SETOF refcursor
LANGUAGE plpgsql AS $$
DECLARE
    doc       xml;
    cab       record;
    lin       record;
    v_error   text;
    v_pc      text := '';
    v_comp    integer;
    v_desde   date;
    v_hasta   date;
    v_parrid  integer;
    v_detid   integer;
    v_fec     date;
    v_ini     time;
    v_fin     time;
    v_det     integer;
    a_detid   text[] := '{}';
    a_agm     text[] := '{}';
    a_iderror integer[] := '{}';
    a_glosa   text[] := '{}';
    grilla    refcursor;
    lineas    refcursor;
BEGIN
    BEGIN
        doc := jz_doc(strxmldatos);
    EXCEPTION WHEN invalid_xml_document OR invalid_xml_content THEN
        doc := NULL;
    END;

    IF doc IS NULL THEN
        v_error := 'El XML de la parrilla no es válido';
    ELSE
        SELECT * INTO cab
          FROM XMLTABLE('/*' PASSING doc
                        COLUMNS compania text PATH 'COMPANIA',
                                parrid_canal text PATH 'PARRID_CANAL',
                                parr_estado text PATH 'PARR_ESTADO',
                                parr_canal text PATH 'PARR_CANAL',
                                parr_zona text PATH 'PARR_ZONA',
                                parr_periodo text PATH 'PARR_PERIODO',
                                parr_fec_desde text PATH 'PARR_FEC_DESDE',
                                parr_fec_hasta text PATH 'PARR_FEC_HASTA',
                                parr_comentarios text PATH 'PARR_COMENTARIOS',
                                parr_contactos text PATH 'PARR_CONTACTOS') x;
        v_pc := coalesce(cab.parrid_canal, '');
        v_comp := jz_int(cab.compania);
        v_desde := jz_fecha(cab.parr_fec_desde);
        v_hasta := jz_fecha(cab.parr_fec_hasta);
        IF v_comp IS NULL THEN
            v_error := 'COMPANIA no es un número';
        ELSIF coalesce(btrim(cab.parrid_canal), '') = '' THEN
            v_error := 'Falta PARRID_CANAL';
        ELSIF v_desde IS NULL OR v_hasta IS NULL THEN
            v_error := 'PARR_FEC_DESDE o PARR_FEC_HASTA no es una fecha';
        ELSIF v_desde > v_hasta THEN
            v_error := 'PARR_FEC_DESDE es posterior a PARR_FEC_HASTA';
        END IF;
    END IF;

    IF v_error IS NOT NULL THEN
        OPEN grilla FOR
            SELECT v_pc AS parrid_canal, ''::text AS parrid_agm,
                   'SI'::text AS deterror, 1 AS errorid, v_error AS glosa;
        RETURN NEXT grilla;
        OPEN lineas FOR
            SELECT ''::text AS detid, ''::text AS det_parrid_agm, ''::text AS deterror,
                   0 AS iderror, ''::text AS glosa
            WHERE false;
        RETURN NEXT lineas;
        RETURN;
    END IF;

    INSERT INTO parrilla AS p (compania, parrid_canal, parr_estado, parr_canal, parr_zona,
                               parr_periodo, parr_fec_desde, parr_fec_hasta, parr_comentarios,
                               parr_contactos)
    VALUES (v_comp, cab.parrid_canal, coalesce(cab.parr_estado, ''), coalesce(cab.parr_canal, ''),
            coalesce(cab.parr_zona, ''), coalesce(cab.parr_periodo, ''), v_desde, v_hasta,
            coalesce(cab.parr_comentarios, ''), coalesce(cab.parr_contactos, ''))
    ON CONFLICT (compania, parrid_canal) DO UPDATE
        SET parr_estado = excluded.parr_estado, parr_canal = excluded.parr_canal,
            parr_zona = excluded.parr_zona, parr_periodo = excluded.parr_periodo,
            parr_fec_desde = excluded.parr_fec_desde, parr_fec_hasta = excluded.parr_fec_hasta,
            parr_comentarios = excluded.parr_comentarios,
            parr_contactos = excluded.parr_contactos,
            fecha_registro = now(), notificado = false
    RETURNING p.parrid INTO v_parrid;
    DELETE FROM det_parrilla d WHERE d.parrid = v_parrid;

    FOR lin IN
        SELECT *
          FROM XMLTABLE('/*/DETALLE/REGISTRODETALLE' PASSING doc
                        COLUMNS n FOR ORDINALITY,
                                det_parrid_canal text PATH 'DET_PARRID_CANAL',
                                prg_codmegatime text PATH 'PRG_CODMEGATIME',
                                det_parr_fec text PATH 'DET_PARR_FEC',
                                det_parr_hora_ini text PATH 'DET_PARR_HORA_INI',
                                det_parr_hora_fin text PATH 'DET_PARR_HORA_FIN',
                                det_parr_bloque_horario text PATH 'DET_PARR_BLOQUE_HORARIO',
                                det_parr_dia_semana text PATH 'DET_PARR_DIA_SEMANA',
                                linea xml PATH '.') x
         ORDER BY x.n
    LOOP
        v_error := NULL;
        v_detid := jz_int(lin.det_parrid_canal);
        v_fec := jz_fecha(lin.det_parr_fec);
        v_ini := jz_hora(lin.det_parr_hora_ini);
        v_fin := jz_hora(lin.det_parr_hora_fin);
        IF v_detid IS NULL THEN
            v_error := 'DET_PARRID_CANAL no es un número';
        ELSIF EXISTS (SELECT 1 FROM det_parrilla d
                      WHERE d.parrid = v_parrid AND d.det_parrid_canal = v_detid) THEN
            v_error := 'DET_PARRID_CANAL repetido en la parrilla';
        ELSIF NOT EXISTS (SELECT 1 FROM programa g
                          WHERE g.prg_codmegatime = btrim(lin.prg_codmegatime)) THEN
            v_error := format('El programa %s no está registrado', coalesce(lin.prg_codmegatime, ''));
        ELSIF v_fec IS NULL THEN
            v_error := 'DET_PARR_FEC no es una fecha';
        ELSIF v_ini IS NULL OR v_fin IS NULL THEN
            v_error := 'DET_PARR_HORA_INI o DET_PARR_HORA_FIN no es una hora';
        ELSIF EXISTS (SELECT 1
                      FROM XMLTABLE('/*/CLASIFICACION' PASSING lin.linea
                                    COLUMNS cla_id_canal text PATH 'CLA_ID_CANAL',
                                            cla_valor_base text PATH 'CLA_VALOR_BASE',
                                            cla_canal text PATH 'CLA_CANAL') c
                      WHERE jz_int(c.cla_id_canal) IS NULL OR jz_bigint(c.cla_valor_base) IS NULL
                         OR jz_int(c.cla_canal) IS NULL) THEN
            v_error := 'CLA_ID_CANAL, CLA_VALOR_BASE y CLA_CANAL de cada CLASIFICACION deben ser números';
        END IF;

        IF v_error IS NOT NULL THEN
            a_detid := a_detid || coalesce(lin.det_parrid_canal, '');
            a_agm := a_agm || ''::text;
            a_iderror := a_iderror || 1;
            a_glosa := a_glosa || v_error;
            CONTINUE;
        END IF;

        INSERT INTO det_parrilla AS d (parrid, det_parrid_canal, prg_codmegatime, det_parr_fec,
                                       det_parr_hora_ini, det_parr_hora_fin,
                                       det_parr_bloque_horario, det_parr_dia_semana)
        VALUES (v_parrid, v_detid, btrim(lin.prg_codmegatime), v_fec, v_ini, v_fin,
                coalesce(lin.det_parr_bloque_horario, ''), coalesce(lin.det_parr_dia_semana, ''))
        RETURNING d.det_parrid INTO v_det;

        INSERT INTO clasificacion (det_parrid, cla_id_canal, cla_tarifa, cla_valor_base, cla_canal)
        SELECT v_det, jz_int(c.cla_id_canal), coalesce(c.cla_tarifa, ''),
               jz_bigint(c.cla_valor_base), jz_int(c.cla_canal)
          FROM XMLTABLE('/*/CLASIFICACION' PASSING lin.linea
                        COLUMNS n FOR ORDINALITY,
                                cla_id_canal text PATH 'CLA_ID_CANAL',
                                cla_tarifa text PATH 'CLA_TARIFA',
                                cla_valor_base text PATH 'CLA_VALOR_BASE',
                                cla_canal text PATH 'CLA_CANAL') c
         ORDER BY c.n;

        a_detid := a_detid || lin.det_parrid_canal;
        a_agm := a_agm || v_det::text;
        a_iderror := a_iderror || 0;
        a_glosa := a_glosa || ''::text;
    END LOOP;

    OPEN grilla FOR
        SELECT v_pc AS parrid_canal, v_parrid::text AS parrid_agm,
               'NO'::text AS deterror, 0 AS errorid, ''::text AS glosa;
    RETURN NEXT grilla;
    OPEN lineas FOR
        SELECT l.detid, l.det_parrid_agm,
               CASE WHEN l.iderror <> 0 THEN 'SI' ELSE 'NO' END AS deterror,
               l.iderror, l.glosa
        FROM unnest(a_detid, a_agm, a_iderror, a_glosa)
             WITH ORDINALITY AS l (detid, det_parrid_agm, iderror, glosa, n)
        ORDER BY l.n;
    RETURN NEXT lineas;
END
$$;

-- DESPACHAR_CODIGO_AVISO: a channel gives the code of a spot, named by the media agency's
-- code: <AVISO><COD_AG_MEDIOS/><COD_MEGATIME/>[<COMPANIA/>]</AVISO>. Every such spot (of that
-- company, when given) is coded (state 2). One row: cod_megatime, cod_ag_medios, errorid
-- (0 ok, 1 invalid data, 2 no such spot), glosa.
CREATE FUNCTION spserv_despacharcodigoaviso(strxmldatos text)
RETURNS TABLE (cod_megatime text, cod_ag_medios text, errorid integer, glosa text)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    doc      xml;
    v_ag     text;
    v_codigo text;
    v_comp   text;
    n        integer;
BEGIN
    BEGIN
        doc := jz_doc(strxmldatos);
    EXCEPTION WHEN invalid_xml_document OR invalid_xml_content THEN
        RETURN QUERY SELECT ''::text, ''::text, 1, 'El XML del aviso no es válido'::text;
        RETURN;
    END;
    SELECT x.cod_ag_medios, btrim(x.cod_megatime), nullif(btrim(x.compania), '')
      INTO v_ag, v_codigo, v_comp
      FROM XMLTABLE('/*' PASSING doc
                    COLUMNS cod_ag_medios text PATH 'COD_AG_MEDIOS',
                            cod_megatime text PATH 'COD_MEGATIME',
                            compania text PATH 'COMPANIA') x;
    IF coalesce(v_ag, '') = '' OR coalesce(v_codigo, '') IN ('', '0') THEN
        RETURN QUERY SELECT coalesce(v_codigo, ''), coalesce(v_ag, ''), 1,
                            'Faltan COD_AG_MEDIOS o COD_MEGATIME'::text;
        RETURN;
    END IF;
    IF v_comp IS NOT NULL AND jz_int(v_comp) IS NULL THEN
        RETURN QUERY SELECT v_codigo, v_ag, 1, 'COMPANIA no es un número'::text;
        RETURN;
    END IF;
    UPDATE tema t
       SET tma_cod_megatime = v_codigo, tma_estado = '2', fecha_estado = now(),
           tma_fec_rechazo = NULL, notificado = false
     WHERE t.tma_cod_ag_medios = v_ag
       AND (v_comp IS NULL OR t.compania = jz_int(v_comp));
    GET DIAGNOSTICS n = ROW_COUNT;
    IF n = 0 THEN
        RETURN QUERY SELECT v_codigo, v_ag, 2, format('No hay un aviso %s', v_ag);
    ELSE
        RETURN QUERY SELECT v_codigo, v_ag, 0, ''::text;
    END IF;
END
$$;

-- DESPACHAR_PROGRAMA: a channel registers a programme for a company and gets our code:
--   <PROGRAMA><COMPANIA/><PRG_IDCANAL/>[<CANAL/>][<PRG_NOMBRE/>][<PRG_GENERO/>]
--     [<PRG_SUBGENERO/>][<PRG_PADRE/>][<PRG_FONDO/>][<PRG_TITULO/>][<PRG_COMENTARIOS/>]
--     [<PRG_LOGO/>]</PROGRAMA>
-- Sending it again (same COMPANIA, CANAL, PRG_IDCANAL) updates it and keeps its code.
-- One row: prg_codmegatime, prg_idcanal, errorid (0 ok, 1 invalid data), glosa.
CREATE FUNCTION spserv_despacharprograma(strxmldatos text)
RETURNS TABLE (prg_codmegatime text, prg_idcanal text, errorid integer, glosa text)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    doc    xml;
    p      record;
    v_comp integer;
    v_cod  text;
BEGIN
    BEGIN
        doc := jz_doc(strxmldatos);
    EXCEPTION WHEN invalid_xml_document OR invalid_xml_content THEN
        RETURN QUERY SELECT ''::text, ''::text, 1, 'El XML del programa no es válido'::text;
        RETURN;
    END;
    SELECT * INTO p
      FROM XMLTABLE('/*' PASSING doc
                    COLUMNS compania text PATH 'COMPANIA',
                            prg_idcanal text PATH 'PRG_IDCANAL',
                            canal text PATH 'CANAL',
                            prg_nombre text PATH 'PRG_NOMBRE',
                            prg_genero text PATH 'PRG_GENERO',
                            prg_subgenero text PATH 'PRG_SUBGENERO',
                            prg_padre text PATH 'PRG_PADRE',
                            prg_fondo text PATH 'PRG_FONDO',
                            prg_titulo text PATH 'PRG_TITULO',
                            prg_comentarios text PATH 'PRG_COMENTARIOS',
                            prg_logo text PATH 'PRG_LOGO') x;
    v_comp := jz_int(p.compania);
    IF v_comp IS NULL OR coalesce(btrim(p.prg_idcanal), '') = '' THEN
        RETURN QUERY SELECT ''::text, coalesce(p.prg_idcanal, ''), 1,
                            'COMPANIA (un número) y PRG_IDCANAL son obligatorios'::text;
        RETURN;
    END IF;
    INSERT INTO programa AS g (prg_codmegatime, compania, prg_idcanal, canal, prg_nombre,
                               prg_genero, prg_subgenero, prg_padre, prg_fondo, prg_titulo,
                               prg_comentarios, prg_logo)
    VALUES (nextval('programa_codigo_seq')::text, v_comp, p.prg_idcanal, coalesce(p.canal, ''),
            coalesce(p.prg_nombre, ''), coalesce(p.prg_genero, ''), coalesce(p.prg_subgenero, ''),
            coalesce(p.prg_padre, ''), coalesce(p.prg_fondo, ''), coalesce(p.prg_titulo, ''),
            coalesce(p.prg_comentarios, ''), coalesce(p.prg_logo, ''))
    ON CONFLICT (compania, canal, prg_idcanal) DO UPDATE
        SET prg_nombre = excluded.prg_nombre, prg_genero = excluded.prg_genero,
            prg_subgenero = excluded.prg_subgenero, prg_padre = excluded.prg_padre,
            prg_fondo = excluded.prg_fondo, prg_titulo = excluded.prg_titulo,
            prg_comentarios = excluded.prg_comentarios, prg_logo = excluded.prg_logo
    RETURNING g.prg_codmegatime INTO v_cod;
    RETURN QUERY SELECT v_cod, p.prg_idcanal, 0, ''::text;
END
$$;

-- ACTUALIZAR_ORDENES_PUBLICIDAD: a channel writes an order's state (e.g. 5, rejected), in
-- ACTUALIZA_ORDENES' terms: <parametros>[<ORDID/>][<NORDEN/>][<CANAL/>]<ESTADO/>[<MOTIVO/>]
-- </parametros>. The order is ORDID, or else the latest with number NORDEN (and ord_canal
-- CANAL, when given). MOTIVO, when given, replaces its stored reason. One row: ordid, ord_nro,
-- ord_estado, errorid (0 ok, 1 invalid data, 2 no such order), glosa.
CREATE FUNCTION spservactualizar_ordenespublicidad(strxmldatos text)
RETURNS TABLE (ordid integer, ord_nro text, ord_estado text, errorid integer, glosa text)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    doc      xml;
    a        record;
    v_id     integer;
    v_estado text;
BEGIN
    BEGIN
        doc := jz_doc(strxmldatos);
    EXCEPTION WHEN invalid_xml_document OR invalid_xml_content THEN
        RETURN QUERY SELECT 0, ''::text, ''::text, 1, 'El XML no es válido'::text;
        RETURN;
    END;
    SELECT * INTO a
      FROM XMLTABLE('/*' PASSING doc
                    COLUMNS ordid text PATH 'ORDID',
                            norden text PATH 'NORDEN',
                            canal text PATH 'CANAL',
                            estado text PATH 'ESTADO',
                            motivo text PATH 'MOTIVO') x;
    v_estado := nullif(btrim(a.estado), '');
    IF v_estado IS NULL THEN
        RETURN QUERY SELECT 0, coalesce(a.norden, ''), ''::text, 1, 'Falta ESTADO'::text;
        RETURN;
    END IF;
    IF nullif(btrim(a.ordid), '') IS NOT NULL THEN
        SELECT o.ordid INTO v_id FROM orden o WHERE o.ordid = jz_int(a.ordid);
    ELSE
        SELECT o.ordid INTO v_id
          FROM orden o
         WHERE o.ord_nro = a.norden
           AND (nullif(a.canal, '') IS NULL OR o.ord_canal = a.canal)
         ORDER BY o.ordid DESC
         LIMIT 1;
    END IF;
    IF v_id IS NULL THEN
        RETURN QUERY SELECT 0, coalesce(a.norden, ''), v_estado, 2,
                            'No se encontró la orden'::text;
        RETURN;
    END IF;
    UPDATE orden o
       SET ord_estado = v_estado, fecha_estado = now(),
           ord_fec_rechazo = CASE WHEN v_estado <> '10' THEN now() END,
           notificado = false, notificado_usr = false
     WHERE o.ordid = v_id;
    IF a.motivo IS NOT NULL THEN
        DELETE FROM orden_rechazo r WHERE r.ordid = v_id;
        INSERT INTO orden_rechazo (ordid, ord_motivo_rechazo) VALUES (v_id, a.motivo);
    END IF;
    RETURN QUERY SELECT o.ordid, o.ord_nro, o.ord_estado, 0, ''::text
                 FROM orden o WHERE o.ordid = v_id;
END
$$;
