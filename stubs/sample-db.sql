-- Sample AO database (the host program's database, in SQLite) for the settings program and Smart Match.
-- Load it with: sqlite3 sample.db < stubs/sample-db.sql
CREATE TABLE ContractTypes (ContractTypeID INTEGER PRIMARY KEY, ContractType TEXT NOT NULL);
INSERT INTO ContractTypes VALUES (1, 'Fixed Fee'), (2, 'Hourly'), (3, 'Percent of Construction');

-- The AO records of Smart Match's nine modules: one table a module, with a name and an active flag.
CREATE TABLE Activities (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Active INTEGER NOT NULL);
INSERT INTO Activities VALUES (1, 'Design', 1), (2, 'Drafting', 1), (3, 'Model Making', 1), (4, 'Old Estimating', 0);
CREATE TABLE Expenses (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Active INTEGER NOT NULL);
INSERT INTO Expenses VALUES (1, 'Travel', 1), (2, 'Printing', 1), (3, 'Meals', 1), (4, 'Telephone', 0);
CREATE TABLE Employees (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Active INTEGER NOT NULL);
INSERT INTO Employees VALUES (1, 'Ann Baker', 1), (2, 'Carl Diaz', 1), (3, 'Eve Fox', 0);
CREATE TABLE Clients (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Active INTEGER NOT NULL);
INSERT INTO Clients VALUES (1, 'City Library', 1), (2, 'River School', 1), (3, 'Old Mill', 0);
CREATE TABLE Vendors (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Active INTEGER NOT NULL);
INSERT INTO Vendors VALUES (1, 'Acme Supply', 1), (2, 'Stone Works', 1), (3, 'Closed Vendor', 0);
CREATE TABLE Projects (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Active INTEGER NOT NULL);
INSERT INTO Projects VALUES (1, 'Library Renovation', 1), (2, 'School Gym', 1), (3, 'Mill Roof', 0);
CREATE TABLE TimeEntries (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Active INTEGER NOT NULL);
INSERT INTO TimeEntries VALUES (1, 'Ann Baker 2014-03-03', 1), (2, 'Carl Diaz 2014-03-05', 1);
CREATE TABLE Invoices (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Active INTEGER NOT NULL);
INSERT INTO Invoices VALUES (1, '1001', 1), (2, '1002', 1);
CREATE TABLE Payments (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Active INTEGER NOT NULL);
INSERT INTO Payments VALUES (1, '5001', 1), (2, '5002', 1);
