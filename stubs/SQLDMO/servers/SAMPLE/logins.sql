-- Logins of the stand-in server SAMPLE (read by the SQLDMO stand-in; not a database).
EXEC sp_addlogin 'diagrams', 'diagrams2000'
GO
