-- Stand-in for the rest of the hospital system (registration, masters, billing and approval desks):
-- sample rows for src/App_Data/Schema.sql.
INSERT INTO hospital VALUES ('H1', 'LAB'), ('H2', NULL);
INSERT INTO doctor_settings VALUES ('DOC1', 'N'), ('DOC2', 'Y');
INSERT INTO insurance VALUES ('INS1', 800.00);

-- V1 insured and under scheme SCH1, V2 under the scheme only, V3 closed, V4 and V5 with DOC2, V6 plain.
INSERT INTO visit (visit_no, pt_no, do_code, visit_date, insurance_no, scheme_code, customer_code, closed) VALUES
    ('V1', 'P1', 'DOC1', '2026-12-15', 'INS1', 'SCH1', 'CUS1', 'N'),
    ('V2', 'P2', 'DOC1', '2026-12-15', '', 'SCH1', 'CUS2', 'N'),
    ('V3', 'P3', 'DOC1', '2026-12-15', '', '', '', 'Y'),
    ('V4', 'P4', 'DOC2', '2026-12-15', '', '', '', 'N'),
    ('V5', 'P5', 'DOC2', '2026-12-15', '', '', '', 'N'),
    ('V6', 'P6', 'DOC1', '2026-12-15', '', '', '', 'N');
INSERT INTO patient_credit VALUES ('P1', 'CUS1', 5000.00, '2026-01-31'), ('P2', 'CUS2', 5000.00, '2099-12-31');

INSERT INTO procedure VALUES
    ('LAB01', 'Serum Cholesterol', '82465', 100.00, 'N', 'BIO'),
    ('LAB02', 'Serum Triglycerides', '84478', 150.00, 'N', 'BIO'),
    ('LAB03', 'TSH', '84443', 300.00, 'Y', 'IMM'),
    ('LAB04', 'Free T4', '84439', 200.00, 'N', 'IMM'),
    ('LAB05', 'Fasting Blood Sugar', '82947', 50.00, 'N', 'BIO'),
    ('LAB06', 'HbA1c', '83036', 250.00, 'Y', 'BIO'),
    ('LAB07', 'Serum Creatinine', '82565', 120.00, 'N', 'BIO');
INSERT INTO package VALUES
    ('PK001', 'Lipid Profile', 'Cholesterol and triglycerides', 'LIPID'),
    ('PK002', 'Thyroid Panel', 'TSH and free T4', 'THYROID'),
    ('PK003', 'Diabetes Screen', 'Fasting sugar and HbA1c', 'SUGAR'),
    ('PK004', 'Renal Profile', 'Creatinine', 'KIDNEY'),
    ('PK005', 'Vitamin Panel', 'No procedures yet', 'VITAMIN');
INSERT INTO package_procedure VALUES
    ('PK001', 'LAB01', 1), ('PK001', 'LAB02', 1), ('PK002', 'LAB03', 1), ('PK002', 'LAB04', 1),
    ('PK003', 'LAB05', 1), ('PK003', 'LAB06', 1), ('PK004', 'LAB07', 1);
-- Enough packages for a second page of search results.
INSERT INTO package SELECT 'PKG' || lpad(n::text, 3, '0'), 'General Package ' || n, 'General package', 'GENERAL' FROM generate_series(1, 120) n;
INSERT INTO package_procedure SELECT 'PKG' || lpad(n::text, 3, '0'), 'LAB07', 1 FROM generate_series(1, 120) n;
INSERT INTO scheme_package VALUES ('SCH1', 'PK003');

-- V1's saved consultation: one item billed, one approved, one rejected; V5's has a principal diagnosis.
INSERT INTO op_consult (visit_no, pt_no, do_code, visit_date, ho_code, priority, doctors_comment, user_code) VALUES
    ('V1', 'P1', 'DOC1', '2026-12-15', 'H1', 'H', 'Fasting sample', 'DOC1'),
    ('V5', 'P5', 'DOC2', '2026-12-15', 'H1', 'L', '', 'DOC2');
INSERT INTO consult_item (opn_key, item_slno, pk_code, pd_code, qty, appr_qty, rate, approval_required, approval_status, outlet_code, bill_outlet, mh_code, pr_slno, user_code)
SELECT opn_key, slno, pk, pd, 1, 1, rate, req, status, 'BIO', 'LAB', 'H1', '1', 'DOC1'
FROM op_consult, (VALUES (1, 'PK001', 'LAB01', 100.00, 'N', 'NotRequired'), (2, 'PK001', 'LAB02', 150.00, 'N', 'NotRequired'),
                         (3, 'PK002', 'LAB03', 300.00, 'Y', 'Approved'), (4, 'PK002', 'LAB04', 200.00, 'N', 'Rejected')) i (slno, pk, pd, rate, req, status)
WHERE visit_no = 'V1';
ALTER SEQUENCE pr_slno_seq RESTART WITH 2;
INSERT INTO bill_item VALUES ('V1', 'P1', 'DOC1', 'PK001', 'LAB01');
INSERT INTO diagnosis SELECT opn_key, 'P5', 'E11.9', 1 FROM op_consult WHERE visit_no = 'V5';
