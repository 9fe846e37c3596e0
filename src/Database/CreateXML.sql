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

