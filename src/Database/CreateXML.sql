-- The database of CreateXML, SQLite dialect. Make a database with:
--   sqlite3 <DatabaseDirectory>/CreateXML.db < CreateXML.sql
-- Columns are named after the model classes' properties (JobNumber is Job_Number).

-- The companies, looked up by CR number for the reports.
CREATE TABLE ttec_party (
    Company_CR_Number TEXT PRIMARY KEY,
    Company_Name_1 TEXT,
    Company_Name_2 TEXT,
    Company_Name_3 TEXT
);

-- One row per message sent or received.
CREATE TABLE ttec_ted_tradenet_message (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Message_Type TEXT,
    Message_Status TEXT,
    Document_Status TEXT,
    Date_Created DATETIME,
    Date_Submitted DATETIME,
    Date_Received DATETIME,
    Permit_Print_Indicator TEXT,
    Received_Interchange_Number TEXT
);

-- The entries that Reports.Write_Audit_Trail stores.
CREATE TABLE ttec_audit_trail (
    CR_Number TEXT,
    User_ID TEXT,
    Function_Name TEXT,
    Action TEXT,
    Execution_Date_Time DATETIME
);

-- Received customs code tables. A CUSCOM message stages each code in a *_temp table (columns
-- named as the update jobs read them); on its effective date the job applies it to the master
-- table (columns named after the structures' members) and removes it from staging. Flags and
-- rates the message does not carry default to 0.
CREATE TABLE ttec_country_code_temp (
    Country_Code TEXT PRIMARY KEY,
    Country_Name TEXT,
    PO_Import_Indicator INTEGER DEFAULT 0,
    PO_Export_Indicator INTEGER DEFAULT 0,
    PO_Both_Indicator INTEGER DEFAULT 0,
    PO_Description TEXT,
    ReleaseNumber TEXT,
    ReleaseDate DATETIME,
    PreviousReleaseNumber TEXT,
    PreviousReleaseDate DATETIME,
    ReferenceID TEXT,
    EffectiveDate DATETIME,
    ExpiryDate DATETIME,
    OperationCode TEXT,
    Time_Stamp DATETIME
);

CREATE TABLE ttec_country_code (
    Country_Code TEXT PRIMARY KEY,
    Country_Name TEXT,
    PO_Import_Indicator INTEGER,
    PO_Export_Indicator INTEGER,
    PO_Both_Indicator INTEGER,
    PO_Description TEXT,
    Release_Number TEXT,
    Release_Date DATETIME,
    Previous_Release_Number TEXT,
    Previous_Release_Date DATETIME,
    Reference_ID TEXT,
    Effective_Date DATETIME,
    Expiry_Date DATETIME,
    Time_Stamp DATETIME
);

CREATE TABLE ttec_international_port_code_temp (
    Port_Code TEXT PRIMARY KEY,
    Port_Name TEXT,
    PO_Import_Indicator INTEGER DEFAULT 0,
    PO_Export_Indicator INTEGER DEFAULT 0,
    PO_Both_Indicator INTEGER DEFAULT 0,
    PO_Description TEXT,
    ReleaseNumber TEXT,
    ReleaseDate DATETIME,
    PreviousReleaseNumber TEXT,
    PreviousReleaseDate DATETIME,
    ReferenceID TEXT,
    EffectiveDate DATETIME,
    ExpiryDate DATETIME,
    OperationCode TEXT,
    Time_Stamp DATETIME
);

CREATE TABLE ttec_international_port_code (
    Port_Code TEXT PRIMARY KEY,
    Port_Name TEXT,
    PO_Import_Indicator INTEGER,
    PO_Export_Indicator INTEGER,
    PO_Both_Indicator INTEGER,
    PO_Description TEXT,
    Release_Number TEXT,
    Release_Date DATETIME,
    Previous_Release_Number TEXT,
    Previous_Release_Date DATETIME,
    Reference_ID TEXT,
    Effective_Date DATETIME,
    Expiry_Date DATETIME,
    Time_Stamp DATETIME
);

CREATE TABLE ttec_singapore_place_code_temp (
    Inhouse_Short_Code TEXT PRIMARY KEY,
    Place_Code TEXT,
    Place_Description TEXT,
    Place_Name_Address_1 TEXT,
    Place_Name_Address_2 TEXT,
    Place_Name_Address_3 TEXT,
    Place_Category TEXT,
    ReleaseNumber TEXT,
    ReleaseDate DATETIME,
    PreviousReleaseNumber TEXT,
    PreviousReleaseDate DATETIME,
    ReferenceID TEXT,
    EffectiveDate DATETIME,
    ExpiryDate DATETIME,
    OperationCode TEXT,
    Time_Stamp DATETIME
);

CREATE TABLE ttec_singapore_place_code (
    Inhouse_Short_Code TEXT PRIMARY KEY,
    Place_Code TEXT,
    Place_Description TEXT,
    Place_Name_Address_1 TEXT,
    Place_Name_Address_2 TEXT,
    Place_Name_Address_3 TEXT,
    Place_Category TEXT,
    Release_Number TEXT,
    Release_Date DATETIME,
    Previous_Release_Number TEXT,
    Previous_Release_Date DATETIME,
    Reference_ID TEXT,
    Effective_Date DATETIME,
    Expiry_Date DATETIME,
    Time_Stamp DATETIME
);

CREATE TABLE ttec_customs_procedure_code_link_hs_temp (
    Inhouse_Short_Code TEXT,
    AdditionalProcedureCode TEXT,
    CustomsProcedureCode TEXT,
    Description TEXT,
    ReleaseNumber TEXT,
    ReleaseDate DATETIME,
    PreviousReleaseNumber TEXT,
    PreviousReleaseDate DATETIME,
    ReferenceID TEXT,
    EffectiveDate DATETIME,
    ExpiryDate DATETIME,
    OperationCode TEXT,
    PRIMARY KEY (Inhouse_Short_Code, AdditionalProcedureCode, CustomsProcedureCode)
);

CREATE TABLE ttec_customs_procedure_code_link_hs (
    Inhouse_Short_Code TEXT,
    Additional_Procedure_Code TEXT,
    Customs_Procedure_Code TEXT,
    Description TEXT,
    Release_Number TEXT,
    Release_Date DATETIME,
    Previous_Release_Number TEXT,
    Previous_Release_Date DATETIME,
    Reference_ID TEXT,
    Effective_Date DATETIME,
    Expiry_Date DATETIME,
    PRIMARY KEY (Inhouse_Short_Code, Customs_Procedure_Code)
);

CREATE TABLE ttec_harmonise_system_code_temp (
    Inhouse_Short_Code TEXT PRIMARY KEY,
    HS_Code TEXT,
    SITC_Code TEXT,
    Description_1 TEXT,
    Description_2 TEXT,
    Description_3 TEXT,
    Description_4 TEXT,
    Description_5 TEXT,
    Description_6 TEXT,
    Description_7 TEXT,
    Description_8 TEXT,
    Description_9 TEXT,
    Description_10 TEXT,
    Description_11 TEXT,
    HS_UOM TEXT,
    HS_Type TEXT,
    Six_Digit_AHTN_Indicator INTEGER DEFAULT 0,
    Brand TEXT,
    Model TEXT,
    Controlled_Indicator INTEGER DEFAULT 0,
    Import_Indicator INTEGER,
    Export_Indicator INTEGER,
    Transhipment_Indicator INTEGER,
    Duty_Rate_Description TEXT,
    Duty_Rate_UOM TEXT,
    Duty_Rate_Type TEXT,
    Duty_Rate_1_Full NUMERIC DEFAULT 0,
    Duty_Rate_2_Excise NUMERIC DEFAULT 0,
    Duty_Rate_3 NUMERIC DEFAULT 0,
    Other_Tax_Rate NUMERIC DEFAULT 0,
    Preferential_Rate NUMERIC DEFAULT 0,
    PO_Import_Indicator INTEGER DEFAULT 0,
    PO_Export_Indicator INTEGER DEFAULT 0,
    PO_Both_Indicator INTEGER DEFAULT 0,
    PO_Description TEXT,
    IM_CA_Description TEXT,
    EX_CA_Description TEXT,
    TP_CA_Description TEXT,
    ReleaseNumber TEXT,
    ReleaseDate DATETIME,
    PreviousReleaseNumber TEXT,
    PreviousReleaseDate DATETIME,
    ReferenceID TEXT,
    EffectiveDate DATETIME,
    ExpiryDate DATETIME,
    OperationCode TEXT
);

CREATE TABLE ttec_harmonise_system_code (
    Inhouse_Short_Code TEXT PRIMARY KEY,
    HS_Code TEXT,
    SITC_Code TEXT,
    Description_1 TEXT,
    Description_2 TEXT,
    Description_3 TEXT,
    Description_4 TEXT,
    Description_5 TEXT,
    Description_6 TEXT,
    Description_7 TEXT,
    Description_8 TEXT,
    Description_9 TEXT,
    Description_10 TEXT,
    Description_11 TEXT,
    HSUOM TEXT,
    HS_Type TEXT,
    Six_Digit_AHTN_Indicator INTEGER,
    Brand TEXT,
    Model TEXT,
    Controlled_Indicator INTEGER,
    Import_Indicator INTEGER,
    Export_Indicator INTEGER,
    Transhipment_Indicator INTEGER,
    Duty_Rate_Description TEXT,
    Duty_Rate_UOM TEXT,
    Duty_Rate_Type TEXT,
    Duty_Rate_1_Full NUMERIC,
    Duty_Rate_2_Excise NUMERIC,
    Duty_Rate_3 NUMERIC,
    Other_Tax_Rate NUMERIC,
    Preferential_Rate NUMERIC,
    PO_Import_Indicator INTEGER,
    PO_Export_Indicator INTEGER,
    PO_Both_Indicator INTEGER,
    PO_Description TEXT,
    Import_CA_Description TEXT,
    Export_CA_Description TEXT,
    Transhipment_CA_Description TEXT,
    Release_Number TEXT,
    Release_Date DATETIME,
    Previous_Release_Number TEXT,
    Previous_Release_Date DATETIME,
    Reference_ID TEXT,
    Effective_Date DATETIME,
    Expiry_Date DATETIME
);

CREATE TABLE ttec_casc_product_code_link_hs_temp (
    Inhouse_Short_Code TEXT,
    CASC_Product_Code TEXT,
    CASC_Product_Quantity NUMERIC,
    CASC_Product_UOM TEXT,
    Description_1 TEXT,
    Import_Indicator INTEGER,
    Export_Indicator INTEGER,
    Transhipment_Indicator INTEGER,
    IM_Control_Departement TEXT,
    EX_Control_Departement TEXT,
    TP_Control_Departement TEXT,
    IM_CD_Description TEXT,
    EX_CD_Description TEXT,
    TP_CD_Description TEXT,
    ReleaseNumber TEXT,
    ReleaseDate DATETIME,
    PreviousReleaseNumber TEXT,
    PreviousReleaseDate DATETIME,
    ReferenceID TEXT,
    EffectiveDate DATETIME,
    ExpiryDate DATETIME,
    OperationCode TEXT,
    Time_Stamp DATETIME,
    PRIMARY KEY (Inhouse_Short_Code, CASC_Product_Code)
);

CREATE TABLE ttec_casc_product_code_link_hs (
    Inhouse_Short_Code TEXT,
    CASC_Product_Code TEXT,
    CASC_Product_Quantity NUMERIC,
    CASC_Product_UOM TEXT,
    Description_1 TEXT,
    Import_Indicator INTEGER,
    Export_Indicator INTEGER,
    Transhipment_Indicator INTEGER,
    Import_Control_Departement TEXT,
    Export_Control_Departement TEXT,
    Transhipment_Control_Departement TEXT,
    Import_CD_Description TEXT,
    Export_CD_Description TEXT,
    Transhipment_CD_Description TEXT,
    Release_Number TEXT,
    Release_Date DATETIME,
    Previous_Release_Number TEXT,
    Previous_Release_Date DATETIME,
    Reference_ID TEXT,
    Effective_Date DATETIME,
    Expiry_Date DATETIME,
    Time_Stamp DATETIME,
    PRIMARY KEY (Inhouse_Short_Code, CASC_Product_Code)
);

-- Units of measurement; a CUSCOM product code adds its unit when missing.
CREATE TABLE ttec_unit_of_measurement (
    UOM_Code TEXT PRIMARY KEY,
    UOM_Description TEXT
);

-- The header of each CUSCOM message received.
CREATE TABLE ttec_customs_common_codes (
    CR_Number TEXT,
    User_ID TEXT,
    Message_Reference TEXT,
    Issuing_Authority_ID TEXT,
    Common_Access_Reference TEXT,
    Remarks TEXT,
    Release_Number TEXT,
    Release_Date DATETIME,
    Previous_Release_Number TEXT,
    Previous_Release_Date DATETIME,
    Customs_Common_Code_Table_Name TEXT
);

-- The customs exchange rates received (CUSEXR), one row per currency and issue date.
CREATE TABLE ttec_currency_exchange_rate (
    Currency_Code TEXT,
    Currency_Description TEXT,
    Currency_Exchange_Rate NUMERIC,
    Unit_Rate NUMERIC,
    Country_Code TEXT,
    Issue_Date DATETIME,
    Start_Date DATETIME,
    End_Date DATETIME,
    Remarks_1 TEXT,
    Remarks_2 TEXT,
    Remarks_3 TEXT,
    Remarks_4 TEXT,
    Remarks_5 TEXT
);
