-- JalviZo database, PostgreSQL dialect: tables, seed configuration and the small helpers the
-- procedures share. The files of db/ are loaded in lexical order into an empty database
-- (database jalvizo, owner role jalvizo). Names are lower case: a procedure X called by the
-- code is the function lower(X); SQL Server clients reach it through stubs/sqlserver.
--
-- States (ord_estado / tma_estado hold them as text):
--   spots : 2 coded, 5 rejected; any other value is pending (waiting to be coded).
--   orders: 10 accepted; 20-24 rejected by the channel (23 also the agencies' error 99);
--           25 technical failure; 5 rejected by the channel through
--           SpServActualizar_OrdenesPublicidad; any other value is pending (waiting to be sent).
--   A spot or order is published in the state the client sends (TMA_ESTADO / ORD_ESTADO), or
--   '1' when the client sends none; a final value is refused. It leaves the Windows service's
--   list as soon as a final state is written.

SET client_encoding = 'UTF8';

---------------------------------------------------------------------------------------------------
-- Helpers
---------------------------------------------------------------------------------------------------

-- The XML argument of a procedure as a document: the '<?xml ...?>' declaration the Parametros
-- classes put first is dropped; a NULL or empty argument reads as '<parametros/>' (no values).
CREATE FUNCTION jz_doc(p text) RETURNS xml
LANGUAGE sql IMMUTABLE AS $$
    SELECT xmlparse(DOCUMENT coalesce(
        nullif(btrim(regexp_replace(coalesce(p, ''), '^\s*<\?xml[^>]*\?>', '')), ''),
        '<parametros/>'))
$$;

-- The same, for stored texts that may not be well formed (rejection reasons): NULL then.
CREATE FUNCTION jz_xml_o_nulo(p text) RETURNS xml
LANGUAGE plpgsql IMMUTABLE AS $$
BEGIN
    RETURN xmlparse(DOCUMENT regexp_replace(p, '^\s*<\?xml[^>]*\?>', ''));
EXCEPTION WHEN invalid_xml_document OR invalid_xml_content THEN
    RETURN NULL;
END
$$;

-- Whole numbers from text; NULL when empty, not a whole number or out of range.
CREATE FUNCTION jz_int(p text) RETURNS integer
LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE
    t text := btrim(p);
BEGIN
    IF t ~ '^[+-]?[0-9]{1,12}$' AND t::numeric BETWEEN -2147483648 AND 2147483647 THEN
        RETURN t::integer;
    END IF;
    RETURN NULL;
END
$$;

CREATE FUNCTION jz_bigint(p text) RETURNS bigint
LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE
    t text := btrim(p);
BEGIN
    IF t ~ '^[+-]?[0-9]{1,20}$'
       AND t::numeric BETWEEN -9223372036854775808 AND 9223372036854775807 THEN
        RETURN t::bigint;
    END IF;
    RETURN NULL;
END
$$;

-- A date from text: year first (2024-03-05, 2024/3/5: what 002 sends) or day first
-- (05/03/2024, 5-3-2024; month first only when the second number cannot be a month),
-- optionally followed by a time. NULL when it is none of these or no real date.
CREATE FUNCTION jz_fecha(p text) RETURNS date
LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE
    m text[];
    y integer;
    mo integer;
    d integer;
BEGIN
    m := regexp_match(p, '^\s*([0-9]{4})[-/.]([0-9]{1,2})[-/.]([0-9]{1,2})(\s|T|$)');
    IF m IS NOT NULL THEN
        y := m[1]; mo := m[2]; d := m[3];
    ELSE
        m := regexp_match(p, '^\s*([0-9]{1,2})[-/.]([0-9]{1,2})[-/.]([0-9]{4})(\s|$)');
        IF m IS NULL THEN
            RETURN NULL;
        END IF;
        d := m[1]; mo := m[2]; y := m[3];
        IF mo > 12 AND d <= 12 THEN
            mo := m[1]; d := m[2];
        END IF;
    END IF;
    RETURN make_date(y, mo, d);
EXCEPTION WHEN data_exception THEN
    RETURN NULL;
END
$$;

-- A time of day from text: the first H:M[:S] in it (so '21:30', '9:5:0', '2024-03-05 21:30:00'
-- and '3/5/2024 9:30:00 PM' all work). NULL when there is none.
CREATE FUNCTION jz_hora(p text) RETURNS time
LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE
    m text[];
    h integer;
BEGIN
    m := regexp_match(p,
        '([0-9]{1,2}):([0-9]{1,2})(?::([0-9]{1,2})(?:[.,][0-9]+)?)?(?:\s*([AaPp])\.?\s*[Mm]\.?)?');
    IF m IS NULL THEN
        RETURN NULL;
    END IF;
    h := m[1];
    IF upper(m[4]) = 'P' AND h < 12 THEN
        h := h + 12;
    ELSIF upper(m[4]) = 'A' AND h = 12 THEN
        h := 0;
    END IF;
    IF h > 23 THEN
        RETURN NULL;
    END IF;
    RETURN make_time(h, m[2]::integer, coalesce(m[3], '0')::integer);
EXCEPTION WHEN data_exception THEN
    RETURN NULL;
END
$$;

-- Final states (see the head of this file).
CREATE FUNCTION jz_orden_final(estado text) RETURNS boolean
LANGUAGE sql IMMUTABLE AS $$
    SELECT coalesce(btrim(estado) IN ('5', '10', '20', '21', '22', '23', '24', '25'), false)
$$;

CREATE FUNCTION jz_tema_final(estado text) RETURNS boolean
LANGUAGE sql IMMUTABLE AS $$
    SELECT coalesce(btrim(estado) IN ('2', '5'), false)
$$;

---------------------------------------------------------------------------------------------------
-- Tables
---------------------------------------------------------------------------------------------------

-- Clients per company (biztvscc_RegistrarClientes).
CREATE TABLE cliente (
    clt_id           serial PRIMARY KEY,
    compania         integer NOT NULL,
    clt_rut          text NOT NULL,
    clt_razon_social text NOT NULL DEFAULT '',
    equivalencia     text NOT NULL DEFAULT '',
    fecha_registro   timestamp NOT NULL DEFAULT now(),
    UNIQUE (compania, clt_rut)
);

-- Spots ("temas"): published by biztvscc_RegistrarTemas, coded or rejected through
-- SpServ_ActualizaEstadoTemas / SpServ_ActualizaRechazoTemas / SpServ_DespacharCodigoAviso,
-- reported by biztvscc_ConsultarEstadoTemas until acknowledged (notificado).
CREATE TABLE tema (
    idtema             serial PRIMARY KEY,
    compania           integer NOT NULL,
    tma_estado         text NOT NULL,
    clt_rut            text NOT NULL DEFAULT '',
    clt_razon_social   text NOT NULL DEFAULT '',
    tma_cod_ag_medios  text NOT NULL DEFAULT '',
    agn_rut            text NOT NULL DEFAULT '',
    tma_duracion       integer,
    tma_glosa          text NOT NULL DEFAULT '',
    tma_cooperado      integer,
    tma_obs            text NOT NULL DEFAULT '',
    tma_calidad        text NOT NULL DEFAULT '',
    tma_fec_desde      text NOT NULL DEFAULT '',      -- as the client sent it
    tma_rubro          text NOT NULL DEFAULT '',
    tma_marca          text NOT NULL DEFAULT '',
    tma_campana        text NOT NULL DEFAULT '',
    tma_producto       text NOT NULL DEFAULT '',
    control_estado     text NOT NULL DEFAULT '',
    equivalencia       text NOT NULL DEFAULT '',
    codigo_material    text NOT NULL DEFAULT '',
    tma_cod_megatime   text NOT NULL DEFAULT '',      -- the code given (state 2), '0' (state 5)
    tma_motivo_rechazo text NOT NULL DEFAULT '',      -- <rechazo><Tema>...</Tema></rechazo>
    tma_fec_rechazo    timestamp,
    fecha_registro     timestamp NOT NULL DEFAULT now(),
    fecha_estado       timestamp,                     -- when the last state was written
    notificado         boolean NOT NULL DEFAULT false -- state acknowledged by the company
);

-- Advertising orders: published by biztvscc_publicarOrdenes, sent by the Windows service,
-- their state written by SpServ_ActualizaEstadoOrdenes (or SpServActualizar_OrdenesPublicidad).
CREATE TABLE orden (
    ordid               serial PRIMARY KEY,
    compania            integer NOT NULL,
    agnid               bigint,
    ord_estado          text NOT NULL,
    ord_nro             text NOT NULL,
    clt_rut             text NOT NULL DEFAULT '',
    agnm_rut            text NOT NULL DEFAULT '',
    ord_agnm_usr        text NOT NULL DEFAULT '',
    ord_agnm_resp       text NOT NULL DEFAULT '',
    agnc_rut            text NOT NULL DEFAULT '',
    ord_fec             text NOT NULL DEFAULT '',     -- as the client sent it
    ord_cliente         text NOT NULL DEFAULT '',
    ord_medio           text NOT NULL DEFAULT '',
    ord_canal           text NOT NULL DEFAULT '',
    ord_ejec_canal      text NOT NULL DEFAULT '',
    ord_parr_zona       text NOT NULL DEFAULT '',
    ord_soporte         text NOT NULL DEFAULT '',
    ord_observaciones   text NOT NULL DEFAULT '',
    ord_contrato        text NOT NULL DEFAULT '',
    ord_periodo         text NOT NULL DEFAULT '',
    ord_presupuesto     text NOT NULL DEFAULT '',
    ord_producto        text NOT NULL DEFAULT '',
    ord_campana         text NOT NULL DEFAULT '',
    ord_tipo_publicidad integer,
    ord_grupo_objetivo  text NOT NULL DEFAULT '',
    control_estado      text NOT NULL DEFAULT '',
    ord_nro_ar          text NOT NULL DEFAULT '',     -- number of the order this one cancels and replaces
    motivo_ar           text NOT NULL DEFAULT '',
    explicacion         text NOT NULL DEFAULT '',
    cantidad_detalle    integer,                      -- detail lines announced by the client
    fecha_registro      timestamp NOT NULL DEFAULT now(),
    fecha_estado        timestamp,                    -- when the last state was written
    ord_fec_rechazo     timestamp,                    -- when a rejection state was written
    notificado          boolean NOT NULL DEFAULT false, -- state acknowledged by the company (002)
    notificado_usr      boolean NOT NULL DEFAULT false  -- alert read by ord_agnm_usr (001)
);

CREATE TABLE detalle_orden (
    det_ordid         serial PRIMARY KEY,
    ordid             integer NOT NULL REFERENCES orden ON DELETE CASCADE,
    tma_cod_megatime  text NOT NULL DEFAULT '',
    prg_codmegatime   text NOT NULL DEFAULT '',
    det_ordidagm      text NOT NULL DEFAULT '',
    det_ord_fec       date NOT NULL,
    det_ord_horario   time NOT NULL,
    det_ord_tarifa    text NOT NULL DEFAULT '',
    det_ord_valor     bigint,
    det_ord_ubicacion bigint,
    det_parrid_canal  text NOT NULL DEFAULT ''
);
CREATE INDEX detalle_orden_ordid ON detalle_orden (ordid);

-- The rejection reason of an order as the Windows service stores it (a <rechazo> document,
-- or whatever the agencies answered); one row per order, replaced on each write.
CREATE TABLE orden_rechazo (
    id                 serial PRIMARY KEY,
    ordid              integer NOT NULL REFERENCES orden ON DELETE CASCADE,
    ord_motivo_rechazo text NOT NULL,
    fecha_rechazo      timestamp NOT NULL DEFAULT now()
);
CREATE INDEX orden_rechazo_ordid ON orden_rechazo (ordid);

-- Programmes, registered by the channels (SpServ_DespacharPrograma); the code is ours.
CREATE SEQUENCE programa_codigo_seq;
CREATE TABLE programa (
    prg_codmegatime text PRIMARY KEY,
    compania        integer NOT NULL,
    prg_idcanal     text NOT NULL,                    -- the channel's own id
    canal           text NOT NULL DEFAULT '',
    prg_nombre      text NOT NULL DEFAULT '',
    prg_genero      text NOT NULL DEFAULT '',
    prg_subgenero   text NOT NULL DEFAULT '',
    prg_padre       text NOT NULL DEFAULT '',
    prg_fondo       text NOT NULL DEFAULT '',
    prg_titulo      text NOT NULL DEFAULT '',
    prg_comentarios text NOT NULL DEFAULT '',
    prg_logo        text NOT NULL DEFAULT '',
    UNIQUE (compania, canal, prg_idcanal)
);

-- Programme grids, loaded by the channels (SpServ_DespacharParrilla), reported by
-- biztvscc_ConsultarEstadoParrillas until acknowledged (notificado).
CREATE TABLE parrilla (
    parrid           serial PRIMARY KEY,
    compania         integer NOT NULL,
    parrid_canal     text NOT NULL,                   -- the channel's own id
    parr_estado      text NOT NULL DEFAULT '',
    parr_canal       text NOT NULL DEFAULT '',
    parr_zona        text NOT NULL DEFAULT '',
    parr_periodo     text NOT NULL DEFAULT '',
    parr_fec_desde   date NOT NULL,
    parr_fec_hasta   date NOT NULL,
    parr_comentarios text NOT NULL DEFAULT '',
    parr_contactos   text NOT NULL DEFAULT '',
    fecha_registro   timestamp NOT NULL DEFAULT now(),
    notificado       boolean NOT NULL DEFAULT false,
    UNIQUE (compania, parrid_canal)
);

CREATE TABLE det_parrilla (
    det_parrid              serial PRIMARY KEY,
    parrid                  integer NOT NULL REFERENCES parrilla ON DELETE CASCADE,
    det_parrid_canal        integer NOT NULL,         -- the channel's own id (numeric: read with CInt)
    prg_codmegatime         text NOT NULL REFERENCES programa,
    det_parr_fec            date NOT NULL,
    det_parr_hora_ini       time NOT NULL,
    det_parr_hora_fin       time NOT NULL,
    det_parr_bloque_horario text NOT NULL DEFAULT '',
    det_parr_dia_semana     text NOT NULL DEFAULT '',
    UNIQUE (parrid, det_parrid_canal)
);

CREATE TABLE clasificacion (
    cla_id         serial PRIMARY KEY,
    det_parrid     integer NOT NULL REFERENCES det_parrilla ON DELETE CASCADE,
    cla_id_canal   integer NOT NULL,
    cla_tarifa     text NOT NULL DEFAULT '',
    cla_valor_base bigint NOT NULL,
    cla_canal      integer NOT NULL
);

-- How each final order state is reported (rss feeds 003-006, ConsultarEstadoOrdenes of 002):
--   rss_tipo 1: the lines of view_aviso_sin_exhibicion; 2: the reason translated by
--   TranslateMotivoRechazo; 3: the stored reason as is; 0: the header alone.
--   rss_encabezado is a .NET String.Format string: {0} order number, {1} client,
--   {2} rss_accion, {3} support (channel); rss_pie follows the lines.
CREATE TABLE rss_estado (
    ord_estado     text PRIMARY KEY,
    rss_tipo       integer NOT NULL,
    rss_accion     text NOT NULL,
    rss_encabezado text NOT NULL,
    rss_pie        text NOT NULL DEFAULT ''
);

INSERT INTO rss_estado (ord_estado, rss_tipo, rss_accion, rss_encabezado, rss_pie) VALUES
    ('10', 0, 'aceptada',
     'La orden {0} del cliente {1} ha sido {2} por el canal {3}.', ''),
    ('20', 1, 'rechazada',
     E'La orden {0} del cliente {1} ha sido {2} por el canal {3} por exhibiciones no realizadas:\r\n',
     'Debe revisar la exhibición de los programas antes descritos y generar un Anula/Reemplaza.'),
    ('21', 2, 'rechazada',
     E'La orden {0} del cliente {1} ha sido {2} por el canal {3} por:\r\n', ''),
    ('22', 2, 'rechazada',
     E'La orden {0} del cliente {1} ha sido {2} por el canal {3} por:\r\n', ''),
    ('23', 2, 'rechazada',
     E'La orden {0} del cliente {1} ha sido {2} por el canal {3} por:\r\n', ''),
    ('24', 2, 'rechazada',
     E'La orden {0} del cliente {1} ha sido {2} por el canal {3} por datos insuficientes:\r\n', ''),
    ('25', 2, 'rechazada',
     E'La orden {0} del cliente {1} ha sido {2} por una falla técnica al enviarla al canal {3}:\r\n', ''),
    ('5', 2, 'rechazada',
     E'La orden {0} del cliente {1} ha sido {2} por el canal {3} por:\r\n', '');
