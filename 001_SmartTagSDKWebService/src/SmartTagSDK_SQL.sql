-- The store's database SmartTagSDK_SQL for MariaDB: tables, the stored procedures the web
-- service calls, sample data and the user of the SQL Server stand-in (stubs/). Loading it again
-- gives the same state. Orders are dated relative to the day of loading.
DROP DATABASE IF EXISTS SmartTagSDK_SQL;
CREATE DATABASE SmartTagSDK_SQL CHARACTER SET utf8mb4;
USE SmartTagSDK_SQL;

CREATE TABLE Categories (
    CategoryID INT NOT NULL PRIMARY KEY,
    CategoryName VARCHAR(50) NOT NULL UNIQUE
);

CREATE TABLE Products (
    ProductID INT NOT NULL PRIMARY KEY,
    CategoryID INT NOT NULL REFERENCES Categories (CategoryID),
    ModelNumber VARCHAR(10) NOT NULL UNIQUE,
    ModelName VARCHAR(50) NOT NULL,
    UnitCost DECIMAL(19, 4) NOT NULL,
    Description VARCHAR(2000) NULL
);

CREATE TABLE Orders (
    OrderID INT NOT NULL PRIMARY KEY,
    OrderDate DATETIME NOT NULL
);

CREATE TABLE OrderDetails (
    OrderID INT NOT NULL REFERENCES Orders (OrderID),
    ProductID INT NOT NULL REFERENCES Products (ProductID),
    Quantity INT NOT NULL,
    UnitCost DECIMAL(19, 4) NOT NULL,
    PRIMARY KEY (OrderID, ProductID)
);

INSERT INTO Categories VALUES (1, 'Cameras'), (2, 'Audio'), (3, 'Outdoor');

INSERT INTO Products VALUES
    (1, 1, 'CAM-100', 'Pocket Camera', 129.9900, 'A small camera for every day.'),
    (2, 1, 'CAM-200', 'Zoom Camera', 249.5000, 'A camera with a tenfold zoom.'),
    (3, 1, 'CAM-300', 'Studio Camera', 899.0000, NULL),
    (4, 2, 'AUD-10', 'Ear Buds', 19.9500, 'Light ear buds with a short cord.'),
    (5, 2, 'AUD-20', 'Headphones', 79.0000, 'Closed headphones for travel.'),
    (6, 2, 'AUD-30', 'Speaker', 149.2500, 'A speaker for a small room.'),
    (7, 3, 'OUT-1', 'Tent', 199.0000, 'A tent for two.'),
    (8, 3, 'OUT-2', 'Lantern', 24.7500, 'A lantern that runs a night on one charge.'),
    (9, 3, 'OUT-3', 'Compass', 12.0000, 'A compass with a mirror.');

INSERT INTO Orders VALUES
    (1, CURDATE() - INTERVAL 3 DAY),
    (2, CURDATE() - INTERVAL 10 DAY),
    (3, CURDATE() - INTERVAL 100 DAY),
    (4, CURDATE() - INTERVAL 200 DAY),
    (5, CURDATE() - INTERVAL 500 DAY);

INSERT INTO OrderDetails VALUES
    (1, 1, 2, 129.9900), (1, 4, 1, 19.9500), (1, 7, 1, 199.0000),
    (2, 1, 1, 129.9900), (2, 5, 3, 79.0000),
    (3, 1, 4, 120.0000), (3, 2, 1, 249.5000), (3, 8, 2, 24.7500),
    (4, 6, 1, 149.2500), (4, 9, 5, 12.0000),
    (5, 1, 10, 110.0000), (5, 3, 1, 899.0000);

DELIMITER //

CREATE PROCEDURE procRecognizeProd()
BEGIN
    SELECT ModelNumber, ModelName, ProductID FROM Products ORDER BY ModelNumber;
END //

CREATE PROCEDURE procRecognizeCat()
BEGIN
    SELECT CategoryName, CategoryID FROM Categories ORDER BY CategoryName;
END //

CREATE PROCEDURE procOrderDataByProduct(IN Model VARCHAR(10), IN startDate DATETIME, IN endDate DATETIME)
BEGIN
    SELECT o.OrderID, o.OrderDate, p.ModelNumber, p.ModelName, d.Quantity, d.UnitCost
    FROM Orders o JOIN OrderDetails d ON d.OrderID = o.OrderID JOIN Products p ON p.ProductID = d.ProductID
    WHERE p.ModelNumber = Model AND o.OrderDate BETWEEN startDate AND endDate
    ORDER BY o.OrderDate;
END //

CREATE PROCEDURE procGetPrice(IN Product INT)
BEGIN
    SELECT UnitCost FROM Products WHERE ProductID = Product;
END //

CREATE PROCEDURE procGetPriceByModelNumber(IN Product VARCHAR(10))
BEGIN
    SELECT UnitCost FROM Products WHERE ModelNumber = Product;
END //

CREATE PROCEDURE procGetDesc(IN Product VARCHAR(10))
BEGIN
    SELECT Description FROM Products WHERE ModelNumber = Product;
END //

CREATE PROCEDURE procGetProductID(IN Product VARCHAR(10))
BEGIN
    SELECT ProductID FROM Products WHERE ModelNumber = Product;
END //

CREATE PROCEDURE procGetCategoryID(IN Cat VARCHAR(50))
BEGIN
    SELECT CategoryID FROM Categories WHERE CategoryName = Cat;
END //

CREATE PROCEDURE procProductInfo(IN Model VARCHAR(10))
BEGIN
    SELECT p.ProductID, p.ModelNumber, p.ModelName, c.CategoryName, p.UnitCost, p.Description
    FROM Products p JOIN Categories c ON c.CategoryID = p.CategoryID
    WHERE p.ModelNumber = Model;
END //

CREATE PROCEDURE procProductsForCategory(IN Cat VARCHAR(50), IN includeDesc VARCHAR(3))
BEGIN
    IF includeDesc = 'Yes' THEN
        SELECT p.ProductID, p.ModelNumber, p.ModelName, p.UnitCost, p.Description
        FROM Products p JOIN Categories c ON c.CategoryID = p.CategoryID
        WHERE c.CategoryName = Cat ORDER BY p.ModelNumber;
    ELSE
        SELECT p.ProductID, p.ModelNumber, p.ModelName, p.UnitCost
        FROM Products p JOIN Categories c ON c.CategoryID = p.CategoryID
        WHERE c.CategoryName = Cat ORDER BY p.ModelNumber;
    END IF;
END //

CREATE PROCEDURE procSalesTotalsByProduct(IN Cat VARCHAR(50), IN startDate DATETIME, IN endDate DATETIME)
BEGIN
    SELECT p.ModelNumber, p.ModelName, CAST(SUM(d.Quantity) AS SIGNED) AS Quantity,
           SUM(d.Quantity * d.UnitCost) AS SalesTotal
    FROM Products p JOIN Categories c ON c.CategoryID = p.CategoryID
         JOIN OrderDetails d ON d.ProductID = p.ProductID JOIN Orders o ON o.OrderID = d.OrderID
    WHERE c.CategoryName = Cat AND o.OrderDate BETWEEN startDate AND endDate
    GROUP BY p.ProductID, p.ModelNumber, p.ModelName ORDER BY p.ModelNumber;
END //

CREATE PROCEDURE procCacheProducts()
BEGIN
    SELECT ProductID, CategoryID, ModelNumber, ModelName, UnitCost, Description FROM Products ORDER BY ProductID;
END //

CREATE PROCEDURE procCacheCategories()
BEGIN
    SELECT CategoryID, CategoryName FROM Categories ORDER BY CategoryID;
END //

CREATE PROCEDURE procOrderTotalsSince(IN since DATETIME)
BEGIN
    SELECT p.ProductID, p.ModelNumber, CAST(SUM(d.Quantity) AS SIGNED) AS Quantity,
           SUM(d.Quantity * d.UnitCost) AS SalesTotal
    FROM Products p JOIN OrderDetails d ON d.ProductID = p.ProductID JOIN Orders o ON o.OrderID = d.OrderID
    WHERE o.OrderDate >= since
    GROUP BY p.ProductID, p.ModelNumber ORDER BY p.ProductID;
END //

CREATE PROCEDURE procCacheOrderTotalsMonth()
BEGIN
    CALL procOrderTotalsSince(CURDATE() - INTERVAL 1 MONTH);
END //

CREATE PROCEDURE procCacheOrderTotalsYear()
BEGIN
    CALL procOrderTotalsSince(CURDATE() - INTERVAL 1 YEAR);
END //

DELIMITER ;

-- The stand-in may only run the procedures.
CREATE OR REPLACE USER 'smarttag'@'localhost' IDENTIFIED BY 'smarttag';
GRANT EXECUTE ON SmartTagSDK_SQL.* TO 'smarttag'@'localhost';
