-- empty.MDB: Empty.MDB under the spelling that basPlanImportExport.vb:38-40 and basBidUpload.vb:156,160
-- copy it by (file names are case-sensitive here; basMain.vb:794-802 spells it Empty.MDB).
PRAGMA user_version=0;
