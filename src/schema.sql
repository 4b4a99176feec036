-- Tables of the POS system that the reports read (MariaDB).
CREATE TABLE programproperty (CurrencyFormat VARCHAR(30) NOT NULL);
CREATE TABLE shop_data (ShopID INT PRIMARY KEY, ShopName VARCHAR(100) NOT NULL, VATPercent DECIMAL(5,2) NOT NULL);
CREATE TABLE computername (ComputerID INT PRIMARY KEY, ComputerName VARCHAR(50) NOT NULL, ShopID INT NOT NULL);
CREATE TABLE staffs (StaffID INT PRIMARY KEY, StaffName VARCHAR(100) NOT NULL);
CREATE TABLE paytype (PayTypeID INT PRIMARY KEY, PayTypeName VARCHAR(50) NOT NULL, IsAvailable TINYINT NOT NULL);
CREATE TABLE poslanguage (LangID INT, TextID INT, LangText VARCHAR(200) NOT NULL, PRIMARY KEY (LangID, TextID));
CREATE TABLE productgroup (ProductGroupID INT PRIMARY KEY, ProductGroupName VARCHAR(100) NOT NULL);
CREATE TABLE productdept (ProductDeptID INT PRIMARY KEY, ProductGroupID INT NOT NULL, ProductDeptName VARCHAR(100) NOT NULL);
CREATE TABLE products (ProductID INT PRIMARY KEY, ProductName VARCHAR(100) NOT NULL, ProductDeptID INT NOT NULL, IsStockOnly TINYINT NOT NULL);
CREATE TABLE session (SessionID INT, ComputerID INT, ShopID INT NOT NULL, SessionDate DATE NOT NULL, OpenSessionDateTime DATETIME NOT NULL,
  CloseSessionDateTime DATETIME NULL, OpenStaffID INT NOT NULL, PRIMARY KEY (SessionID, ComputerID));
CREATE TABLE ordertransaction (TransactionID INT, ComputerID INT, ShopID INT NOT NULL, SessionID INT NOT NULL, SaleDate DATE NOT NULL,
  TransactionStatusID INT NOT NULL, PRIMARY KEY (TransactionID, ComputerID));
CREATE TABLE orderdetail (OrderDetailID INT, ComputerID INT, TransactionID INT NOT NULL, ProductID INT NOT NULL, Amount DECIMAL(18,4) NOT NULL,
  TotalRetailPrice DECIMAL(18,4) NOT NULL, PRIMARY KEY (OrderDetailID, ComputerID));
CREATE TABLE orderpaydetail (PayDetailID INT, ComputerID INT, TransactionID INT NOT NULL, PayTypeID INT NOT NULL, PayAmount DECIMAL(18,4) NOT NULL,
  PRIMARY KEY (PayDetailID, ComputerID));
