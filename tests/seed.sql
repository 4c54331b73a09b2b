-- The data the tests print, and the README's example. Every run starts from it.
TRUNCATE hospital, multi_hospital, outlet, store, med_category, unit, item, item_stock, store_req, store_req_item, store_return, store_return_item,
    patient, consumption, consumption_item, damage, damage_item, stock_adj, stock_adj_item, dept_issue, dept_issue_item, item_transaction CASCADE;
INSERT INTO hospital (HospitalName, HospitalAddress1, HospitalAddress2, HospitalPhone, HospitalEmail, HospitalDecimal, HospitalInventoryDecimal)
VALUES ('City Care Hospital', '12 Lake Road', 'Kochi', '0484 200 300', 'care@example.org', 2, 3);
INSERT INTO multi_hospital VALUES ('H1', 'LAKE CLINIC'), ('H2', 'HILL CLINIC');
INSERT INTO outlet VALUES ('O1', 'MAIN PHARMACY', 'H1'), ('O2', 'WARD PHARMACY', 'H1'), ('O3', 'CASUALTY', 'H2');
INSERT INTO store VALUES ('S1', 'CENTRAL STORE');
INSERT INTO med_category VALUES ('C1', 'Tablets', NULL), ('C2', 'Surgical Items', 'N');
INSERT INTO unit VALUES ('U1', 'STRIP'), ('U2', 'NOS');
INSERT INTO item VALUES ('I1', 'PARA500', 'Paracetamol 500mg', 'C1', 'U1'), ('I2', 'AMOX250', 'Amoxicillin 250mg', 'C1', 'U1'),
    ('I3', 'GAUZE', 'Gauze Roll', 'C2', 'U2');

INSERT INTO store_req VALUES ('1', 'REQ/001', '2026-11-02 10:15', 'O1', 'S', 'S1', NULL, 'anna', 'H', 'P'),
    ('12', 'REQ/012', '2026-11-03 09:00', 'O1', 'P', NULL, 'O2', 'ben', 'L', 'B');
INSERT INTO store_req_item (SRM_SLNO, IT_CODE, SRN_UOMQTY, SRN_ITEMQTY, SRN_AQTY, SRN_QOH, SRN_REMARK) VALUES
    ('1', 'I1', 10, 10, 4, 8, 'urgent'), ('1', 'I2', 5, 5, 0, 5, NULL), ('12', 'I1', 3, 3, 1, 3, NULL), ('12', 'I3', 20, 15, 2, 15, NULL);
INSERT INTO item_stock VALUES (1, 'O1', 'I1', 'B101', '2027-06-30', 100, 5, 1.2, 2), (2, 'O1', 'I2', 'A22', '2027-03-31', 40, 0, 3.5, 5),
    (3, 'O1', 'I3', 'G1', '2028-01-31', 25, 0, 10, 15), (4, 'O2', 'I1', 'B102', '2027-08-31', 30, 2, 1.25, 2), (5, 'O2', 'I2', 'A20', '2026-12-31', 0, 0, 3.4, 5);

INSERT INTO store_return VALUES ('7', 'RET/007', '2026-11-05 16:40', 'O1', 'S1', 'ben', 'Near expiry');
INSERT INTO store_return_item (SMC_SLNO, ITN_SLNO, SDN_QTY, SDN_AMOUNT) VALUES ('7', 1, 10, 2), ('7', 2, 4, 5);

INSERT INTO patient VALUES ('P100', 'Mary Thomas');
INSERT INTO consumption VALUES ('21', 'CON/021', '2026-11-10', 'O1', NULL), ('22', 'CON/022', '2026-11-11', 'O1', 'P100');
INSERT INTO consumption_item (DEC_SLNO, ITN_SLNO, DED_QOH, DED_QTY, DED_LOOSE, DED_REMARKS) VALUES
    ('21', 1, 100, 2, 1, 'ward use'), ('21', 3, 25, 1, 0, NULL), ('22', 2, 40, 1, 0, NULL), ('22', 1, 98, 0, 4, NULL);
INSERT INTO damage VALUES ('31', 'DMG/031', '2026-11-12', 'O1');
INSERT INTO damage_item (DM_SLNO, ITN_SLNO, DMD_PURTYPE, DMD_QOH, DMD_QTY, DMD_AMOUNT) VALUES ('31', 1, 'Purchase', 100, 3, 6), ('31', 2, 'Free', 40, 2, 10);
INSERT INTO stock_adj VALUES ('41', '2026-11-14', 'O1');
INSERT INTO stock_adj_item (STD_SLNO, ITN_SLNO, STD_QTY, STD_LOOSE, STD_ADTYPE) VALUES ('41', 1, 5, 0, 'Excess'), ('41', 2, 2, 1, 'Short');

INSERT INTO dept_issue VALUES ('51', 'ISS/051', '2026-11-20 11:30', 'O1', 'O3');
INSERT INTO dept_issue_item (IM_SLNO, ITN_SLNO, IMD_QTY, IMD_LOOSE) VALUES ('51', 1, 4, 1), ('51', 3, 2, 0);

INSERT INTO item_transaction (OUC_CODE, ITN_SLNO, ITR_TRANSACTION, ITR_TYPE, ITR_DOCNO, ITR_DOCDATE, ITR_QTY, ITR_LOOSE, ITR_REMARKS) VALUES
    ('O1', 2, 'Receipt', 'STORE RECEIPT', 'REC/001', '2026-11-01 09:00', 40, 0, NULL),
    ('O1', 1, 'Issue', 'DEPARTMENT ISSUE', 'ISS/051', '2026-11-20 11:30', 4, 1, 'to casualty'),
    ('O1', 1, 'Issue', 'STOCK CONSUMPTION', 'CON/021', '2026-11-10 15:00', 2, 1, NULL),
    ('O2', 4, 'Receipt', 'STORE RECEIPT', 'REC/002', '2026-11-02 10:00', 30, 2, NULL),
    ('O1', 1, 'Receipt', 'STORE RECEIPT', 'REC/000', '2026-10-01 10:00', 100, 0, NULL);
