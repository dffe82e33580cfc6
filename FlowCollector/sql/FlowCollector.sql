-- FlowCollector database: the tables and the stored procedures that the collector calls by name.
-- Run once against a SQL Server instance (sqlcmd -i FlowCollector.sql); stubs/SqlServer reads the same file.
IF DB_ID(N'FlowCollector') IS NULL CREATE DATABASE FlowCollector;
GO
USE FlowCollector;
GO
IF SCHEMA_ID(N'FlowCollector') IS NULL EXEC (N'CREATE SCHEMA FlowCollector');
GO

-- Aggregation (FlowAggregator): exporters' templates, address ranges, merged flows.
CREATE TABLE dbo.Device (
    DeviceID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Name nvarchar(100) NULL,
    TemplateID int NOT NULL,
    TO_IF_ADDRESS nvarchar(4000) NULL -- XML: <IP_ADDRESS> elements of the exporter's interfaces
);
CREATE TABLE dbo.IfAddressRange (
    RangeID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TemplateID int NOT NULL,
    FromAddress bigint NOT NULL,
    ToAddress bigint NOT NULL,
    Priority int NOT NULL,
    Zone int NOT NULL
);
CREATE TABLE dbo.TmpIfAddressRange (
    TemplateID int NOT NULL,
    FromAddress bigint NOT NULL,
    ToAddress bigint NOT NULL
);
CREATE TABLE dbo.Flows (
    TemplateID int NOT NULL,
    RecordDate datetime NOT NULL,
    FullTimePeriod bit NOT NULL,
    From_IP int NOT NULL,
    From_Port int NOT NULL,
    To_IP int NOT NULL,
    To_Port int NOT NULL,
    Protocol_ID int NOT NULL,
    Bytes bigint NOT NULL
);

-- Raw records (FlowRecordStore): exporters, interfaces, bulk-copied records.
CREATE TABLE FlowCollector.FlowExporter (
    FlowExporterID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ExportFlowExporterID bigint NOT NULL,
    IPAddress varchar(15) NOT NULL,
    Version int NOT NULL
);
CREATE TABLE FlowCollector.Interface (
    InterfaceRowID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ExportFlowExporterID bigint NOT NULL,
    InterfaceID int NOT NULL,
    Name nvarchar(100) NOT NULL
);
CREATE TABLE FlowCollector.StatNonHandled (
    recordID uniqueidentifier NOT NULL,
    dataExporterID int NOT NULL,
    recDate datetime NOT NULL,
    srcPrefix bigint NOT NULL,
    dstPrefix bigint NOT NULL,
    srcPort int NOT NULL,
    dstPort int NOT NULL,
    protocolID tinyint NOT NULL,
    TOSByte tinyint NULL,
    inBytes bigint NOT NULL,
    outBytes bigint NOT NULL,
    deltaSeconds int NOT NULL,
    InputInterfaceID int NOT NULL,
    OutputInterfaceID int NOT NULL,
    direction bit NULL,
    tagged bit NULL,
    inPkts int NULL,
    outPkts int NULL,
    srcMac varchar(12) NULL,
    dstMac varchar(12) NULL,
    nextHop varchar(39) NULL -- the next hop address as text, as FlowRecordStore buffers it
);
CREATE TABLE FlowCollector.AccountingPeriod (
    PeriodStart datetime NOT NULL
);
CREATE TABLE FlowCollector.InterfaceMap (
    InterfaceID int NOT NULL PRIMARY KEY,
    InputIndex int NOT NULL,
    OutputIndex int NOT NULL
);

-- Online charging (FlowUsageTracker and the classes it uses).
CREATE TABLE FlowCollector.MonthlyTraffic (
    TotalsID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    SeverityID int NOT NULL,
    PrefixID int NOT NULL,
    MonthStart datetime NOT NULL,
    TrafficBytes bigint NULL,
    MonthlyTraffic decimal(18,2) NULL
);
CREATE TABLE FlowCollector.ProtocolProfile (
    ProfileID int NOT NULL,
    Protocol tinyint NOT NULL,
    TcpFlags tinyint NOT NULL,
    TypeOfService tinyint NOT NULL,
    TotalBytes decimal(18,2) NOT NULL
);
CREATE TABLE dbo.HashMap (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    FilterName nvarchar(100) NOT NULL,
    Category int NOT NULL,
    Priority int NOT NULL,
    StartDate datetime NOT NULL,
    EndDate datetime NOT NULL,
    IPAddress varchar(15) NOT NULL,
    Version int NOT NULL,
    PeriodStart datetime NOT NULL,
    PeriodEnd datetime NOT NULL
);
CREATE TABLE dbo.Agent (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Name varchar(150) NOT NULL,
    Rank int NOT NULL,
    Direction int NOT NULL,
    Active bit NOT NULL,
    MaxRecords int NOT NULL
);
CREATE TABLE dbo.Calendar (
    Day datetime NOT NULL,
    DayType tinyint NOT NULL,
    ServerID int NOT NULL
);
CREATE TABLE dbo.CollectorAssignment (
    AssignmentID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CollectorID int NULL,
    CollectorGroupID int NOT NULL,
    StartDate datetime NULL,
    EndDate datetime NULL,
    WeekDays varchar(7) NOT NULL,
    ExporterID int NULL,
    Factor decimal(18,2) NOT NULL
);
GO

CREATE PROCEDURE dbo.get_ro_ifs_config
AS
    SET NOCOUNT ON;
    SELECT TO_IF_ADDRESS, TemplateID FROM dbo.Device;
GO
CREATE PROCEDURE dbo.get_if_address_ranges
AS
    SET NOCOUNT ON;
    SELECT TemplateID, FromAddress, ToAddress, Priority, Zone FROM dbo.IfAddressRange;
GO
CREATE PROCEDURE dbo.tmp_get_if_address_ranges
AS
    SET NOCOUNT ON;
    SELECT TemplateID, FromAddress, ToAddress FROM dbo.TmpIfAddressRange;
GO
CREATE PROCEDURE dbo.upsert_flows
    @templateID int,
    @useFullTimePeriod bit,
    @recordDate datetime,
    @From_IP int,
    @From_Port int,
    @To_IP int,
    @To_Port int,
    @Bytes bigint,
    @Protocol_ID int
AS
    SET NOCOUNT ON;
    UPDATE dbo.Flows SET Bytes = Bytes + @Bytes
     WHERE TemplateID = @templateID AND RecordDate = @recordDate AND From_IP = @From_IP AND From_Port = @From_Port
       AND To_IP = @To_IP AND To_Port = @To_Port AND Protocol_ID = @Protocol_ID;
    IF @@ROWCOUNT = 0
        INSERT dbo.Flows (TemplateID, RecordDate, FullTimePeriod, From_IP, From_Port, To_IP, To_Port, Protocol_ID, Bytes)
        VALUES (@templateID, @recordDate, @useFullTimePeriod, @From_IP, @From_Port, @To_IP, @To_Port, @Protocol_ID, @Bytes);
GO
CREATE PROCEDURE FlowCollector.spAddFlowExporter
    @ExportFlowExporterID bigint,
    @epIPAddrExp varchar(15),
    @Version int
AS
    SET NOCOUNT ON;
    DECLARE @id int;
    SELECT @id = FlowExporterID FROM FlowCollector.FlowExporter WHERE ExportFlowExporterID = @ExportFlowExporterID;
    IF @id IS NULL
    BEGIN
        INSERT FlowCollector.FlowExporter (ExportFlowExporterID, IPAddress, Version) VALUES (@ExportFlowExporterID, @epIPAddrExp, @Version);
        SET @id = SCOPE_IDENTITY();
    END
    RETURN @id;
GO
CREATE PROCEDURE FlowCollector.spAddInterface
    @InterfaceID int,
    @Name nvarchar(100),
    @ExportFlowExporterID bigint
AS
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT * FROM FlowCollector.Interface WHERE ExportFlowExporterID = @ExportFlowExporterID AND InterfaceID = @InterfaceID)
        INSERT FlowCollector.Interface (ExportFlowExporterID, InterfaceID, Name) VALUES (@ExportFlowExporterID, @InterfaceID, @Name);
GO
CREATE PROCEDURE FlowCollector.spCheckAccountingInterval
    @CurrentDate datetime
AS
    SET NOCOUNT ON;
    DECLARE @month datetime = DATEADD(month, DATEDIFF(month, 0, @CurrentDate), 0);
    SELECT CAST(CASE WHEN EXISTS (SELECT * FROM FlowCollector.AccountingPeriod WHERE PeriodStart >= @month) THEN 0 ELSE 1 END AS bit);
GO
CREATE PROCEDURE FlowCollector.spResetForCurrentPeriod
AS
    SET NOCOUNT ON;
    DELETE FlowCollector.AccountingPeriod;
    INSERT FlowCollector.AccountingPeriod (PeriodStart) VALUES (DATEADD(month, DATEDIFF(month, 0, GETDATE()), 0));
GO
CREATE PROCEDURE FlowCollector.spGetInterfaceMaps
AS
    SET NOCOUNT ON;
    SELECT InterfaceID, InputIndex, OutputIndex FROM FlowCollector.InterfaceMap;
GO
CREATE PROCEDURE FlowCollector.spGetMonthlyTraffic
    @SeverityID int,
    @PrefixID int,
    @Date datetime,
    @TrafficBytes bigint OUTPUT,
    @MonthlyTraffic decimal(18,2) OUTPUT
AS
    SET NOCOUNT ON;
    DECLARE @id int;
    SELECT @id = TotalsID, @TrafficBytes = TrafficBytes, @MonthlyTraffic = MonthlyTraffic
      FROM FlowCollector.MonthlyTraffic
     WHERE SeverityID = @SeverityID AND PrefixID = @PrefixID AND MonthStart = DATEADD(month, DATEDIFF(month, 0, @Date), 0);
    RETURN ISNULL(@id, 0);
GO
CREATE PROCEDURE FlowCollector.siGetProtocolProfiles
AS
    SET NOCOUNT ON;
    SELECT ProfileID, Protocol, TcpFlags, TypeOfService, TotalBytes FROM FlowCollector.ProtocolProfile ORDER BY ProfileID;
GO
CREATE PROCEDURE dbo.Procedure_FS_GetHashMap
    @Name nvarchar(100)
AS
    SET NOCOUNT ON;
    SELECT ID, Category, Priority, StartDate, EndDate, IPAddress, Version, PeriodStart, PeriodEnd
      FROM dbo.HashMap WHERE FilterName = @Name ORDER BY ID;
GO
CREATE PROCEDURE dbo.Procedure_FS_GetAgentList
AS
    SET NOCOUNT ON;
    SELECT ID, Name, Rank, Direction, Active, MaxRecords FROM dbo.Agent;
GO
CREATE PROCEDURE dbo.Procedure_FS_AddAgent
    @Name varchar(150),
    @Direction int
AS
    SET NOCOUNT ON;
    INSERT dbo.Agent (Name, Rank, Direction, Active, MaxRecords) VALUES (@Name, 1, @Direction, 0, 0);
    RETURN SCOPE_IDENTITY();
GO
CREATE PROCEDURE dbo.Procedure_FS_GetCalendarList
AS
    SET NOCOUNT ON;
    SELECT Day, DayType, ServerID FROM dbo.Calendar;
GO
CREATE PROCEDURE dbo.pCollectorLoadScheduledTimes
AS
    SET NOCOUNT ON;
    SELECT AssignmentID, CollectorID, CollectorGroupID, StartDate, EndDate, WeekDays, ExporterID, Factor FROM dbo.CollectorAssignment;
GO
CREATE PROCEDURE dbo.pCollectorGroupsInsCollAssignmentFast
    @iCollectorId int,
    @iCollectorGroupId int,
    @iExporterId int
AS
    SET NOCOUNT ON;
    INSERT dbo.CollectorAssignment (CollectorID, CollectorGroupID, StartDate, EndDate, WeekDays, ExporterID, Factor)
    VALUES (@iCollectorId, @iCollectorGroupId, '19000101', '30000101', '1111111', @iExporterId, 1);
    RETURN SCOPE_IDENTITY();
GO
