-- Tables of the investigation package screen (PostgreSQL).
CREATE TABLE hospital_settings (hospital_decimal int NOT NULL, enable_invgst_request boolean NOT NULL);
INSERT INTO hospital_settings VALUES (2, true);

CREATE TABLE hospital (ho_code varchar(10) PRIMARY KEY, bill_outlet varchar(10));
CREATE TABLE doctor_settings (do_code varchar(10) PRIMARY KEY, diag_mandatory char(1) NOT NULL DEFAULT 'N');
CREATE TABLE insurance (ins_slno varchar(20) PRIMARY KEY, max_limit_op numeric(12,2) NOT NULL);

CREATE TABLE visit (
    visit_no varchar(20), pt_no varchar(20), do_code varchar(10), visit_date date NOT NULL,
    insurance_no varchar(20) NOT NULL DEFAULT '', scheme_code varchar(10) NOT NULL DEFAULT '',
    customer_code varchar(10) NOT NULL DEFAULT '', closed char(1) NOT NULL DEFAULT 'N',
    PRIMARY KEY (visit_no, pt_no, do_code));

CREATE TABLE op_consult (
    opn_key serial PRIMARY KEY, visit_no varchar(20), pt_no varchar(20), do_code varchar(10),
    visit_date date, ho_code varchar(10), priority char(1), doctors_comment varchar(500) NOT NULL DEFAULT '',
    closed char(1) NOT NULL DEFAULT 'N', user_code varchar(20),
    UNIQUE (visit_no, pt_no, do_code));

CREATE TABLE diagnosis (opn_key int REFERENCES op_consult, pt_no varchar(20), icd_code varchar(10), icd_level int NOT NULL);

CREATE TABLE package (pk_code varchar(10) PRIMARY KEY, pkc_desc varchar(100) NOT NULL, pk_desc varchar(200), alias_name varchar(100));
CREATE TABLE procedure (
    pd_code varchar(10) PRIMARY KEY, description varchar(100) NOT NULL, cpt varchar(10), rate numeric(12,2) NOT NULL,
    approval_required char(1) NOT NULL DEFAULT 'N', outlet_code varchar(10));
CREATE TABLE package_procedure (pk_code varchar(10) REFERENCES package, pd_code varchar(10) REFERENCES procedure, qty int NOT NULL, PRIMARY KEY (pk_code, pd_code));
CREATE TABLE scheme_package (scheme_code varchar(10), pk_code varchar(10) REFERENCES package, PRIMARY KEY (scheme_code, pk_code));

CREATE SEQUENCE pr_slno_seq;
CREATE TABLE consult_item (
    opn_key int REFERENCES op_consult, item_slno int, pk_code varchar(10), pd_code varchar(10),
    qty int NOT NULL, appr_qty int NOT NULL, rate numeric(12,2) NOT NULL,
    approval_required char(1) NOT NULL, approval_status varchar(12) NOT NULL, outlet_code varchar(10),
    bill_outlet varchar(10), mh_code varchar(10), pr_slno varchar(20) NOT NULL DEFAULT '', user_code varchar(20),
    PRIMARY KEY (opn_key, item_slno));

-- Written by the billing desk.
CREATE TABLE bill_item (visit_no varchar(20), pt_no varchar(20), do_code varchar(10), pk_code varchar(10), pd_code varchar(10));
CREATE TABLE patient_credit (pt_no varchar(20), customer_code varchar(10), credit_limit numeric(12,2) NOT NULL, valid_to date NOT NULL, PRIMARY KEY (pt_no, customer_code));
