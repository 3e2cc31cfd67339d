' Exposes one shared Project reference that every module in the application can read or replace.
Imports SQLDiagrams_Class_Library.General

Module [Global]

    Public g_objProject As Project

End Module
