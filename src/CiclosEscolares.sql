-- The school-calendar database, written for PostgreSQL, which stands in for SQL Server here.
-- stubs/postgres.sh loads it into a fresh database. Flags are smallint 0/1, like SQL Server's bit.
CREATE SCHEMA dbo;

CREATE TABLE TiposPeriodos (
    clave_tipo_periodo smallint PRIMARY KEY,
    periodo_lectivo varchar(30) NOT NULL
);

-- The terms of a period type in their order; intersemestral 1 marks a short term between two
-- regular ones.
CREATE TABLE DetallesPeriodos (
    periodo varchar(10) PRIMARY KEY,
    clave_tipo_periodo smallint NOT NULL REFERENCES TiposPeriodos,
    orden smallint NOT NULL,
    mesInicio smallint NOT NULL,
    mesFin smallint NOT NULL,
    intersemestral smallint NOT NULL
);

-- The terms that each school year has.
CREATE TABLE CiclosEscolares (
    clave_ciclo_escolar varchar(9) NOT NULL,
    periodo varchar(10) NOT NULL REFERENCES DetallesPeriodos,
    ciclo_meses varchar(40) NOT NULL,
    PRIMARY KEY (clave_ciclo_escolar, periodo)
);

-- Processes of a term and the dates they are in force; web 1 for one run on the web.
CREATE TABLE Procesos (
    id_proceso varchar(20) NOT NULL,
    clave_ciclo_escolar varchar(9) NOT NULL,
    periodo varchar(10) NOT NULL,
    fecha_inicio date NOT NULL,
    fecha_fin date NOT NULL,
    web smallint NOT NULL,
    FOREIGN KEY (clave_ciclo_escolar, periodo) REFERENCES CiclosEscolares
);

CREATE TABLE Preinscripciones (
    clave_unica bigint NOT NULL,
    carrera varchar(10) NOT NULL,
    plan smallint NOT NULL,
    generacion smallint NOT NULL,
    id_proceso varchar(20) NOT NULL,
    clave_ciclo_escolar varchar(9) NOT NULL,
    periodo varchar(10) NOT NULL,
    FOREIGN KEY (clave_ciclo_escolar, periodo) REFERENCES CiclosEscolares
);

CREATE TABLE Inscripciones (LIKE Preinscripciones INCLUDING ALL);

-- The intersemester term that follows the term of the given order, when that year has it.
CREATE FUNCTION dbo.fn_obtenerIntersemestral(ciclo varchar, orden smallint, tipo smallint)
RETURNS TABLE (periodo_intersemestral varchar, ciclo_meses_intersemestral varchar,
               mes_inicio_intersemestral smallint, mes_fin_intersemestral smallint)
LANGUAGE sql STABLE AS $$
    SELECT DP.periodo, CE.ciclo_meses, DP.mesInicio, DP.mesFin
    FROM DetallesPeriodos DP
    INNER JOIN CiclosEscolares CE ON CE.periodo = DP.periodo
    WHERE CE.clave_ciclo_escolar = fn_obtenerIntersemestral.ciclo
        AND DP.clave_tipo_periodo = fn_obtenerIntersemestral.tipo
        AND DP.orden = fn_obtenerIntersemestral.orden + 1
        AND DP.intersemestral = 1
$$;

-- Each term of each year in the ten columns that the library maps.
CREATE VIEW vCiclosEscolares AS
SELECT CE.clave_ciclo_escolar, DP.periodo, CE.ciclo_meses, DP.mesInicio, DP.mesFin, DP.clave_tipo_periodo,
    I.periodo_intersemestral, I.ciclo_meses_intersemestral, I.mes_inicio_intersemestral, I.mes_fin_intersemestral
FROM CiclosEscolares CE
INNER JOIN DetallesPeriodos DP ON DP.periodo = CE.periodo
LEFT JOIN LATERAL dbo.fn_obtenerIntersemestral(CE.clave_ciclo_escolar, DP.orden, DP.clave_tipo_periodo) I ON TRUE;

-- The dates of each term. A term of 'A-B' starts on the first day of mesInicio, in A when mesInicio
-- is 8 or more, else in B; it ends on the last day of mesFin, a year later when mesFin < mesInicio.
CREATE VIEW FechasCiclos AS
SELECT CE.clave_ciclo_escolar, CE.periodo, DP.orden, DP.intersemestral, F.fecha_inicio,
    (make_date(extract(year FROM F.fecha_inicio)::int + (DP.mesFin < DP.mesInicio)::int, DP.mesFin, 1)
        + interval '1 month - 1 day')::date AS fecha_fin
FROM CiclosEscolares CE
INNER JOIN DetallesPeriodos DP ON DP.periodo = CE.periodo
CROSS JOIN LATERAL (SELECT make_date(split_part(CE.clave_ciclo_escolar, '-',
    CASE WHEN DP.mesInicio >= 8 THEN 1 ELSE 2 END)::int, DP.mesInicio, 1) AS fecha_inicio) F;

-- The procedures, as functions of the same names.

-- First set: the regular term whose dates hold fecha (Actual true) and the regular term before it.
-- Second set: when ObtenerProcesoVigente is 1, the term with a process in force on fecha.
CREATE FUNCTION RetornaCicloActualYAnterior(TipoPeriodo integer, fecha timestamp, ObtenerProcesoVigente integer)
RETURNS SETOF refcursor LANGUAGE plpgsql AS $$
DECLARE
    inicio date;
    ciclos refcursor;
    vigente refcursor;
BEGIN
    SELECT F.fecha_inicio INTO inicio
    FROM vCiclosEscolares V INNER JOIN FechasCiclos F USING (clave_ciclo_escolar, periodo)
    WHERE V.clave_tipo_periodo = TipoPeriodo AND F.intersemestral = 0
        AND fecha::date BETWEEN F.fecha_inicio AND F.fecha_fin;

    OPEN ciclos FOR
        SELECT V.*, F.fecha_inicio = inicio AS Actual
        FROM vCiclosEscolares V INNER JOIN FechasCiclos F USING (clave_ciclo_escolar, periodo)
        WHERE V.clave_tipo_periodo = TipoPeriodo AND F.intersemestral = 0 AND F.fecha_inicio <= inicio
        ORDER BY F.fecha_inicio DESC LIMIT 2;
    RETURN NEXT ciclos;

    OPEN vigente FOR
        SELECT V.*
        FROM vCiclosEscolares V INNER JOIN Procesos P USING (clave_ciclo_escolar, periodo)
        WHERE ObtenerProcesoVigente = 1 AND V.clave_tipo_periodo = TipoPeriodo
            AND fecha::date BETWEEN P.fecha_inicio AND P.fecha_fin
        ORDER BY P.fecha_inicio DESC LIMIT 1;
    RETURN NEXT vigente;
END
$$;

-- The latest regular term that started on or before fecha; its students stay enrolled through the
-- holidays after it.
CREATE FUNCTION RetornaCicloEscolarInscritos(TipoPeriodo integer, fecha timestamp)
RETURNS SETOF vCiclosEscolares LANGUAGE sql STABLE AS $$
    SELECT V.*
    FROM vCiclosEscolares V INNER JOIN FechasCiclos F USING (clave_ciclo_escolar, periodo)
    WHERE V.clave_tipo_periodo = TipoPeriodo AND F.intersemestral = 0 AND F.fecha_inicio <= fecha::date
    ORDER BY F.fecha_inicio DESC LIMIT 1
$$;

-- The first regular term that starts on or after fecha.
CREATE FUNCTION RetornaCicloEscolarInicioCursos(TipoPeriodo integer, fecha timestamp)
RETURNS SETOF vCiclosEscolares LANGUAGE sql STABLE AS $$
    SELECT V.*
    FROM vCiclosEscolares V INNER JOIN FechasCiclos F USING (clave_ciclo_escolar, periodo)
    WHERE V.clave_tipo_periodo = TipoPeriodo AND F.intersemestral = 0 AND F.fecha_inicio >= fecha::date
    ORDER BY F.fecha_inicio LIMIT 1
$$;

-- The term, when one of its web processes is in force today.
CREATE FUNCTION RetornaCicloEscolarProcesoVigenteWEB(ciclo varchar, periodo varchar)
RETURNS SETOF vCiclosEscolares LANGUAGE sql STABLE AS $$
    SELECT V.*
    FROM vCiclosEscolares V
    WHERE V.clave_ciclo_escolar = RetornaCicloEscolarProcesoVigenteWEB.ciclo
        AND V.periodo = RetornaCicloEscolarProcesoVigenteWEB.periodo
        AND EXISTS (SELECT 1 FROM Procesos P
                    WHERE P.clave_ciclo_escolar = V.clave_ciclo_escolar AND P.periodo = V.periodo
                        AND P.web = 1 AND CURRENT_DATE BETWEEN P.fecha_inicio AND P.fecha_fin)
$$;

-- The student's latest term among the preinscription and inscription rows of that career, plan,
-- generation and process.
CREATE FUNCTION Regresa_Ciclo_Inscripciones_Final(clave_unica bigint, carrera varchar, plan smallint,
                                                   generacion smallint, id_proceso varchar)
RETURNS SETOF vCiclosEscolares LANGUAGE sql STABLE AS $$
    SELECT V.*
    FROM vCiclosEscolares V INNER JOIN FechasCiclos F USING (clave_ciclo_escolar, periodo)
    WHERE (V.clave_ciclo_escolar, V.periodo) IN (
        SELECT R.clave_ciclo_escolar, R.periodo
        FROM (SELECT * FROM Preinscripciones UNION ALL SELECT * FROM Inscripciones) R
        WHERE R.clave_unica = Regresa_Ciclo_Inscripciones_Final.clave_unica
            AND R.carrera = Regresa_Ciclo_Inscripciones_Final.carrera
            AND R.plan = Regresa_Ciclo_Inscripciones_Final.plan
            AND R.generacion = Regresa_Ciclo_Inscripciones_Final.generacion
            AND R.id_proceso = Regresa_Ciclo_Inscripciones_Final.id_proceso)
    ORDER BY V.clave_ciclo_escolar DESC, F.orden DESC LIMIT 1
$$;

-- Sample calendar.
INSERT INTO TiposPeriodos VALUES (1, 'SEMESTRAL');

INSERT INTO DetallesPeriodos VALUES
    ('AGO-DIC', 1, 1, 8, 12, 0),
    ('INV', 1, 2, 1, 1, 1),
    ('FEB-JUN', 1, 3, 2, 6, 0),
    ('VER', 1, 4, 7, 7, 1);

INSERT INTO CiclosEscolares VALUES
    ('2023-2024', 'AGO-DIC', 'AGOSTO-DICIEMBRE'),
    ('2023-2024', 'INV', 'ENERO'),
    ('2023-2024', 'FEB-JUN', 'FEBRERO-JUNIO'),
    ('2023-2024', 'VER', 'JULIO'),
    ('2024-2025', 'AGO-DIC', 'AGOSTO-DICIEMBRE'),
    ('2024-2025', 'INV', 'ENERO'),
    ('2024-2025', 'FEB-JUN', 'FEBRERO-JUNIO');

INSERT INTO Procesos VALUES ('INSCRIPCION', '2024-2025', 'AGO-DIC', '2024-06-01', '2024-07-31', 1);

INSERT INTO Inscripciones VALUES (123456, 'ISC', 2020, 2023, 'INSCRIPCION', '2023-2024', 'FEB-JUN');
INSERT INTO Preinscripciones VALUES (123456, 'ISC', 2020, 2023, 'INSCRIPCION', '2024-2025', 'AGO-DIC');
