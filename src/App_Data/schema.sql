-- The tables that the search page reads and writes. Inventory IDs in documents and batches refer to inventory.
CREATE TABLE IF NOT EXISTS inventory (
  InventoryID INT NOT NULL PRIMARY KEY,
  InventoryName VARCHAR(100) NOT NULL
) DEFAULT CHARSET = utf8mb4;

-- The inventories a staff role may use, per document type.
CREATE TABLE IF NOT EXISTS staffroleinventory (
  StaffRoleID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  InventoryID INT NOT NULL,
  PRIMARY KEY (StaffRoleID, DocumentTypeID, InventoryID)
);

-- The inventories that documents of a type go to from an inventory.
CREATE TABLE IF NOT EXISTS inventoryview (
  InventoryID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  ToInventoryID INT NOT NULL,
  PRIMARY KEY (InventoryID, DocumentTypeID, ToInventoryID)
);

-- Documents of every type; Status 1 working, 2 approved, 3 in progress, 4 finished, 99 cancelled.
-- RefDocumentID/RefDocumentShopID: the document this one was made from (a transfer, for a receive document).
CREATE TABLE IF NOT EXISTS document (
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  DocumentNumber VARCHAR(50) NOT NULL,
  DocumentDate DATETIME NOT NULL,
  DocumentStatus INT NOT NULL,
  InventoryID INT NOT NULL,
  ToInventoryID INT NOT NULL,
  IsDelivery TINYINT NOT NULL DEFAULT 0,
  DocumentNote VARCHAR(255) NOT NULL DEFAULT '',
  RefDocumentID INT NULL,
  RefDocumentShopID INT NULL,
  PRIMARY KEY (DocumentID, ShopID)
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE IF NOT EXISTS documentbatch (
  BatchID INT NOT NULL,
  ShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  BatchNumber VARCHAR(50) NOT NULL,
  BatchDate DATE NOT NULL,
  BatchStatus INT NOT NULL,
  InventoryID INT NOT NULL,
  BatchNote VARCHAR(255) NOT NULL DEFAULT '',
  PRIMARY KEY (BatchID, ShopID)
) DEFAULT CHARSET = utf8mb4;

-- The documents in a batch: each document in one batch only.
CREATE TABLE IF NOT EXISTS documentbatchdetail (
  BatchID INT NOT NULL,
  BatchShopID INT NOT NULL,
  DocumentID INT NOT NULL,
  DocumentShopID INT NOT NULL,
  PRIMARY KEY (DocumentID, DocumentShopID)
);

-- Where other databases are; ConnectionTypeID 1 is the head office.
CREATE TABLE IF NOT EXISTS ipconnection (
  ConnectionTypeID INT NOT NULL,
  IPConnection VARCHAR(100) NOT NULL,
  DatabaseName VARCHAR(100) NOT NULL
);

-- Program settings; PropertyID 17 is the request online mode (1: requests go to the head office's database).
CREATE TABLE IF NOT EXISTS programproperty (
  PropertyID INT NOT NULL PRIMARY KEY,
  PropertyValue INT NOT NULL
);
