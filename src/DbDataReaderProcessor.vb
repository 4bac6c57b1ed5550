' Callback type that gets a data reader and a ByRef context, so the callee can replace the
' caller's value.
Imports System.Data

Public Delegate Sub DbDataReaderProcessor(Of T)(dataReader As IDataReader, ByRef context As T)
