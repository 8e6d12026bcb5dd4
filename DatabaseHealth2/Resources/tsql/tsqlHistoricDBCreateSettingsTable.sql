-- Name / value settings of the historic database (HistoricRetentionDays and others).
CREATE TABLE [dbo].[Settings](
	[Name] [varchar](128) NOT NULL PRIMARY KEY,
	[Value] [varchar](1024) NULL
) ON [PRIMARY];
INSERT INTO [dbo].[Settings] ([Name], [Value]) VALUES ('HistoricRetentionDays', '365');
-- DatabaseHealth
