-- The tables that MRDBLL reads. Safe to load twice.
CREATE TABLE IF NOT EXISTS department (
    dpc_id   serial PRIMARY KEY,
    dpc_desc text NOT NULL
);

-- A chart request: what it came from (DIRECT, CONSULTATION, APPOINTMENT or ADMISSION), and the
-- days when the chart was requested, issued (taken out) and returned.
CREATE TABLE IF NOT EXISTS chart_request (
    req_id       serial PRIMARY KEY,
    dpc_id       integer NOT NULL REFERENCES department,
    req_source   text NOT NULL,
    requested_on date NOT NULL,
    issued_on    date,
    returned_on  date
);

-- A visit, its discharge day once discharged, and its ICD code once marked.
CREATE TABLE IF NOT EXISTS visit (
    visit_id       serial PRIMARY KEY,
    visit_date     date NOT NULL,
    discharge_date date,
    icd_code       text
);
