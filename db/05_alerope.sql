-- AlerOpeBase (001) procedures: alerts about a user's orders (ord_agnm_usr) and the
-- anula/reemplaza links between orders (a replacing order holds in ord_nro_ar the number of the
-- order it cancels). Parameters as 001 names them (@NomUsuario -> nomusuario, ...). Each
-- answers the orders concerned, as rows of table orden.

SET client_encoding = 'UTF8';

-- ConsultaNotificacion: the user's pending alerts, i.e. his orders whose state was written by
-- the Windows service or a channel since he was last notified.
CREATE FUNCTION bizalertorden_notificacion(nomusuario text)
RETURNS SETOF orden
LANGUAGE sql STABLE AS $$
    SELECT o.*
    FROM orden o
    WHERE o.ord_agnm_usr = $1 AND o.fecha_estado IS NOT NULL AND NOT o.notificado_usr
    ORDER BY o.fecha_estado, o.ordid
$$;

-- ActualizaNotificacion: those alerts are marked notified (answers the orders marked).
CREATE FUNCTION bizalertorden_act_notificacion(nomusuario text)
RETURNS SETOF orden
LANGUAGE sql AS $$
    UPDATE orden o
       SET notificado_usr = true
     WHERE o.ord_agnm_usr = $1 AND o.fecha_estado IS NOT NULL AND NOT o.notificado_usr
    RETURNING o.*
$$;

-- ConsultaOrden: the user's order with number ordnro registered on the date fecharegistro
-- (day first, or year first; an empty date means any date, one that cannot be read matches
-- none).
CREATE FUNCTION bizalertorden_operacion(nomusuario text, ordnro text, fecharegistro text)
RETURNS SETOF orden
LANGUAGE sql STABLE AS $$
    SELECT o.*
    FROM orden o
    WHERE o.ord_agnm_usr = $1
      AND o.ord_nro = $2
      AND (coalesce(btrim($3), '') = '' OR o.fecha_registro::date = jz_fecha($3))
    ORDER BY o.ordid
$$;

-- ListarAnulaReemplaza: the user's orders that cancel and replace order number ord_nro.
CREATE FUNCTION bizalertorden_listarordenes(nomusuario text, ord_nro text)
RETURNS SETOF orden
LANGUAGE sql STABLE AS $$
    SELECT o.*
    FROM orden o
    WHERE o.ord_agnm_usr = $1 AND o.ord_nro_ar = $2 AND $2 <> ''
    ORDER BY o.ordid
$$;

-- RestaurarAnulaReemplaza: the user's order number ord_nro_ar again cancels and replaces
-- order number ord_nro_ant (answers the orders changed).
CREATE FUNCTION bizalertorden_actualizarar(nomusuario text, ord_nro_ant text, ord_nro_ar text)
RETURNS SETOF orden
LANGUAGE sql AS $$
    UPDATE orden o
       SET ord_nro_ar = coalesce($2, '')
     WHERE o.ord_agnm_usr = $1 AND o.ord_nro = $3
    RETURNING o.*
$$;
