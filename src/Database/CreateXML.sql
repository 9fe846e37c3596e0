-- The database of CreateXML, SQLite dialect. Make a database with:
--   sqlite3 <DatabaseDirectory>/CreateXML.db < CreateXML.sql
-- Columns are named after the model classes' properties (JobNumber is Job_Number).

-- The companies, looked up by CR number for the reports.
CREATE TABLE ttec_party (
    Company_CR_Number TEXT PRIMARY KEY DEFAULT '',
    Company_Name_1 TEXT DEFAULT '',
    Company_Name_2 TEXT DEFAULT '',
    Company_Name_3 TEXT DEFAULT ''
);

-- One row per message sent or received.
CREATE TABLE ttec_ted_tradenet_message (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Message_Type TEXT,
    Message_Status TEXT,
    Document_Status TEXT DEFAULT '',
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
    Message_Description_2 TEXT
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
    Place_Description TEXT DEFAULT '',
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


-- The transports of a declaration: Direction IN (inward) or OU (outward).
CREATE TABLE ttec_ted_transport (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Direction TEXT,
    Transport_Mode_Code TEXT,
    Transport_ID TEXT,
    Vessel_Name TEXT,
    MAWBOUCROBL_Number TEXT,
    Arrival_Date DATETIME,
    Loading_Port TEXT,
    Vessel_Location_Code TEXT,
    Vessel_Location_Name TEXT,
    Vessel_Type TEXT,
    Net_Register_Tonnage NUMERIC,
    Vessel_Nationality TEXT,
    Towing_Vessel_ID TEXT,
    Towing_Vessel_Name TEXT,
    Loading_Next_Port TEXT,
    Loading_Final_Port TEXT,
    Departure_Date DATETIME,
    Discharge_Port TEXT,
    Final_Destination_Country TEXT
);

-- The invoices of a declaration.
CREATE TABLE ttec_ted_invoice (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    Invoice_Number TEXT,
    Invoice_Date DATETIME,
    Supplier_Manufacturer_Code TEXT,
    Supplier_Manufacturer_Name_1 TEXT,
    Supplier_Manufacturer_Name_2 TEXT,
    Unit_Price_Term_Type TEXT,
    Total_Invoice_Amount NUMERIC,
    Total_Invoice_Currency_Code TEXT,
    Total_Invoice_Exchange_Rate NUMERIC,
    Freight_Charge_Amount NUMERIC,
    Freight_Charge_Currency_Code TEXT,
    Freight_Charge_Exchange_Rate NUMERIC,
    Freight_Charge_Percent NUMERIC,
    Insurance_Charge_Amount NUMERIC,
    Insurance_Charge_Currency_Code TEXT,
    Insurance_Charge_Exchange_Rate NUMERIC,
    Insurance_Charge_Percent NUMERIC,
    Other_Taxable_Charge_Amount NUMERIC,
    Other_Taxable_Charge_Currency_Code TEXT,
    Other_Taxable_Charge_Exchange_Rate NUMERIC,
    Other_Taxable_Charge_Percent NUMERIC
);

-- The items of a declaration; their parts below carry the item's number (its place from 1).
CREATE TABLE ttec_ted_item (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Sequence_Number INTEGER,
    HS_Code TEXT,
    Item_Quantity NUMERIC,
    Item_UOM TEXT,
    Total_Dutiable_Quantity NUMERIC,
    Total_Dutiable_UOM TEXT,
    Dutiable_Quantity NUMERIC,
    Dutiable_UOM TEXT,
    Alcohol_Percent_Quantity NUMERIC,
    Country_Origin TEXT,
    CIFFOB_Amount NUMERIC,
    Last_Selling_Price_Amount NUMERIC,
    Unit_Price_Amount NUMERIC,
    Unit_Price_Currency_Code TEXT,
    Unit_Price_Exchange_Rate NUMERIC,
    Optional_Item_Charge_Amount NUMERIC,
    Optional_Item_Charge_Currency_Code TEXT,
    Optional_Item_Charge_Exchange_Rate NUMERIC,
    Brand_Name TEXT,
    Model_Description TEXT,
    Dangerous_Goods_Indicator TEXT,
    Outer_Pack_Quantity INTEGER,
    Outer_Pack_UOM TEXT,
    In_Pack_Quantity INTEGER,
    In_Pack_UOM TEXT,
    Inner_Pack_Quantity INTEGER,
    Inner_Pack_UOM TEXT,
    Inmost_Pack_Quantity INTEGER,
    Inmost_Pack_UOM TEXT,
    Current_Lot_Number TEXT,
    Previous_Lot_Number TEXT,
    Marking TEXT,
    In_MAWBOUCROBL_Number TEXT,
    Out_MAWBOUCROBL_Number TEXT,
    In_HAWBHUCRHBL_Number TEXT,
    Out_HAWBHUCRHBL_Number TEXT,
    Item_Invoice_Number TEXT,
    Engine_Capacity_Value NUMERIC,
    Engine_Capacity_Code TEXT,
    Original_Registration_Date DATETIME,
    Preferential_Code TEXT,
    Goods_Services_Tax_Percent INTEGER,
    Goods_Services_Tax_Amount NUMERIC,
    Excise_Duty_Rate_Value NUMERIC,
    Excise_Duty_Rate_UOM TEXT,
    Excise_Duty_Rate_Amount NUMERIC,
    Customs_Duty_Rate_Value NUMERIC,
    Customs_Duty_Rate_UOM TEXT,
    Customs_Duty_Rate_Amount NUMERIC,
    Other_Tax_Rate_Value NUMERIC,
    Other_Tax_Rate_UOM TEXT,
    Other_Tax_Amount NUMERIC,
    Goods_Services_Tax_Refund_Amount NUMERIC,
    Excise_Duty_Refund_Amount NUMERIC,
    Customs_Duty_Refund_Amount NUMERIC,
    Other_Tax_Refund_Amount NUMERIC
);

-- The goods descriptions of an item.
CREATE TABLE ttec_ted_item_description (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Item_Number INTEGER,
    Sequence_Number INTEGER,
    Description_Type TEXT,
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
    Description_11 TEXT
);

-- The controlled (CASC) products of an item.
CREATE TABLE ttec_ted_item_casc_product (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Item_Number INTEGER,
    Sequence_Number INTEGER,
    CASC_Product_Code TEXT,
    CASC_Product_Quantity NUMERIC,
    CASC_Product_UOM TEXT
);

-- The additional identifications of a CASC product, under the product's sequence number.
CREATE TABLE ttec_ted_item_casc_product_additional (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Item_Number INTEGER,
    Sequence_Number INTEGER,
    Additional_Sequence_Number INTEGER,
    CASC_Product_Code TEXT,
    CASC_Code_One TEXT,
    CASC_Code_Two TEXT,
    CASC_Code_Three TEXT,
    End_Use_Description_1 TEXT
);

-- The shipping marks of an item.
CREATE TABLE ttec_ted_item_marks_and_numbers (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Item_Number INTEGER,
    Sequence_Number INTEGER,
    Marks_And_Numbers TEXT
);

-- The certificate details of an item, one per item.
CREATE TABLE ttec_ted_item_certificate (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Item_Number INTEGER,
    Item_Certificate_Quantity NUMERIC,
    Item_Certificate_UOM TEXT,
    Item_Value NUMERIC,
    Manufacturing_Cost_Date DATETIME,
    Textile_Category_Code TEXT,
    Textile_Quota_Quantity NUMERIC,
    Textile_Quota_UOM TEXT,
    Item_Invoice_Number TEXT,
    Item_Invoice_Date DATETIME,
    Origin_Criterion_1 TEXT,
    Origin_Criterion_2 TEXT,
    Origin_Criterion_3 TEXT,
    Certificate_HS_Code TEXT,
    Content_Percent INTEGER
);

-- The descriptions of an item's certificate.
CREATE TABLE ttec_ted_item_certificate_description (
    Job_Number TEXT,
    CR_Number TEXT,
    User_ID TEXT,
    Item_Number INTEGER,
    Sequence_Number INTEGER,
    Description_Type TEXT,
    Description_1 TEXT,
    Description_2 TEXT,
    Description_3 TEXT,
    Description_4 TEXT,
    Description_5 TEXT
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
