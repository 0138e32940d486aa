-- The local clinic database's tables that the billing form reads and writes.
CREATE TABLE Patient_Particular (
    Patient_ID INTEGER PRIMARY KEY,
    [I/C No] TEXT,
    [ID No] TEXT
);

CREATE TABLE BillingPart (
    Company_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Patient_ID INTEGER,
    Billing_Company TEXT,
    EmployeeName TEXT,
    Employee_No TEXT,
    Relation TEXT,
    Postion TEXT,
    Department TEXT,
    CreditLY NUMERIC,
    CreditLV NUMERIC,
    VisitY NUMERIC,
    Remark TEXT,
    RemainCredit NUMERIC,
    RemainVisit NUMERIC,
    Valid BOOLEAN,
    PatientName TEXT
);
