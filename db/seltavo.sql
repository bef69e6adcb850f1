-- SupplyLogic (MelriVex) database: the seltavo schema, the tables and columns the program's SQL
-- uses, and the two procedures it executes. Runs on SQL Server and on the stand-in in stubs/SqlServer.
CREATE SCHEMA seltavo
GO
CREATE TABLE seltavo.Object (ClsID int, ObjID int, ObjInstance int, ObjCreated datetime, ObjCreatedByOID int, ObjModified datetime, ObjModifiedByOID int, ObjDeleted bit, ObjReadOnly bit, ObjValid bit, ObjInvalidMsg nvarchar(100));
GO
CREATE TABLE seltavo.Category (ObjID int PRIMARY KEY, Num int, Name nvarchar(35), ShowInSummary int, TobCat nvarchar(20), CatDiscount money);
GO
CREATE TABLE seltavo.Class (objid int PRIMARY KEY, num int, Name nvarchar(35), CategoryOID int, MnfrOID int, BrandOID int, Unit1UM nvarchar(10), Unit1Ounces decimal(9,2), Unit2UM nvarchar(10), Unit2Multiplier int, Unit3UM nvarchar(10), Unit3Multiplier int, Unit4UM nvarchar(10), Unit4Multiplier int, StdBuyUnit int, StdSellUnit int, NetCost money, ListPrice money, ComboItem int, Stampable int, TaxStampDenomOID int);
GO
CREATE TABLE seltavo.Manufacturer (ObjID bigint PRIMARY KEY, Code nvarchar(10), Name nvarchar(35), LegalName nvarchar(50), FeinNum nvarchar(20), ManType nvarchar(10), Addr1 nvarchar(50), Addr2 nvarchar(50), City nvarchar(30), St nvarchar(2), Zipcode nvarchar(10), ForMan nvarchar(1), Country nvarchar(30));
GO
CREATE TABLE seltavo.Brand (ObjID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(35), ManufacturerOID int, BrandID nvarchar(20), LegalName nvarchar(50), BrandType nvarchar(20));
GO
CREATE TABLE seltavo.Item (objid int IDENTITY(1,1) PRIMARY KEY, num int, Name nvarchar(50), CategoryOID int, ClassOID int, MnfrOID int, BrandOID int, MnfrPartNum nvarchar(30), Unit1UM nvarchar(10), Unit1Ounces decimal(9,2), Unit2UM nvarchar(10), Unit2Multiplier int, Unit3UM nvarchar(10), Unit3Multiplier int, Unit4UM nvarchar(10), Unit4Multiplier int, StdBuyUnit int, StdSellUnit int, NetCost money, ListPrice money, Stampable int, SlotLocation nvarchar(10));
GO
CREATE TABLE seltavo.Scancode (ItemOID int, Scancode nvarchar(20), Unit int);
GO
CREATE TABLE seltavo.ItemInventoryLocation (ItemOID int, TaxStampOID int, SlotLocation nvarchar(10));
GO
CREATE TABLE seltavo.ItemInventoryOnHand (ItemOID int, TaxStampOID int, QuantityRemaining int);
GO
CREATE TABLE seltavo.InvBatch (ObjID int IDENTITY(1,1) PRIMARY KEY, BatchID int, BatchStatus int, VendorOID int, BatchType int, BatchDate datetime, BatchDesc nvarchar(35), DefaultInvTranReasonOID int, SystemUserOID int, SystemLineTotal int, SystemItemTotal int, CountingBy int, CountingThe int, SortBy int, AuditDetailsCreated int, DefaultTaxStampOID int, NegInvOnly int);
GO
CREATE TABLE seltavo.InvBatchDetail (BatchOID int, LineNum int, SubLineNum int, Status int, ItemOID int, Unit1Qty int, Unit2Qty int, Unit3Qty int, Unit4Qty int, InvTranReasonOID int, TaxStampOID int);
GO
CREATE TABLE seltavo.ReportFormatCategory (FormatOID int, CategoryOID int);
GO
CREATE TABLE seltavo.TaxStampDenom (ObjID int PRIMARY KEY, Description nvarchar(35));
GO
CREATE TABLE seltavo.UDA (ObjID int PRIMARY KEY, Name nvarchar(50), TypeCID int);
GO
CREATE TABLE seltavo.UDAValue (ObjID int PRIMARY KEY, UDAOID int, Name nvarchar(50));
GO
CREATE TABLE seltavo.UDAObjectValue (UDAOID int, TypeCID int, ObjectOID int, UDAValue nvarchar(100), UDAValueOID int);
GO
CREATE PROCEDURE seltavo.sp_slcreateitem @ClassOID int, @ItemNum int, @Name nvarchar(50), @Scancode nvarchar(20), @NetCost money, @ListPrice money AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @ObjID int;
    INSERT INTO seltavo.Item (num, Name, CategoryOID, ClassOID, MnfrOID, BrandOID, Unit1UM, Unit1Ounces, Unit2UM, Unit2Multiplier, Unit3UM, Unit3Multiplier, Unit4UM, Unit4Multiplier, StdBuyUnit, StdSellUnit, NetCost, ListPrice, Stampable)
        SELECT @ItemNum, @Name, C.CategoryOID, C.objid, C.MnfrOID, C.BrandOID, C.Unit1UM, C.Unit1Ounces, C.Unit2UM, C.Unit2Multiplier, C.Unit3UM, C.Unit3Multiplier, C.Unit4UM, C.Unit4Multiplier, C.StdBuyUnit, C.StdSellUnit, @NetCost, @ListPrice, C.Stampable
        FROM seltavo.Class C WHERE C.objid = @ClassOID;
    SET @ObjID = @@IDENTITY;
    INSERT INTO seltavo.Object (ClsID, ObjID, ObjInstance, ObjCreated, ObjCreatedByOID, ObjModified, ObjModifiedByOID, ObjDeleted, ObjReadOnly, ObjValid, ObjInvalidMsg)
        VALUES (2, @ObjID, 1, getdate(), 1, getdate(), 1, 0, 0, 0, 'MELRIVEX');
    INSERT INTO seltavo.Scancode (ItemOID, Scancode, Unit) VALUES (@ObjID, @Scancode, 1);
    SELECT @ObjID AS ObjID;
END
GO
CREATE PROCEDURE seltavo.sp_slUpdateItemNCLP @ClassOID int, @ItemOID int, @NetCost money, @ListPrice money AS
BEGIN
    SET NOCOUNT ON;
    UPDATE seltavo.Item SET NetCost = @NetCost, ListPrice = @ListPrice WHERE objid = @ItemOID AND ClassOID = @ClassOID;
    SELECT objid FROM seltavo.Item WHERE objid = @ItemOID AND ClassOID = @ClassOID;
END
GO
