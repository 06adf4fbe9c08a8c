-- The tests' own rows: every table of db/schema.sql is emptied and filled anew.
TRUNCATE BUILDMAST, FLOORMAST, NURSTATION, BED, HK_LOCATION, HK_CLEANREQ, EMPMASTER, SHIFTMAST, HK_DUTYPLAN, HK_DUTYPLANDETL,
    OUTLET, DIETTYPE, SUPPLYTIME, EXTRAFOOD, DOCTOR RESTART IDENTITY CASCADE;

INSERT INTO BUILDMAST VALUES ('B1', 'MAIN BLOCK'), ('B2', 'WEST WING');
INSERT INTO FLOORMAST VALUES ('B1', 'F1', 'GROUND FLOOR'), ('B1', 'F2', 'FIRST FLOOR'), ('B2', 'F1', 'WEST GROUND');
INSERT INTO NURSTATION VALUES ('NS1', 'WARD A', 'Y', 'B1', 'F1'), ('NS2', 'WARD B', 'Y', 'B1', 'F2'), ('NS3', 'WARD CLOSED', 'N', 'B1', 'F1');
INSERT INTO BED VALUES ('BD1', 'A-01', 'O', 'NS1'), ('BD2', 'A-02', 'V', 'NS1'), ('BD3', 'A-03', 'V', 'NS1'),
    ('BD4', 'B-01', 'V', 'NS2'), ('BD5', 'B-02', 'V', 'NS2');
INSERT INTO HK_LOCATION VALUES ('L1', 'LOBBY', 'Y', 'B1', 'F1'), ('L2', 'PHARMACY', 'Y', 'B1', 'F1'), ('L3', 'LAB', 'Y', 'B1', 'F2'),
    ('L4', 'OLD STORE', 'N', 'B1', 'F1'), ('L5', 'WEST HALL', 'Y', 'B2', 'F1');
-- BD1: cleaned, then requested again; BD2: on cleaning but on hold; BD3: never requested; BD4 not ready; BD5 fumigation.
INSERT INTO HK_CLEANREQ (BD_CODE, HL_CODE, REQ_DATE, CL_STATUS, REQ_STATUS) VALUES
    ('BD1', NULL, '2026-12-14 08:00', 'C', 'A'), ('BD1', NULL, '2026-12-16 09:30', 'R', 'A'), ('BD2', NULL, '2026-12-16 07:00', 'O', 'H'),
    ('BD4', NULL, '2026-12-16 06:00', 'N', 'A'), ('BD5', NULL, '2026-12-15 10:00', 'F', 'A'),
    (NULL, 'L1', '2026-12-16 09:00', 'R', 'A'), (NULL, 'L2', '2026-12-16 09:00', 'O', 'A'), (NULL, 'L3', '2026-12-16 09:00', 'R', 'H'),
    (NULL, 'L4', '2026-12-16 09:00', 'R', 'A');
INSERT INTO EMPMASTER VALUES ('E1', 'ANNA SMITH', 'Y', 'HK'), ('E2', 'ANDREW JONES', 'N', 'HK'), ('E3', 'BOB BROWN', 'Y', 'HK'), ('E4', 'ANITA NURSE', 'Y', 'NUR');
INSERT INTO SHIFTMAST VALUES ('S1', 'MORNING'), ('S2', 'NIGHT');
INSERT INTO HK_DUTYPLAN VALUES ('P1', '2026-12-01', '2026-12-31', 'DECEMBER PLAN', 'W'), ('P2', current_date, current_date, 'TODAY', 'D'),
    ('P3', '2027-01-01', '2027-01-31', 'NO PLACES YET', 'M');
-- ANNA cleans the lobby on the 15th and 16th, and bed A-01 on the 14th only; BOB has bed A-01 on the 15th and 16th.
INSERT INTO HK_DUTYPLANDETL VALUES ('P1', 'E1', 'S1', 'SUN', 'L1', 'B1', 'F1', NULL, NULL, '2026-12-15'),
    ('P1', 'E1', 'S1', 'SUN', 'L1', 'B1', 'F1', NULL, NULL, '2026-12-16'), ('P1', 'E1', 'S1', 'SUN', NULL, 'B1', 'F1', 'BD1', 'NS1', '2026-12-14'),
    ('P1', 'E3', 'S2', 'NON', NULL, 'B1', 'F1', 'BD1', 'NS1', '2026-12-15'), ('P1', 'E3', 'S2', 'NON', NULL, 'B1', 'F1', 'BD1', 'NS1', '2026-12-16');
-- ANNA has bed B-02 on the day the tests run.
INSERT INTO HK_DUTYPLANDETL VALUES ('P2', 'E1', 'S1', 'NON', NULL, 'B1', 'F2', 'BD5', 'NS2', current_date);
INSERT INTO OUTLET VALUES ('OU1', 'H', 'MAIN OUTLET'), ('OU1', 'P', 'PHARMACY OUTLET');
