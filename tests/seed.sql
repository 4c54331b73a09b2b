-- The data the tests print, and the README's example. Every run starts from it.
TRUNCATE hospital;
INSERT INTO hospital (HospitalName, HospitalAddress1, HospitalAddress2, HospitalPhone, HospitalEmail, HospitalDecimal, HospitalInventoryDecimal)
VALUES ('City Care Hospital', '12 Lake Road', 'Kochi', '0484 200 300', 'care@example.org', 2, 3);
