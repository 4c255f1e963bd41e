-- The tests' own schema for the SQL Server stand-in.
CREATE TABLE [dbo].[Customers] (
    [CustomerID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Name] [nvarchar](40) NOT NULL,
    [Deleted] [bit] NOT NULL,
    [Class] [varchar](10) NULL
)
GO
CREATE TABLE [dbo].[Orders] (
    [OrderID] [int] IDENTITY(1,1) NOT NULL,
    [CustomerID] [int] NOT NULL,
    [Total] [money] NULL,
    [Placed] [datetime] NULL,
    [Photo] [image] NULL,
    [Tax] AS ([Total] * 0.2),
    CONSTRAINT [PK_Orders] PRIMARY KEY ([OrderID]),
    CONSTRAINT [FK_Orders_Customers] FOREIGN KEY ([CustomerID]) REFERENCES [dbo].[Customers] ([CustomerID])
)
GO
CREATE TABLE [dbo].[Codes] ([Code] [char](3) NOT NULL PRIMARY KEY, [Label] [nvarchar](20) NULL, [Remark] [ntext] NULL)
GO
CREATE TABLE [dbo].[Event] ([EventID] [int] NOT NULL PRIMARY KEY)
GO
CREATE TABLE [dbo].[Notes] ([Body] [ntext] NULL)
GO
CREATE VIEW [dbo].[CustomerNames] AS SELECT [CustomerID], [Name] FROM [dbo].[Customers]
GO
EXEC sp_addextendedproperty 'MS_Description', 'The customer name', 'user', 'dbo', 'table', 'Customers', 'column', 'Name'
GO
