-- Data for example/sales_report.xml (PostgreSQL). Run as the report's user in its database:
--   psql -h 127.0.0.1 -p 5432 -U rpt -d rptdb -f example/sales_data.sql
-- Column names are lower case: the engine builds its control-break key from the lower-cased
-- ORDER BY text ("mainsql.region_code") and compares it case-sensitively with the field names
-- written in the report's [%mainsql.xxx%] placeholders.

DROP TABLE IF EXISTS sales;
DROP TABLE IF EXISTS region;

-- Looked up once per detail row by the report's sub SQL <subsql id="region">.
CREATE TABLE region (
    region_code CHAR(3)     NOT NULL PRIMARY KEY,
    region_name VARCHAR(40) NOT NULL,
    manager     VARCHAR(40) NOT NULL
);

-- The report orders by region_code only (every ORDER BY column would be another break level).
-- The rows are inserted already in (region_code, line_no) order, so the sort finds its input
-- presorted and keeps line_no order inside each group.
CREATE TABLE sales (
    region_code CHAR(3)       NOT NULL REFERENCES region (region_code),
    line_no     INT           NOT NULL,
    sale_date   DATE          NOT NULL,
    product     VARCHAR(40)   NOT NULL,   -- lower case: the report's "&xxx..." pattern capitalises it
    qty         INT           NOT NULL,
    unit_price  NUMERIC(10,2) NOT NULL,
    PRIMARY KEY (region_code, line_no)
);

INSERT INTO region (region_code, region_name, manager) VALUES
    ('EST', 'East Coast',   'Maria Lopez'),
    ('NTH', 'Northern Hub', 'Sean O''Neil'),
    ('WST', 'West Valley',  'Kenji Sato');

INSERT INTO sales (region_code, line_no, sale_date, product, qty, unit_price) VALUES
    ('EST',  1, '2024-01-03', 'steel bolt m8',        120,    0.35),
    ('EST',  2, '2024-01-05', 'hex nut m8',           200,    0.12),
    ('EST',  3, '2024-01-09', 'washer 8mm',           250,    0.05),
    ('EST',  4, '2024-01-12', 'angle bracket',         40,    2.75),
    ('EST',  5, '2024-01-15', 'hinge 75mm',            16,    4.90),
    ('EST',  6, '2024-01-19', 'cabinet handle',        24,    3.40),
    ('EST',  7, '2024-01-22', 'wood screw 4x40',      500,    0.04),
    ('EST',  8, '2024-01-26', 'wall plug 6mm',        300,    0.03),
    ('EST',  9, '2024-01-29', 'door stop',             10,    6.25),
    ('EST', 10, '2024-01-31', 'shelf support',         64,    0.80),
    ('EST', 11, '2024-02-02', 'coat hook',            30,    1.15),
    ('EST', 12, '2024-02-05', 'cable tie 200mm',     400,    0.02),
    ('EST', 13, '2024-02-07', 'drawer runner',         8,    7.80),
    ('EST', 14, '2024-02-09', 'corner brace',         36,    0.65),
    ('EST', 15, '2024-02-12', 'hasp and staple',       6,    3.95),
    ('EST', 16, '2024-02-14', 'picture hook',        150,    0.09),
    ('NTH',  1, '2024-02-01', 'steel bolt m10',        80,    0.55),
    ('NTH',  2, '2024-02-02', 'hex nut m10',          160,    0.18),
    ('NTH',  3, '2024-02-06', 'spring washer',        180,    0.07),
    ('NTH',  4, '2024-02-08', 'gate latch',            12,   12.50),
    ('NTH',  5, '2024-02-13', 'padlock 40mm',           8,   15.99),
    ('NTH',  6, '2024-02-16', 'chain 5mm (per m)',     25,    3.20),
    ('NTH',  7, '2024-02-20', 'eye bolt m8',           30,    1.45),
    ('NTH',  8, '2024-02-22', 'turnbuckle',            14,    4.10),
    ('NTH',  9, '2024-02-26', 'wire rope clip',        40,    0.95),
    ('NTH', 10, '2024-02-28', 'shackle 6mm',           20,    2.30),
    ('NTH', 11, '2024-03-01', 'carabiner 8mm',        16,    2.60),
    ('NTH', 12, '2024-03-04', 'rope 10mm (per m)',    50,    0.85),
    ('NTH', 13, '2024-03-06', 'thimble 6mm',          40,    0.30),
    ('NTH', 14, '2024-03-08', 'swivel hook',          10,    3.70),
    ('NTH', 15, '2024-03-11', 'chain link 6mm',       24,    1.10),
    ('NTH', 16, '2024-03-13', 'ratchet strap',         6,    9.90),
    ('WST',  1, '2024-03-01', 'drill bit set',          5,   24.00),
    ('WST',  2, '2024-03-04', 'masonry bit 8mm',       15,    3.75),
    ('WST',  3, '2024-03-07', 'saw blade 250mm',        6,   18.40),
    ('WST',  4, '2024-03-11', 'sanding disc p120',    100,    0.45),
    ('WST',  5, '2024-03-14', 'cutting disc 115mm',    50,    1.20),
    ('WST',  6, '2024-03-18', 'tape measure 5m',       12,    7.90),
    ('WST',  7, '2024-03-20', 'spirit level 60cm',      4,   21.50),
    ('WST',  8, '2024-03-25', 'utility knife',         18,    5.60),
    ('WST',  9, '2024-03-27', 'spare blades (10)',     30,    2.10),
    ('WST', 10, '2024-03-29', 'work gloves',           24,    3.30),
    ('WST', 11, '2024-04-01', 'paint brush 50mm',     20,    2.45),
    ('WST', 12, '2024-04-03', 'roller set',            8,    8.75),
    ('WST', 13, '2024-04-05', 'masking tape',         36,    1.60),
    ('WST', 14, '2024-04-08', 'dust mask (5)',        15,    4.20),
    ('WST', 15, '2024-04-10', 'safety glasses',       10,    5.30),
    ('WST', 16, '2024-04-12', 'ear plugs (10)',       25,    1.90);

-- Figures the subtotal and grand-total lines show:
--   EST 16 lines, qty 2154, amount 656.70; NTH 16, 715, 847.12; WST 16, 378, 1,155.55;
--   total 48, 3247, 2,659.37.
-- SELECT region_code, COUNT(*), SUM(qty), SUM(qty*unit_price) FROM sales GROUP BY ROLLUP (region_code);
