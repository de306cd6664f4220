-- The tables the report reads. Safe to run again.
CREATE TABLE IF NOT EXISTS ordertransaction (
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  ShopID INT NOT NULL,
  ReceiptNo VARCHAR(50) NOT NULL,
  TableName VARCHAR(50) NOT NULL,
  SaleDate DATE NOT NULL,
  PRIMARY KEY (TransactionID, ComputerID)
);

CREATE TABLE IF NOT EXISTS orderdetail (
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  OrderDetailID INT NOT NULL,
  ProductName VARCHAR(100) NOT NULL,
  Price DECIMAL(18,2) NOT NULL,
  Qty INT NOT NULL,
  Discount DECIMAL(18,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (TransactionID, ComputerID, OrderDetailID)
);

CREATE TABLE IF NOT EXISTS paydetail (
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  PayDetailID INT NOT NULL,
  PayTypeName VARCHAR(50) NOT NULL,
  Amount DECIMAL(18,2) NOT NULL,
  PRIMARY KEY (TransactionID, ComputerID, PayDetailID)
);

-- FrontFunctionID 25 adds a promotion, 26 removes one.
CREATE TABLE IF NOT EXISTS promotionhistory (
  ShopID INT NOT NULL,
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  FrontFunctionID INT NOT NULL,
  OperationCode VARCHAR(50) NOT NULL,
  ChangeStaffName VARCHAR(100) NOT NULL,
  ChangeDateTime DATETIME NOT NULL,
  PromotionName VARCHAR(100) NOT NULL
);

-- HistoryType 1 is an order, 2 a void, 3 a change.
CREATE TABLE IF NOT EXISTS orderhistory (
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  HistoryType TINYINT NOT NULL,
  ProductName VARCHAR(100) NOT NULL,
  Qty INT NOT NULL,
  Price DECIMAL(18,2) NOT NULL,
  ChangeStaffName VARCHAR(100) NOT NULL,
  ChangeDateTime DATETIME NOT NULL
);
