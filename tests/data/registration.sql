-- Test data: registration and master look-ups (keys start with R; hospitals RH1, RH2).
INSERT INTO NATIONALITY (NC_CODE, NCC_NATION) VALUES ('R1', 'Indian');
INSERT INTO STATE (ST_CODE, ST_DESC, NC_CODE) VALUES ('RTN', 'Tamil Nadu', 'R1');
INSERT INTO DISTRICT (DT_CODE, DT_DESC, ST_CODE) VALUES ('RS1', 'Salem North', 'RTN'), ('RS2', 'Salem South', 'RTN'), ('RV1', 'Vellore', 'RTN');
INSERT INTO TALUK (TK_CODE, TKC_DESC, DT_CODE) VALUES ('RT1', 'Omalur', 'RS1');
INSERT INTO REGION (RG_CODE, RGC_DESC, RGC_PIN, TK_CODE) VALUES ('R1', 'Fairlands', '636016', 'RT1'), ('R2', 'Fairview', '636017', 'RT1'), ('R3', 'Hasthampatti', '636007', 'RT1');
INSERT INTO OCCUPATION (OC_CODE, OCC_DESC) VALUES ('R1', 'Teacher'), ('R2', 'Teaching Assistant'), ('R3', 'Farmer');
INSERT INTO BLOODGROUP (BLOODGROUPCODE, BGRPNAME, BGC_RHTYPE) VALUES ('R1', 'A+', 'POS'), ('R2', 'AB-', 'NEG'), ('R3', 'O+', 'POS');
INSERT INTO AGENT (AG_CODE, AGC_NAME) VALUES ('R1', 'Ravi Agencies'), ('R2', 'Ravi Travels'), ('R3', 'Suresh Tours');
INSERT INTO TAX (TX_CODE, TXC_DESC, TXN_SALPER) VALUES ('R1', 'GST 5%', 5), ('R2', 'GST 12%', 12), ('R3', 'Service Cess', 1.5);
INSERT INTO SCHEME (SC_CODE, SCC_DESC) VALUES ('R1', 'Gold Plan'), ('R2', 'Gold Plus'), ('R3', 'Silver Plan'), ('R4', 'Gold''s Choice');
INSERT INTO TPA (TPACODE, TPANAME, TPASCHEMECODE) VALUES ('R1', 'MediLink TPA', 'R1'), ('R2', 'MediPlus TPA', NULL), ('R3', 'CareFirst TPA', 'R3');
INSERT INTO DEPARTMENT (DP_CODE, DPC_DESC, DPC_PTNOSTARTCHAR, DPC_CONSULTING, MH_CODE) VALUES
    ('R1', 'Cardiology', 'C', 'Y', 'RH1'), ('R2', 'Cardiac Surgery', 'S', 'Y', 'RH1'), ('R3', 'Cardio Rehab', 'R', 'N', 'RH1'),
    ('R4', 'Neurology', 'N', 'Y', 'RH1'), ('R5', 'Cardio Lab', 'L', 'Y', 'RH2'), ('R6', 'Ear (ENT)', 'E', 'Y', 'RH1');
INSERT INTO CUSTOMER (CU_CODE, CUC_NAME) VALUES ('R1', 'Northwind Corp');
INSERT INTO INSURANCE (IN_CODE, INC_DESC, ONLVALIDTN, INC_COPAYDED_SPLIT, INC_MEMIDFORMAT, CU_CODE, MH_CODE) VALUES
    ('R1', 'Starlit Health', 'Y', 'N', 'AA9999', 'R1', 'RH1'), ('R2', 'Starlit Life', 'N', 'Y', NULL, NULL, 'RH1'),
    ('R3', 'Unity Assurance', 'N', 'N', NULL, NULL, 'RH1'), ('R4', 'Starlit Mutual', 'N', 'N', NULL, NULL, 'RH2'), ('R5', 'Starlit O''Brien', 'N', 'N', NULL, NULL, 'RH1');
INSERT INTO INSURANCEORGANISATION (ORGANISATIONCODE, ORGANISATION) VALUES ('R1', 'Contoso Health'), ('R2', 'Contoso Care'), ('R3', 'Fabrikam'), ('R4', 'Contoso''s Clinic');
INSERT INTO DESIGNATION (DS_CODE, DSC_DESC) VALUES ('R1', 'Staff Nurse');
INSERT INTO COMPANY (CO_CODE, COC_NAME) VALUES ('R1', 'Riverside Hospitals');
INSERT INTO EMPLOYMAST (EM_CODE, EMC_ALIAS, EMC_NAME, EMD_DOJ, EMN_AGEYRS, DS_CODE, DP_CODE, CO_CODE, SC_CODE) VALUES
    ('R01', 'RE001', 'RANI KUMAR', TO_DATE('01/06/2015', 'dd/MM/yyyy'), 34, 'R1', 'R1', 'R1', 'R1'),
    ('R02', 'RE002', 'RAVI MENON', TO_DATE('15/01/2020', 'dd/MM/yyyy'), 41, 'R1', 'R1', 'R1', 'R1'),
    ('R03', 'RX100', 'ANIL RAVI', TO_DATE('10/03/2023', 'dd/MM/yyyy'), NULL, NULL, NULL, NULL, NULL);
INSERT INTO PFOPTION (PFOP_SLNO, PFC_OPTION) VALUES ('R1', 'EXCELLENT SERVICE'), ('R2', 'EXCELLENT FOOD'), ('R3', 'POOR WAITING AREA');
