-- The tables and procedures that the purchase order print reads.
CREATE TABLE Setup (SetupID integer PRIMARY KEY, ClientName text NOT NULL);

CREATE TABLE Store (
    StoreCode integer PRIMARY KEY, StoreBrandName text NOT NULL,
    Address1 text NOT NULL DEFAULT '', Address2 text NOT NULL DEFAULT '', Address3 text NOT NULL DEFAULT '',
    CityName text NOT NULL DEFAULT '', Pincode text NOT NULL DEFAULT '', LandLine text NOT NULL DEFAULT '',
    TINNumber text NOT NULL DEFAULT '', Precision integer NOT NULL DEFAULT 2);

CREATE TABLE StoreOption (
    StoreCode integer REFERENCES Store, ParamKey text, ParamValue text NOT NULL, PRIMARY KEY (StoreCode, ParamKey));

CREATE TABLE Supplier (
    SupplierCode text PRIMARY KEY, SupplierName text NOT NULL DEFAULT '',
    SPAddress1 text NOT NULL DEFAULT '', SPAddress2 text NOT NULL DEFAULT '', SPAddress3 text NOT NULL DEFAULT '',
    SPCityName text NOT NULL DEFAULT '', SPPinCode text NOT NULL DEFAULT '', TDTINNumber text NOT NULL DEFAULT '');

-- IsPending tells a pending order from a confirmed one; TransactionValidity 1 marks a cancelled one.
CREATE TABLE POHeader (
    StoreCode integer REFERENCES Store, POSeries text, PONumber integer, IsPending boolean,
    PODate date NOT NULL, FYear text NOT NULL, SupplierCode text NOT NULL REFERENCES Supplier,
    TransactionValidity integer NOT NULL DEFAULT 0, Remarks text NOT NULL DEFAULT '',
    TotalQty numeric NOT NULL, TotalAmount numeric NOT NULL, TotalVat numeric NOT NULL, SubTotal numeric NOT NULL,
    PRIMARY KEY (StoreCode, POSeries, PONumber, IsPending));

CREATE TABLE PODetail (
    StoreCode integer, POSeries text, PONumber integer, IsPending boolean, SNo integer,
    ProductName text NOT NULL, MRP numeric NOT NULL, StockOrdered numeric NOT NULL,
    PurchasePrice numeric NOT NULL, Amount numeric NOT NULL,
    PRIMARY KEY (StoreCode, POSeries, PONumber, IsPending, SNo),
    FOREIGN KEY (StoreCode, POSeries, PONumber, IsPending) REFERENCES POHeader);

-- The store's details as <StoreDetails><Store .../></StoreDetails>, or error text for an unknown store.
CREATE FUNCTION ssp_GetStoreDetails4PrintOut(p_StoreCode integer) RETURNS text LANGUAGE sql AS $$
    SELECT COALESCE((SELECT xmlelement(name "StoreDetails", xmlelement(name "Store", xmlattributes(
        StoreBrandName AS "StoreBrandName", Address1 AS "Address1", Address2 AS "Address2", Address3 AS "Address3",
        CityName AS "CityName", Pincode AS "Pincode", LandLine AS "LandLine", TINNumber AS "TINNumber")))::text
        FROM Store WHERE StoreCode = p_StoreCode), 'Store ' || p_StoreCode || ' not found')
$$;

-- The supplier's details as <SupplierDetails><Supplier .../></SupplierDetails>, or error text for an unknown supplier.
CREATE FUNCTION ssp_GetSupplierDetails4PrintOut(p_SupplierCode text) RETURNS text LANGUAGE sql AS $$
    SELECT COALESCE((SELECT xmlelement(name "SupplierDetails", xmlelement(name "Supplier", xmlattributes(
        SupplierName AS "SupplierName", SPAddress1 AS "SPAddress1", SPAddress2 AS "SPAddress2", SPAddress3 AS "SPAddress3",
        SPCityName AS "SPCityName", SPPinCode AS "SPPinCode", TDTINNumber AS "TDTINNumber")))::text
        FROM Supplier WHERE SupplierCode = p_SupplierCode), 'Supplier ' || p_SupplierCode || ' not found')
$$;
