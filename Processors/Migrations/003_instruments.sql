-- Instruments and their groups, book types, custom field groups, fees, report definitions and
-- forms; field options; e-recording vendors and rejection reasons.

CREATE TABLE instrument_groups (
    instrument_group_id serial PRIMARY KEY,
    instrument_group_name text NOT NULL
);

CREATE TABLE book_types (
    book_type_id serial PRIMARY KEY,
    book_type_name text NOT NULL,
    is_auto_book boolean NOT NULL DEFAULT false
);

CREATE TABLE custom_field_groups (
    custom_field_group_id serial PRIMARY KEY,
    custom_field_group_name text NOT NULL
);

CREATE TABLE instruments (
    instrument_id serial PRIMARY KEY,
    instrument_name text NOT NULL,
    instrument_group_id integer NULL REFERENCES instrument_groups,
    is_document_type boolean NOT NULL DEFAULT true,
    book_type_id integer NULL REFERENCES book_types,
    custom_field_group_id integer NULL REFERENCES custom_field_groups
);

CREATE TABLE fee_structures (
    fee_structure_id serial PRIMARY KEY,
    fee_structure_name text NOT NULL
);

CREATE TABLE fee_items (
    fee_item_id serial PRIMARY KEY,
    fee_structure_id integer NOT NULL REFERENCES fee_structures,
    instrument_id integer NOT NULL REFERENCES instruments,
    fee_item_name text NOT NULL,
    amount numeric(12, 2) NOT NULL DEFAULT 0
);

CREATE TABLE department_instruments (
    department_id integer NOT NULL REFERENCES departments,
    instrument_id integer NOT NULL REFERENCES instruments,
    fee_structure_id integer NULL REFERENCES fee_structures,
    PRIMARY KEY (department_id, instrument_id)
);

CREATE TABLE report_definitions (
    report_definition_id serial PRIMARY KEY,
    report_definition_name text NOT NULL,
    report_type integer NOT NULL
);

CREATE TABLE instrument_report_definitions (
    instrument_id integer NOT NULL REFERENCES instruments,
    report_type integer NOT NULL,
    report_definition_id integer NOT NULL REFERENCES report_definitions,
    PRIMARY KEY (instrument_id, report_type)
);

CREATE TABLE instrument_forms (
    instrument_form_id serial PRIMARY KEY,
    instrument_id integer NOT NULL REFERENCES instruments,
    form_name text NOT NULL,
    report_type integer NOT NULL
);

CREATE TABLE field_options (
    form_id integer NOT NULL,
    field_name text NOT NULL,
    is_visible boolean NOT NULL DEFAULT true,
    is_required boolean NOT NULL DEFAULT false,
    default_value text NULL,
    PRIMARY KEY (form_id, field_name)
);

CREATE TABLE standard_e_vendors (
    vendor_code text PRIMARY KEY,
    vendor_name text NOT NULL
);

CREATE TABLE e_vendors (
    e_vendor_id serial PRIMARY KEY,
    vendor_name text NOT NULL,
    standard_vendor_code text NULL REFERENCES standard_e_vendors
);

CREATE TABLE e_rejection_reasons (
    e_rejection_reason_id serial PRIMARY KEY,
    description text NOT NULL,
    is_active boolean NOT NULL DEFAULT true
);

-- The rejections of e-recorded packages, each with its reason.
CREATE TABLE e_package_rejections (
    e_package_rejection_id serial PRIMARY KEY,
    package_number text NOT NULL,
    e_rejection_reason_id integer NOT NULL REFERENCES e_rejection_reasons,
    rejected_on timestamp NOT NULL DEFAULT now()
);

INSERT INTO standard_e_vendors (vendor_code, vendor_name) VALUES
('CSC', 'CSC eRecording'), ('EPN', 'ePN eRecording Partners Network'), ('SIMPLIFILE', 'Simplifile'), ('OTHER', 'Other vendor');
