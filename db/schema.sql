-- == 012/013/030 server logic ==
-- 012 users, login sessions, privileges, exception items
CREATE TABLE tblLoginInfo (SessionID varchar(100), UserNo varchar(50), ComputerName varchar(100),
  LoginTime timestamp, R_IdleTime timestamp, LogInSource integer);
CREATE TABLE tblUSRUserBasis (UserNo varchar(50), UserName varchar(100), UserLevel integer, Password varchar(200),
  UserType integer, IssueState integer, DepartmentNo varchar(50), CustomerNo varchar(50), EMailAddress varchar(200),
  Description varchar(200), Creator varchar(50), CreateDate timestamp, ShiftNo varchar(50), MobileNo varchar(50),
  ResetPassword integer DEFAULT 0, ChangeDate timestamp, LockStatus integer DEFAULT 0, PwdErrorCount integer DEFAULT 0);
CREATE TABLE tblUSRDepartmentBasis (DepartmentNo varchar(50), DepartmentName varchar(100), ControlDTConect integer,
  DTConectQty integer);
CREATE TABLE tblUSRUserGroup (UserNo varchar(50), GroupNo varchar(50), GroupType integer, AgentOf varchar(50),
  AgentDate timestamp, AgentCreateDate timestamp);
CREATE TABLE tblUSRUserAgent (UserNo varchar(50), Agent varchar(50), AgentDate timestamp, AgentCreateDate timestamp);
CREATE TABLE tblSYSParameter (ParameterType varchar(50), ParameterNo varchar(50), ParameterValue varchar(200));
CREATE TABLE tblSYSFunction (FunctionNo varchar(50), ModuleNo varchar(50), PrivOption integer);
CREATE TABLE tblUSRGroupPriv (GroupNo varchar(50), PrivNo varchar(50), PrivType integer, ControlPriv integer);
CREATE TABLE tblUSRGroupPrivControl (GroupNo varchar(50), PrivNo varchar(50), ControlName varchar(100));
CREATE TABLE tblUSRExceptionItemBasis (ExceptionItemNo varchar(50), ExcepReason varchar(200), Creator varchar(50),
  CreateDate timestamp, Reviser varchar(50), ReviseDate timestamp);
-- the Oracle view the login reads for the database id (clsUSRLoginInfo GetDataBaseID)
CREATE VIEW v$database AS SELECT (SELECT system_identifier FROM pg_control_system())::text AS dbid,
  upper(current_database()) AS name;
-- 013 lot release log
CREATE TABLE tblWIPReleaseLog (LotNo varchar(50), LotSerial varchar(50), UserActiveId integer, SysActiveId integer,
  SysActiveSequence integer, EventTime timestamp, UserNo varchar(50), ProductNo varchar(50), ProductVersion varchar(50),
  CurUnitNo varchar(20), SysUnitNo varchar(20), OPNo varchar(50), NodeId varchar(50), CurQty numeric, SysQty numeric,
  ScrapQty numeric, LossQty numeric, LotStamp integer, LogGroupSerial varchar(50), InSPCType integer,
  LotDispType integer, CloseType integer, ERP_Name varchar(50), ERFType integer, ERFNo varchar(50), WaitType integer,
  WaitNo varchar(50), ChangePRDType integer, FromProductNo varchar(50), FromProductVersion varchar(50),
  ToProductNo varchar(50), ToProductVersion varchar(50), SplitType integer, MergeType integer, FromLotNo varchar(50),
  FromLotSerial varchar(50), ToLotNo varchar(50), ToLotSerial varchar(50), FromInventoryType integer,
  FromInventoryNo varchar(50), FromLocatorNo varchar(50), ToInventoryType integer, ToInventoryNo varchar(50),
  ToLocatorNo varchar(50));
CREATE TABLE tblWIPReleaseLogComponent (LotSerial varchar(50), ComponentNo varchar(50), LogGroupSerial varchar(50),
  CPass integer, In_GoodQty numeric, In_ScrapQty numeric, Out_GoodQty numeric, Out_ScrapQty numeric, UnitNo varchar(20));
CREATE TABLE tblWIPReleaseLogBIN (LotSerial varchar(50), LogGroupSerial varchar(50), BIN1 numeric, BIN2 numeric);
CREATE TABLE tblWIPGoodBinState (LotSerial varchar(50), BIN1 numeric, BIN2 numeric);
CREATE TABLE tblWIPLotBasis (BaseLotNo varchar(50), ProductNo varchar(50), ProductVersion varchar(50));
CREATE TABLE tblWIPLotState (LotNo varchar(50), BaseLotNo varchar(50), LotSerial varchar(50), LogGroupSerial varchar(50),
  CurQty numeric, CurUnitNo varchar(20), SysQty numeric, SysUnitNo varchar(20), LotStamp integer, OPNo varchar(50),
  NodeId varchar(50));
CREATE TABLE tblINVInventoryBasis (InventoryNo varchar(50), InventoryType integer);
-- the Oracle column dictionary funGetBinColumns reads (names upper case, as Oracle keeps them)
CREATE VIEW user_tab_cols AS SELECT upper(table_name) AS table_name, upper(column_name) AS column_name,
  CASE WHEN data_type = 'bytea' THEN 'RAW' ELSE upper(data_type) END AS data_type
  FROM information_schema.columns WHERE table_schema = current_schema();
-- 030 strip maps: the map states are written as Varchar parameters, the maps are zipped blobs
CREATE TABLE tbl_BReciveMTLBasis (MaterialNo varchar(50), MaterialLotNo varchar(50), ComponentNo varchar(50),
  WaferIdText varchar(50), AssemblyMTLCategory integer, SubstrateSubIndex integer, MAPContent bytea,
  MAPRelationContent bytea);
CREATE TABLE tbl_BInklessMAPState (MaterialLotNo varchar(50), ComponentNo varchar(50), CoordinateX varchar(10),
  CoordinateY varchar(10), BinNo varchar(10), Result varchar(10), AttachEquipmentNo varchar(50), AttachLotNo varchar(50),
  AttachLogGroupSerial varchar(50), SubstrateMaterialLotNo varchar(50), SubstrateComponentNo varchar(50),
  SubstrateCoordinateX varchar(10), SubstrateCoordinateY varchar(10), SubstrateSubIndex varchar(10),
  AttachUserNo varchar(50), AttachEventTime timestamp, Reviser varchar(50), ReviseDate timestamp);
CREATE TABLE tbl_BSubStrateMAPState (MaterialLotNo varchar(50), ComponentNo varchar(50), CoordinateX varchar(10),
  CoordinateY varchar(10), SubstrateSubIndex varchar(10), Result varchar(10), AttachEquipmentNo varchar(50),
  AttachLotNo varchar(50), AttachLogGroupSerial varchar(50), FromWaferLot varchar(50), FromWaferId varchar(10),
  FromWaferIdText varchar(50), FromWaferBinNo varchar(10), FromCoordinateX varchar(10), FromCoordinateY varchar(10),
  AttachUserNo varchar(50), AttachEventTime timestamp, Reviser varchar(50), ReviseDate timestamp);
CREATE TABLE tblWIPEQPMTLState_Comp (MaterialLotNo varchar(50), ComponentNo varchar(50));
-- == end 012/013/030 server logic ==
