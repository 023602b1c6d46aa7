-- The tables of the intern licence requests (with Lic.Licensing.UseInternRequest).
CREATE TABLE IF NOT EXISTS ninja_keys_request_license_security_client_crm (
  GUID VARCHAR(32) NOT NULL PRIMARY KEY,
  Company VARCHAR(255) NOT NULL DEFAULT ''
);
-- RequestType: 0 create, 1 update, 2 cancel (HelpersAutoprov.Enums.ServiceRequestType).
CREATE TABLE IF NOT EXISTS ninja_keys_request_license_history (
  GUID VARCHAR(32) NOT NULL PRIMARY KEY,
  CustomerGUID VARCHAR(32) NOT NULL DEFAULT '',
  SchemeGUID VARCHAR(32) NOT NULL DEFAULT '',
  InvoiceNumber VARCHAR(64) NOT NULL DEFAULT '',
  CustomerNumber VARCHAR(64) NOT NULL DEFAULT '',
  LicenseKey VARCHAR(64) NOT NULL DEFAULT '',
  CreatedDate DATETIME NOT NULL,
  Quantity INT NOT NULL DEFAULT 0,
  RequestType INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS ninja_keys_request_license_calculation (
  GUID VARCHAR(32) NOT NULL PRIMARY KEY,
  CustomerGUID VARCHAR(32) NOT NULL DEFAULT '',
  SchemeGUID VARCHAR(32) NOT NULL DEFAULT '',
  InvoiceNumber VARCHAR(64) NOT NULL DEFAULT '',
  CustomerNumber VARCHAR(64) NOT NULL DEFAULT '',
  LicenseKey VARCHAR(64) NOT NULL DEFAULT '',
  UnitPrice DOUBLE NOT NULL DEFAULT 0,
  Quantity INT NOT NULL DEFAULT 0,
  CalculationDays INT NOT NULL DEFAULT 0,
  CalculationMonth DATETIME NOT NULL
);
CREATE TABLE IF NOT EXISTS ninja_keys_request_license_calculation_updates (
  GUID VARCHAR(32) NOT NULL PRIMARY KEY,
  CustomerGUID VARCHAR(32) NOT NULL DEFAULT '',
  SchemeGUID VARCHAR(32) NOT NULL DEFAULT '',
  InvoiceNumber VARCHAR(64) NOT NULL DEFAULT '',
  CustomerNumber VARCHAR(64) NOT NULL DEFAULT '',
  LicenseKey VARCHAR(64) NOT NULL DEFAULT '',
  Quantity INT NOT NULL DEFAULT 0,
  CalculationMonth DATETIME NOT NULL
);
CREATE TABLE IF NOT EXISTS ninja_keys_request_license_calculation_cancellations (
  GUID VARCHAR(32) NOT NULL PRIMARY KEY,
  CustomerGUID VARCHAR(32) NOT NULL DEFAULT '',
  SchemeGUID VARCHAR(32) NOT NULL DEFAULT '',
  InvoiceNumber VARCHAR(64) NOT NULL DEFAULT '',
  CustomerNumber VARCHAR(64) NOT NULL DEFAULT '',
  LicenseKey VARCHAR(64) NOT NULL DEFAULT '',
  CalculationMonth DATETIME NOT NULL
);
CREATE TABLE IF NOT EXISTS ninja_keys_request_license_calculation_hardcopy (
  GUID VARCHAR(32) NOT NULL PRIMARY KEY,
  CustomerGUID VARCHAR(32) NOT NULL DEFAULT '',
  SchemeGUID VARCHAR(32) NOT NULL DEFAULT '',
  CalculationMonth DATETIME NOT NULL,
  PDF LONGBLOB
);
