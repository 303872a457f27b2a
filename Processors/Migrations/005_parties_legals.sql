-- Parties, cities and subdivisions, legal descriptions, business registrations.

CREATE TABLE parties (
    party_id serial PRIMARY KEY,
    document_id integer NOT NULL REFERENCES documents,
    party_type integer NOT NULL,
    party_name text NOT NULL
);

CREATE TABLE cities (
    city_id serial PRIMARY KEY,
    city_name text NOT NULL
);

CREATE TABLE subdivisions (
    subdivision_id serial PRIMARY KEY,
    city_id integer NOT NULL REFERENCES cities,
    subdivision_name text NOT NULL
);

CREATE TABLE legals (
    legal_id serial PRIMARY KEY,
    document_id integer NOT NULL REFERENCES documents,
    city_id integer NULL REFERENCES cities,
    subdivision_id integer NULL REFERENCES subdivisions,
    survey_name text NULL,
    lot text NULL,
    block text NULL
);

CREATE TABLE business_registrations (
    business_registration_id serial PRIMARY KEY,
    document_id integer NOT NULL REFERENCES documents,
    business_name text NOT NULL
);
