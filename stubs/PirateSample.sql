-- Sample MariaDB database for the SQL Server stand-in: a Contacts table and its stored procedures.
DROP DATABASE IF EXISTS PirateSample;
CREATE DATABASE PirateSample;
USE PirateSample;

CREATE TABLE Contacts (
    ContactID INT PRIMARY KEY,
    FirstName VARCHAR(50) NOT NULL,
    LastName VARCHAR(50) NOT NULL,
    City VARCHAR(50) NULL,
    CompanyID INT NULL,
    Active BOOLEAN NULL,
    Birthdate DATETIME NULL,
    Notes TEXT NULL,
    Balance DOUBLE NULL
);

INSERT INTO Contacts VALUES
    (1, 'Anne', 'Bonny', 'Kinsale', 10, TRUE, '1987-03-08', 'Sailed with Calico Jack', 1250.5),
    (2, 'Mary', 'Read', 'London', 10, TRUE, '1985-01-01', NULL, 980.25),
    (3, 'Edward', 'Teach', 'Bristol', NULL, FALSE, '1980-06-01', 'Blackbeard', NULL),
    (4, 'Grace', 'OMalley', NULL, 20, NULL, NULL, 'Queen of Umaill', 4000),
    (5, 'Henry', 'Morgan', 'London', 20, TRUE, '1975-01-24', NULL, 15000.75);

DELIMITER //
CREATE PROCEDURE GetContacts()
BEGIN
    SELECT * FROM Contacts ORDER BY ContactID;
END //
CREATE PROCEDURE GetContactsByCity(IN pCity VARCHAR(50))
BEGIN
    SELECT * FROM Contacts WHERE City = pCity ORDER BY ContactID;
END //
CREATE PROCEDURE GetContact(IN pContactID INT)
BEGIN
    SELECT * FROM Contacts WHERE ContactID = pContactID;
END //
CREATE PROCEDURE GetContactsBornBefore(IN pBornBefore DATETIME)
BEGIN
    SELECT * FROM Contacts WHERE Birthdate < pBornBefore ORDER BY ContactID;
END //
DELIMITER ;

CREATE USER IF NOT EXISTS 'pirate'@'localhost' IDENTIFIED BY 'pirate';
GRANT ALL PRIVILEGES ON PirateSample.* TO 'pirate'@'localhost';
