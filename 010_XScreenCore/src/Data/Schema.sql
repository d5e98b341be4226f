-- XScreen call database (SQL Server). Call also carries the recording columns that the call log
-- reads from Call.* (FormCallLog.vb); CallRecordingLinked fills them when a recording is linked to the call.
CREATE TABLE [Call] (
    CallGuid uniqueidentifier NOT NULL PRIMARY KEY,
    StartTime datetime NOT NULL,
    [Number] varchar(50) NULL,
    Inbound bit NULL,
    [Name] nvarchar(50) NULL,
    Location nvarchar(50) NULL,
    Point nvarchar(4000) NULL,
    Category nvarchar(50) NULL,
    PostalAddress nvarchar(4000) NULL,
    SoloGroup varchar(50) NULL,
    LineGroup varchar(50) NULL,
    Gender smallint NULL,
    Age smallint NULL,
    Rating int NULL,
    Screened bit NULL,
    PrizeDetails nvarchar(4000) NULL,
    CallLength float NULL,
    RecordingGuid uniqueidentifier NULL,
    RecordingTime datetime NULL,
    RecordingLength int NULL,
    BitRate int NULL,
    SampleRate int NULL,
    Channels smallint NULL
)
GO
CREATE TABLE Alert (
    [Number] varchar(50) NOT NULL PRIMARY KEY,
    AlertLevel int NOT NULL
)
GO
CREATE TABLE Recording (
    RecordingGuid uniqueidentifier NOT NULL PRIMARY KEY,
    RecordingTime datetime NOT NULL,
    RecordingLength int NULL,
    BitRate int NULL,
    SampleRate int NULL,
    Channels smallint NULL
)
GO
CREATE TABLE CallRecording (
    CallGuid uniqueidentifier NOT NULL,
    RecordingGuid uniqueidentifier NOT NULL,
    PRIMARY KEY (CallGuid, RecordingGuid)
)
GO
-- A call keeps its last linked recording.
CREATE TRIGGER CallRecordingLinked ON CallRecording AFTER INSERT
AS
UPDATE [Call] SET RecordingGuid = r.RecordingGuid, RecordingTime = r.RecordingTime, RecordingLength = r.RecordingLength, BitRate = r.BitRate, SampleRate = r.SampleRate, Channels = r.Channels
FROM inserted i INNER JOIN Recording r ON r.RecordingGuid = i.RecordingGuid WHERE [Call].CallGuid = i.CallGuid
GO
CREATE TABLE [Directory] (
    EntryGuid uniqueidentifier NOT NULL PRIMARY KEY,
    [Number] varchar(50) NULL,
    [Name] nvarchar(50) NULL,
    Location nvarchar(50) NULL,
    Notes nvarchar(4000) NULL,
    DirectoryGroup nvarchar(50) NULL,
    SoloGroup varchar(50) NULL
)
GO
CREATE TABLE Locations (
    AreaCode varchar(20) NOT NULL,
    Location nvarchar(100) NULL,
    Country nvarchar(50) NULL
)
GO
-- Longest area code that begins the number: of the prefixes of one number, the longest sorts last.
CREATE PROCEDURE spLookupLocation @number varchar(50)
AS
SELECT TOP 1 Location, Country FROM Locations WHERE @number LIKE AreaCode + '%' AND AreaCode <> 'VERSION' ORDER BY AreaCode DESC
GO
