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
