-- Northwind-style demo database for MariaDB (invented sample data).
-- Run as root:  mariadb < northwind.sql     (safe to re-run; drops and recreates everything)
-- Application login: northwind / northwind  (localhost and 127.0.0.1)
SET NAMES utf8mb4;
SET SESSION sql_mode = 'STRICT_TRANS_TABLES,ERROR_FOR_DIVISION_BY_ZERO,NO_AUTO_CREATE_USER,NO_ENGINE_SUBSTITUTION';

DROP DATABASE IF EXISTS Northwind;
CREATE DATABASE Northwind CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;

CREATE USER IF NOT EXISTS 'northwind'@'localhost' IDENTIFIED BY 'northwind';
CREATE USER IF NOT EXISTS 'northwind'@'127.0.0.1' IDENTIFIED BY 'northwind';
ALTER USER 'northwind'@'localhost' IDENTIFIED BY 'northwind';
ALTER USER 'northwind'@'127.0.0.1' IDENTIFIED BY 'northwind';
GRANT ALL PRIVILEGES ON Northwind.* TO 'northwind'@'localhost';
GRANT ALL PRIVILEGES ON Northwind.* TO 'northwind'@'127.0.0.1';
FLUSH PRIVILEGES;

USE Northwind;

CREATE TABLE Categories (
  CategoryID   INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  CategoryName VARCHAR(15) NOT NULL,
  Description  MEDIUMTEXT NULL,
  Picture      LONGBLOB NULL,
  KEY CategoryName (CategoryName)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Suppliers (
  SupplierID   INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  CompanyName  VARCHAR(40) NOT NULL,
  ContactName  VARCHAR(30) NULL,
  ContactTitle VARCHAR(30) NULL,
  Address      VARCHAR(60) NULL,
  City         VARCHAR(15) NULL,
  Region       VARCHAR(15) NULL,
  PostalCode   VARCHAR(10) NULL,
  Country      VARCHAR(15) NULL,
  Phone        VARCHAR(24) NULL,
  Fax          VARCHAR(24) NULL,
  HomePage     MEDIUMTEXT NULL,
  KEY CompanyName (CompanyName)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Products (
  ProductID       INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ProductName     VARCHAR(40) NOT NULL,
  SupplierID      INT NULL,
  CategoryID      INT NULL,
  QuantityPerUnit VARCHAR(20) NULL,
  UnitPrice       DECIMAL(19,4) NULL DEFAULT 0,
  UnitsInStock    SMALLINT NULL DEFAULT 0,
  UnitsOnOrder    SMALLINT NULL DEFAULT 0,
  ReorderLevel    SMALLINT NULL DEFAULT 0,
  Discontinued    TINYINT(1) NOT NULL DEFAULT 0,
  UNIQUE KEY ProductName (ProductName),
  KEY SupplierID (SupplierID),
  KEY CategoryID (CategoryID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Customers (
  CustomerID   CHAR(5) NOT NULL PRIMARY KEY,
  CompanyName  VARCHAR(40) NOT NULL,
  ContactName  VARCHAR(30) NULL,
  ContactTitle VARCHAR(30) NULL,
  Address      VARCHAR(60) NULL,
  City         VARCHAR(15) NULL,
  Region       VARCHAR(15) NULL,
  PostalCode   VARCHAR(10) NULL,
  Country      VARCHAR(15) NULL,
  Phone        VARCHAR(24) NULL,
  Fax          VARCHAR(24) NULL,
  KEY CompanyName (CompanyName)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Employees (
  EmployeeID      INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  LastName        VARCHAR(20) NOT NULL,
  FirstName       VARCHAR(10) NOT NULL,
  Title           VARCHAR(30) NULL,
  TitleOfCourtesy VARCHAR(25) NULL,
  BirthDate       DATETIME NULL,
  HireDate        DATETIME NULL,
  Address         VARCHAR(60) NULL,
  City            VARCHAR(15) NULL,
  Region          VARCHAR(15) NULL,
  PostalCode      VARCHAR(10) NULL,
  Country         VARCHAR(15) NULL,
  HomePhone       VARCHAR(24) NULL,
  Extension       VARCHAR(4) NULL,
  Photo           LONGBLOB NULL,
  Notes           MEDIUMTEXT NULL,
  ReportsTo       INT NULL,
  PhotoPath       VARCHAR(255) NULL,
  KEY LastName (LastName)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Shippers (
  ShipperID   INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  CompanyName VARCHAR(40) NOT NULL,
  Phone       VARCHAR(24) NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Orders (
  OrderID        INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  CustomerID     CHAR(5) NULL,
  EmployeeID     INT NULL,
  OrderDate      DATETIME NULL,
  RequiredDate   DATETIME NULL,
  ShippedDate    DATETIME NULL,
  ShipVia        INT NULL,
  Freight        DECIMAL(19,4) NULL DEFAULT 0,
  ShipName       VARCHAR(40) NULL,
  ShipAddress    VARCHAR(60) NULL,
  ShipCity       VARCHAR(15) NULL,
  ShipRegion     VARCHAR(15) NULL,
  ShipPostalCode VARCHAR(10) NULL,
  ShipCountry    VARCHAR(15) NULL,
  KEY CustomerID (CustomerID),
  KEY EmployeeID (EmployeeID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `Order Details` (
  OrderID   INT NOT NULL,
  ProductID INT NOT NULL,
  UnitPrice DECIMAL(19,4) NOT NULL DEFAULT 0,
  Quantity  SMALLINT NOT NULL DEFAULT 1,
  Discount  REAL NOT NULL DEFAULT 0,
  PRIMARY KEY (OrderID, ProductID),
  KEY ProductID (ProductID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE titles (
  title_id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  title    VARCHAR(80) NULL,
  pub_id   CHAR(4) NULL,
  anumber  INT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

INSERT INTO Categories (CategoryID, CategoryName, Description, Picture) VALUES
  (1, 'Drinks', 'Teas, coffees, juices and sodas', NULL),
  (2, 'Sauces', 'Dressings, marinades, relishes and table sauces', NULL),
  (3, 'Bakery', 'Biscuits, crackers, cakes and sweet breads', NULL),
  (4, 'Cheese', 'Hard, soft and blue cheeses', NULL),
  (5, 'Cereals', 'Oats, rice, flour, pasta and breakfast mixes', NULL),
  (6, 'Butchery', 'Cured and smoked meats', NULL),
  (7, 'Produce', 'Dried fruit, nuts and preserved vegetables', NULL),
  (8, 'Fish', 'Smoked, tinned and pickled fish', NULL);

INSERT INTO Suppliers (SupplierID, CompanyName, ContactName, ContactTitle, Address, City, Region, PostalCode, Country, Phone, Fax, HomePage) VALUES
  (1, 'Harrowgate Provisions', 'Alice Brennan', 'Purchasing Manager', '14 Mill Lane', 'London', NULL, 'N1 4QX', 'UK', '(0171) 555-0142', NULL, NULL),
  (2, 'Cedar Creek Foods', 'Martin Shaw', 'Owner', '880 Cedar Rd.', 'Portland', 'OR', '97201', 'USA', '(503) 555-0110', NULL, 'http://cedarcreek.example/'),
  (3, 'Bluewater Fisheries', 'Nora Quinn', 'Sales Agent', '2 Harbour Quay', 'Bristol', NULL, 'BS1 6AB', 'UK', '(0117) 555-0178', '(0117) 555-0179', NULL),
  (4, 'Prairie Mill Co.', 'Dale Hutchins', 'Export Administrator', '410 Grange St.', 'Omaha', 'NE', '68102', 'USA', '(402) 555-0133', NULL, NULL),
  (5, 'Kettle & Crumb', 'Imogen Hale', 'Marketing Manager', '77 Baker Row', 'Leeds', NULL, 'LS2 8JP', 'UK', '(0113) 555-0191', NULL, NULL),
  (6, 'Sunvale Orchards', 'Ruben Ortega', 'Sales Representative', '1200 Orchard Way', 'Fresno', 'CA', '93721', 'USA', '(559) 555-0104', '(559) 555-0105', NULL),
  (7, 'Highland Dairy Ltd.', 'Fiona MacLeod', 'Order Administrator', '9 Glen Road', 'Inverness', NULL, 'IV2 3PY', 'UK', '(01463) 555-0120', NULL, NULL),
  (8, 'Copperpot Sauces', 'Gwen Talbot', 'Owner', '55 Spice Alley', 'New Orleans', 'LA', '70112', 'USA', '(504) 555-0166', NULL, 'http://copperpot.example/'),
  (9, 'Northgate Smokehouse', 'Peter Lindqvist', 'Sales Manager', '3 Foundry St.', 'Seattle', 'WA', '98104', 'USA', '(206) 555-0187', NULL, NULL),
  (10, 'Redfern Beverages', 'Hannah Cole', 'Account Manager', '61 Tea Wharf', 'Liverpool', NULL, 'L3 4BB', 'UK', '(0151) 555-0150', NULL, NULL);

INSERT INTO Products (ProductID, ProductName, SupplierID, CategoryID, QuantityPerUnit, UnitPrice, UnitsInStock, UnitsOnOrder, ReorderLevel, Discontinued) VALUES
  (1, 'Morning Mist Green Tea', 10, 1, '10 boxes x 20 bags', '17.5000', 77, 0, 10, 0),
  (2, 'Redfern Ginger Beer', 10, 1, '24 - 12 oz bottles', '14.0000', 103, 0, 10, 0),
  (3, 'Copper Kettle Coffee', 2, 1, '16 - 500 g tins', '42.0000', 91, 0, 10, 0),
  (4, 'Orchard Apple Juice', 6, 1, '12 - 1 l bottles', '9.7500', 2, 0, 25, 0),
  (5, 'Highland Spring Water', 7, 1, '24 - 355 ml bottles', '4.5000', 0, 40, 10, 1),
  (6, 'Smoky Black Tea', 1, 1, '20 boxes x 25 bags', '12.0000', 115, 20, 0, 0),
  (7, 'Bayou Hot Sauce', 8, 2, '48 - 6 oz jars', '21.3500', 110, 0, 15, 0),
  (8, 'Copperpot Barbecue Glaze', 8, 2, '12 - 550 ml bottles', '19.0000', 45, 40, 10, 0),
  (9, 'Harvest Tomato Relish', 1, 2, '12 - 8 oz jars', '13.2500', 87, 20, 0, 0),
  (10, 'Sweet Onion Chutney', 5, 2, '12 - 12 oz jars', '16.0000', 23, 0, 0, 1),
  (11, 'Garlic Herb Marinade', 2, 2, '24 - 250 ml bottles', '18.4000', 25, 0, 0, 0),
  (12, 'Mustard Seed Dressing', 4, 2, '36 boxes', '11.5000', 30, 0, 10, 0),
  (13, 'Lemon Pepper Drizzle', 6, 2, '12 - 200 ml jars', '22.0000', 105, 10, 15, 0),
  (14, 'Oatmeal Shortbread', 5, 3, '10 boxes x 12 pieces', '15.5000', 26, 10, 20, 0),
  (15, 'Treacle Tart Slices', 5, 3, '24 pkgs. x 4 pieces', '23.2500', 87, 40, 25, 0),
  (16, 'Cinnamon Swirl Loaf', 1, 3, '20 - 450 g loaves', '9.0000', 47, 10, 30, 0),
  (17, 'Ginger Snap Biscuits', 4, 3, '30 gift boxes', '31.2300', 0, 0, 30, 1),
  (18, 'Honey Almond Cake', 6, 3, '16 - 2 kg boxes', '38.0000', 90, 0, 25, 0),
  (19, 'Butter Crackers', 2, 3, '24 - 200 g pkgs.', '7.4500', 73, 0, 10, 0),
  (20, 'Highland Cheddar', 7, 4, '12 - 500 g pkgs.', '34.8000', 35, 10, 5, 0),
  (21, 'Glen Blue Cheese', 7, 4, '10 - 500 g pkgs.', '45.6000', 106, 0, 20, 0),
  (22, 'Creamy Brie Wheel', 1, 4, '1 kg pkg.', '28.5000', 19, 10, 25, 0),
  (23, 'Smoked Gouda', 9, 4, '15 - 300 g rounds', '26.0000', 7, 40, 30, 0),
  (24, 'Goat Cheese Log', 6, 4, '24 - 150 g logs', '19.8000', 48, 0, 10, 1),
  (25, 'Aged Parmesan Block', 4, 4, '12 - 250 g pkgs.', '52.0000', 104, 40, 20, 0),
  (26, 'Rolled Oats', 4, 5, '24 - 1 kg bags', '8.2500', 51, 0, 0, 0),
  (27, 'Wild Rice Blend', 4, 5, '12 - 1 lb pkgs.', '14.7500', 85, 10, 25, 0),
  (28, 'Stoneground Flour', 1, 5, '10 - 2 kg bags', '6.9500', 56, 0, 30, 0),
  (29, 'Egg Tagliatelle', 2, 5, '24 - 250 g pkgs.', '12.5000', 112, 0, 0, 0),
  (30, 'Pancake Mix', 5, 5, '20 - 1 lb bags', '10.0000', 72, 20, 5, 1),
  (31, 'Barley Pearls', 4, 5, '16 - 2 kg boxes', '7.0000', 87, 0, 30, 0),
  (32, 'Hickory Smoked Ham', 9, 6, '10 - 1 kg pkgs.', '64.0000', 84, 40, 10, 0),
  (33, 'Peppered Beef Jerky', 9, 6, '48 - 100 g pkgs.', '39.0000', 91, 40, 10, 0),
  (34, 'Country Pork Sausages', 1, 6, '20 - 1 lb pkgs.', '24.0000', 89, 0, 20, 0),
  (35, 'Venison Salami', 7, 6, '16 pies', '55.0000', 0, 0, 10, 1),
  (36, 'Turkey Pastrami', 2, 6, '24 - 250 g pkgs.', '29.5000', 107, 20, 0, 0),
  (37, 'Dried Apricots', 6, 7, '12 - 1 lb pkgs.', '18.0000', 30, 0, 30, 0),
  (38, 'Roasted Hazelnuts', 6, 7, '20 - 500 g bags', '25.7500', 46, 0, 30, 0),
  (39, 'Pickled Beetroot', 5, 7, '24 - 500 g jars', '8.8000', 67, 40, 30, 0),
  (40, 'Sun-dried Tomatoes', 2, 7, '12 - 200 g jars', '21.0000', 54, 40, 0, 0),
  (41, 'Candied Orange Peel', 10, 7, '40 - 100 g pkgs.', '11.2000', 0, 20, 30, 1),
  (42, 'Mixed Berry Compote', 6, 7, '12 - 350 g jars', '16.6000', 18, 0, 25, 0),
  (43, 'Oak Smoked Salmon', 3, 8, '10 - 200 g pkgs.', '48.0000', 32, 0, 0, 0),
  (44, 'Pickled Herring Fillets', 3, 8, '24 - 250 g jars', '15.0000', 79, 40, 15, 0),
  (45, 'Tinned Sardines', 3, 8, '30 - 120 g tins', '6.5000', 33, 20, 20, 0),
  (46, 'Crab Paste', 9, 8, '24 - 4 oz tins', '18.5000', 17, 0, 5, 1),
  (47, 'Kippered Mackerel', 3, 8, '12 - 300 g pkgs.', '20.2500', 109, 0, 10, 0),
  (48, 'Anchovy Butter', 8, 8, '24 - 100 g tubs', '13.0000', 56, 10, 15, 0);

INSERT INTO Customers (CustomerID, CompanyName, ContactName, ContactTitle, Address, City, Region, PostalCode, Country, Phone, Fax) VALUES
  ('ACMEG', 'Acme General Stores', 'Laura Finch', 'Owner', '12 High St.', 'London', NULL, 'EC2 5NT', 'UK', '(0171) 555-0301', '(0171) 555-0302'),
  ('BRIGH', 'Brightwater Grocers', 'Tom Ellery', 'Purchasing Agent', '45 Quay St.', 'Bristol', NULL, 'BS8 1TH', 'UK', '(0117) 555-0310', NULL),
  ('CEDMK', 'Cedar Market', 'Julia Marsh', 'Sales Manager', '300 Pine Ave.', 'Seattle', 'WA', '98101', 'USA', '(206) 555-0320', '(206) 555-0321'),
  ('DUNMO', 'Dunmore Deli', 'Gavin Reid', 'Owner', '8 Castle Wynd', 'Edinburgh', NULL, 'EH1 2NG', 'UK', '(0131) 555-0330', NULL),
  ('ERNSH', 'Ernshaw Provisioners', 'Clara Ernshaw', 'Sales Manager', '27 Foundry Row', 'Manchester', NULL, 'M4 6BF', 'UK', '(0161) 555-0340', '(0161) 555-0341'),
  ('FALCN', 'Falcon Fine Foods', 'Marcus Webb', 'Marketing Manager', '1550 Lake Dr.', 'Chicago', 'IL', '60601', 'USA', '(312) 555-0350', NULL),
  ('GRAYS', 'Grayson Trading', 'Helen Gray', 'Accounting Manager', '77 Market Sq.', 'Leeds', NULL, 'LS1 6DT', 'UK', '(0113) 555-0360', NULL),
  ('HARBR', 'Harbor Pantry', 'Samuel Ortiz', 'Order Administrator', '410 Pier St.', 'San Francisco', 'CA', '94111', 'USA', '(415) 555-0370', '(415) 555-0371'),
  ('IRONW', 'Ironwood Kitchen Supply', 'Beth Norris', 'Owner', '92 Forge Ln.', 'Denver', 'CO', '80202', 'USA', '(303) 555-0380', NULL),
  ('JUNIP', 'Juniper Corner Shop', 'Owen Price', 'Sales Representative', '5 Church Walk', 'Cardiff', NULL, 'CF10 1AA', 'UK', '(029) 555-0390', NULL),
  ('KESTR', 'Kestrel Foods', 'Nina Patel', 'Purchasing Manager', '210 Elm St.', 'Boston', 'MA', '02110', 'USA', '(617) 555-0400', NULL),
  ('LOMBA', 'Lombard Street Larder', 'Hugh Bennett', 'Sales Associate', '18 Lombard St.', 'London', NULL, 'EC3 9AB', 'UK', '(0171) 555-0410', '(0171) 555-0411'),
  ('MAPLE', 'Maple Leaf Grocery', 'Diane Fraser', 'Owner', '66 Maple Ave.', 'Portland', 'OR', '97205', 'USA', '(503) 555-0420', NULL),
  ('NORTC', 'Northcote Wholesale', 'Adam Kerr', 'Accounting Manager', '3 Wharf Rd.', 'Newcastle', NULL, 'NE1 3JQ', 'UK', '(0191) 555-0430', NULL),
  ('OAKFD', 'Oakfield Farm Shop', 'Rosa Lindgren', 'Marketing Assistant', '19 Green Lane', 'Austin', 'TX', '78701', 'USA', '(512) 555-0440', '(512) 555-0441');

INSERT INTO Employees (EmployeeID, LastName, FirstName, Title, TitleOfCourtesy, BirthDate, HireDate, Address, City, Region, PostalCode, Country, HomePhone, Extension, Photo, Notes, ReportsTo, PhotoPath) VALUES
  (1, 'Whitford', 'Eleanor', 'Vice President, Sales', 'Dr.', '1955-03-14 00:00:00', '1992-05-01 00:00:00', '908 Aurora Ave.', 'Seattle', 'WA', '98109', 'USA', '(206) 555-1001', '3401', NULL, 'Eleanor holds a degree in economics and is fluent in English and French.', NULL, NULL),
  (2, 'Marlowe', 'James', 'Sales Manager', 'Mr.', '1960-07-22 00:00:00', '1992-08-14 00:00:00', '41 Kensington Rd.', 'London', NULL, 'W8 4PX', 'UK', '(71) 555-1002', '3402', NULL, 'James joined after ten years in retail; he speaks English and German.', 1, NULL),
  (3, 'Castillo', 'Maria', 'Sales Representative', 'Ms.', '1968-11-02 00:00:00', '1993-01-10 00:00:00', '2207 Pine St.', 'Seattle', 'WA', '98101', 'USA', '(206) 555-1003', '3403', NULL, 'Maria grew up in Texas and is fluent in Spanish and English.', 1, NULL),
  (4, 'Becker', 'Thomas', 'Sales Representative', 'Mr.', '1971-04-18 00:00:00', '1993-06-21 00:00:00', '15 Camden Mews', 'London', NULL, 'NW1 9DA', 'UK', '(71) 555-1004', '3404', NULL, 'Thomas studied in Munich and reads and writes German, French and Italian.', 2, NULL),
  (5, 'Nakamura', 'Yuki', 'Sales Representative', 'Ms.', '1974-09-30 00:00:00', '1994-02-07 00:00:00', '512 Lake Blvd.', 'Kirkland', 'WA', '98033', 'USA', '(206) 555-1005', '3405', NULL, 'Yuki handles Pacific accounts and is fluent in Japanese and English.', 1, NULL),
  (6, 'Fenwick', 'Oliver', 'Sales Representative', 'Mr.', '1966-01-12 00:00:00', '1994-09-19 00:00:00', '7 Abbey Close', 'London', NULL, 'SE1 7PB', 'UK', '(71) 555-1006', '3406', NULL, 'Oliver is a former chef who speaks French and some Italian.', 2, NULL),
  (7, 'Hart', 'Rebecca', 'Inside Sales Coordinator', 'Mrs.', '1963-06-05 00:00:00', '1995-03-13 00:00:00', '1830 Madison St.', 'Redmond', 'WA', '98052', 'USA', '(206) 555-1007', '3407', NULL, 'Rebecca coordinates order entry and speaks English and Spanish.', 1, NULL),
  (8, 'Pryce', 'Daniel', 'Sales Representative', 'Mr.', '1977-12-24 00:00:00', '1996-05-27 00:00:00', '22 Brick Lane', 'London', NULL, 'E1 6RF', 'UK', '(71) 555-1008', '3408', NULL, 'Daniel completed a year abroad in Rome and is fluent in Italian.', 2, NULL),
  (9, 'Ashby', 'Claire', 'Sales Representative', 'Ms.', '1972-08-08 00:00:00', '1997-10-06 00:00:00', '310 Queen Anne Ave.', 'Seattle', 'WA', '98119', 'USA', '(206) 555-1009', '3409', NULL, 'Claire manages export customers; she is fluent in German and Japanese.', 5, NULL);

INSERT INTO Shippers (ShipperID, CompanyName, Phone) VALUES
  (1, 'Swiftline Couriers', '(503) 555-2001'),
  (2, 'Harbour Freight Co.', '(503) 555-2002'),
  (3, 'Pennant Parcel Service', '(503) 555-2003');

INSERT INTO Orders (OrderID, CustomerID, EmployeeID, OrderDate, RequiredDate, ShippedDate, ShipVia, Freight, ShipName, ShipAddress, ShipCity, ShipRegion, ShipPostalCode, ShipCountry) VALUES
  (10001, 'ACMEG', 3, '1996-07-04 00:00:00', '1996-08-01 00:00:00', '1996-07-10 00:00:00', 2, '74.2000', 'Acme General Stores', '12 High St.', 'London', NULL, 'EC2 5NT', 'UK'),
  (10002, 'ACMEG', 6, '1996-07-18 00:00:00', '1996-08-15 00:00:00', '1996-07-27 00:00:00', 3, '249.6900', 'Acme General Stores', '12 High St.', 'London', NULL, 'EC2 5NT', 'UK'),
  (10003, 'ERNSH', 4, '1996-07-27 00:00:00', '1996-08-24 00:00:00', '1996-08-01 00:00:00', 2, '56.2600', 'Ernshaw Provisioners', '27 Foundry Row', 'Manchester', NULL, 'M4 6BF', 'UK'),
  (10004, 'BRIGH', 8, '1996-08-04 00:00:00', '1996-09-01 00:00:00', '1996-08-06 00:00:00', 3, '137.0200', 'Brightwater Grocers', '45 Quay St.', 'Bristol', NULL, 'BS8 1TH', 'UK'),
  (10005, 'JUNIP', 7, '1996-08-10 00:00:00', '1996-09-07 00:00:00', '1996-08-14 00:00:00', 2, '239.9900', 'Juniper Corner Shop', '5 Church Walk', 'Cardiff', NULL, 'CF10 1AA', 'UK'),
  (10006, 'MAPLE', 2, '1996-08-18 00:00:00', '1996-09-15 00:00:00', '1996-08-23 00:00:00', 2, '4.0100', 'Maple Leaf Grocery', '66 Maple Ave.', 'Portland', 'OR', '97205', 'USA'),
  (10007, 'ERNSH', 9, '1996-08-27 00:00:00', '1996-09-24 00:00:00', '1996-09-07 00:00:00', 1, '21.6400', 'Ernshaw Provisioners', '27 Foundry Row', 'Manchester', NULL, 'M4 6BF', 'UK'),
  (10008, 'MAPLE', 5, '1996-09-10 00:00:00', '1996-10-08 00:00:00', '1996-09-22 00:00:00', 1, '148.6900', 'Maple Leaf Grocery', '66 Maple Ave.', 'Portland', 'OR', '97205', 'USA'),
  (10009, 'ACMEG', 2, '1996-09-16 00:00:00', '1996-10-14 00:00:00', '1996-09-20 00:00:00', 3, '95.1500', 'Acme General Stores', '12 High St.', 'London', NULL, 'EC2 5NT', 'UK'),
  (10010, 'GRAYS', 6, '1996-09-24 00:00:00', '1996-10-22 00:00:00', '1996-09-28 00:00:00', 3, '130.0400', 'Grayson Trading', '77 Market Sq.', 'Leeds', NULL, 'LS1 6DT', 'UK'),
  (10011, 'BRIGH', 7, '1996-10-07 00:00:00', '1996-11-04 00:00:00', '1996-10-12 00:00:00', 3, '213.9000', 'Brightwater Grocers', '45 Quay St.', 'Bristol', NULL, 'BS8 1TH', 'UK'),
  (10012, 'ERNSH', 6, '1996-10-14 00:00:00', '1996-11-11 00:00:00', '1996-10-23 00:00:00', 2, '192.1600', 'Ernshaw Provisioners', '27 Foundry Row', 'Manchester', NULL, 'M4 6BF', 'UK'),
  (10013, 'OAKFD', 3, '1996-10-22 00:00:00', '1996-11-19 00:00:00', '1996-10-30 00:00:00', 3, '203.1900', 'Oakfield Farm Shop', '19 Green Lane', 'Austin', 'TX', '78701', 'USA'),
  (10014, 'OAKFD', 6, '1996-11-01 00:00:00', '1996-11-29 00:00:00', '1996-11-03 00:00:00', 1, '26.4200', 'Oakfield Farm Shop', '19 Green Lane', 'Austin', 'TX', '78701', 'USA'),
  (10015, 'LOMBA', 2, '1996-11-07 00:00:00', '1996-12-05 00:00:00', '1996-11-16 00:00:00', 2, '97.5600', 'Lombard Street Larder', '18 Lombard St.', 'London', NULL, 'EC3 9AB', 'UK'),
  (10016, 'ERNSH', 8, '1996-11-19 00:00:00', '1996-12-17 00:00:00', '1996-11-22 00:00:00', 2, '164.4200', 'Ernshaw Provisioners', '27 Foundry Row', 'Manchester', NULL, 'M4 6BF', 'UK'),
  (10017, 'GRAYS', 6, '1996-11-30 00:00:00', '1996-12-28 00:00:00', '1996-12-10 00:00:00', 1, '178.4500', 'Grayson Trading', '77 Market Sq.', 'Leeds', NULL, 'LS1 6DT', 'UK'),
  (10018, 'MAPLE', 3, '1996-12-05 00:00:00', '1997-01-02 00:00:00', '1996-12-14 00:00:00', 2, '45.7000', 'Maple Leaf Grocery', '66 Maple Ave.', 'Portland', 'OR', '97205', 'USA'),
  (10019, 'MAPLE', 2, '1996-12-18 00:00:00', '1997-01-15 00:00:00', '1996-12-20 00:00:00', 3, '210.8300', 'Maple Leaf Grocery', '66 Maple Ave.', 'Portland', 'OR', '97205', 'USA'),
  (10020, 'ERNSH', 2, '1996-12-27 00:00:00', '1997-01-24 00:00:00', '1997-01-06 00:00:00', 3, '146.7700', 'Ernshaw Provisioners', '27 Foundry Row', 'Manchester', NULL, 'M4 6BF', 'UK'),
  (10021, 'DUNMO', 2, '1997-01-03 00:00:00', '1997-01-31 00:00:00', '1997-01-10 00:00:00', 1, '197.4700', 'Dunmore Deli', '8 Castle Wynd', 'Edinburgh', NULL, 'EH1 2NG', 'UK'),
  (10022, 'NORTC', 2, '1997-01-10 00:00:00', '1997-02-07 00:00:00', '1997-01-19 00:00:00', 3, '123.5900', 'Northcote Wholesale', '3 Wharf Rd.', 'Newcastle', NULL, 'NE1 3JQ', 'UK'),
  (10023, 'NORTC', 4, '1997-01-21 00:00:00', '1997-02-18 00:00:00', '1997-01-28 00:00:00', 2, '48.1600', 'Northcote Wholesale', '3 Wharf Rd.', 'Newcastle', NULL, 'NE1 3JQ', 'UK'),
  (10024, 'JUNIP', 7, '1997-01-30 00:00:00', '1997-02-27 00:00:00', '1997-02-05 00:00:00', 2, '232.6600', 'Juniper Corner Shop', '5 Church Walk', 'Cardiff', NULL, 'CF10 1AA', 'UK'),
  (10025, 'ERNSH', 9, '1997-02-09 00:00:00', '1997-03-09 00:00:00', '1997-02-11 00:00:00', 3, '128.6300', 'Ernshaw Provisioners', '27 Foundry Row', 'Manchester', NULL, 'M4 6BF', 'UK'),
  (10026, 'IRONW', 4, '1997-02-15 00:00:00', '1997-03-15 00:00:00', '1997-02-17 00:00:00', 3, '104.3100', 'Ironwood Kitchen Supply', '92 Forge Ln.', 'Denver', 'CO', '80202', 'USA'),
  (10027, 'ACMEG', 5, '1997-02-28 00:00:00', '1997-03-28 00:00:00', '1997-03-05 00:00:00', 3, '154.8600', 'Acme General Stores', '12 High St.', 'London', NULL, 'EC2 5NT', 'UK'),
  (10028, 'GRAYS', 2, '1997-03-07 00:00:00', '1997-04-04 00:00:00', '1997-03-18 00:00:00', 1, '31.1200', 'Grayson Trading', '77 Market Sq.', 'Leeds', NULL, 'LS1 6DT', 'UK'),
  (10029, 'ERNSH', 5, '1997-03-16 00:00:00', '1997-04-13 00:00:00', '1997-03-18 00:00:00', 2, '119.3100', 'Ernshaw Provisioners', '27 Foundry Row', 'Manchester', NULL, 'M4 6BF', 'UK'),
  (10030, 'MAPLE', 6, '1997-03-23 00:00:00', '1997-04-20 00:00:00', '1997-04-02 00:00:00', 2, '52.9000', 'Maple Leaf Grocery', '66 Maple Ave.', 'Portland', 'OR', '97205', 'USA'),
  (10031, 'HARBR', 6, '1997-04-03 00:00:00', '1997-05-01 00:00:00', '1997-04-09 00:00:00', 1, '158.0000', 'Harbor Pantry', '410 Pier St.', 'San Francisco', 'CA', '94111', 'USA'),
  (10032, 'IRONW', 5, '1997-04-14 00:00:00', '1997-05-12 00:00:00', '1997-04-19 00:00:00', 1, '56.9500', 'Ironwood Kitchen Supply', '92 Forge Ln.', 'Denver', 'CO', '80202', 'USA'),
  (10033, 'GRAYS', 1, '1997-04-19 00:00:00', '1997-05-17 00:00:00', '1997-04-26 00:00:00', 3, '231.9400', 'Grayson Trading', '77 Market Sq.', 'Leeds', NULL, 'LS1 6DT', 'UK'),
  (10034, 'ERNSH', 5, '1997-05-02 00:00:00', '1997-05-30 00:00:00', '1997-05-09 00:00:00', 2, '204.3500', 'Ernshaw Provisioners', '27 Foundry Row', 'Manchester', NULL, 'M4 6BF', 'UK'),
  (10035, 'ACMEG', 3, '1997-05-08 00:00:00', '1997-06-05 00:00:00', '1997-05-15 00:00:00', 2, '42.9100', 'Acme General Stores', '12 High St.', 'London', NULL, 'EC2 5NT', 'UK'),
  (10036, 'MAPLE', 6, '1997-05-18 00:00:00', '1997-06-15 00:00:00', '1997-05-26 00:00:00', 2, '155.0900', 'Maple Leaf Grocery', '66 Maple Ave.', 'Portland', 'OR', '97205', 'USA'),
  (10037, 'JUNIP', 2, '1997-05-29 00:00:00', '1997-06-26 00:00:00', '1997-06-10 00:00:00', 3, '162.5200', 'Juniper Corner Shop', '5 Church Walk', 'Cardiff', NULL, 'CF10 1AA', 'UK'),
  (10038, 'ERNSH', 9, '1997-06-03 00:00:00', '1997-07-01 00:00:00', '1997-06-11 00:00:00', 3, '16.9100', 'Ernshaw Provisioners', '27 Foundry Row', 'Manchester', NULL, 'M4 6BF', 'UK'),
  (10039, 'IRONW', 2, '1997-06-11 00:00:00', '1997-07-09 00:00:00', NULL, 1, '103.6100', 'Ironwood Kitchen Supply', '92 Forge Ln.', 'Denver', 'CO', '80202', 'USA'),
  (10040, 'JUNIP', 8, '1997-06-22 00:00:00', '1997-07-20 00:00:00', NULL, 2, '215.4800', 'Juniper Corner Shop', '5 Church Walk', 'Cardiff', NULL, 'CF10 1AA', 'UK');

INSERT INTO `Order Details` (OrderID, ProductID, UnitPrice, Quantity, Discount) VALUES
  (10001, 12, '11.5000', 6, 0.05),
  (10001, 27, '14.7500', 30, 0),
  (10001, 45, '6.5000', 40, 0.25),
  (10002, 5, '4.5000', 20, 0),
  (10002, 24, '19.8000', 40, 0.05),
  (10002, 25, '52.0000', 2, 0.1),
  (10003, 27, '14.7500', 5, 0.1),
  (10003, 39, '8.8000', 30, 0.1),
  (10003, 48, '13.0000', 20, 0.05),
  (10004, 16, '9.0000', 20, 0.25),
  (10004, 20, '34.8000', 6, 0),
  (10004, 47, '20.2500', 12, 0.05),
  (10005, 13, '22.0000', 50, 0.15),
  (10005, 44, '15.0000', 50, 0.2),
  (10006, 9, '13.2500', 15, 0),
  (10006, 21, '45.6000', 25, 0.2),
  (10006, 39, '8.8000', 20, 0.25),
  (10007, 2, '14.0000', 25, 0.05),
  (10007, 3, '42.0000', 2, 0.15),
  (10007, 12, '11.5000', 35, 0.05),
  (10007, 40, '21.0000', 10, 0),
  (10008, 17, '31.2300', 2, 0),
  (10008, 25, '52.0000', 30, 0),
  (10009, 24, '19.8000', 40, 0.1),
  (10009, 32, '64.0000', 50, 0.05),
  (10010, 18, '38.0000', 2, 0.2),
  (10010, 40, '21.0000', 15, 0.15),
  (10011, 17, '31.2300', 12, 0),
  (10011, 19, '7.4500', 24, 0.25),
  (10012, 1, '17.5000', 35, 0),
  (10012, 20, '34.8000', 5, 0),
  (10012, 40, '21.0000', 6, 0),
  (10012, 41, '11.2000', 40, 0.25),
  (10012, 45, '6.5000', 20, 0),
  (10013, 20, '34.8000', 5, 0),
  (10013, 46, '18.5000', 2, 0),
  (10014, 39, '8.8000', 24, 0.1),
  (10014, 48, '13.0000', 40, 0),
  (10015, 34, '24.0000', 50, 0.25),
  (10015, 46, '18.5000', 15, 0.25),
  (10016, 7, '21.3500', 24, 0),
  (10016, 36, '29.5000', 15, 0),
  (10016, 37, '18.0000', 40, 0.2),
  (10016, 38, '25.7500', 12, 0.1),
  (10017, 11, '18.4000', 25, 0),
  (10017, 29, '12.5000', 24, 0.1),
  (10017, 30, '10.0000', 20, 0),
  (10018, 1, '17.5000', 6, 0.25),
  (10018, 14, '15.5000', 2, 0.2),
  (10018, 43, '48.0000', 2, 0.2),
  (10019, 13, '22.0000', 2, 0.15),
  (10019, 15, '23.2500', 24, 0),
  (10019, 17, '31.2300', 12, 0.1),
  (10020, 8, '19.0000', 25, 0.15),
  (10020, 12, '11.5000', 12, 0.1),
  (10020, 14, '15.5000', 30, 0.25),
  (10021, 9, '13.2500', 25, 0),
  (10021, 21, '45.6000', 35, 0.1),
  (10021, 41, '11.2000', 12, 0),
  (10022, 29, '12.5000', 25, 0),
  (10023, 10, '16.0000', 50, 0),
  (10023, 13, '22.0000', 6, 0.15),
  (10024, 1, '17.5000', 2, 0.2),
  (10025, 2, '14.0000', 50, 0),
  (10025, 28, '6.9500', 15, 0),
  (10025, 33, '39.0000', 20, 0.15),
  (10025, 41, '11.2000', 2, 0),
  (10025, 47, '20.2500', 24, 0),
  (10026, 42, '16.6000', 6, 0.1),
  (10027, 26, '8.2500', 2, 0.1),
  (10028, 8, '19.0000', 50, 0),
  (10028, 28, '6.9500', 25, 0.15),
  (10028, 47, '20.2500', 40, 0.2),
  (10029, 8, '19.0000', 35, 0.25),
  (10029, 19, '7.4500', 2, 0),
  (10029, 20, '34.8000', 6, 0.1),
  (10030, 8, '19.0000', 24, 0),
  (10030, 22, '28.5000', 5, 0.1),
  (10030, 27, '14.7500', 50, 0),
  (10031, 2, '14.0000', 35, 0.25),
  (10031, 35, '55.0000', 15, 0.15),
  (10032, 33, '39.0000', 2, 0.1),
  (10032, 36, '29.5000', 10, 0),
  (10033, 4, '9.7500', 5, 0.2),
  (10033, 16, '9.0000', 25, 0.25),
  (10033, 24, '19.8000', 30, 0),
  (10034, 18, '38.0000', 24, 0.1),
  (10034, 20, '34.8000', 24, 0),
  (10034, 29, '12.5000', 10, 0.2),
  (10034, 38, '25.7500', 24, 0.25),
  (10035, 1, '17.5000', 24, 0.15),
  (10035, 29, '12.5000', 10, 0.1),
  (10036, 13, '22.0000', 30, 0.15),
  (10036, 45, '6.5000', 20, 0),
  (10037, 10, '16.0000', 6, 0.25),
  (10037, 13, '22.0000', 12, 0.1),
  (10037, 18, '38.0000', 12, 0),
  (10038, 8, '19.0000', 30, 0.1),
  (10038, 15, '23.2500', 2, 0),
  (10038, 26, '8.2500', 50, 0),
  (10038, 41, '11.2000', 25, 0.05),
  (10039, 34, '24.0000', 15, 0),
  (10040, 41, '11.2000', 40, 0);

INSERT INTO titles (title_id, title, pub_id, anumber) VALUES
  (1, 'Cooking with Copper Pots', '0736', 12),
  (2, 'The Patient Baker', '0877', 7),
  (3, 'Smoke and Salt', '1389', 25),
  (4, 'A Year of Teas', '0736', 3),
  (5, 'Cheeses of the North', '1389', 18);

DELIMITER //
CREATE PROCEDURE CustOrderHist2(IN CustomerID NCHAR(5))
BEGIN
  SELECT P.ProductName, SUM(OD.Quantity) AS Total
  FROM Products P
  INNER JOIN `Order Details` OD ON OD.ProductID = P.ProductID
  INNER JOIN Orders O ON O.OrderID = OD.OrderID
  WHERE O.CustomerID = CustomerID
  GROUP BY P.ProductName
  ORDER BY P.ProductName;
END //
-- Sample21b (004) passes title_id, or -1 for every title.
CREATE PROCEDURE GetTitles(IN title_id INT)
BEGIN
  SELECT * FROM titles T
  WHERE title_id = -1 OR T.title_id = title_id
  ORDER BY T.title_id;
END //
DELIMITER ;
