' Shared module state: command, reader, query text and current grid position.
Imports system.Data
Imports system.Data.OleDb

Partial Module Module1
    Public cmd As OleDbCommand
    Public dr As OleDbDataReader
    Public sql As String
    Public cl, rw As Integer

End Module
