-- Sample schema for the SQL Server stand-in (see README).
CREATE TABLE [dbo].[Customers] (
    [CustomerID] [int] IDENTITY(1,1) NOT NULL,
    [Name] [nvarchar](50) NOT NULL,
    [Balance] [decimal](18, 2) NULL,
    [Joined] [datetime] NULL,
    [Active] [bit] NOT NULL,
    CONSTRAINT [PK_Customers] PRIMARY KEY CLUSTERED ([CustomerID] ASC)
)
GO
CREATE TABLE [dbo].[Orders] (
    [OrderID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CustomerID] [int] NOT NULL REFERENCES [dbo].[Customers] ([CustomerID]),
    [OrderDate] [datetime] NOT NULL,
    [Quantity] [int] NOT NULL,
    [Price] [money] NOT NULL,
    [Total] AS ([Price] * [Quantity])
)
GO
CREATE TABLE [dbo].[AuditLog] (
    [Entry] [varchar](200) NULL,
    [Logged] [datetime] NULL
)
GO
CREATE VIEW [dbo].[ActiveCustomers] AS
SELECT [CustomerID], [Name] FROM [dbo].[Customers] WHERE [Active] = 1
GO
EXEC sp_addextendedproperty 'MS_Description', 'The customer''s full name', 'user', 'dbo', 'table', 'Customers', 'column', 'Name'
GO
