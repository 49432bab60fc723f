-- The tables of the count stock and request order page, and the settings it needs.
CREATE TABLE shop (ShopID INT PRIMARY KEY, ShopName VARCHAR(100) NOT NULL);
CREATE TABLE staffrole (StaffRoleID INT PRIMARY KEY, StaffRoleName VARCHAR(50) NOT NULL,
  CanCreate TINYINT NOT NULL DEFAULT 0, CanApprove TINYINT NOT NULL DEFAULT 0, CanCancel TINYINT NOT NULL DEFAULT 0);
CREATE TABLE staff (StaffID INT PRIMARY KEY, StaffFirstName VARCHAR(50) NOT NULL, StaffLastName VARCHAR(50) NOT NULL,
  StaffRoleID INT NOT NULL, ShopID INT NOT NULL);
CREATE TABLE unit (UnitID INT PRIMARY KEY, UnitName VARCHAR(30) NOT NULL);
CREATE TABLE material (MaterialID INT PRIMARY KEY, MaterialCode VARCHAR(30) NOT NULL UNIQUE, MaterialName VARCHAR(100) NOT NULL, UnitID INT NOT NULL);
CREATE TABLE stockcountrequestsetting (StockRequestID INT PRIMARY KEY, StockDocumentTypeID INT NOT NULL, RequestDocumentTypeID INT NOT NULL);
CREATE TABLE stockrequestmaterial (StockRequestID INT NOT NULL, MaterialID INT NOT NULL,
  MinAmount DECIMAL(18,4) NOT NULL DEFAULT 0, MaxAmount DECIMAL(18,4) NOT NULL DEFAULT 0, PRIMARY KEY (StockRequestID, MaterialID));
CREATE TABLE documenttype (DocumentTypeID INT PRIMARY KEY, DocumentTypeName VARCHAR(100) NOT NULL, DocumentTypeHeader VARCHAR(10) NOT NULL);
CREATE TABLE document (DocumentID INT AUTO_INCREMENT PRIMARY KEY, ShopID INT NOT NULL, ToShopID INT NULL,
  DocumentTypeID INT NOT NULL, DocumentNumber VARCHAR(20) NOT NULL, DocumentStatus INT NOT NULL,
  DocumentDate DATE NOT NULL, DueDate DATE NULL, InvoiceRef VARCHAR(50) NOT NULL DEFAULT '', DocumentNote VARCHAR(255) NOT NULL DEFAULT '',
  InsertStaffID INT NOT NULL, UpdateStaffID INT NOT NULL DEFAULT 0, ApproveStaffID INT NOT NULL DEFAULT 0, ApproveDate DATE NULL,
  CancelStaffID INT NOT NULL DEFAULT 0, CancelDate DATETIME NULL, RequestDocumentID INT NOT NULL DEFAULT 0);
CREATE TABLE docdetail (DocDetailID INT AUTO_INCREMENT PRIMARY KEY, DocumentID INT NOT NULL, MaterialID INT NOT NULL,
  UnitID INT NOT NULL, Amount DECIMAL(18,4) NOT NULL DEFAULT 0, KEY (DocumentID));
CREATE TABLE property (PropertyName VARCHAR(50) PRIMARY KEY, PropertyValue VARCHAR(50) NOT NULL);

INSERT INTO documenttype VALUES (24, 'Stock count', 'SC'), (17, 'Request order', 'RO');
INSERT INTO stockcountrequestsetting VALUES (1, 24, 17);
INSERT INTO property VALUES ('HasTemplateFeature', '0'), ('PrintDefaultCystalOrPrintOtherCystal', '0'), ('MaterialQtyFormat', '#,##0.00');
