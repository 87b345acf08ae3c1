-- Database fentevio: what FenteVio's DataModel.LoadData calls, in its plainest working form.
-- MariaDB dialect (stubs/SqlServer hands SQL Server calls to MariaDB); safe to load again.

CREATE TABLE IF NOT EXISTS Service (
  ServiceId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ServiceCategoryId INT NOT NULL,
  ServiceName VARCHAR(100) NOT NULL,
  Amount DECIMAL(18,2) NOT NULL DEFAULT 0,
  isActive BOOLEAN NOT NULL DEFAULT TRUE,
  KEY (ServiceCategoryId)
);

CREATE TABLE IF NOT EXISTS Fee (
  FeeId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  FeeName VARCHAR(100) NOT NULL,
  Amount DECIMAL(18,2) NOT NULL DEFAULT 0,
  isActive BOOLEAN NOT NULL DEFAULT TRUE
);

DELIMITER //

-- The services of one category, inactive ones included (FillDatagrid hides those by isActive).
CREATE OR REPLACE PROCEDURE SYS_Service_Get(IN ServiceCategoryId INT)
BEGIN
  SELECT s.ServiceId, s.ServiceCategoryId, s.ServiceName, s.Amount, s.isActive
  FROM Service s WHERE s.ServiceCategoryId = ServiceCategoryId ORDER BY s.ServiceId;
END //

-- Every fee.
CREATE OR REPLACE PROCEDURE SYS_Fee_Get()
BEGIN
  SELECT FeeId, FeeName, Amount, isActive FROM Fee ORDER BY FeeId;
END //

DELIMITER ;
