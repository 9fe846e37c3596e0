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
