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

-- Clinics, their outlets (pharmacies and departments) and the main stores.
CREATE TABLE IF NOT EXISTS multi_hospital (
    MH_CODE varchar(10) PRIMARY KEY,
    MHC_DESC varchar(100) NOT NULL
);
CREATE TABLE IF NOT EXISTS outlet (
    OUC_CODE varchar(10) PRIMARY KEY,
    OUC_DESC varchar(100) NOT NULL,
    MH_CODE varchar(10) REFERENCES multi_hospital
);
CREATE TABLE IF NOT EXISTS store (
    ST_CODE varchar(10) PRIMARY KEY,
    ST_DESC varchar(100) NOT NULL
);

-- Items, their categories (MCC_BATCHRQD N: no batch is kept) and units.
CREATE TABLE IF NOT EXISTS med_category (
    MCC_CODE varchar(10) PRIMARY KEY,
    MCC_DESC varchar(100) NOT NULL,
    MCC_BATCHRQD char(1) DEFAULT 'Y'
);
CREATE TABLE IF NOT EXISTS unit (
    UNC_CODE varchar(10) PRIMARY KEY,
    UNC_ALIAS varchar(20) NOT NULL
);
CREATE TABLE IF NOT EXISTS item (
    IT_CODE varchar(20) PRIMARY KEY,
    ITC_ALIAS varchar(30) NOT NULL,
    ITC_DESC varchar(200) NOT NULL,
    MCC_CODE varchar(10) NOT NULL REFERENCES med_category,
    UNC_CODE varchar(10) REFERENCES unit
);

-- Requisitions of an outlet to a store (SRM_REQTO S, ST_CODE) or to a pharmacy (P, SRM_TOOUTLET).
-- SRM_PRIORITY H high, else low; SRM_TYPE P specific, S stock, B based on sales.
CREATE TABLE IF NOT EXISTS store_req (
    SRM_SLNO varchar(20) PRIMARY KEY,
    SRM_NO varchar(20) NOT NULL,
    SRM_DATE timestamp NOT NULL,
    OUC_CODE varchar(10) NOT NULL REFERENCES outlet,
    SRM_REQTO char(1) NOT NULL,
    ST_CODE varchar(10) REFERENCES store,
    SRM_TOOUTLET varchar(10) REFERENCES outlet,
    SRM_USER varchar(50),
    SRM_PRIORITY char(1),
    SRM_TYPE char(1)
);
CREATE TABLE IF NOT EXISTS store_req_item (
    SRN_SLNO serial PRIMARY KEY,
    SRM_SLNO varchar(20) NOT NULL REFERENCES store_req,
    IT_CODE varchar(20) NOT NULL REFERENCES item,
    SRN_UOMQTY numeric(12, 3),
    SRN_ITEMQTY numeric(12, 3),
    SRN_AQTY numeric(12, 3),
    SRN_QOH numeric(12, 3),
    SRN_REMARK varchar(200)
);

-- The stock of an outlet: a row a batch of an item, quantity and loose units, purchase rate and MRP.
CREATE TABLE IF NOT EXISTS item_stock (
    ITN_SLNO serial PRIMARY KEY,
    OUC_CODE varchar(10) NOT NULL REFERENCES outlet,
    IT_CODE varchar(20) NOT NULL REFERENCES item,
    ITC_BATCHNO varchar(30),
    ITD_EXPDATE date,
    ITN_QTY numeric(12, 3) NOT NULL DEFAULT 0,
    ITN_LOOSE numeric(12, 3) NOT NULL DEFAULT 0,
    ITN_PRATE numeric(12, 3),
    ITN_MRP numeric(12, 3)
);

-- Returns of an outlet's stock batches to a store.
CREATE TABLE IF NOT EXISTS store_return (
    SMC_SLNO varchar(20) PRIMARY KEY,
    SMC_NO varchar(20) NOT NULL,
    SMC_DATE timestamp NOT NULL,
    OUC_CODE varchar(10) NOT NULL REFERENCES outlet,
    ST_CODE varchar(10) NOT NULL REFERENCES store,
    SMC_USER varchar(50),
    SMC_ENTREMARKS varchar(200)
);
CREATE TABLE IF NOT EXISTS store_return_item (
    SDN_SLNO serial PRIMARY KEY,
    SMC_SLNO varchar(20) NOT NULL REFERENCES store_return,
    ITN_SLNO int NOT NULL REFERENCES item_stock,
    SDN_QTY numeric(12, 3),
    SDN_AMOUNT numeric(12, 3)
);

-- Stock consumed by an outlet, for a patient (PT_NO) or for the outlet's own use.
CREATE TABLE IF NOT EXISTS patient (
    PT_NO varchar(20) PRIMARY KEY,
    PTC_PTNAME varchar(100) NOT NULL
);
CREATE TABLE IF NOT EXISTS consumption (
    DEC_SLNO varchar(20) PRIMARY KEY,
    DEC_NO varchar(20) NOT NULL,
    DED_DATE date NOT NULL,
    OUC_CODE varchar(10) NOT NULL REFERENCES outlet,
    PT_NO varchar(20) REFERENCES patient
);
CREATE TABLE IF NOT EXISTS consumption_item (
    DED_SLNO serial PRIMARY KEY,
    DEC_SLNO varchar(20) NOT NULL REFERENCES consumption,
    ITN_SLNO int NOT NULL REFERENCES item_stock,
    DED_QOH numeric(12, 3),
    DED_QTY numeric(12, 3),
    DED_LOOSE numeric(12, 3),
    DED_REMARKS varchar(200)
);

-- Damaged stock written off by an outlet.
CREATE TABLE IF NOT EXISTS damage (
    DM_SLNO varchar(20) PRIMARY KEY,
    DM_NO varchar(20) NOT NULL,
    DMD_DATE date NOT NULL,
    OUC_CODE varchar(10) NOT NULL REFERENCES outlet
);
CREATE TABLE IF NOT EXISTS damage_item (
    DMD_SLNO serial PRIMARY KEY,
    DM_SLNO varchar(20) NOT NULL REFERENCES damage,
    ITN_SLNO int NOT NULL REFERENCES item_stock,
    DMD_PURTYPE varchar(20),
    DMD_QOH numeric(12, 3),
    DMD_QTY numeric(12, 3),
    DMD_AMOUNT numeric(12, 3)
);

-- Stock adjustments of an outlet: each batch found in excess or short.
CREATE TABLE IF NOT EXISTS stock_adj (
    STD_SLNO varchar(20) PRIMARY KEY,
    STD_DATE date NOT NULL,
    OUC_CODE varchar(10) NOT NULL REFERENCES outlet
);
CREATE TABLE IF NOT EXISTS stock_adj_item (
    SAD_SLNO serial PRIMARY KEY,
    STD_SLNO varchar(20) NOT NULL REFERENCES stock_adj,
    ITN_SLNO int NOT NULL REFERENCES item_stock,
    STD_QTY numeric(12, 3),
    STD_LOOSE numeric(12, 3),
    STD_ADTYPE varchar(10)
);

-- Issues of an outlet's stock batches to the outlet of a department.
CREATE TABLE IF NOT EXISTS dept_issue (
    IM_SLNO varchar(20) PRIMARY KEY,
    IM_NO varchar(20) NOT NULL,
    IMD_DATE timestamp NOT NULL,
    OUC_CODE varchar(10) NOT NULL REFERENCES outlet,
    IM_TOOUTLET varchar(10) NOT NULL REFERENCES outlet
);
CREATE TABLE IF NOT EXISTS dept_issue_item (
    IMD_SLNO serial PRIMARY KEY,
    IM_SLNO varchar(20) NOT NULL REFERENCES dept_issue,
    ITN_SLNO int NOT NULL REFERENCES item_stock,
    IMD_QTY numeric(12, 3),
    IMD_LOOSE numeric(12, 3)
);

-- Every movement of an outlet's stock batches: the transaction it belongs to (ITR_TRANSACTION),
-- its kind (ITR_TYPE) and document.
CREATE TABLE IF NOT EXISTS item_transaction (
    ITR_SLNO serial PRIMARY KEY,
    OUC_CODE varchar(10) NOT NULL REFERENCES outlet,
    ITN_SLNO int NOT NULL REFERENCES item_stock,
    ITR_TRANSACTION varchar(30) NOT NULL,
    ITR_TYPE varchar(50),
    ITR_DOCNO varchar(20),
    ITR_DOCDATE timestamp NOT NULL,
    ITR_QTY numeric(12, 3),
    ITR_LOOSE numeric(12, 3),
    ITR_REMARKS varchar(200)
);
