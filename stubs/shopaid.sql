-- Stand-in for the host's SQL Server database: the plainest SQLite schema that the stubs read.
CREATE TABLE Store (
	StoreCode INTEGER PRIMARY KEY,
	StoreName TEXT NOT NULL,
	StoreBrandName TEXT,
	Address1 TEXT,
	Address2 TEXT,
	Address3 TEXT,
	CityName TEXT,
	Pincode TEXT,
	LandLine TEXT,
	Mobile TEXT,
	Fax TEXT,
	TINNumber TEXT,
	CSTNumber TEXT,
	AmountPrecision INTEGER NOT NULL DEFAULT 2,
	QuantityPrecision INTEGER NOT NULL DEFAULT 0
);

-- One row a line of a transfer-out; TODate is yyyy-MM-dd.
CREATE TABLE TransferOutLine (
	TODate TEXT NOT NULL,
	TONumber INTEGER NOT NULL,
	FromStoreCode INTEGER NOT NULL REFERENCES Store (StoreCode),
	ToStoreCode INTEGER NOT NULL REFERENCES Store (StoreCode),
	LineNumber INTEGER NOT NULL,
	ProductName TEXT NOT NULL,
	EANCode TEXT NOT NULL,
	Quantity REAL NOT NULL,
	MRP REAL NOT NULL,
	PRIMARY KEY (TODate, TONumber, FromStoreCode, LineNumber)
);
