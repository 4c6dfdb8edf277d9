-- TfsDemo database for MariaDB 10.11: the four tables and the stored procedures the pages call.
-- Load as root with: mariadb < db/TfsDemo.sql
-- Parameters carry the callers' names (without the @), so inside the procedures every column is
-- qualified with its table name or alias: an unqualified name means the parameter.

CREATE DATABASE TfsDemo;
USE TfsDemo;

CREATE TABLE Lookup (
    LookupId      INT NOT NULL AUTO_INCREMENT,
    LookupDescrip VARCHAR(100) NOT NULL DEFAULT '',
    PRIMARY KEY (LookupId)
);

CREATE TABLE Category (
    CategoryId      INT NOT NULL AUTO_INCREMENT,
    CategoryDescrip VARCHAR(100) NOT NULL DEFAULT '',
    IsDefault       BOOLEAN NOT NULL DEFAULT 0,
    PRIMARY KEY (CategoryId)
);

CREATE TABLE Customer (
    CustomerId     INT NOT NULL AUTO_INCREMENT,
    CustomerName   VARCHAR(100) NOT NULL DEFAULT '',
    LookupId       INT NOT NULL,
    CategoryId     INT NOT NULL,
    PostCode       VARCHAR(15) NOT NULL DEFAULT '',
    PhoneNo        VARCHAR(15) NOT NULL DEFAULT '',
    NoOfEmployees  INT NOT NULL DEFAULT 0,
    AccountBalance DECIMAL(19,4) NOT NULL DEFAULT 0,
    MailFlag       BOOLEAN NOT NULL DEFAULT 0,
    TrxFlag1       BOOLEAN NOT NULL DEFAULT 0,
    TrxFlag2       BOOLEAN NOT NULL DEFAULT 0,
    PRIMARY KEY (CustomerId),
    FOREIGN KEY (LookupId) REFERENCES Lookup (LookupId),
    FOREIGN KEY (CategoryId) REFERENCES Category (CategoryId)
);

CREATE TABLE Contact (
    ContactId   INT NOT NULL AUTO_INCREMENT,
    CustomerId  INT NOT NULL,
    ContactName VARCHAR(100) NOT NULL DEFAULT '',
    LookupId    INT NOT NULL,
    PhoneNo     VARCHAR(50) NOT NULL DEFAULT '',
    PRIMARY KEY (ContactId),
    FOREIGN KEY (CustomerId) REFERENCES Customer (CustomerId),
    FOREIGN KEY (LookupId) REFERENCES Lookup (LookupId)
);

DELIMITER //

-- ---------------------------------------------------------------- Lookup

CREATE PROCEDURE spLookupGetAll()
BEGIN
    SELECT l.LookupId, l.LookupDescrip
    FROM Lookup l
    ORDER BY l.LookupId;
END //

CREATE PROCEDURE spLookupAdd(LookupDescrip VARCHAR(100))
BEGIN
    INSERT INTO Lookup (LookupDescrip) VALUES (COALESCE(LookupDescrip, ''));
END //

CREATE PROCEDURE spLookupSet(LookupId INT, LookupDescrip VARCHAR(100))
BEGIN
    UPDATE Lookup l SET l.LookupDescrip = COALESCE(LookupDescrip, '') WHERE l.LookupId = LookupId;
END //

CREATE PROCEDURE spLookupDel(LookupId INT)
BEGIN
    IF EXISTS (SELECT 1 FROM Customer c WHERE c.LookupId = LookupId)
       OR EXISTS (SELECT 1 FROM Contact ct WHERE ct.LookupId = LookupId) THEN
        SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000,
            MESSAGE_TEXT = 'This lookup value is in use and cannot be deleted.';
    END IF;
    DELETE FROM Lookup WHERE Lookup.LookupId = LookupId;
END //

-- ---------------------------------------------------------------- Category

CREATE PROCEDURE spCategoryGetAll()
BEGIN
    SELECT g.CategoryId, g.CategoryDescrip, g.IsDefault
    FROM Category g
    ORDER BY g.CategoryId;
END //

CREATE PROCEDURE spCategoryAdd(CategoryDescrip VARCHAR(100), IsDefault BOOLEAN)
BEGIN
    INSERT INTO Category (CategoryDescrip, IsDefault)
    VALUES (COALESCE(CategoryDescrip, ''), COALESCE(IsDefault, 0));
END //

CREATE PROCEDURE spCategorySet(CategoryId INT, CategoryDescrip VARCHAR(100), IsDefault BOOLEAN)
BEGIN
    UPDATE Category g
    SET g.CategoryDescrip = COALESCE(CategoryDescrip, ''), g.IsDefault = COALESCE(IsDefault, 0)
    WHERE g.CategoryId = CategoryId;
END //

CREATE PROCEDURE spCategoryDel(CategoryId INT)
BEGIN
    IF EXISTS (SELECT 1 FROM Customer c WHERE c.CategoryId = CategoryId) THEN
        SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000,
            MESSAGE_TEXT = 'This category is in use and cannot be deleted.';
    END IF;
    DELETE FROM Category WHERE Category.CategoryId = CategoryId;
END //

-- The filter list: a first row 0 for all categories, then the categories customers use.
CREATE PROCEDURE spCategoryGetUsed()
BEGIN
    SELECT u.CategoryId, u.CategoryDescrip
    FROM (
        SELECT 0 AS SortKey, 0 AS CategoryId, CAST('All Categories' AS VARCHAR(100)) AS CategoryDescrip
        UNION ALL
        SELECT DISTINCT 1, g.CategoryId, g.CategoryDescrip
        FROM Category g JOIN Customer c ON c.CategoryId = g.CategoryId
    ) u
    ORDER BY u.SortKey, u.CategoryDescrip, u.CategoryId;
END //

CREATE PROCEDURE spCategoryGetIds()
BEGIN
    SELECT g.CategoryId, g.CategoryDescrip
    FROM Category g
    ORDER BY g.CategoryDescrip, g.CategoryId;
END //

-- ---------------------------------------------------------------- Customer

-- CategoryId 0 or NULL (called without the argument) means all categories.
-- The customers come from spCustomerGetRpt, then their contacts.
CREATE PROCEDURE spCustomerGetAll(CategoryId INT)
BEGIN
    CALL spCustomerGetRpt(CategoryId);

    SELECT ct.ContactId, ct.CustomerId, ct.ContactName, l.LookupDescrip, ct.PhoneNo
    FROM Contact ct
    JOIN Customer c ON c.CustomerId = ct.CustomerId
    JOIN Lookup l ON l.LookupId = ct.LookupId
    WHERE COALESCE(CategoryId, 0) = 0 OR c.CategoryId = CategoryId
    ORDER BY ct.CustomerId, ct.ContactId;
END //

CREATE PROCEDURE spCustomerGetRpt(CategoryId INT)
BEGIN
    SELECT c.CustomerId, c.CustomerName, c.LookupId, l.LookupDescrip, c.CategoryId, g.CategoryDescrip,
           c.PostCode, c.PhoneNo, c.NoOfEmployees, c.AccountBalance, c.MailFlag, c.TrxFlag1, c.TrxFlag2
    FROM Customer c
    JOIN Lookup l ON l.LookupId = c.LookupId
    JOIN Category g ON g.CategoryId = c.CategoryId
    WHERE COALESCE(CategoryId, 0) = 0 OR c.CategoryId = CategoryId
    ORDER BY c.CustomerId;
END //

CREATE PROCEDURE spCustomerGetIds(CategoryId INT)
BEGIN
    SELECT c.CustomerId, c.CustomerName
    FROM Customer c
    WHERE COALESCE(CategoryId, 0) = 0 OR c.CategoryId = CategoryId
    ORDER BY c.CustomerName, c.CustomerId;
END //

CREATE PROCEDURE spCustomerGetOne(CustomerId INT)
BEGIN
    SELECT c.CustomerId, c.CustomerName, c.LookupId, c.CategoryId, c.PostCode, c.PhoneNo,
           c.NoOfEmployees, c.AccountBalance, c.MailFlag, c.TrxFlag1, c.TrxFlag2
    FROM Customer c
    WHERE c.CustomerId = CustomerId;
END //

-- A new record is marked with TrxFlag1.
CREATE PROCEDURE spCustomerAdd(CustomerName VARCHAR(100), LookupId INT, CategoryId INT,
    PostCode VARCHAR(15), PhoneNo VARCHAR(15), NoOfEmployees INT, AccountBalance DECIMAL(19,4),
    MailFlag BOOLEAN)
BEGIN
    INSERT INTO Customer (CustomerName, LookupId, CategoryId, PostCode, PhoneNo, NoOfEmployees,
                          AccountBalance, MailFlag, TrxFlag1, TrxFlag2)
    VALUES (COALESCE(CustomerName, ''), LookupId, CategoryId, COALESCE(PostCode, ''),
            COALESCE(PhoneNo, ''), COALESCE(NoOfEmployees, 0), COALESCE(AccountBalance, 0),
            COALESCE(MailFlag, 0), 1, 0);
END //

-- A changed record is marked with TrxFlag2 (unapproved changes).
CREATE PROCEDURE spCustomerSet(CustomerId INT, CustomerName VARCHAR(100), LookupId INT,
    CategoryId INT, PostCode VARCHAR(15), PhoneNo VARCHAR(15), NoOfEmployees INT,
    AccountBalance DECIMAL(19,4), MailFlag BOOLEAN)
BEGIN
    UPDATE Customer c
    SET c.CustomerName = COALESCE(CustomerName, ''), c.LookupId = LookupId,
        c.CategoryId = CategoryId, c.PostCode = COALESCE(PostCode, ''),
        c.PhoneNo = COALESCE(PhoneNo, ''), c.NoOfEmployees = COALESCE(NoOfEmployees, 0),
        c.AccountBalance = COALESCE(AccountBalance, 0), c.MailFlag = COALESCE(MailFlag, 0),
        c.TrxFlag2 = 1
    WHERE c.CustomerId = CustomerId;
END //

CREATE PROCEDURE spCustomerDel(CustomerId INT)
BEGIN
    DELETE FROM Contact WHERE Contact.CustomerId = CustomerId;
    DELETE FROM Customer WHERE Customer.CustomerId = CustomerId;
END //

-- ---------------------------------------------------------------- Contact

-- Without a customer (NULL) no contacts are returned.
CREATE PROCEDURE spContactGetCust(CustomerId INT)
BEGIN
    SELECT ct.ContactId, ct.CustomerId, ct.ContactName, ct.LookupId, l.LookupDescrip, ct.PhoneNo
    FROM Contact ct
    JOIN Lookup l ON l.LookupId = ct.LookupId
    WHERE ct.CustomerId = CustomerId
    ORDER BY ct.ContactId;
END //

CREATE PROCEDURE spContactAdd(CustomerId INT, ContactName VARCHAR(100), LookupId INT,
    PhoneNo VARCHAR(50))
BEGIN
    INSERT INTO Contact (CustomerId, ContactName, LookupId, PhoneNo)
    VALUES (CustomerId, COALESCE(ContactName, ''), LookupId, COALESCE(PhoneNo, ''));
END //

CREATE PROCEDURE spContactSet(ContactId INT, CustomerId INT, ContactName VARCHAR(100),
    LookupId INT, PhoneNo VARCHAR(50))
BEGIN
    UPDATE Contact ct
    SET ct.CustomerId = CustomerId, ct.ContactName = COALESCE(ContactName, ''),
        ct.LookupId = LookupId, ct.PhoneNo = COALESCE(PhoneNo, '')
    WHERE ct.ContactId = ContactId;
END //

CREATE PROCEDURE spContactDel(ContactId INT)
BEGIN
    DELETE FROM Contact WHERE Contact.ContactId = ContactId;
END //

DELIMITER ;
