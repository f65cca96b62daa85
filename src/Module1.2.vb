Option Explicit On 
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System

Module Module1


    Public Const ConnString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Documents and Settings\Utente\Documenti\Squarcio.mdb;"

    Public cn As New OleDbConnection(ConnString)
    Public rw, cl As Integer
    Public sql As String
    Public dr As OleDbDataReader
    Public I, VERIFICATORE As Integer
    Public F1 As Form1

    Public Sub Main()
        ' With no form given, the loop keeps running until Application.Exit is called, even after
        ' every window closes.
        Application.Run()
        End
    End Sub

End Module
