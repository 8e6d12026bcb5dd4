-- Base tables of the DBHealthHistory database: the monitored instances, the raw waits the
-- monitor collects and the normalized waits with their lookup tables.
CREATE TABLE [dbo].[instanceMonitor](
	[iMonitorID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[InstanceName] [varchar](1024) NOT NULL,
	[ConnectString] [varchar](1024) NULL,
	[WhenAdded] [datetime] NOT NULL DEFAULT (getdate())
) ON [PRIMARY];

CREATE TABLE [dbo].[waits](
	[wID] [bigint] IDENTITY(1,1) NOT NULL,
	[logTime] [datetime] NOT NULL DEFAULT (getdate()),
	[iMonitorID] [int] NOT NULL,
	[query] [varchar](4000) NULL,
	[loginname] [varchar](256) NULL,
	[dbname] [varchar](256) NULL,
	[hostname] [varchar](256) NULL,
	[programname] [varchar](256) NULL,
	[the_spid] [smallint] NULL,
	[wait_type] [smallint] NULL,
	[last_wait_type] [varchar](64) NULL,
	[waittime] [bigint] NULL,
	[blocked] [smallint] NULL,
	[start_time] [datetime] NULL,
	[query_plan_hash] [binary](8) NULL
) ON [PRIMARY];

CREATE TABLE [dbo].[waitsNormalized](
	[wID] [int] IDENTITY(1,1) NOT NULL,
	[logTime] [datetime] NOT NULL,
	[iMonitorID] [int] NOT NULL,
	[query] [int] NULL,
	[loginname] [int] NULL,
	[dbname] [int] NULL,
	[hostname] [int] NULL,
	[programname] [int] NULL,
	[the_spid] [smallint] NULL,
	[wait_type] [smallint] NULL,
	[last_wait_type] [int] NULL,
	[waittime] [bigint] NULL,
	[blocked] [smallint] NULL,
	[start_time] [datetime] NULL,
	[query_plan_hash] [binary](8) NULL
) ON [PRIMARY];

CREATE TABLE [dbo].[waitsQueries]([wqID] [int] IDENTITY(1,1) NOT NULL, [query] [varchar](4000) NULL) ON [PRIMARY];
CREATE TABLE [dbo].[waitsLoginName]([wlnID] [int] IDENTITY(1,1) NOT NULL, [loginname] [varchar](256) NULL) ON [PRIMARY];
CREATE TABLE [dbo].[waitsDBName]([dbnID] [int] IDENTITY(1,1) NOT NULL, [dbname] [varchar](256) NULL) ON [PRIMARY];
CREATE TABLE [dbo].[waitsHostName]([hnID] [int] IDENTITY(1,1) NOT NULL, [hostname] [varchar](256) NULL) ON [PRIMARY];
CREATE TABLE [dbo].[waitsProgramName]([pnID] [int] IDENTITY(1,1) NOT NULL, [programname] [varchar](256) NULL) ON [PRIMARY];
CREATE TABLE [dbo].[waitsLastWaitType]([lwtID] [int] IDENTITY(1,1) NOT NULL, [last_wait_type] [varchar](64) NULL) ON [PRIMARY];
-- DatabaseHealth
