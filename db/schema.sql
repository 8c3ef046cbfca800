-- The parking enforcement database in MariaDB's dialect: one table a thing, the stored procedures that
-- the business objects call (by the names they use), and the configuration rows the jobs need.
-- Column names carry no int/nv prefix: a procedure parameter of the same name would hide the column.
DROP DATABASE IF EXISTS torriza;
CREATE DATABASE torriza CHARACTER SET utf8mb4;
USE torriza;

CREATE TABLE stage (StageID INT PRIMARY KEY, StageName VARCHAR(100), Message VARCHAR(400));
-- ParamBlock: <paramBlock><param name=".." value=".."/>...</paramBlock>; AllowedStages: the stages
-- (comma list) at which the operation may be carried out.
CREATE TABLE operation (OperationID INT PRIMARY KEY, OperationName VARCHAR(100), ParamBlock TEXT, AllowedStages VARCHAR(100));
CREATE TABLE location (LocationID INT PRIMARY KEY, LocationName VARCHAR(200), OrganizationID INT, EZoneID INT, AttendantID INT);
CREATE TABLE reason (ReasonID INT AUTO_INCREMENT PRIMARY KEY, ReasonName VARCHAR(200), OrganisationID INT, ActionName VARCHAR(200));
CREATE TABLE casetype (CaseTypeID INT PRIMARY KEY, CaseTypeName VARCHAR(50), OrganizationID INT, NumPrefix VARCHAR(20), NumFormat VARCHAR(50));
CREATE TABLE contact (ContactID INT AUTO_INCREMENT PRIMARY KEY, OrganizationID INT, ContactCategoryID INT, Salutation VARCHAR(20),
  FirstName VARCHAR(100), SurName VARCHAR(100), AddressLine1 VARCHAR(200), AddressLine2 VARCHAR(200), AddressLine3 VARCHAR(200),
  AddressLine4 VARCHAR(200), AddressLine5 VARCHAR(200), PostCode VARCHAR(20), Country VARCHAR(100), Email VARCHAR(200),
  PhoneNo VARCHAR(50), MobileNo VARCHAR(50), Comment VARCHAR(400), Notes TEXT, BusinessName VARCHAR(200), HouseNumberName VARCHAR(100),
  StreetName VARCHAR(200), FlatNumberName VARCHAR(100), FlatAptType VARCHAR(50), SourceType INT, Language VARCHAR(50));
-- Status: 'Open' while the PVT can be paid or appealed; any other value ('Paid', 'Closed') is closed.
CREATE TABLE ticket (TicketID INT AUTO_INCREMENT PRIMARY KEY, TicketNumber VARCHAR(50) UNIQUE, RegNumber VARCHAR(20), CountryID INT,
  VehicleCategory INT, VehicleType INT, Amount DECIMAL(10,2), LocationID INT, IssueDate DATETIME, OffenceDesc VARCHAR(400),
  StageID INT, Status VARCHAR(20) NOT NULL DEFAULT 'Open', NextStageDate DATETIME, FixedChargeNoticeDate DATETIME, AttendantID INT,
  ContactID INT, OrganisationID INT, RemovalStageID INT, PoundID INT, BayNumber VARCHAR(20), RVID INT, PoundChargeDate DATETIME);
CREATE TABLE ticketcase (CaseID INT AUTO_INCREMENT PRIMARY KEY, TicketID INT, CaseTypeID INT, CaseNumber VARCHAR(50), CaseDate DATETIME,
  UserAssignedTo INT, ContactID INT);
CREATE TABLE ticketevent (EventID INT AUTO_INCREMENT PRIMARY KEY, TicketID INT, OperationID INT, EventTypeID INT, EventDescID INT,
  AttendantID INT, EventDateTime DATETIME, Notes TEXT, ReasonID INT, Description VARCHAR(1000), Status VARCHAR(20), UserAssignedTo INT,
  Payment BOOLEAN, CaseID INT);
-- SourceType 1: taken by the attendant (the ticket's photographs); 0: entered externally.
CREATE TABLE document (DocumentID INT AUTO_INCREMENT PRIMARY KEY, TicketID INT, OriginalFileName VARCHAR(260), DocType VARCHAR(100),
  Attachment LONGTEXT, SourceType INT, TextDesc TEXT, EventID INT);
CREATE TABLE permit (PermitID INT AUTO_INCREMENT PRIMARY KEY, PermitNumber VARCHAR(50) UNIQUE, RegNumber VARCHAR(20), CountryID INT,
  CategoryID INT, TypeID INT, PermitType VARCHAR(100), StartDate DATETIME, ExpiryDate DATETIME, PeriodMonths INT, Status VARCHAR(20),
  OrganisationID INT);
CREATE TABLE payment (PaymentID INT AUTO_INCREMENT PRIMARY KEY, TicketID INT, PermitID INT, ReceiptNumber VARCHAR(50), Amount DECIMAL(10,2),
  PaymentDate DATETIME, PaymentIdentifier VARCHAR(100), KioskID VARCHAR(50), KioskPayDateTime VARCHAR(50));
CREATE TABLE prepaycard (CardID INT AUTO_INCREMENT PRIMARY KEY, CardNumber VARCHAR(50) UNIQUE, CardValue DECIMAL(10,2), ExpiryDate DATETIME,
  AttendantID INT, CreatedDate DATETIME);

INSERT INTO stage VALUES (1, 'PCN Issued', 'Pay within 14 days to pay the discounted amount.'), (2, 'Notice to Owner', 'Notice to Owner sent.'),
  (3, 'Charge Certificate', 'The charge has increased.'), (4, 'Appeal Received', 'Your appeal is being considered.'),
  (5, 'Notice of Acceptance Ready', 'Your appeal has been accepted.'), (6, 'Notice of Rejection Ready', 'Your appeal has been rejected.'),
  (7, 'Vehicle at Pound', 'The vehicle is held at the pound.'), (8, 'Appeal Not Contested', 'The appeal was not contested.');

INSERT INTO operation VALUES
 (701, 'Online Appeal', '<paramBlock><param name="intEventType" value="7"/><param name="intEventDesc" value="701"/><param name="NextStage" value="4"/><param name="bitPayment" value="0"/><param name="ReasonType" value="0"/><param name="SaveStage" value="1"/><param name="nvDesc" value="Online appeal received"/><param name="nvStatus" value="Open"/></paramBlock>', '1,2,3'),
 (14, 'Appeal Documents', '<paramBlock><param name="intEventType" value="7"/><param name="intEventDesc" value="14"/><param name="NextStage" value="0"/><param name="bitPayment" value="0"/><param name="ReasonType" value="0"/><param name="SaveStage" value="0"/><param name="nvDesc" value="Appeal document received"/><param name="nvStatus" value="Open"/></paramBlock>', '1,2,3,4'),
 (21, 'Mark Notice Of Acceptance Ready', '<paramBlock><param name="intEventType" value="8"/><param name="intEventDesc" value="21"/><param name="NextStage" value="5"/><param name="bitPayment" value="0"/><param name="ReasonType" value="0"/><param name="SaveStage" value="1"/><param name="nvDesc" value="Notice of acceptance ready"/><param name="nvStatus" value="Open"/></paramBlock>', '4'),
 (22, 'Mark Notice Of Rejection Ready', '<paramBlock><param name="intEventType" value="8"/><param name="intEventDesc" value="22"/><param name="NextStage" value="6"/><param name="bitPayment" value="0"/><param name="ReasonType" value="0"/><param name="SaveStage" value="1"/><param name="nvDesc" value="Notice of rejection ready"/><param name="nvStatus" value="Open"/></paramBlock>', '4'),
 (23, 'Vehicle Accepted At Pound', '<paramBlock><param name="intEventType" value="9"/><param name="intEventDesc" value="23"/><param name="NextStage" value="7"/><param name="bitPayment" value="0"/><param name="ReasonType" value="0"/><param name="SaveStage" value="1"/><param name="nvDesc" value="Vehicle accepted at pound"/><param name="nvStatus" value="Open"/></paramBlock>', '1,2,3'),
 (24, 'Appeal Not Contested TMA 2004', '<paramBlock><param name="intEventType" value="8"/><param name="intEventDesc" value="24"/><param name="NextStage" value="8"/><param name="bitPayment" value="0"/><param name="ReasonType" value="0"/><param name="SaveStage" value="1"/><param name="nvDesc" value="Appeal not contested"/><param name="nvStatus" value="Open"/></paramBlock>', '4'),
 (25, 'Mark Notice Of Acceptance Ready TMA 2004', '<paramBlock><param name="intEventType" value="8"/><param name="intEventDesc" value="25"/><param name="NextStage" value="5"/><param name="bitPayment" value="0"/><param name="ReasonType" value="0"/><param name="SaveStage" value="1"/><param name="nvDesc" value="Notice of acceptance ready (TMA 2004)"/><param name="nvStatus" value="Open"/></paramBlock>', '4'),
 (26, 'Allow Additional Days', '<paramBlock><param name="intEventType" value="10"/><param name="intEventDesc" value="26"/><param name="NextStage" value="0"/><param name="bitPayment" value="0"/><param name="ReasonType" value="0"/><param name="SaveStage" value="0"/><param name="nvDesc" value="Additional days allowed"/><param name="nvStatus" value="Open"/></paramBlock>', '1,2,3,4'),
 (27, 'Change PVT Removal Stage', '<paramBlock><param name="intEventType" value="9"/><param name="intEventDesc" value="27"/><param name="NextStage" value="0"/><param name="bitPayment" value="0"/><param name="ReasonType" value="0"/><param name="SaveStage" value="0"/><param name="nvDesc" value="Removal stage changed"/><param name="nvStatus" value="Open"/></paramBlock>', '1,2,3,7');

INSERT INTO casetype VALUES (1, 'appeal', 1, 'APL', 'PPP99999');
INSERT INTO reason (ReasonName, OrganisationID, ActionName) VALUES ('Evidence accepted', 1, 'Mark Notice Of Acceptance Ready'),
  ('Evidence not sufficient', 1, 'Mark Notice Of Rejection Ready'), ('Further time allowed', 1, 'Allow Additional Days');
INSERT INTO location VALUES (1, 'High Street', 1, 1, 1), (2, 'Station Road', 1, 1, 2);

DELIMITER //

CREATE PROCEDURE GTKT_sp_OnlineAppeal(intObjectId INT, nvOperation VARCHAR(50))
BEGIN
  IF nvOperation = 'validateTicketForAppeal' THEN
    SELECT IF(Status = 'Open', '000', '223') AS ResponseCode, IF(Status = 'Open', 'SUCCESS', 'ERROR') AS ResponseLevel,
      IF(Status = 'Open', 'TICKET OPEN FOR APPEAL', 'APPEAL CREATION NOT ALLOWED') AS ResponseMessage
    FROM ticket WHERE TicketID = intObjectId;
  END IF;
END //

-- Rows when the ticket already has an appeal case.
CREATE PROCEDURE GTKT_SP_ValidateEventDetails(intObjectId INT, intSourceTypeID INT, nvOperation VARCHAR(50))
BEGIN
  IF nvOperation = 'getEventDetailsByEventDescID' THEN
    SELECT e.EventID AS int_EventID, e.EventDescID AS int_EventDescID, c.CaseNumber AS nv_CaseNumber
    FROM ticketevent e JOIN ticketcase c ON c.CaseID = e.CaseID JOIN casetype t ON t.CaseTypeID = c.CaseTypeID
    WHERE e.TicketID = intObjectId AND t.CaseTypeName = 'appeal';
  END IF;
END //

CREATE PROCEDURE GTKT_SP_CaseType(nvOperation VARCHAR(50), nvCaseTypeName VARCHAR(50), intOrganizationID INT, intCaseTypeID INT)
BEGIN
  IF nvOperation = 'getCaseTypeIDByName' THEN
    SELECT CaseTypeID AS int_CaseTypeID, NumPrefix AS nv_NumPrefix, NumFormat AS nv_NumFormat
    FROM casetype WHERE CaseTypeName = nvCaseTypeName AND OrganizationID = intOrganizationID;
  ELSEIF nvOperation = 'getLastCaseNumberByCaseTypeId' THEN
    SELECT IFNULL((SELECT CaseNumber FROM ticketcase WHERE CaseTypeID = intCaseTypeID ORDER BY CaseID DESC LIMIT 1), '') AS nv_CaseNumber;
  END IF;
END //

-- Records an operation's event on a ticket that is still at intStageId ('100' if not) and at a stage where
-- the operation is allowed ('001' if not), adds the case when a case number comes, and moves the ticket to
-- the next stage and status when bitSaveStageID says so. A caller that sends no event type takes the
-- event, next stage and status from the operation's own paramBlock. Returns the case number.
CREATE PROCEDURE GTKT_SP_ConfigurableCase(intAttendantID INT, int_TicketID BIGINT, intUserAssignedTo INT, intStageId INT,
  dtEventDateTime DATETIME, strNotes LONGTEXT, intReasonId INT, nvStatus VARCHAR(20), nvDesc VARCHAR(1000), intEventTypeID INT,
  intEventDescID INT, intNextStageID INT, bitSaveStageID BOOLEAN, intOperationID INT, bitPayment BOOLEAN, nvCaseNumber VARCHAR(50),
  dtCaseDate DATETIME, intCaseTypeID INT, intContactID INT)
BEGIN
  DECLARE vParams TEXT;
  DECLARE vCaseID INT DEFAULT NULL;
  IF NOT EXISTS (SELECT 1 FROM ticket WHERE TicketID = int_TicketID AND StageID = intStageId) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '100';
  END IF;
  SET vParams = (SELECT ParamBlock FROM operation WHERE OperationID = intOperationID AND FIND_IN_SET(intStageId, AllowedStages) > 0);
  IF vParams IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '001';
  END IF;
  IF IFNULL(intEventTypeID, 0) = 0 THEN
    SET intEventTypeID = ExtractValue(vParams, '/paramBlock/param[@name="intEventType"]/@value'),
      intEventDescID = ExtractValue(vParams, '/paramBlock/param[@name="intEventDesc"]/@value'),
      intNextStageID = ExtractValue(vParams, '/paramBlock/param[@name="NextStage"]/@value'),
      bitSaveStageID = ExtractValue(vParams, '/paramBlock/param[@name="SaveStage"]/@value') = '1',
      bitPayment = ExtractValue(vParams, '/paramBlock/param[@name="bitPayment"]/@value') = '1',
      nvDesc = ExtractValue(vParams, '/paramBlock/param[@name="nvDesc"]/@value'),
      nvStatus = ExtractValue(vParams, '/paramBlock/param[@name="nvStatus"]/@value');
  END IF;
  IF IFNULL(nvCaseNumber, '') <> '' THEN
    INSERT INTO ticketcase (TicketID, CaseTypeID, CaseNumber, CaseDate, UserAssignedTo, ContactID)
      VALUES (int_TicketID, intCaseTypeID, nvCaseNumber, dtCaseDate, intUserAssignedTo, intContactID);
    SET vCaseID = LAST_INSERT_ID();
  END IF;
  INSERT INTO ticketevent (TicketID, OperationID, EventTypeID, EventDescID, AttendantID, EventDateTime, Notes, ReasonID, Description,
      Status, UserAssignedTo, Payment, CaseID)
    VALUES (int_TicketID, intOperationID, intEventTypeID, intEventDescID, intAttendantID, dtEventDateTime, strNotes, intReasonId, nvDesc,
      nvStatus, intUserAssignedTo, bitPayment, vCaseID);
  IF bitSaveStageID THEN
    UPDATE ticket SET StageID = intNextStageID, Status = IFNULL(NULLIF(nvStatus, ''), Status) WHERE TicketID = int_TicketID;
  END IF;
  SELECT IFNULL(nvCaseNumber, '') AS nv_CaseNumber;
END //

CREATE PROCEDURE GTKT_SP_Reason(nvOperation VARCHAR(50), intOrganisationId INT, intTicketID BIGINT, intPermitID BIGINT, nvActionName VARCHAR(200))
BEGIN
  IF nvOperation = 'getReasonsByOrganisationID' THEN
    SELECT ReasonID AS int_ReasonID, ReasonName AS nv_ReasonName FROM reason WHERE OrganisationID = intOrganisationId;
  ELSEIF nvOperation = 'getReasonByActionName' THEN
    SELECT r.ReasonID AS int_ReasonID, r.ReasonName AS nv_ReasonName FROM reason r JOIN ticket t ON t.OrganisationID = r.OrganisationID
    WHERE t.TicketID = intTicketID AND r.ActionName = nvActionName;
  ELSEIF nvOperation = 'getReasonByActionNamewithPermitID' THEN
    SELECT r.ReasonID AS int_ReasonID, r.ReasonName AS nv_ReasonName FROM reason r JOIN permit p ON p.OrganisationID = r.OrganisationID
    WHERE p.PermitID = intPermitID AND r.ActionName = nvActionName;
  END IF;
END //

CREATE PROCEDURE GTKT_SP_Locations(nvOperation VARCHAR(50), intOrganizationId INT, intAttendantId INT)
BEGIN
  IF nvOperation = 'GETALL' THEN
    SELECT LocationID AS int_LocationID, LocationName AS nv_LocationName FROM location WHERE OrganizationID = intOrganizationId;
  ELSEIF nvOperation = 'getLocationbyAttendantID' THEN
    SELECT LocationID AS int_LocationID, LocationName AS nv_LocationName FROM location WHERE AttendantID = intAttendantId;
  END IF;
END //

CREATE PROCEDURE GTKT_SP_Operations(nvOperation VARCHAR(50), intOperationID INT)
BEGIN
  IF nvOperation = 'getXMLFieldByOperationID' THEN
    SELECT ParamBlock AS xml_Params FROM operation WHERE OperationID = intOperationID;
  END IF;
END //

-- Adds the contact (intContactId 0) or replaces it, and links it to the ticket. Returns its id.
CREATE PROCEDURE GTKT_SP_Contact(intContactId INT, intTicketID INT, intOrganizationId INT, intContactCategoryID INT, nvSalutation VARCHAR(20),
  nvFirstName VARCHAR(100), nvSurName VARCHAR(100), nvAddressLine1 VARCHAR(200), nvAddressLine2 VARCHAR(200), nvAddressLine3 VARCHAR(200),
  nvAddressLine4 VARCHAR(200), nvAddressLine5 VARCHAR(200), nvPostCode VARCHAR(20), nvCountry VARCHAR(100), nvEmail VARCHAR(200),
  nvPhoneNo VARCHAR(50), nvMobileNo VARCHAR(50), nvComment VARCHAR(400), ntxtNotes TEXT, nv_BusinessName VARCHAR(200),
  nv_HouseNumberName VARCHAR(100), nv_StreetName VARCHAR(200), nv_FlatNumberName VARCHAR(100), nv_FlatAptType VARCHAR(50),
  int_SourceType INT, nv_Language VARCHAR(50))
BEGIN
  REPLACE INTO contact VALUES (NULLIF(intContactId, 0), intOrganizationId, intContactCategoryID, nvSalutation, nvFirstName, nvSurName,
    nvAddressLine1, nvAddressLine2, nvAddressLine3, nvAddressLine4, nvAddressLine5, nvPostCode, nvCountry, nvEmail, nvPhoneNo, nvMobileNo,
    nvComment, ntxtNotes, nv_BusinessName, nv_HouseNumberName, nv_StreetName, nv_FlatNumberName, nv_FlatAptType, int_SourceType, nv_Language);
  SET intContactId = IFNULL(NULLIF(intContactId, 0), LAST_INSERT_ID());
  UPDATE ticket SET ContactID = intContactId WHERE TicketID = intTicketID;
  SELECT intContactId AS int_ContactID;
END //

-- Stores a document on the ticket with the operation's event.
CREATE PROCEDURE GTKT_SP_Document(intTicketID INT, intAttendantID INT, ntxtTextDesc TEXT, intSourceType INT, intOperationID INT,
  strDescCol VARCHAR(1000), intEventDescID INT, intEventTypeID INT, strStatus VARCHAR(20), bitPayment BOOLEAN, intReasonID INT,
  nvOriginalFileName VARCHAR(260), binAttachment LONGTEXT)
BEGIN
  INSERT INTO ticketevent (TicketID, OperationID, EventTypeID, EventDescID, AttendantID, EventDateTime, Notes, ReasonID, Description, Status, Payment)
    VALUES (intTicketID, intOperationID, intEventTypeID, intEventDescID, intAttendantID, NOW(), ntxtTextDesc, intReasonID, strDescCol, strStatus, bitPayment);
  INSERT INTO document (TicketID, OriginalFileName, Attachment, SourceType, TextDesc, EventID)
    VALUES (intTicketID, nvOriginalFileName, binAttachment, intSourceType, ntxtTextDesc, LAST_INSERT_ID());
  SELECT LAST_INSERT_ID() AS int_DocumentID;
END //

CREATE PROCEDURE GTKT_SP_Ticket(nvOperation VARCHAR(50), nvTicketNumber VARCHAR(50), nvRegNumber VARCHAR(20), intCountryID INT,
  intVehicleCategory INT, intType INT, bitIncludeClosed BOOLEAN, intTicketID INT, intNoOfDays INT, intRemovalStageID INT, intPoundID INT,
  nvBayNumber VARCHAR(20), intRVID INT, dtPoundChargeDate DATETIME, decAmount DECIMAL(10,2), dtPaymentDate DATETIME,
  nvReceiptNumber VARCHAR(50), nvPaymentIdentifier VARCHAR(100), nvKioskID VARCHAR(50), nvKioskPayDateTime VARCHAR(50))
BEGIN
  DECLARE vID INT DEFAULT NULL;
  IF nvOperation = 'getPVTs' THEN
    -- By number, or by vehicle; a closed PVT only when bitIncludeClosed.
    SELECT t.RegNumber AS regNumber, t.TicketNumber AS ticketnumber, t.Amount AS amount, l.LocationName AS location,
      t.IssueDate AS issueDate, t.OffenceDesc AS offencedesc, s.StageName AS stage, s.Message AS message,
      t.FixedChargeNoticeDate AS FixedChargeNoticeDate
    FROM ticket t LEFT JOIN location l ON l.LocationID = t.LocationID LEFT JOIN stage s ON s.StageID = t.StageID
    WHERE (nvTicketNumber IS NULL OR t.TicketNumber = nvTicketNumber) AND (IFNULL(nvRegNumber, '') = '' OR t.RegNumber = nvRegNumber)
      AND (intCountryID IS NULL OR t.CountryID = intCountryID) AND (intVehicleCategory IS NULL OR t.VehicleCategory = intVehicleCategory)
      AND (intType IS NULL OR t.VehicleType = intType) AND (bitIncludeClosed OR t.Status = 'Open')
    ORDER BY t.TicketID;
  ELSEIF nvOperation = 'getTicketDetailsForAppeal' THEN
    SELECT TicketID AS int_TicketID, IFNULL(AttendantID, 0) AS int_AttendantID, StageID AS int_StageID, IFNULL(ContactID, 0) AS int_ContactID,
      OrganisationID AS int_OrganisationID
    FROM ticket WHERE TicketNumber = nvTicketNumber;
  ELSEIF nvOperation = 'getPhotographs' THEN
    SELECT d.OriginalFileName AS name, d.DocType AS type, d.Attachment AS content
    FROM document d JOIN ticket t ON t.TicketID = d.TicketID WHERE t.TicketNumber = nvTicketNumber AND d.SourceType = 1 ORDER BY d.DocumentID;
  ELSEIF nvOperation = 'addAdditionalDays' THEN
    UPDATE ticket SET NextStageDate = DATE_ADD(IFNULL(NextStageDate, CURDATE()), INTERVAL intNoOfDays DAY) WHERE TicketID = intTicketID;
  ELSEIF nvOperation = 'changePVTRemovalStage' THEN
    UPDATE ticket SET RemovalStageID = intRemovalStageID, PoundID = intPoundID, BayNumber = nvBayNumber, RVID = intRVID,
      PoundChargeDate = dtPoundChargeDate WHERE TicketID = intTicketID;
  ELSEIF nvOperation = 'payTicket' THEN
    -- Only an open PVT takes a payment; it is paid (closed) once its payments reach its amount.
    SET vID = (SELECT TicketID FROM ticket WHERE TicketNumber = nvTicketNumber AND Status = 'Open');
    IF vID IS NOT NULL THEN
      INSERT INTO payment (TicketID, ReceiptNumber, Amount, PaymentDate, PaymentIdentifier, KioskID, KioskPayDateTime)
        VALUES (vID, nvReceiptNumber, decAmount, dtPaymentDate, nvPaymentIdentifier, nvKioskID, nvKioskPayDateTime);
      UPDATE ticket t SET t.Status = 'Paid'
        WHERE t.TicketID = vID AND t.Amount <= (SELECT SUM(p.Amount) FROM payment p WHERE p.TicketID = vID);
    END IF;
  ELSEIF nvOperation = 'unpayTicket' THEN
    SET vID = (SELECT TicketID FROM ticket WHERE TicketNumber = nvTicketNumber);
    DELETE FROM payment WHERE TicketID = vID AND ReceiptNumber = nvReceiptNumber;
    IF ROW_COUNT() = 0 THEN
      SET vID = NULL;
    ELSE
      UPDATE ticket SET Status = 'Open' WHERE TicketID = vID;
    END IF;
  ELSEIF nvOperation = 'getPVTStatus' THEN
    SET vID = (SELECT TicketID FROM ticket WHERE TicketNumber = nvTicketNumber);
  END IF;
  IF nvOperation IN ('payTicket', 'unpayTicket', 'getPVTStatus') THEN
    SELECT t.TicketNumber AS TicketNumber, t.Amount AS Amount,
      IFNULL((SELECT SUM(p.Amount) FROM payment p WHERE p.TicketID = t.TicketID), 0) AS AmountPaid, t.Status AS Status
    FROM ticket t WHERE t.TicketID = vID;
  END IF;
END //

CREATE PROCEDURE GTKT_SP_PrePayCard(nvCardNumber VARCHAR(50), decCardValue DECIMAL(10,2), dtExpiryDate DATETIME, intAttendantID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM prepaycard WHERE CardNumber = nvCardNumber) THEN
    SELECT '002' AS ErrorCode, 'PRE PAY CARD NUMBER ALREADY EXISTS' AS ErrorMessage;
  ELSE
    INSERT INTO prepaycard (CardNumber, CardValue, ExpiryDate, AttendantID, CreatedDate)
      VALUES (nvCardNumber, decCardValue, dtExpiryDate, intAttendantID, NOW());
    SELECT '000' AS ErrorCode, 'PRE PAY CARD ADDED' AS ErrorMessage;
  END IF;
END //

-- A renewal extends the permit by its period from its expiry date, or from the payment date once it has
-- lapsed, and records the payment.
CREATE PROCEDURE GTKT_SP_Permit(nvOperation VARCHAR(50), nvPermitNumber VARCHAR(50), nvRegNumber VARCHAR(20), intCountryID INT,
  intCategoryID INT, intTypeID INT, dtPaymentDate DATETIME, nvTransactionID VARCHAR(50), decAmount DECIMAL(10,2),
  nvPaymentIdentifier VARCHAR(100), nvKioskID VARCHAR(50), nvKioskPayDateTime VARCHAR(50))
BEGIN
  IF nvOperation = 'renewPermit' THEN
    UPDATE permit SET ExpiryDate = DATE_ADD(GREATEST(ExpiryDate, dtPaymentDate), INTERVAL PeriodMonths MONTH), Status = 'Active'
      WHERE PermitNumber = nvPermitNumber;
    INSERT INTO payment (PermitID, ReceiptNumber, Amount, PaymentDate, PaymentIdentifier, KioskID, KioskPayDateTime)
      SELECT PermitID, nvTransactionID, decAmount, dtPaymentDate, nvPaymentIdentifier, nvKioskID, nvKioskPayDateTime
      FROM permit WHERE PermitNumber = nvPermitNumber;
  END IF;
  SELECT PermitNumber, RegNumber, PermitType, StartDate, ExpiryDate, Status FROM permit
  WHERE (nvOperation <> 'getPermitByReg' AND PermitNumber = nvPermitNumber)
    OR (nvOperation = 'getPermitByReg' AND RegNumber = nvRegNumber AND CountryID = intCountryID AND CategoryID = intCategoryID AND TypeID = intTypeID)
  ORDER BY PermitID;
END //

DELIMITER ;
