-- Views read with plain SQL by the rss feeds (003-006) and by NegocioJalvizo's GetMotivo (002).
-- The table orden_rechazo they also read is in 01_schema.sql.

SET client_encoding = 'UTF8';

-- The orders rejected by the channels (or that failed to be sent), with the rss configuration
-- of their state. Newest rejection first. The feeds put ord_fec (003) or ord_fec_rechazo
-- (004-006) into <pubDate> as they come, so both are given as RFC 822 text
-- ('Tue, 05 Mar 2024 21:30:00 -0300'); an order date that cannot be read stays as sent.
CREATE VIEW get_ordenes_rechazadas AS
    SELECT o.ordid, o.ord_nro,
           coalesce(to_char((jz_fecha(o.ord_fec) + coalesce(jz_hora(o.ord_fec), '00:00'))::timestamptz,
                            'Dy, DD Mon YYYY HH24:MI:SS TZHTZM'),
                    o.ord_fec) AS ord_fec,
           coalesce(to_char(o.ord_fec_rechazo::timestamptz, 'Dy, DD Mon YYYY HH24:MI:SS TZHTZM'),
                    '') AS ord_fec_rechazo,
           o.ord_agnm_usr, o.ord_agnm_resp, o.ord_estado, o.ord_cliente, o.ord_soporte,
           r.rss_accion, r.rss_encabezado, r.rss_pie, r.rss_tipo
    FROM orden o
    JOIN rss_estado r ON r.ord_estado = o.ord_estado
    WHERE o.ord_estado IN ('5', '20', '21', '22', '23', '24', '25')
    ORDER BY o.ord_fec_rechazo DESC, o.ordid DESC;

-- One line per detail line of an order that the channel's answer rejected: the <detalles>
-- entries of the stored reason (<detid> = DET_ORDID, as the order message sends it in
-- IDDETALE/IDDETALLE), with the programme, date, time, spot and the channel's reason.
-- A reason that is not well-formed XML gives no lines.
CREATE VIEW view_aviso_sin_exhibicion AS
    SELECT DISTINCT r.ordid,
           format('Programa %s, %s %s, tema %s%s',
                  coalesce(nullif(p.prg_nombre, ''), d.prg_codmegatime),
                  to_char(d.det_ord_fec, 'DD/MM/YYYY'), to_char(d.det_ord_horario, 'HH24:MI'),
                  d.tma_cod_megatime,
                  CASE WHEN coalesce(btrim(x.mot_rechazo), '') <> ''
                       THEN ': ' || btrim(x.mot_rechazo) ELSE '' END) AS aviso
    FROM orden_rechazo r
    CROSS JOIN LATERAL XMLTABLE('//detalles' PASSING jz_xml_o_nulo(r.ord_motivo_rechazo)
                                COLUMNS detid text PATH 'detid',
                                        mot_rechazo text PATH 'mot_rechazo') x
    JOIN detalle_orden d ON d.ordid = r.ordid AND d.det_ordid = jz_int(x.detid)
    LEFT JOIN programa p ON p.prg_codmegatime = d.prg_codmegatime;
