-- The tests' own data, loaded by test.sh after db/schema.sql. Each test works on tickets of its own.
USE torriza;

-- Organisation 2's appeal pattern has no numbers left after APL9.
INSERT INTO casetype VALUES (2, 'appeal', 2, 'APL', 'PPP9');
-- Organisation 3's appeal pattern ends with a letter, which no number is generated for.
INSERT INTO casetype VALUES (3, 'appeal', 3, 'APL', 'PPP999A');

INSERT INTO ticket (TicketID, TicketNumber, RegNumber, CountryID, VehicleCategory, VehicleType, Amount, LocationID, IssueDate, OffenceDesc,
  StageID, Status, NextStageDate, FixedChargeNoticeDate, AttendantID, OrganisationID) VALUES
 (1, 'PVT1001', 'AB12CDE', 1, 1, 1, 60.00, 1, '2026-11-02 09:15:00', 'Parked on double yellow lines', 1, 'Open', NULL, '2026-11-03 00:00:00', 1, 1),
 (2, 'PVT1002', 'AB12CDF', 1, 1, 1, 60.00, 1, '2026-11-02 09:20:00', 'Parked in a loading bay', 1, 'Open', NULL, NULL, 1, 1),
 (3, 'PVT1003', 'AB12CDG', 1, 1, 1, 60.00, 2, '2026-11-02 09:25:00', 'Parked in a loading bay', 2, 'Open', NULL, NULL, 2, 1),
 (4, 'PVT1004', 'AB12CDH', 1, 1, 1, 60.00, 2, '2026-11-02 09:30:00', 'Parked in a loading bay', 1, 'Open', NULL, NULL, 2, 1),
 (5, 'PVT1005', 'AB12CDJ', 1, 1, 1, 60.00, 2, '2026-11-02 09:35:00', 'Parked in a loading bay', 1, 'Closed', NULL, NULL, 2, 1),
 (6, 'PVT2001', 'ZX99ABC', 1, 1, 1, 70.00, 1, '2026-11-04 10:00:00', 'Parked on a footway', 1, 'Open', NULL, NULL, 1, 2),
 (7, 'PVT2002', 'ZX99ABD', 1, 1, 1, 70.00, 1, '2026-11-04 10:05:00', 'Parked on a footway', 4, 'Open', NULL, NULL, 1, 2),
 (8, 'PVT2003', 'ZX99ABE', 1, 1, 1, 70.00, 1, '2026-11-04 10:10:00', 'Parked on a footway', 1, 'Open', NULL, NULL, 1, 3),
 (11, 'PVT3001', 'AC01AAA', 1, 1, 1, 60.00, 1, '2026-11-05 08:00:00', 'Parked in a bus lane', 4, 'Open', NULL, NULL, 1, 1),
 (12, 'PVT3002', 'AC01AAB', 1, 1, 1, 60.00, 1, '2026-11-05 08:00:00', 'Parked in a bus lane', 4, 'Open', NULL, NULL, 1, 1),
 (13, 'PVT3003', 'AC01AAC', 1, 1, 1, 60.00, 1, '2026-11-05 08:00:00', 'Parked in a bus lane', 2, 'Open', NULL, NULL, 1, 1),
 (14, 'PVT3004', 'AC01AAD', 1, 1, 1, 60.00, 1, '2026-11-05 08:00:00', 'Parked in a bus lane', 4, 'Open', NULL, NULL, 1, 1),
 (15, 'PVT3005', 'AC01AAE', 1, 1, 1, 60.00, 1, '2026-11-05 08:00:00', 'Parked in a bus lane', 4, 'Open', NULL, NULL, 1, 1),
 (16, 'PVT3006', 'AC01AAF', 1, 1, 1, 60.00, 1, '2026-11-05 08:00:00', 'Parked in a bus lane', 1, 'Open', '2027-01-10 00:00:00', NULL, 1, 1),
 (17, 'PVT3007', 'AC01AAG', 1, 1, 1, 60.00, 1, '2026-11-05 08:00:00', 'Parked in a bus lane', 7, 'Open', NULL, NULL, 1, 1),
 (18, 'PVT3008', 'AC01AAH', 1, 1, 1, 60.00, 1, '2026-11-05 08:00:00', 'Parked in a bus lane', 1, 'Open', NULL, NULL, 1, 1),
 (21, 'PVT4001', 'CP51MSA', 44, 2, 3, 80.00, 1, '2026-10-01 12:00:00', 'Parked without a permit', 1, 'Open', NULL, NULL, 1, 1),
 (22, 'PVT4002', 'CP51MSA', 44, 2, 3, 80.00, 2, '2026-09-01 12:00:00', 'Parked without a permit', 3, 'Closed', NULL, NULL, 1, 1),
 (23, 'PVT4003', 'CP51MSB', 44, 2, 3, 50.00, 1, '2026-10-01 12:00:00', 'Parked without a permit', 1, 'Open', NULL, NULL, 1, 1),
 (24, 'PVT4004', 'CP51MSC', 44, 2, 3, 50.00, 1, '2026-10-01 12:00:00', 'Parked without a permit', 1, 'Open', NULL, NULL, 1, 1);

INSERT INTO ticketcase (TicketID, CaseTypeID, CaseNumber, CaseDate) VALUES (7, 2, 'APL9', '2026-11-10 00:00:00');

INSERT INTO document (TicketID, OriginalFileName, DocType, Attachment, SourceType) VALUES
 (1, 'front.jpg', 'image/jpeg', 'ZnJvbnQ=', 1), (1, 'rear.jpg', 'image/jpeg', 'cmVhcg==', 1), (1, 'letter.pdf', 'application/pdf', 'bGV0dGVy', 0);

INSERT INTO permit (PermitNumber, RegNumber, CountryID, CategoryID, TypeID, PermitType, StartDate, ExpiryDate, PeriodMonths, Status, OrganisationID) VALUES
 ('PER001', 'PE12RMT', 44, 1, 2, 'Resident', '2026-07-01 00:00:00', '2027-06-30 00:00:00', 12, 'Active', 1),
 ('PER002', 'PE12RMU', 44, 1, 2, 'Resident', '2024-01-01 00:00:00', '2025-01-01 00:00:00', 6, 'Expired', 1),
 ('PER003', 'PE12RMT', 44, 1, 2, 'Visitor', '2026-12-01 00:00:00', '2027-01-01 00:00:00', 1, 'Active', 1),
 ('PER004', 'PE12RMV', 44, 1, 2, 'Resident', '2026-04-01 00:00:00', '2027-03-31 00:00:00', 12, 'Active', 1);
