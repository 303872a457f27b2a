-- Book vault and historical index trees and their images; the county products tables.

CREATE TABLE book_vault (
    book_vault_id serial PRIMARY KEY,
    parent_id integer NULL REFERENCES book_vault,
    name text NOT NULL,
    is_removed boolean NOT NULL DEFAULT false,
    is_private boolean NOT NULL DEFAULT false
);

CREATE TABLE book_vault_images (
    book_vault_image_id serial PRIMARY KEY,
    book_vault_id integer NOT NULL REFERENCES book_vault,
    page_number integer NOT NULL,
    file_name text NOT NULL
);

CREATE TABLE historical_index (
    historical_index_id serial PRIMARY KEY,
    parent_id integer NULL REFERENCES historical_index,
    name text NOT NULL,
    is_removed boolean NOT NULL DEFAULT false,
    is_private boolean NOT NULL DEFAULT false
);

CREATE TABLE historical_index_images (
    historical_index_image_id serial PRIMARY KEY,
    historical_index_id integer NOT NULL REFERENCES historical_index,
    page_number integer NOT NULL,
    file_name text NOT NULL
);

CREATE TABLE county_customers (
    customer_key text PRIMARY KEY,
    county_id integer NOT NULL,
    assigned_docupro_version text NULL
);

CREATE TABLE county_server_info (
    county_id integer NOT NULL,
    server_name text NOT NULL,
    docupro_version text NULL,
    updated_on timestamp NOT NULL DEFAULT now(),
    PRIMARY KEY (county_id, server_name)
);

CREATE TABLE county_workstation_details (
    county_id integer NOT NULL,
    workstation_name text NOT NULL,
    docupro_version text NULL,
    os_version text NULL,
    updated_on timestamp NOT NULL DEFAULT now(),
    PRIMARY KEY (county_id, workstation_name)
);
