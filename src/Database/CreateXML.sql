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

-- The parts of a declaration, keyed by Job_Number, CR_Number and User_ID (list rows also by
-- Sequence_Number); a permit received for a job keeps the approved declaration in the job's rows.

-- The header of a declaration, one row per job and message type.
CREATE TABLE ttec_ted_header (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Message_Type TEXT,
    Message_Reference TEXT,
    UCRID TEXT,
    UCR_Date TEXT,
    UCR_Sequence TEXT,
    Declarant_ID TEXT,
    Issuing_Authority_ID TEXT,
    Declaration_Type TEXT,
    Application_Type TEXT,
    Declaration_Indicator INTEGER,
    Previous_Permit_Number TEXT,
    Additional_Recipient_ID1 TEXT,
    Additional_Recipient_ID2 TEXT,
    Additional_Recipient_ID3 TEXT,
    Banker_Guarantee_Code TEXT,
    Cancellation_Reason_Code TEXT,
    Certificate_Additional_Information_1 TEXT,
    Certificate_Additional_Information_2 TEXT,
    Certificate_Additional_Information_3 TEXT,
    Certificate_Additional_Information_4 TEXT,
    Certificate_Additional_Information_5 TEXT,
    Certificate_Number TEXT,
    Permit_Approval_Date DATETIME,
    Submission_Datetime DATETIME,
    With_CO_Indicator INTEGER
);

-- One line of the remarks of a declaration's header.
CREATE TABLE ttec_ted_header_remarks (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    Remarks TEXT
);

-- A customs procedure code of a declaration's header.
CREATE TABLE ttec_ted_header_procedure_code (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    Customs_Procedure_Code TEXT,
    Additional_Procedure_Code TEXT
);

-- The processing codes of one customs procedure code of a header.
CREATE TABLE ttec_ted_header_processing_code (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    Additional_Sequence_Number INTEGER,
    Processing_Code_One TEXT,
    Processing_Code_Two TEXT,
    Processing_Code_Three TEXT
);

-- The cargo part of a declaration.
CREATE TABLE ttec_ted_cargo (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Cargo_Packing_Type TEXT,
    Release_Location_Category TEXT,
    Release_Location_Code TEXT,
    Release_Location_Short_Code TEXT,
    Release_Location_Name_Address TEXT,
    Receipt_Location_Category TEXT,
    Receipt_Location_Code TEXT,
    Receipt_Location_Short_Code TEXT,
    Receipt_Location_Name_Address TEXT,
    Storage_Location_Code TEXT,
    Supply_Indicator INTEGER,
    Exhibition_Temporary_Import_Period_Start DATETIME,
    Exhibition_Temporary_Import_Period DATETIME,
    Removal_Start_Date DATETIME
);

-- A container or other transport equipment of a declaration's cargo.
CREATE TABLE ttec_ted_cargo_transport_equipment (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    Equipment_ID TEXT,
    Size_Type_Code TEXT,
    Size_Code TEXT,
    Type_Code TEXT,
    Equipment_Weight_Measure_Numeric INTEGER,
    Transport_Equipment_Seal_ID TEXT
);

-- A party of a declaration (declarant, agent, importer, ...), one per type.
CREATE TABLE ttec_ted_party (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Type TEXT,
    IC_Number TEXT,
    Name_1 TEXT,
    Name_2 TEXT,
    Name_3 TEXT,
    Telephone_Number TEXT,
    Party_CR_Number TEXT,
    Party_Name_1 TEXT,
    Party_Name_2 TEXT,
    Party_Name_3 TEXT,
    Party_Address_1 TEXT,
    Party_Address_2 TEXT,
    Party_Address_3 TEXT,
    City_Name TEXT,
    Country_Subentity TEXT,
    Country_Subentity_Code TEXT,
    Postal_Zone TEXT,
    Country_Code TEXT
);

-- A licence of a declaration.
CREATE TABLE ttec_ted_licence (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    ID_Number TEXT
);

-- A supporting document reference of a declaration.
CREATE TABLE ttec_ted_supporting_doc_ref (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    Document_ID TEXT,
    File_Name TEXT
);

-- The summary totals of a declaration.
CREATE TABLE ttec_ted_summary (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Number_Of_Items INTEGER,
    Total_CIFFOB_Amount NUMERIC,
    Total_Outer_Pack_Value NUMERIC,
    Total_Outer_Pack_UOM TEXT,
    Total_Gross_Weight_Value NUMERIC,
    Total_Gross_Weight_UOM TEXT,
    Total_Goods_Services_Tax_Amount NUMERIC,
    Total_Excise_Duty_Amount NUMERIC,
    Total_Customs_Duty_Amount NUMERIC,
    Total_Other_Tax_Amount NUMERIC,
    Total_Amount_Payable NUMERIC,
    Total_Goods_Services_Tax_Refund_Amount NUMERIC,
    Total_Excise_Duty_Refund_Amount NUMERIC,
    Total_Customs_Duty_Refund_Amount NUMERIC,
    Total_Other_Tax_Refund_Amount NUMERIC
);

-- The certificate part of a declaration.
CREATE TABLE ttec_ted_certificate (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Application_Product_Type TEXT,
    Entry_Year INTEGER,
    GSP_Donor_Country TEXT,
    Preference_Content_Percent INTEGER,
    Currency_Code TEXT
);

-- A certificate requested with a declaration: its type and copies.
CREATE TABLE ttec_ted_certificate_details (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    Certificate_Type TEXT,
    Copies_Numeric INTEGER
);

-- Another detail of a certificate, of a given type.
CREATE TABLE ttec_ted_certificate_details_others (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    Details_Type TEXT,
    Details_Item TEXT
);

-- The update part of an update declaration: what is updated, a refund and an amendment.
CREATE TABLE ttec_ted_update (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Update_Indicator_Code TEXT,
    Update_Request_Number INTEGER,
    Update_Permit_Number TEXT,
    Replacement_Permit_Number TEXT,
    Certificate_Number TEXT,
    Task_ID TEXT
);

-- The refund requested by an update.
CREATE TABLE ttec_ted_refund (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Refund_Reference_Number TEXT,
    Reason_Code TEXT,
    Reason_1 TEXT,
    Reason_2 TEXT,
    Reason_3 TEXT,
    Reason_4 TEXT
);

-- The amendment an update makes to a permit.
CREATE TABLE ttec_ted_amendment (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Number_Of_Amended_Fields INTEGER,
    Permit_Validity_Extension_Indicator INTEGER
);

-- A reason given for an amendment (qualifier AME) or an extension (EXT).
CREATE TABLE ttec_ted_amendment_reasons (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    Qualifier TEXT,
    Reason TEXT
);

-- The summary codes of one update made to a permit.
CREATE TABLE ttec_ted_update_sc_information (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    Update_Summary_Code_1 TEXT,
    Update_Summary_Code_2 TEXT,
    Update_Summary_Code_3 TEXT,
    Update_Summary_Code_4 TEXT,
    Update_Summary_Code_5 TEXT,
    Update_Type TEXT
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

-- The status type and permit number of a STATUS reply, under STATUSA or STATUSR (StatusHeader).
CREATE TABLE ttec_ted_status_header (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Message_Type TEXT,
    Status_Type TEXT,
    Permit_Number TEXT
);

-- The licences a fee notification names (FeeMessage.Licence).
CREATE TABLE ttec_ted_fee_message_licence (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    ID_Number TEXT
);
