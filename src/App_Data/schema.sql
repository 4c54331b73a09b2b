-- The hospital database of the print page. start.sh applies it; every statement may run again.

-- The hospital: its header on the prints and its decimal settings.
CREATE TABLE IF NOT EXISTS hospital (
    HospitalName varchar(200) NOT NULL,
    HospitalAddress1 varchar(200),
    HospitalAddress2 varchar(200),
    HospitalAddress3 varchar(200),
    HospitalAddress4 varchar(200),
    HospitalPhone varchar(50),
    HospitalEmail varchar(100),
    HospitalDecimal int NOT NULL DEFAULT 2,
    HospitalInventoryDecimal int NOT NULL DEFAULT 2
);
