-- Marriage licences and their lookups; titles and liens; Torrens certificates and their types.

CREATE TABLE marriage_field_types (
    marriage_field_type_id serial PRIMARY KEY,
    field_type_name text NOT NULL
);

CREATE TABLE marriage_state_fields (
    marriage_state_field_id serial PRIMARY KEY,
    marriage_state integer NOT NULL,
    validation_context integer NOT NULL,
    field_name text NOT NULL,
    marriage_field_type_id integer NOT NULL REFERENCES marriage_field_types,
    is_required boolean NOT NULL DEFAULT false,
    UNIQUE (marriage_state, validation_context, field_name)
);

CREATE TABLE marriage_states (
    marriage_state_id serial PRIMARY KEY,
    state_abbreviation text NOT NULL UNIQUE,
    state_name text NOT NULL
);

CREATE TABLE marriage_end_reasons (
    marriage_end_reason_id serial PRIMARY KEY,
    end_reason_description text NOT NULL UNIQUE
);

CREATE TABLE marriage_races (
    marriage_race_id serial PRIMARY KEY,
    race_description text NOT NULL UNIQUE
);

CREATE TABLE marriage_licenses (
    marriage_license_id serial PRIMARY KEY,
    master_control_number text NOT NULL UNIQUE,
    document_id integer NULL REFERENCES documents
);

CREATE TABLE titles (
    title_id serial PRIMARY KEY,
    title_number text NOT NULL UNIQUE
);

CREATE TABLE liens (
    lien_id serial PRIMARY KEY,
    title_id integer NOT NULL REFERENCES titles,
    lien_holder text NOT NULL,
    document_id integer NOT NULL REFERENCES documents,
    is_released boolean NOT NULL DEFAULT false,
    termination_document_id integer NULL REFERENCES documents
);

CREATE TABLE torrens_certificate_types (
    certificate_type_id serial PRIMARY KEY,
    certificate_type_name text NOT NULL,
    internal_type integer NOT NULL
);

CREATE TABLE torrens_certificates (
    torrens_certificate_id serial PRIMARY KEY,
    certificate_number text NOT NULL,
    certificate_type_id integer NOT NULL REFERENCES torrens_certificate_types,
    document_id integer NULL REFERENCES documents
);

INSERT INTO marriage_field_types (field_type_name) VALUES ('Text'), ('Date'), ('Number'), ('Yes/No');
INSERT INTO marriage_states (state_abbreviation, state_name) SELECT state_abbreviation, state_name FROM states;
INSERT INTO marriage_end_reasons (end_reason_description) VALUES ('Death'), ('Divorce'), ('Annulment');
INSERT INTO marriage_races (race_description) VALUES ('American Indian or Alaska Native'), ('Asian'), ('Black or African American'),
('Native Hawaiian or Other Pacific Islander'), ('White'), ('Other');
INSERT INTO torrens_certificate_types (certificate_type_name, internal_type) VALUES ('Certificate of Title', 1), ('Certificate of Possessory Title', 2);
