-- Empty.MDB: the empty database the code copies to make new files (basMain.vb:794-802, basBidUpload.vb:156,
-- basPlanImportExport.vb:38-40). The pragma makes sqlite3 write the file; it holds no tables.
PRAGMA user_version=0;
