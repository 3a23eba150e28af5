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

-- == 001/029 data objects ==
-- 029 PGSQL: system settings (DBConfig: PageDisplaySize, SYS_GridBackColor; rows of project COMMON or appSetting ModelName)
CREATE TABLE tb_system_config (sid serial, project_name varchar(50), config_name varchar(100), config_desc varchar(200),
  config_value money, config_string varchar(200), unit varchar(20), version integer, insert_datetime timestamp DEFAULT now(),
  insert_man varchar(50), update_datetime timestamp, update_man varchar(50));
-- 029 EventLogUtility.SaveEventLog
CREATE TABLE tb_system_event_log (sid serial PRIMARY KEY, form_name varchar(100), form_text varchar(200), log_desc text,
  log_level integer, insert_datetime timestamp DEFAULT now(), insert_man varchar(50));
-- 029 DBBase.OnTransacted (SAVE_MAINTAIN_LOG=true) and DAOtb_system_maintain_log
CREATE TABLE tb_system_maintain_log (sid serial PRIMARY KEY, project_name varchar(50), maintain_mode varchar(10),
  maintain_table varchar(100), maintain_context text, insert_datetime timestamp DEFAULT now(), insert_man varchar(50),
  ip varchar(50), work_process varchar(400));
-- 029 PGSQL ExceptionHandler (SAVE_EXCEPTION_LOG=Y)
CREATE TABLE tb_system_exception (sid serial PRIMARY KEY, occur_datetime timestamp, function_name varchar(200),
  error_message text, error_exception text, ip varchar(50));
-- 029 DBBaseClassbyMSSQL.SaveMaintainLog (its SQL name TbSystemMaintainLog, unquoted)
CREATE TABLE tbsystemmaintainlog (projectname varchar(50), maintainmode varchar(10), maintaincontext text, maintainsid varchar(50));
-- 029 MenuUtility and ErrorCodeUtility (their SQL names TbSystemMenu / TbSystemErrorCode, unquoted)
CREATE TABLE tbsystemmenu (title varchar(100), description varchar(200), url varchar(200), functionid varchar(50));
CREATE TABLE tbsystemerrorcode (errorcode varchar(50), errormessage varchar(400), errortype varchar(20));
-- 029 ScheduleUtility.GetDateTimeCommand: its SQL relies on the implicit casts of timestamp and number to text
-- that older PostgreSQL made (UPPER(timestamp), LPAD(DATE_PART(...), n, '0'))
CREATE FUNCTION upper(timestamp) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT upper($1::text) $$;
CREATE FUNCTION lpad(double precision, integer, text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT lpad($1::text, $2, $3) $$;
-- == end 001/029 data objects ==

-- == 017 data layer (Oracle dialect, tblSYSDMLMonitor, tblSYSTrans*) ==
-- Oracle dialect of the given SQL, for connections of the Oracle.ManagedDataAccess stand-in (search_path
-- public,oracle,pg_catalog): TO_DATE keeps the time as Oracle's does (pg_catalog.to_date drops it), NVL, DUAL,
-- USER_OBJECTS (InitBRBatchSerial looks for its sequence), SYS_CONTEXT('USERENV','CURRENT_USER').
CREATE SCHEMA oracle;
CREATE FUNCTION oracle.to_date(text, text) RETURNS timestamp LANGUAGE sql STABLE
  AS $$ SELECT pg_catalog.to_timestamp($1, $2)::timestamp $$;
CREATE FUNCTION oracle.nvl(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE
  AS $$ SELECT coalesce($1, $2) $$;
CREATE VIEW oracle.dual AS SELECT 'X'::varchar(1) AS dummy;
CREATE VIEW oracle.user_objects AS SELECT upper(c.relname)::varchar(128) AS object_name,
  (CASE c.relkind WHEN 'r' THEN 'TABLE' WHEN 'v' THEN 'VIEW' WHEN 'S' THEN 'SEQUENCE' WHEN 'i' THEN 'INDEX' END)::varchar(23)
  AS object_type FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = current_schema();
CREATE FUNCTION oracle.sys_context(text, text) RETURNS varchar LANGUAGE sql STABLE
  AS $$ SELECT CASE WHEN upper($1) = 'USERENV' AND upper($2) = 'CURRENT_USER' THEN upper(current_user::text) END $$;
-- InitBRBatchSerial's sequence, made here without Oracle's server-wide CACHE 20 (PostgreSQL caches per session,
-- which would skip numbers between connections); the code finds it in USER_OBJECTS and does not create it.
CREATE SEQUENCE brbatchserial INCREMENT BY 1 START WITH 1 MAXVALUE 99999999 MINVALUE 0 CYCLE;
-- row limits of the DML guards (funDataProtect_Hanlder): LimitRows per TableName (upper case, as the guard reads it)
CREATE TABLE tblSYSDMLMonitor (TableName varchar(50), LimitRows integer);
-- transaction log (appSetting TransactionLog=true)
CREATE TABLE tblSYSTrans (TransID varchar(50), SQLID integer, SQLText text, SQLType integer, MethodInfo varchar(200));
CREATE TABLE tblSYSTrans_Error (TransID varchar(50), SQLID integer, SQLText text, MethodInfo varchar(200));
CREATE TABLE tblSYSTrans_CLOB (TransID varchar(50), SQLID integer, PName varchar(50), PVarchar text);
CREATE TABLE tblSYSTrans_AttachFile (TransID varchar(50), SQLID integer, PName varchar(50), PBinary bytea);
-- == end 017 data layer ==

-- == MESws: SPC and system tables ==
-- 005 online control chart (wsSPC): a QC item's chart, its factor values, limit periods, subgroups and readings
CREATE TABLE QCChartBasis (QCItemNo varchar(50), FactorSerial varchar(50), SampleSize integer);
CREATE TABLE QCChartFactor (FactorSerial varchar(50), FactorNo varchar(50), FactorValue varchar(100));
CREATE TABLE QCChartDetailLog (FactorSerial varchar(50), StartTime timestamp, SPCID integer, US numeric, LS numeric,
  UCL numeric, CL numeric, LCL numeric);
CREATE TABLE SPCVarFactorOnLine (FactorSerial varchar(50), SPCSerial varchar(50), QCItemNo varchar(50), Creator varchar(50),
  CreateDate timestamp, LotNo varchar(50), ERFNo varchar(50), GSPCSerial varchar(50));
CREATE TABLE SPCVarDetailOnLine (FactorSerial varchar(50), SPCSerial varchar(50), QCItemNo varchar(50), SerialNo integer,
  TestValue numeric, CreateDate timestamp, ComponentNo varchar(50));
CREATE TABLE SPCChartImage (FileName varchar(200), ImageData bytea, CreateDate timestamp);
-- 010 AddEventLog (wsSYS); UserId, ServiceName, RecordDate, KeyField, KeyValue are also what 017's batch log writes
CREATE TABLE tblSYSEventLog (UserId varchar(50), ServiceName varchar(100), ComputerName varchar(100), RecordDate timestamp,
  KeyField varchar(1000), KeyValue varchar(1000), Description varchar(1000));
-- 015 IssueState change (wsSYS): the table behind a form's grid
CREATE TABLE tblSYSIssueStateForm (FormName varchar(100), TableName varchar(100));
-- == end MESws ==
-- == 001 example site ==
-- 001_CoreDataObject/example: the parts its pages list, add, edit and delete (WebDataGridAudiBase, WebAudiBase)
-- and its drop-down lists (WebFormUtility.BindDropDownList)
CREATE TABLE example_part (part_no varchar(20) PRIMARY KEY, part_name varchar(40) NOT NULL, qty integer);
-- == end 001 example site ==
