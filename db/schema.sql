-- Inventories, who may use them, and the purchase, receipt and stock documents that they hold.
CREATE TABLE IF NOT EXISTS shops (
  shopid INT PRIMARY KEY,
  shopname VARCHAR(100) NOT NULL
) DEFAULT CHARSET = utf8mb4;

-- the inventories that a staff role may use
CREATE TABLE IF NOT EXISTS staffroleshop (
  staffroleid INT NOT NULL,
  shopid INT NOT NULL,
  PRIMARY KEY (staffroleid, shopid)
);

-- addreduce: 1 the type adds stock, 2 it reduces stock, 0 neither
CREATE TABLE IF NOT EXISTS documenttype (
  documenttypeid INT PRIMARY KEY,
  documenttypename VARCHAR(100) NOT NULL,
  addreduce INT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

-- the inventories that may make a document type
CREATE TABLE IF NOT EXISTS documenttypeshop (
  documenttypeid INT NOT NULL,
  shopid INT NOT NULL,
  PRIMARY KEY (documenttypeid, shopid)
);

-- shopid 1: the group's vendors may be of any shop
CREATE TABLE IF NOT EXISTS vendorgroup (
  vendorgroupid INT PRIMARY KEY,
  vendorgroupname VARCHAR(100) NOT NULL,
  shopid INT NOT NULL DEFAULT 1
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE IF NOT EXISTS vendors (
  vendorid INT PRIMARY KEY,
  vendorname VARCHAR(100) NOT NULL,
  vendorgroupid INT NOT NULL,
  shopid INT NOT NULL DEFAULT 1
) DEFAULT CHARSET = utf8mb4;

-- shopid: the inventory that holds the document; refdocumentid: the document it was made from (a receipt's PO);
-- documentstatus: 1 working, 2 approved, 3 partly carried on, 4 completed, 99 cancelled
CREATE TABLE IF NOT EXISTS document (
  documentid INT AUTO_INCREMENT PRIMARY KEY,
  shopid INT NOT NULL,
  documenttypeid INT NOT NULL,
  documentnumber VARCHAR(50) NOT NULL,
  documentdate DATETIME NOT NULL,
  documentstatus INT NOT NULL,
  vendorid INT NOT NULL DEFAULT 0,
  refdocumentid INT NOT NULL DEFAULT 0,
  documentnote VARCHAR(255) NOT NULL DEFAULT '',
  KEY (documenttypeid, documentdate)
) DEFAULT CHARSET = utf8mb4;
