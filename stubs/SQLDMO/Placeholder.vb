Namespace SQLDMO
End Namespace
