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
    Permit_Print_Indicator INTEGER,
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

-- A job's permit (Permit).
CREATE TABLE ttec_ted_permit (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Permit_Number TEXT,
    Certificate_Number TEXT,
    Permit_Approval_Date DATETIME,
    Original_Approval_Date DATETIME,
    Permit_Validity_Start_Date DATETIME,
    Permit_Validity_End_Date DATETIME,
    CA_Approval_Date_Time DATETIME,
    Permit_Approval_Date_Time DATETIME
);

-- A permit's approval conditions, Condition_Type CAA, SCA or REA (PermitApprovalCondition).
CREATE TABLE ttec_ted_permit_approval_condition (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    Condition_Type TEXT,
    Agency_Code TEXT,
    Condition_Code TEXT,
    Condition_Code_Description_1 TEXT,
    Condition_Code_Description_2 TEXT,
    Condition_Code_Description_3 TEXT,
    Condition_Code_Description_4 TEXT,
    Condition_Code_Description_5 TEXT,
    Condition_Code_Description_6 TEXT,
    Condition_Code_Description_7 TEXT
);

-- The lines of a STATUS or ERRORM reply (StatusMessage).
CREATE TABLE ttec_ted_status_message (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Message_Type TEXT,
    Sequence_Number INTEGER,
    Condition_Code TEXT,
    Error_ID TEXT,
    Error_Sequence INTEGER,
    Message_Description_1 TEXT,
    Message_Description_2 TEXT,
    Error_Trace_1 TEXT,
    Error_Trace_2 TEXT,
    Error_Trace_3 TEXT
);

-- The error traces of a reply line; Error_ID is the line's Sequence_Number (StatusMessageDetail).
CREATE TABLE ttec_ted_status_message_detail (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Message_Type TEXT,
    Error_ID INTEGER,
    Sequence_Number INTEGER,
    Error_Trace TEXT
);

-- The fee of a fee notification (FeeMessageDetail).
CREATE TABLE ttec_ted_fee_message_detail (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Fee_Amount NUMERIC,
    Fee_Currency_Code TEXT,
    Fee_Date DATETIME,
    Fee_Remarks_1 TEXT,
    Fee_Remarks_2 TEXT
);
