-- Stand-in schema of the NHI EII platform's log database (NHI_EII.mdb): the service creates it
-- from this file when the database is missing. Dates are text, yyyy/MM/dd HH:mm:ss.
CREATE TABLE NHI_EII_LOG_M (JobId TEXT PRIMARY KEY, EIICode TEXT, JobStatus TEXT, JobType TEXT,
  BackFileName TEXT, RunDT TEXT, APName TEXT, UserID TEXT, CreateDT TEXT, UpdateDT TEXT,
  UploadSize INTEGER, UploadGSize INTEGER, sPackName TEXT, sHospID TEXT, sSAMID TEXT, sTypeCode TEXT);
CREATE TABLE NHI_EII_LOG_D (JobId TEXT, JobStatus TEXT, LogDT TEXT, DataSize INTEGER, DataGSize INTEGER,
  Remark TEXT);
CREATE TABLE NHI_EII_JOBSTATUS_DESC (JobStatus TEXT PRIMARY KEY, Description TEXT);
