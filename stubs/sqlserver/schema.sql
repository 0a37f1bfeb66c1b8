-- Stand-in ERP database (SQL Server's tables, as PostgreSQL tables) for the SQL Server stand-in.
-- Names are unquoted, so PostgreSQL folds them; the spelling here is what the stand-in returns
-- as result column names, as SQL Server returns the declared spelling. PorderCount.OrdNo is text, so
-- that "case when ordtype='PHR' then ordno else '' end" stays valid.
create table acm (code int, slcd varchar(2), SyncMark varchar(50), Name varchar(100), TrimName varchar(100),
  Altercode varchar(50), address varchar(200), Address1 varchar(200), Address2 varchar(200), address3 varchar(200),
  StateCode varchar(10), Mobile varchar(50), telephone varchar(50), telephone1 varchar(50), EMail varchar(100),
  DLNO varchar(50), DLNO1 varchar(50), GSTNo varchar(50), CSTNo varchar(50), pan varchar(50), ContactPerson1 varchar(100),
  ContactPerson2 varchar(100), Contact1Mobile varchar(50), Contact2Mobile varchar(50), OneMGCode varchar(50),
  branchcode varchar(20), status varchar(10), Flag varchar(20), MiscSettings varchar(200), CrLimitLock int,
  sman int, Area int, Route int, CrLimit numeric(18,2), MaxOSAmt numeric(18,2), DLExpiry timestamp, ModDt timestamp);
create table AcmExtra (Code int, slcd varchar(2), City varchar(100), custcat int, PIN varchar(10));
create table master (code int, slcd varchar(2), name varchar(100), TrimName varchar(100), Mobile varchar(50),
  email varchar(100), telephone varchar(50), telephone1 varchar(50), status varchar(10), Flag varchar(20),
  AlterCode varchar(50), pwd varchar(50), branchcode varchar(20), SyncMark varchar(50), MonthlyTarget numeric(18,2),
  Commission numeric(18,2), ModDt timestamp);
create table Billost (Acno int, Vno int, sman int, Area int, Route int, slcd varchar(2), vtype varchar(2),
  Hold varchar(1), Acamt numeric(18,2), osamt numeric(18,2), vdt timestamp, DueDate timestamp,
  OSAmtTPSync numeric(18,2), OSAmtWN numeric(18,2), OSAmtPROMPT numeric(18,2), OsAmtPHR numeric(18,2),
  OsAmtKEIMD numeric(18,2), OSAmtRETAILIO numeric(18,2));
create table Salepurchase1 (Vno int, NoOfItem int, Vdt timestamp, Vtyp varchar(2), GSTVno varchar(50), OrdNo varchar(50),
  Amt numeric(18,2), disamtit numeric(18,2), Amt01 numeric(18,2), Hsamt numeric(18,2), Taxamt numeric(18,2));
create table PorderCount (OrdNo varchar(20), PurVno int, OrdType varchar(10), CustOrdNo varchar(50), Remarks varchar(200),
  PurVtype varchar(2), PurVdt timestamp, amt numeric(18,2));
create table item (code int, Compcode int, ItemCat int, SBU int, Saltcode int, saltcode1 int, saltcode2 int,
  saltcode3 int, saltcode4 int, saltcode5 int, Name varchar(100), Compname varchar(100), Pack varchar(50),
  Pic varchar(50), Unit varchar(20), Barcode varchar(50), UPCCode varchar(50), OneMGCode varchar(50), RopCode varchar(50),
  HSNCode varchar(20), Division varchar(50), Strength5 varchar(20), status varchar(10), Flag varchar(20),
  MiscSettings varchar(200), DefSaleOnMrpLess varchar(10), Hscm varchar(1), Add_sc varchar(1), Prate numeric(18,2),
  Srate numeric(18,2), Mrp numeric(18,2), Costrate numeric(18,2), Clqty numeric(18,2), CGST numeric(18,2),
  SGST numeric(18,2), IGST numeric(18,2), Box int, ItCase int, MinQty int, MaxQty int, MaxInvQty int,
  sscm1 numeric(18,2), sscm2 numeric(18,2), ascm1 numeric(18,2), ascm2 numeric(18,2), bscm1 numeric(18,2),
  bscm2 numeric(18,2), vdt timestamp);
create table ItemAPISync (itemc int, QtyOG numeric(18,2), QtyMEDIB numeric(18,2), QtyPHR numeric(18,2),
  QtyWN numeric(18,2), QtyRetailio numeric(18,2), QtyPROMPT numeric(18,2), QtyMEDLEY numeric(18,2),
  QtyKeimed numeric(18,2), QtyMedSmart numeric(18,2));
create table ItemExtra (itemc int, HScmQty numeric(18,2), HScmPer numeric(18,2), QScmQty numeric(18,2), QScmPer numeric(18,2));
create table CustItemLock (LockCode int, slcd varchar(2), LockType varchar(2));
create table Company (code int, name varchar(100), CompGroup int);
create table CompanyGroup (code int, name varchar(100));
create table Salt (Code int, Name varchar(100));
create table ModuleName (mCaption varchar(50), mValue varchar(100), Str1 varchar(100), Dt1 timestamp, Dt2 timestamp, Dt3 timestamp);
create table control (SaleScmByPer varchar(1), BranchCode varchar(20), compname1 varchar(100), KeimedCode varchar(20));
create table Infodesk (ScmFromItMst varchar(1));
create table fifo (itemc int, psrlno int, scm1 numeric(18,2), scm2 numeric(18,2), ascm1 numeric(18,2), ascm2 numeric(18,2),
  bscm1 numeric(18,2), bscm2 numeric(18,2), BQty numeric(18,2), HoldQty numeric(18,2), HScmQty numeric(18,2),
  HScmPer numeric(18,2), QScmQty numeric(18,2), QScmPer numeric(18,2), ScmOnQP varchar(1), hold varchar(1),
  ScmWR varchar(1), Periodicscm varchar(1), ScmFrom timestamp, ScmTo timestamp, expiry varchar(4));
create table TPSettings (TPName varchar(50), StoreId varchar(500), UserId varchar(500), Pword varchar(500),
  Token varchar(2000), AuthToken varchar(2000), WebSync varchar(200), AdminDbName varchar(50), MapBy varchar(1),
  StockLessPer numeric(18,2), BalQtyType numeric(18,2), MinOrderAmt numeric(18,2), LeastLevel numeric(18,2));
