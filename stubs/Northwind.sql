-- Northwind's Customers for the SQL Server stand-in: a handful of its real rows, not in name order.
CREATE TABLE Customers (CustomerID nchar(5) PRIMARY KEY, CompanyName nvarchar(40) NOT NULL);
INSERT INTO Customers VALUES ('ERNSH', 'Ernst Handel');
INSERT INTO Customers VALUES ('KOENE', 'Königlich Essen');
INSERT INTO Customers VALUES ('ALFKI', 'Alfreds Futterkiste');
INSERT INTO Customers VALUES ('FRANK', 'Frankenversand');
INSERT INTO Customers VALUES ('BOLID', 'Bólido Comidas preparadas');
INSERT INTO Customers VALUES ('ANTON', 'Antonio Moreno Taquería');
