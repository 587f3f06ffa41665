-- Stand-in for the Oracle database objects (with Oracle Spatial) that the SQL sent to db ("LLM2")
-- uses and PostgreSQL + PostGIS lacks: DUAL, the MDSYS types and geometry metadata table,
-- SDO_LRS.CLIP_GEOM_SEGMENT / LOCATE_PT and SDO_UTIL.GETVERTICES over PostGIS measured lines
-- (LINESTRINGM, measures in metres), UPPER of a number, and TO_DATE keeping the time.
-- Loaded into llm2 before src/App_Data/db/llm2.sql; the Enterprise Library stand-in
-- (stubs/EnterpriseLibrary) rewrites the rest of the Oracle syntax.

CREATE VIEW dual AS SELECT 'X'::varchar(1) AS dummy;

-- Oracle's UPPER takes a number too (implicit conversion to text).
CREATE FUNCTION upper(numeric) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT upper($1::text)';

-- TO_DATE keeps the time of day (PostgreSQL's to_date drops it); the stand-in calls this one.
CREATE FUNCTION ora_to_date(text, text) RETURNS timestamp LANGUAGE sql STABLE
    AS 'SELECT to_timestamp($1, $2)::timestamp';

CREATE SCHEMA mdsys;
CREATE DOMAIN mdsys.sdo_geometry AS geometry;
-- (lower bound, upper bound, tolerance) for each dimension in turn: X, Y, M.
CREATE DOMAIN mdsys.sdo_dim_array AS float8[];
CREATE TABLE mdsys.sdo_geom_metadata_table (
    sdo_owner varchar(32), sdo_table_name varchar(32), sdo_column_name varchar(1024),
    sdo_diminfo mdsys.sdo_dim_array, sdo_srid integer);
INSERT INTO mdsys.sdo_geom_metadata_table VALUES
    ('LLMMAP', 'JALAN_LEBUHRAYA_WGS', 'GEOMETRY', '{99,120,0.000005, 0,8,0.000005, 0,1000000,0.005}', 4326);

CREATE SCHEMA sdo_lrs;
CREATE SCHEMA sdo_util;

-- Fails, as Oracle does, when a measure lies outside the line's measures. A start above the
-- end gives the segment reversed.
CREATE FUNCTION sdo_lrs.clip_geom_segment(geom geometry, diminfo mdsys.sdo_dim_array, m1 numeric, m2 numeric)
RETURNS geometry LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE
    lo float8 := least(ST_M(ST_StartPoint(geom)), ST_M(ST_EndPoint(geom)));
    hi float8 := greatest(ST_M(ST_StartPoint(geom)), ST_M(ST_EndPoint(geom)));
    seg geometry;
BEGIN
    IF geom IS NULL OR m1 IS NULL OR m2 IS NULL OR least(m1, m2) < lo OR greatest(m1, m2) > hi THEN
        RAISE EXCEPTION 'ORA-13335: LRS measure information not defined or out of range (% to %)', m1, m2;
    END IF;
    seg := ST_GeometryN(ST_LocateBetween(geom, least(m1, m2), greatest(m1, m2)), 1);
    IF (m1 > m2) = (ST_M(ST_StartPoint(geom)) < ST_M(ST_EndPoint(geom))) AND m1 <> m2 THEN
        seg := ST_Reverse(seg);
    END IF;
    RETURN seg;
END $$;

-- The point at a measure, moved sideways by offset (left positive).
CREATE FUNCTION sdo_lrs.locate_pt(geom geometry, measure numeric, "offset" numeric DEFAULT 0)
RETURNS geometry LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE pt geometry := ST_GeometryN(ST_LocateAlong(geom, measure, "offset"), 1);
BEGIN
    IF pt IS NULL THEN
        RAISE EXCEPTION 'ORA-13335: LRS measure % out of range', measure;
    END IF;
    RETURN pt;
END $$;

-- One row per vertex, as Oracle's VERTEX_SET_TYPE (the measure of an XYM line in W).
CREATE FUNCTION sdo_util.getvertices(geom geometry)
RETURNS TABLE (x float8, y float8, z float8, w float8, id integer) LANGUAGE sql IMMUTABLE AS $$
    SELECT ST_X(d.geom), ST_Y(d.geom), ST_Z(d.geom), ST_M(d.geom), row_number() OVER ()::integer
    FROM ST_DumpPoints(geom) d
$$;
