-- Test rows, loaded by test.sh before the tests run.
DELETE FROM Patient;
INSERT INTO Patient (PtNo, PtFullName, PtAddress, PtGender, PtDOB, PtMobile, PtEmail, PtNationality, PtNationalId, PtServiceNo, PTPHOTO, PTC_PTFLAG) VALUES
('OP00000042', 'Joanna Smith', '12 Hill Road, Springfield', 'F', '1990-03-05', '+4455501234', 'joanna@example.org', 'Irish', 'NID4242', 'SVC42', 'joanna.jpg', 'Y'),
('OP00000043', 'Anne Brown', '7 Lake Street, Rivertown', 'FEMALE', '1985-11-20', '+4455509876', 'anne@example.org', 'Scottish', 'NID4343', 'SVC43', NULL, 'N'),
('0000000077', 'Mark Lee', '3 Oak Avenue, Springfield', 'M', NULL, '5550077', 'mark@example.org', 'Welsh', 'NID7777', 'SVC77', '', NULL),
('PG00000001', 'Pager One', 'Pager Street', 'M', '1970-01-01', '9000001', 'p1@example.org', 'Pagerland', 'PG1', 'PG1', NULL, 'N'),
('PG00000002', 'Pager Two', 'Pager Street', 'M', '1970-01-01', '9000002', 'p2@example.org', 'Pagerland', 'PG2', 'PG2', NULL, 'N'),
('PG00000003', 'Pager Three', 'Pager Street', 'M', '1970-01-01', '9000003', 'p3@example.org', 'Pagerland', 'PG3', 'PG3', NULL, 'N'),
('PG00000004', 'Pager Four', 'Pager Street', 'M', '1970-01-01', '9000004', 'p4@example.org', 'Pagerland', 'PG4', 'PG4', NULL, 'N'),
('PG00000005', 'Pager Five', 'Pager Street', 'M', '1970-01-01', '9000005', 'p5@example.org', 'Pagerland', 'PG5', 'PG5', NULL, 'N'),
('PG00000006', 'Pager Six', 'Pager Street', 'M', '1970-01-01', '9000006', 'p6@example.org', 'Pagerland', 'PG6', 'PG6', NULL, 'N'),
('PG00000007', 'Pager Seven', 'Pager Street', 'M', '1970-01-01', '9000007', 'p7@example.org', 'Pagerland', 'PG7', 'PG7', NULL, 'N'),
('PG00000008', 'Pager Eight', 'Pager Street', 'M', '1970-01-01', '9000008', 'p8@example.org', 'Pagerland', 'PG8', 'PG8', NULL, 'N'),
('PG00000009', 'Pager Nine', 'Pager Street', 'M', '1970-01-01', '9000009', 'p9@example.org', 'Pagerland', 'PG9', 'PG9', NULL, 'N'),
('PG00000010', 'Pager Ten', 'Pager Street', 'M', '1970-01-01', '9000010', 'p10@example.org', 'Pagerland', 'PG10', 'PG10', NULL, 'N'),
('PG00000011', 'Pager Eleven', 'Pager Street', 'M', '1970-01-01', '9000011', 'p11@example.org', 'Pagerland', 'PG11', 'PG11', NULL, 'N'),
('PG00000012', 'Pager Twelve', 'Pager Street', 'M', '1970-01-01', '9000012', 'p12@example.org', 'Pagerland', 'PG12', 'PG12', NULL, 'N');
