-- Foundation and utilities: options, event log, export profiles, states, users and roles,
-- licences, server and workstation details.

CREATE TABLE options (
    option_id serial PRIMARY KEY,
    option_key text NOT NULL,
    user_id integer NULL,
    option_value text NULL
);
CREATE UNIQUE INDEX ux_options_key_user ON options (option_key, COALESCE(user_id, 0));

CREATE TABLE event_log (
    event_log_id serial PRIMARY KEY,
    user_id integer NOT NULL,
    event_description text NULL,
    event_date timestamp NOT NULL DEFAULT now()
);

CREATE TABLE export_profiles (
    export_profile_id serial PRIMARY KEY,
    profile_name text NOT NULL,
    workstation_name text NOT NULL,
    profile_settings text NULL
);

CREATE TABLE states (
    state_id serial PRIMARY KEY,
    state_abbreviation char(2) NOT NULL UNIQUE,
    state_name text NOT NULL
);

CREATE TABLE users (
    user_id serial PRIMARY KEY,
    user_name text NOT NULL
);

CREATE TABLE roles (
    role_id serial PRIMARY KEY,
    role_name text NOT NULL
);

CREATE TABLE user_roles (
    user_id integer NOT NULL REFERENCES users,
    role_id integer NOT NULL REFERENCES roles,
    PRIMARY KEY (user_id, role_id)
);

CREATE TABLE role_permissions (
    role_id integer NOT NULL REFERENCES roles,
    permission_key text NOT NULL,
    PRIMARY KEY (role_id, permission_key)
);

CREATE TABLE licenses (
    license_id serial PRIMARY KEY,
    module_key text NOT NULL,
    server_name text NOT NULL,
    database_name text NOT NULL,
    expiration_date date NOT NULL,
    license_key text NOT NULL
);

CREATE TABLE server_info (
    server_name text PRIMARY KEY,
    docupro_version text NULL,
    updated_on timestamp NOT NULL DEFAULT now()
);

CREATE TABLE workstations (
    workstation_name text PRIMARY KEY,
    docupro_version text NOT NULL,
    os_version text NULL,
    updated_on timestamp NOT NULL DEFAULT now()
);

INSERT INTO states (state_abbreviation, state_name) VALUES
('AL', 'Alabama'), ('AK', 'Alaska'), ('AZ', 'Arizona'), ('AR', 'Arkansas'), ('CA', 'California'),
('CO', 'Colorado'), ('CT', 'Connecticut'), ('DE', 'Delaware'), ('DC', 'District of Columbia'),
('FL', 'Florida'), ('GA', 'Georgia'), ('HI', 'Hawaii'), ('ID', 'Idaho'), ('IL', 'Illinois'),
('IN', 'Indiana'), ('IA', 'Iowa'), ('KS', 'Kansas'), ('KY', 'Kentucky'), ('LA', 'Louisiana'),
('ME', 'Maine'), ('MD', 'Maryland'), ('MA', 'Massachusetts'), ('MI', 'Michigan'),
('MN', 'Minnesota'), ('MS', 'Mississippi'), ('MO', 'Missouri'), ('MT', 'Montana'),
('NE', 'Nebraska'), ('NV', 'Nevada'), ('NH', 'New Hampshire'), ('NJ', 'New Jersey'),
('NM', 'New Mexico'), ('NY', 'New York'), ('NC', 'North Carolina'), ('ND', 'North Dakota'),
('OH', 'Ohio'), ('OK', 'Oklahoma'), ('OR', 'Oregon'), ('PA', 'Pennsylvania'),
('RI', 'Rhode Island'), ('SC', 'South Carolina'), ('SD', 'South Dakota'), ('TN', 'Tennessee'),
('TX', 'Texas'), ('UT', 'Utah'), ('VT', 'Vermont'), ('VA', 'Virginia'), ('WA', 'Washington'),
('WV', 'West Virginia'), ('WI', 'Wisconsin'), ('WY', 'Wyoming');
