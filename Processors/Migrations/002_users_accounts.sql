-- Users' departments and e-mail addresses, accounts and account groups, checkouts.

INSERT INTO roles (role_name) VALUES ('Public Printing');

CREATE TABLE departments (
    department_id serial PRIMARY KEY,
    department_name text NOT NULL
);

CREATE TABLE user_departments (
    user_id integer NOT NULL REFERENCES users,
    department_id integer NOT NULL REFERENCES departments,
    PRIMARY KEY (user_id, department_id)
);

CREATE TABLE user_email_addresses (
    user_id integer NOT NULL REFERENCES users,
    email_address text NOT NULL,
    PRIMARY KEY (user_id, email_address)
);

CREATE TABLE account_groups (
    account_group_id serial PRIMARY KEY,
    account_group_name text NOT NULL
);

CREATE TABLE accounts (
    account_id serial PRIMARY KEY,
    account_name text NOT NULL,
    is_active boolean NOT NULL DEFAULT true,
    account_group_id integer NULL REFERENCES account_groups
);

CREATE TABLE checkouts (
    checkout_id serial PRIMARY KEY,
    item_id integer NOT NULL,
    item_type integer NOT NULL,
    user_id integer NOT NULL,
    workstation text NULL,
    application_id text NULL,
    checkout_date timestamp NOT NULL DEFAULT now(),
    UNIQUE (item_id, item_type)
);
