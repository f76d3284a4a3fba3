-- Database: BDAnv_<licence>_<year> (e.g. BDAnv_000999_2025)
-- The name depends on the licence and the year, so this script names no database: the loader
-- creates it and switches to it (CREATE DATABASE x; USE x;) before running the script.
-- Sales history for the statistics report, as far as the back end uses it. No seed data.

-- Total sales per day.
CREATE TABLE AnvVtaTot (
    AnvVtaTot_Fecha datetime NOT NULL,
    AnvVtaTot_Importe decimal(18,4) NOT NULL DEFAULT 0
)
GO
