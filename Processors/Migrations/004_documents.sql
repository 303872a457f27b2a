-- Documents, their instruments, related documents, images, assessor numbers, classes and
-- workflow states; the auto-book settings of book types; the system user.

ALTER TABLE users ADD COLUMN is_system_user boolean NOT NULL DEFAULT false;
INSERT INTO users (user_name, is_system_user) VALUES ('System', true);

ALTER TABLE book_types
    ADD COLUMN current_book_number text NULL,
    ADD COLUMN next_available_page integer NOT NULL DEFAULT 1,
    ADD COLUMN max_pages integer NOT NULL DEFAULT 0,
    ADD COLUMN allow_overage boolean NOT NULL DEFAULT false,
    ADD COLUMN auto_roll boolean NOT NULL DEFAULT false,
    ADD COLUMN increment_type integer NOT NULL DEFAULT 1;

CREATE TABLE documents (
    document_id serial PRIMARY KEY,
    document_number text NOT NULL,
    department_id integer NOT NULL REFERENCES departments,
    book text NULL,
    page text NULL,
    vol_cert text NULL,
    pages integer NOT NULL DEFAULT 0,
    record_date timestamp NULL,
    notes text NULL,
    ucc_description text NULL,
    file_number text NULL,
    released_by text NULL,
    e_package_number text NULL,
    e_package_sequence integer NULL,
    recording_source text NULL,
    account_id integer NULL REFERENCES accounts
);
CREATE INDEX ix_documents_number ON documents (document_number, department_id);

CREATE TABLE document_instruments (
    document_instrument_id serial PRIMARY KEY,
    document_id integer NOT NULL REFERENCES documents,
    instrument_id integer NOT NULL REFERENCES instruments
);

CREATE TABLE related_documents (
    document_id integer NOT NULL REFERENCES documents,
    related_id integer NOT NULL REFERENCES documents,
    PRIMARY KEY (document_id, related_id)
);

CREATE TABLE images (
    image_id serial PRIMARY KEY,
    document_id integer NOT NULL REFERENCES documents,
    page_number integer NOT NULL,
    is_private boolean NOT NULL DEFAULT false,
    relative_path text NULL,
    file_name text NULL
);

CREATE TABLE assessor_numbers (
    assessor_number_id serial PRIMARY KEY,
    document_id integer NOT NULL REFERENCES documents,
    number text NOT NULL
);

CREATE TABLE document_classes (
    document_class_id serial PRIMARY KEY,
    document_id integer NOT NULL REFERENCES documents,
    class_name text NOT NULL
);

CREATE TABLE document_workflow_states (
    document_workflow_state_id serial PRIMARY KEY,
    document_id integer NOT NULL REFERENCES documents,
    state_name text NOT NULL,
    state_date timestamp NOT NULL DEFAULT now(),
    user_id integer NOT NULL
);
