-- Tool log database: run log of both SaveLogs (RecType 1 masters, 2 vouchers) and the job-work quantities. Safe to run at every start.
CREATE TABLE IF NOT EXISTS DollarTBSummary (ID INTEGER PRIMARY KEY AUTOINCREMENT, FormID TEXT DEFAULT '', RecType INTEGER DEFAULT 0, C1 TEXT DEFAULT '', C2 TEXT DEFAULT '', C3 TEXT DEFAULT '', CStatus TEXT DEFAULT '');
CREATE TABLE IF NOT EXISTS VchJobDetails (RefCode INTEGER DEFAULT 0, Method INTEGER DEFAULT 0, MasterCode1 INTEGER DEFAULT 0, JobID TEXT DEFAULT '', V1 DOUBLE DEFAULT 0, V2 DOUBLE DEFAULT 0);
