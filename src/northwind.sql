CREATE TABLE Customers (CustomerID nchar(5) NOT NULL PRIMARY KEY, CompanyName nvarchar(40) NOT NULL);
CREATE TABLE Products (ProductID int NOT NULL PRIMARY KEY, ProductName nvarchar(40) NOT NULL);
CREATE TABLE Orders (OrderID int NOT NULL PRIMARY KEY, CustomerID nchar(5) NULL REFERENCES Customers (CustomerID),
    OrderDate datetime NULL, ShippedDate datetime NULL);
CREATE TABLE [Order Details] (OrderID int NOT NULL REFERENCES Orders (OrderID),
    ProductID int NOT NULL REFERENCES Products (ProductID), UnitPrice money NOT NULL, Quantity smallint NOT NULL,
    Discount real NOT NULL, PRIMARY KEY (OrderID, ProductID));

INSERT INTO Customers (CustomerID, CompanyName) VALUES ('ALFKI', 'Alfreds Futterkiste'),
    ('ANATR', 'Ana Trujillo Emparedados y helados'), ('FISSA', 'FISSA Fabrica Inter. Salchichas S.A.');
INSERT INTO Products (ProductID, ProductName) VALUES (28, 'Rössle Sauerkraut'), (39, 'Chartreuse verte'),
    (46, 'Spegesild'), (63, 'Vegie-spread'), (69, 'Gudbrandsdalsost'), (70, 'Outback Lager');
INSERT INTO Orders (OrderID, CustomerID, OrderDate, ShippedDate) VALUES
    (10643, 'ALFKI', '1997-08-25T00:00:00', '1997-09-02T00:00:00'),
    (10692, 'ALFKI', '1997-10-03T00:00:00', '1997-10-13T00:00:00'),
    (10308, 'ANATR', '1996-09-18T00:00:00', NULL);
INSERT INTO [Order Details] (OrderID, ProductID, UnitPrice, Quantity, Discount) VALUES
    (10643, 28, 45.60, 15, 0.25), (10643, 39, 18.00, 21, 0), (10643, 46, 12.00, 2, 0),
    (10692, 63, 43.90, 20, 0), (10308, 69, 28.80, 1, 0), (10308, 70, 12.00, 5, 0);
