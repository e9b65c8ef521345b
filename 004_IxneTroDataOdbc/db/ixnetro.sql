-- Test database of the ODBC proxies (004, through the generic 002 classes): MariaDB through unixODBC
-- stands in for the servers the proxies were written for. Loaded as root by scripts/servers.sh on
-- every run, so it drops and rebuilds only its own database and user.
DROP DATABASE IF EXISTS ixnetro;
CREATE DATABASE ixnetro;
CREATE OR REPLACE USER 'ixnetro'@'%' IDENTIFIED BY 'ixnetro';
GRANT ALL ON ixnetro.* TO 'ixnetro'@'%';
USE ixnetro;

CREATE TABLE item (id INT NOT NULL PRIMARY KEY, name VARCHAR(50) NOT NULL, price DECIMAL(10,2) NULL);
INSERT INTO item VALUES (1, 'Bolt', 0.25), (2, 'Nut', 0.10), (3, 'Gear', 12.50);

-- Written by the transaction and adapter tests: they empty journal and call reset_stock first.
CREATE TABLE journal (id INT NOT NULL PRIMARY KEY);
CREATE TABLE stock (id INT NOT NULL PRIMARY KEY, name VARCHAR(50) NOT NULL, qty INT NULL);
DELIMITER //
CREATE PROCEDURE reset_stock()
BEGIN
    DELETE FROM stock;
    INSERT INTO stock VALUES (1, 'Bolt', 5), (2, 'Nut', 7);
END//
DELIMITER ;

CREATE PROCEDURE items_above(IN min_price DECIMAL(10,2))
    SELECT id, name FROM item WHERE price > min_price ORDER BY id;
