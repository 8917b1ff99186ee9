-- Tables of the summary display order page, with sample rows so a first start shows something.
CREATE TABLE IF NOT EXISTS department (
    dp_code varchar(10) PRIMARY KEY,
    dpc_desc varchar(100) NOT NULL,
    dp_active char(1) NOT NULL
);

-- The items of each summary type, with their order before a department saves its own.
CREATE TABLE IF NOT EXISTS summary_item (
    cmenu_uniqueid varchar(20) PRIMARY KEY,
    sdc_type varchar(50) NOT NULL,
    transaction_name varchar(100) NOT NULL,
    menu_name varchar(100) NOT NULL,
    edn_type varchar(20) NOT NULL,
    item_order integer NOT NULL
);

-- The settings a department saved for an item of a summary type.
CREATE TABLE IF NOT EXISTS summary_order (
    sdn_slno serial PRIMARY KEY,
    sdn_type varchar(50) NOT NULL,
    dp_code varchar(10) NOT NULL REFERENCES department,
    cmenu_uniqueid varchar(20) NOT NULL REFERENCES summary_item,
    disp_status char(1) NOT NULL,
    print_status char(1) NOT NULL,
    sort_order integer NOT NULL,
    weightage integer NOT NULL,
    UNIQUE (sdn_type, dp_code, cmenu_uniqueid)
);

INSERT INTO department VALUES
    ('CARD', 'Cardiology', 'Y'), ('ORTH', 'Orthopaedics', 'Y'), ('OLDW', 'Old Ward', 'N')
ON CONFLICT DO NOTHING;
INSERT INTO summary_item VALUES
    ('VS01', 'Visit Summary', 'Vital Signs', 'Vitals', 'VITAL', 1),
    ('VS02', 'Visit Summary', 'Diagnosis', 'Diagnosis', 'DIAG', 2),
    ('VS03', 'Visit Summary', 'Prescription', 'Medication', 'PRES', 3)
ON CONFLICT DO NOTHING;
