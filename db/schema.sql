-- The tables of the in/out stock report
CREATE TABLE ProductLevel (
  ProductLevelID INT NOT NULL PRIMARY KEY,
  ProductLevelName VARCHAR(100) NOT NULL,
  IsDefault TINYINT NOT NULL DEFAULT 0 -- 1: the default (HQ) inventory
);

-- Which staff role may view which inventory
CREATE TABLE StaffRoleInventory (
  StaffRoleID INT NOT NULL,
  ProductLevelID INT NOT NULL,
  PRIMARY KEY (StaffRoleID, ProductLevelID)
);

CREATE TABLE Staffs (
  StaffID INT NOT NULL PRIMARY KEY,
  StaffFirstName VARCHAR(50) NOT NULL,
  StaffLastName VARCHAR(50) NOT NULL,
  StaffRoleID INT NOT NULL -- the role that says which inventories the staff may view
);

-- A document type's name in each language; MovementInStock: 1 goes in, -1 goes out
CREATE TABLE documenttype (
  DocumentTypeID INT NOT NULL,
  LangID INT NOT NULL,
  DocumentTypeName VARCHAR(100) NOT NULL,
  MovementInStock INT NOT NULL,
  PRIMARY KEY (DocumentTypeID, LangID)
);

CREATE TABLE MaterialGroup (
  MaterialGroupID INT NOT NULL PRIMARY KEY,
  MaterialGroupName VARCHAR(100) NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE MaterialDept (
  MaterialDeptID INT NOT NULL PRIMARY KEY,
  MaterialGroupID INT NOT NULL,
  MaterialDeptName VARCHAR(100) NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE Materials (
  MaterialID INT NOT NULL PRIMARY KEY,
  MaterialDeptID INT NOT NULL,
  MaterialCode VARCHAR(30) NOT NULL,
  MaterialName VARCHAR(100) NOT NULL,
  UnitName VARCHAR(30) NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
);

-- A document of an inventory (ProductLevelID)
CREATE TABLE Document (
  DocumentID INT NOT NULL PRIMARY KEY,
  ProductLevelID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  DocumentNumber VARCHAR(30) NOT NULL,
  DocumentDate DATE NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0,
  KEY (ProductLevelID, DocumentDate)
);

CREATE TABLE DocDetail (
  DocDetailID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  DocumentID INT NOT NULL,
  MaterialID INT NOT NULL,
  Amount DECIMAL(18,4) NOT NULL,
  KEY (DocumentID)
);
