-- The shop database that the plug-in and the stand-ins in stubs/ read, for PostgreSQL.
CREATE TABLE client (client_name text NOT NULL);

CREATE TABLE stores (
    store_code integer PRIMARY KEY,
    brand_name text NOT NULL DEFAULT '',
    address1 text NOT NULL DEFAULT '',
    address2 text NOT NULL DEFAULT '',
    address3 text NOT NULL DEFAULT '',
    city integer NOT NULL DEFAULT 0,
    city_name text NOT NULL DEFAULT '',
    pincode text NOT NULL DEFAULT '',
    land_line text NOT NULL DEFAULT '',
    tin_number text NOT NULL DEFAULT '',
    cst_number text NOT NULL DEFAULT '');

CREATE TABLE store_options (
    store_code integer REFERENCES stores,
    module_id integer,
    option_id integer,
    option_value text NOT NULL,
    PRIMARY KEY (store_code, module_id, option_id));

-- ItemHeader, ItemFooter, SignatureText, SignatureAlignment, FooterMessage1-3.
CREATE TABLE store_print_texts (
    store_code integer REFERENCES stores,
    text_name text,
    text_value text NOT NULL,
    PRIMARY KEY (store_code, text_name));

CREATE TABLE bill_headers (
    store_code integer REFERENCES stores,
    series text,
    number integer,
    bill_date date,
    trans_id integer NOT NULL DEFAULT 1, -- 2 is a return
    bill_time text NOT NULL,
    customer_code text NOT NULL DEFAULT '',
    salesman_code integer NOT NULL DEFAULT 0,
    customer_name text NOT NULL DEFAULT '',
    address1 text NOT NULL DEFAULT '',
    address2 text NOT NULL DEFAULT '',
    address3 text NOT NULL DEFAULT '',
    additional_information text,
    bill_amount numeric(12,2) NOT NULL,
    total_vat numeric(12,2) NOT NULL DEFAULT 0,
    amount_tendered numeric(12,2) NOT NULL DEFAULT 0,
    balance_paid numeric(12,2) NOT NULL DEFAULT 0,
    PRIMARY KEY (store_code, series, number, bill_date));

CREATE TABLE bill_lines (
    store_code integer,
    series text,
    number integer,
    bill_date date,
    line_no integer,
    product_name text NOT NULL,
    mrp numeric(10,2) NOT NULL,
    quantity integer NOT NULL,
    amount numeric(12,2) NOT NULL,
    discount numeric(12,2) NOT NULL DEFAULT 0,
    product_level_discount numeric(12,2) NOT NULL DEFAULT 0,
    p_discount_amt numeric(12,2) NOT NULL DEFAULT 0,
    expiry_date date,
    attribute1 text NOT NULL DEFAULT '',
    tax_symbol text NOT NULL DEFAULT '',
    tax numeric(6,2) NOT NULL DEFAULT 0,
    PRIMARY KEY (store_code, series, number, bill_date, line_no),
    FOREIGN KEY (store_code, series, number, bill_date) REFERENCES bill_headers);

-- The store's header details as <StoreDetails><Store .../></StoreDetails>; NULL for an unknown store.
CREATE FUNCTION ssp_GetStoreDetails4PrintOut(code integer) RETURNS text LANGUAGE sql AS $$
    SELECT xmlelement(name "StoreDetails", xmlelement(name "Store", xmlattributes(
        brand_name AS "StoreBrandName", address1 AS "Address1", address2 AS "Address2", address3 AS "Address3",
        city AS "City", city_name AS "CityName", pincode AS "Pincode", land_line AS "LandLine",
        tin_number AS "TINNumber", cst_number AS "CSTNumber")))::text
    FROM stores WHERE store_code = code
$$;
