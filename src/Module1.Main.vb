' Opens the shared database connection, shows the main form, then runs a message loop with no main
' form, which ends when that form's close handler exits.
Option Explicit On 
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System

Partial Module Module1


    Public Const ConnString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Documents and Settings\Utente\Documenti\Squarcio.mdb;"

    Public cn As New OleDbConnection(ConnString)
    Public I, VERIFICATORE As Integer
    Public F1 As Form1

    Public Sub Main()
        cn.Open()
        F1 = My.Forms.Form1
        F1.Show()
        Application.Run()
        End
    End Sub

End Module
