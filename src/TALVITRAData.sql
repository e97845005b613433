-- TALVITRAData: the site database that the data collector fills and FenmeRel reads.
-- Only the tables and columns that FenmeRel's queries name.

CREATE TABLE [SiteSettings] (
    [SiteName] nvarchar(100),
    [Modem_PhoneNum] nvarchar(50),
    [COMPort] nvarchar(20),
    [MaxNodes] int
);

CREATE TABLE [NodeSettings] (
    [NodeID] int,
    [Description] nvarchar(100),
    [SampleRateSec] int,
    [Units] nvarchar(20),
    [MinValue] float,
    [MaxValue] float,
    [LCL] float,
    [UCL] float,
    [SMSAlarm] bit,
    [LCL_Tripped] bit,
    [UCL_Tripped] bit,
    [Excursion_Limit] int,
    [DeviceID] int,
    [Precision] int,
    [NodeDetail] nvarchar(100),
    [NodeConfigDetail] nvarchar(100),
    [DeviceType] nvarchar(50),
    [IPAddress] nvarchar(50),
    [DeviceDetail] nvarchar(100),
    [APMACAddress] nvarchar(50)
);

CREATE TABLE [NodeStatus] (
    [TimeStamp] datetime,
    [NodeID] int,
    [BatteryStatus] int,
    [Errors] int,
    [Health1] int,
    [Health2] int,
    [Error2] int,
    [Error3] int
);

CREATE TABLE [Readings] (
    [index] int,
    [Timestamp] datetime,
    [NodeID] int,
    [data] float
);

CREATE TABLE [WTRReadings] (
    [Timestamp] datetime,
    [NodeID] int,
    [Reading1] float,
    [Reading2] float,
    [Reading3] float,
    [Reading4] float,
    [Reading5] float
);

CREATE TABLE [SMSRecipients] (
    [PhoneNum] nvarchar(50),
    [Description] nvarchar(100),
    [Email] nvarchar(100)
);

CREATE TABLE [Diagnostic] (
    [timestamp] datetime,
    [NodeID] int,
    [Sequence] int,
    [RSSI0] int,
    [RXPercent] float,
    [RSSI1] int,
    [RSSI2] int,
    [RSSI3] int,
    [RSSI4] int,
    [Path0] nvarchar(50),
    [Path1] nvarchar(50),
    [Path2] nvarchar(50),
    [Path3] nvarchar(50),
    [Path4] nvarchar(50)
);
