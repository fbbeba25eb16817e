-- The part of the Northwind database that the four samples use.
CREATE TABLE Products (
    ProductID int NOT NULL PRIMARY KEY,
    ProductName nvarchar(40) NOT NULL,
    UnitPrice float NULL
)
GO
INSERT INTO Products (ProductID, ProductName, UnitPrice) VALUES
    (1, 'Chai', 18.0),
    (2, 'Chang', 19.0),
    (3, 'Aniseed Syrup', 10.0),
    (4, 'Chef Anton''s Cajun Seasoning', 22.0),
    (5, 'Chef Anton''s Gumbo Mix', 21.35)
GO
CREATE TABLE Employees (
    EmployeeID int NOT NULL PRIMARY KEY,
    LastName nvarchar(20) NOT NULL,
    FirstName nvarchar(10) NOT NULL,
    HomePhone nvarchar(24) NULL
)
GO
INSERT INTO Employees (EmployeeID, LastName, FirstName, HomePhone) VALUES
    (1, 'Davolio', 'Nancy', '(206) 555-9857'),
    (2, 'Fuller', 'Andrew', '(206) 555-9482'),
    (3, 'Leverling', 'Janet', '(206) 555-3412'),
    (4, 'Peacock', 'Margaret', '(206) 555-8122'),
    (5, 'Buchanan', 'Steven', '(71) 555-4848')
GO
CREATE TABLE Logins (
    UserName nvarchar(50) NOT NULL PRIMARY KEY,
    Password nvarchar(50) NOT NULL,
    Role nvarchar(50) NOT NULL
)
GO
INSERT INTO Logins (UserName, Password, Role) VALUES
    ('admin', 'admin', 'Administrator'),
    ('user', 'user', 'User')
GO
CREATE PROCEDURE UpdateEmployee
    @FirstName varchar(50),
    @LastName varchar(50),
    @HomePhone varchar(50),
    @EmployeeID int
AS
UPDATE Employees SET FirstName = @FirstName, LastName = @LastName, HomePhone = @HomePhone
WHERE EmployeeID = @EmployeeID
GO
