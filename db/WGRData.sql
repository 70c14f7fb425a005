-- Schema of the WGRData database: the tables and columns that the site reads and writes.
-- The SQL Server stand-in runs it when it starts on a new database file.
CREATE TABLE SiteSettings (Sitename NVARCHAR(100), Modem_PhoneNum NVARCHAR(100));
INSERT INTO SiteSettings (Sitename, Modem_PhoneNum) VALUES ('', '');

CREATE TABLE NodeSettings (
    NodeID INT PRIMARY KEY, Description NVARCHAR(100) DEFAULT '', SampleRateSec INT DEFAULT 0,
    Units NVARCHAR(20) DEFAULT '', MinValue FLOAT DEFAULT 0, MaxValue FLOAT DEFAULT 0,
    LCL FLOAT DEFAULT 0, UCL FLOAT DEFAULT 0, SMSAlarm BIT DEFAULT 0, LCL_Tripped BIT DEFAULT 0,
    UCL_Tripped BIT DEFAULT 0, BATT_Tripped BIT DEFAULT 0, Excursion_Limit FLOAT DEFAULT 0,
    DeviceID NVARCHAR(50) DEFAULT '', Precision INT DEFAULT -1, NodeDetail NVARCHAR(100) DEFAULT '',
    NodeConfigDetail NVARCHAR(200) DEFAULT '', DeviceType NVARCHAR(50) DEFAULT '',
    DeviceDetail NVARCHAR(50) DEFAULT '', IPAddress NVARCHAR(50) DEFAULT '', APMACAddress NVARCHAR(50) DEFAULT '');

CREATE TABLE Readings (NodeID INT, Timestamp DATETIME);
CREATE TABLE Diagnostic (NodeID INT, Timestamp DATETIME);
CREATE TABLE Nodestatus (NodeID INT);
CREATE TABLE WTRReadings (NodeID INT, TimeStamp DATETIME, Reading1 FLOAT, Reading2 FLOAT, Reading3 FLOAT,
    Reading4 FLOAT, Reading5 FLOAT);

CREATE TABLE WTRLastReadings (
    NodeID INT PRIMARY KEY, Description NVARCHAR(100), TimeStamp DATETIME,
    Reading1 FLOAT, Reading2 FLOAT, Reading3 FLOAT, Reading4 FLOAT, Reading5 FLOAT, BatteryStatus INT,
    Above_UCL1 NVARCHAR(5), Above_UCL2 NVARCHAR(5), Above_UCL3 NVARCHAR(5), Above_UCL4 NVARCHAR(5), Above_UCL5 NVARCHAR(5),
    Below_LCL1 NVARCHAR(5), Below_LCL2 NVARCHAR(5), Below_LCL3 NVARCHAR(5), Below_LCL4 NVARCHAR(5), Below_LCL5 NVARCHAR(5));
CREATE TABLE WTRUPSLastReadings (
    NodeID INT PRIMARY KEY, Description NVARCHAR(100), TimeStamp DATETIME,
    Reading1 FLOAT, Reading2 FLOAT, Reading3 FLOAT, Reading4 FLOAT,
    Above_UCL1 NVARCHAR(5), Above_UCL2 NVARCHAR(5), Above_UCL3 NVARCHAR(5), Above_UCL4 NVARCHAR(5),
    Below_LCL1 NVARCHAR(5), Below_LCL2 NVARCHAR(5), Below_LCL3 NVARCHAR(5), Below_LCL4 NVARCHAR(5));

CREATE TABLE WTRExcursionDetect (NodeID INT, Excursion NVARCHAR(5));
CREATE TABLE WTR2ExcursionDetect (NodeID INT, Excursion NVARCHAR(5));
CREATE TABLE WTRUPSExcursionDetect (NodeID INT, Excursion NVARCHAR(5));
