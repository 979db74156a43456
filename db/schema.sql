-- Back office tables that the OC./ Ent. report reads (MariaDB).
DROP TABLE IF EXISTS OCEntBill, OCEntGroup, StaffRoleShopAccess, ProductLevel, Languages;

CREATE TABLE Languages (
  LangID INT PRIMARY KEY,
  CultureString VARCHAR(20) NOT NULL
);

-- Shops
CREATE TABLE ProductLevel (
  ProductLevelID INT PRIMARY KEY,
  ProductLevelName VARCHAR(100) NOT NULL
);

-- Which staff role may see which shop
CREATE TABLE StaffRoleShopAccess (
  StaffRoleID INT NOT NULL,
  ProductLevelID INT NOT NULL REFERENCES ProductLevel (ProductLevelID),
  PRIMARY KEY (StaffRoleID, ProductLevelID)
);

-- ColumnType: 1 = OC., 2 = Ent.
CREATE TABLE OCEntGroup (
  GroupID INT PRIMARY KEY,
  GroupName VARCHAR(100) NOT NULL,
  ColumnType INT NOT NULL
);

CREATE TABLE OCEntBill (
  BillID INT AUTO_INCREMENT PRIMARY KEY,
  ProductLevelID INT NOT NULL REFERENCES ProductLevel (ProductLevelID),
  GroupID INT NOT NULL REFERENCES OCEntGroup (GroupID),
  ReceiptNumber VARCHAR(30) NOT NULL,
  SaleDateTime DATETIME NOT NULL,
  Amount DECIMAL(12, 2) NOT NULL,
  KEY (SaleDateTime)
);
