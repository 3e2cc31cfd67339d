-- Database "Shop" of the stand-in server SAMPLE: creation script read by the SQLDMO stand-in.
EXEC sp_addtype N'Phone', N'varchar(20)', N'NULL'
GO
CREATE RULE dbo.PhoneRule AS @value LIKE '[0-9+]%'
GO
CREATE DEFAULT dbo.UnknownPhone AS 'n/a'
GO
EXEC sp_bindrule N'dbo.PhoneRule', N'Phone'
EXEC sp_bindefault N'dbo.UnknownPhone', N'Phone'
GO

CREATE TABLE dbo.Customers (
    CustomerID int IDENTITY(1, 1) NOT NULL CONSTRAINT PK_Customers PRIMARY KEY,
    Name nvarchar(60) NOT NULL,
    Phone Phone NULL,
    CreatedOn datetime NOT NULL CONSTRAINT DF_Customers_CreatedOn DEFAULT (getdate())
)
GO

CREATE TABLE dbo.Products (
    ProductID int IDENTITY(1, 1) NOT NULL,
    Title nvarchar(80) NOT NULL,
    Price money NOT NULL DEFAULT (0),
    CONSTRAINT PK_Products PRIMARY KEY CLUSTERED (ProductID),
    CONSTRAINT UQ_Products_Title UNIQUE (Title)
)
GO

CREATE TABLE dbo.Orders (
    OrderID int IDENTITY(1, 1) NOT NULL PRIMARY KEY,
    CustomerID int NOT NULL,
    OrderedOn datetime NOT NULL,
    CONSTRAINT FK_Orders_Customers FOREIGN KEY (CustomerID) REFERENCES dbo.Customers (CustomerID)
)
GO

CREATE TABLE dbo.OrderLines (
    OrderID int NOT NULL,
    LineNo smallint NOT NULL,
    ProductID int NOT NULL REFERENCES dbo.Products (ProductID),
    Quantity int NOT NULL,
    CONSTRAINT PK_OrderLines PRIMARY KEY (OrderID, LineNo)
)
GO

ALTER TABLE dbo.OrderLines ADD CONSTRAINT FK_OrderLines_Orders FOREIGN KEY (OrderID)
    REFERENCES dbo.Orders (OrderID) ON DELETE CASCADE ON UPDATE CASCADE
GO

CREATE VIEW dbo.OrderTotals AS
SELECT o.OrderID, c.Name AS Customer, SUM(l.Quantity * p.Price) AS Total
FROM dbo.Orders o
    INNER JOIN dbo.Customers c ON c.CustomerID = o.CustomerID
    INNER JOIN dbo.OrderLines l ON l.OrderID = o.OrderID
    INNER JOIN dbo.Products p ON p.ProductID = l.ProductID
GROUP BY o.OrderID, c.Name
GO

CREATE FUNCTION dbo.CustomerTotal (@CustomerID int)
RETURNS money
AS
BEGIN
    RETURN (SELECT SUM(Total) FROM dbo.OrderTotals t INNER JOIN dbo.Orders o ON o.OrderID = t.OrderID
            WHERE o.CustomerID = @CustomerID)
END
GO

CREATE PROCEDURE dbo.PlaceOrder
    @CustomerID int,
    @ProductID int,
    @Quantity int = 1,
    @OrderID int OUTPUT
AS
    INSERT INTO dbo.Orders (CustomerID, OrderedOn) VALUES (@CustomerID, getdate())
    SET @OrderID = SCOPE_IDENTITY()
    INSERT INTO dbo.OrderLines (OrderID, LineNo, ProductID, Quantity) VALUES (@OrderID, 1, @ProductID, @Quantity)
    SELECT dbo.CustomerTotal(@CustomerID) AS CustomerTotal
GO

CREATE TRIGGER dbo.OrderLines_CheckQuantity ON dbo.OrderLines
FOR INSERT, UPDATE
AS
    IF EXISTS (SELECT * FROM inserted WHERE Quantity <= 0)
    BEGIN
        RAISERROR ('Quantity must be positive', 16, 1)
        ROLLBACK TRANSACTION
    END
GO
