' Turns a DataGridView into a sales-entry grid whose rows mirror VENDITE records, keyed by the
' ID_VEN value held in column 11. Enter moves the cursor along a fixed column path and wraps to
' the next row, adding one after the last. On validation, supplier, article and client codes fill
' their name columns, and weight and price give a subtotal. A row is inserted when its client
' column is validated and is updated column by column after that. F4 deletes a saved row, and
' position and reader state pass between handlers through the module-level rw, cl, dr and sql.
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports System.Data.OleDb
Public Class DGVMod
    Inherits DataGridView
    <UIPermission(SecurityAction.LinkDemand, Window:=UIPermissionWindow.AllWindows)> _
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Masking with KeyCode drops Shift, Ctrl and Alt, so Shift+Enter takes the same path as
        ' Enter.
        Dim key As Keys = keyData And Keys.KeyCode
        ' rw and cl are module-level, so this also records the row that OnKeyUp later reads.
        rw = CurrentCell.RowIndex
        cl = CurrentCell.ColumnIndex
        If key = Keys.Enter Then
            Try
                Select Case cl


                    Case 0
                        Return ProcessRightKey(keyData)

                    Case 1
                        CurrentCell = Me(2, rw)
                        Return ProcessRightKey(keyData)

                    Case 2
                        CurrentCell = Me(2, rw)

                    Case 3
                        CurrentCell = Me(4, rw)
                        Return ProcessRightKey(keyData)

                    Case 4
                        Return ProcessRightKey(keyData)

                    Case 5
                        Return ProcessRightKey(keyData)

                    Case 6
                        Return ProcessRightKey(keyData)

                    Case 7
                        CurrentCell = Me(8, rw)
                        Return ProcessRightKey(keyData)

                    Case 8
                        Return ProcessRightKey(keyData)


                    Case 9
                        ' On the last row a row is appended first, so rw + 1 exists when the
                        ' cursor moves down.
                        If (Rows.Count - 1 = rw) Then
                            Rows.Add()
                            CurrentCell = Me(0, rw + 1)
                            Return ProcessRightKey(keyData)
                        Else
                            CurrentCell = Me(0, rw + 1)
                            Return ProcessRightKey(keyData)
                        End If

                End Select
            Catch
            End Try
        End If
        Return MyBase.ProcessDialogKey(keyData) 'se proprio non bisogna modificare il valore della cella
    End Function
    <SecurityPermission(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)> _
    Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
        cl = CurrentCell.ColumnIndex 'Senza permissions non mi duranti i for-next dei duplicati
        rw = CurrentCell.RowIndex
        If e.KeyCode = Keys.Enter Then
            Try
                Select Case cl


                    Case 0
                        Return ProcessRightKey(e.KeyData)

                    Case 1
                        CurrentCell = Me(2, rw)
                        Return ProcessRightKey(e.KeyData)

                    Case 2
                        CurrentCell = Me(2, rw)

                    Case 3
                        CurrentCell = Me(4, rw)
                        Return ProcessRightKey(e.KeyData)

                    Case 4
                        Return ProcessRightKey(e.KeyData)

                    Case 5
                        Return ProcessRightKey(e.KeyData)

                    Case 6
                        Return ProcessRightKey(e.KeyData)

                    Case 7
                        CurrentCell = Me(8, rw)
                        Return ProcessRightKey(e.KeyData)

                    Case 8
                        Return ProcessRightKey(e.KeyData)

                    Case 9
                        If (Rows.Count - 1 = rw) Then
                            Rows.Add()
                            CurrentCell = Me(0, rw + 1)
                            Return ProcessRightKey(e.KeyData)
                        Else
                            CurrentCell = Me(0, rw + 1)
                            Return ProcessRightKey(e.KeyData)
                        End If

                End Select

            Catch
            End Try
        End If
        Return MyBase.ProcessDataGridViewKey(e)
    End Function

    Protected Overrides Sub OnCellValidating(ByVal e As DataGridViewCellValidatingEventArgs)
        ' Mono validates before storing the edited value: store it first, as .NET does.
        If IsCurrentCellInEditMode Then Me(e.ColumnIndex, e.RowIndex).Value = e.FormattedValue
        MyBase.OnCellValidating(e)
    End Sub

    ''' <summary>
    ''' Acts on the column of CurrentCell, not of e. A value above 0 in column 11 means the record
    ''' is saved and edits are written with UPDATE. Otherwise the row lives only in the grid until
    ''' column 9 triggers the INSERT. Every failure inside a branch ends in the single Catch
    ''' message, and the Finally then stamps the date.
    ''' </summary>
    Protected Overrides Sub OnCellValidated(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Try
            rw = CurrentCell.RowIndex
            cl = CurrentCell.ColumnIndex
            Select Case cl
                Case 1


                    ' The supplier code in column 1 is looked up to fill the supplier name in
                    ' column 2.
                    sql = "select FORNITORE from FORNITORI where ID_FOR=?"

                    Dim cmdFor As New OleDbCommand(sql, cn)

                    cmdFor.Parameters.AddWithValue("ID_FOR", Me.Item(1, rw).Value)
                    dr = cmdFor.ExecuteReader
                    ' A new row (column 11 equal to 0) only gets the name. A saved row also has
                    ' its code and name written back. If several records match, the last one read
                    ' wins.
                    If dr.HasRows And Me.Item(11, rw).Value = 0 Then
                        While dr.Read = True

                            Me.Item(2, rw).Value = dr.Item("FORNITORE")

                        End While
                    ElseIf dr.HasRows And Me.Item(11, rw).Value > 0 Then
                        While dr.Read = True

                            Me.Item(2, rw).Value = dr.Item("FORNITORE")

                        End While
                        ' The lookup reader is closed before the UPDATE runs on the same
                        ' connection and before dr is reused for the update's reader.
                        dr.Close()
                        Dim cmdUpd As New OleDbCommand("UPDATE VENDITE SET ID_FOR = ?, FORNITORE = ? WHERE ID_VEN = ?", cn)
                        cmdUpd.Parameters.AddWithValue("ID_FOR", If(Me.Item(1, rw).Value, ""))
                        cmdUpd.Parameters.AddWithValue("FORNITORE", If(Me.Item(2, rw).Value, ""))
                        cmdUpd.Parameters.AddWithValue("ID_VEN", Me.Item(11, rw).Value)
                        dr = cmdUpd.ExecuteReader
                        dr.Close()
                    Else
                        ' Reached when no supplier matches; the name column keeps whatever it
                        ' held.
                        MsgBox("CVCB")
                        ' Moved once validation is over: setting CurrentCell inside it re-enters.
                        BeginInvoke(New MethodInvoker(Sub() CurrentCell = Me(2, rw)))
                    End If
                    ' Closes the reader in the branches that left it open; in the saved-row branch
                    ' dr already holds the closed update reader.
                    dr.Close()


                Case 3


                    ' The article code in column 3 gives the name for column 4 and the rate for
                    ' column 12.
                    sql = "select ARTICOLO, ALIQUOTA from ARTICOLI where ID_ART=?"

                    Dim cmdARTCOD As New OleDbCommand(sql, cn)
                    cmdARTCOD.Parameters.AddWithValue("ID_ART", Me.Item(3, rw).Value)
                    dr = cmdARTCOD.ExecuteReader()
                    ' Only a new row takes the rate into column 12. For a saved row the rate is
                    ' not refreshed, and the UPDATE writes only the code and name.
                    If dr.HasRows And Me.Item(11, rw).Value = 0 Then
                        While dr.Read = True

                            Me.Item(4, rw).Value = dr("ARTICOLO")
                            Me.Item(12, rw).Value = dr("ALIQUOTA")

                        End While
                    ElseIf dr.HasRows And Me.Item(11, rw).Value > 0 Then
                        While dr.Read = True

                            Me.Item(4, rw).Value = dr("ARTICOLO")

                        End While
                        dr.Close()
                        Dim cmdUpd As New OleDbCommand("UPDATE VENDITE SET ID_AR = ?, ARTICOLO = ? WHERE ID_VEN = ?", cn)
                        cmdUpd.Parameters.AddWithValue("ID_AR", If(Me.Item(3, rw).Value, ""))
                        cmdUpd.Parameters.AddWithValue("ARTICOLO", If(Me.Item(4, rw).Value, ""))
                        cmdUpd.Parameters.AddWithValue("ID_VEN", Me.Item(11, rw).Value)
                        dr = cmdUpd.ExecuteReader
                        dr.Close()
                    Else
                        MsgBox("CVCB")
                    End If
                    dr.Close()


                Case 5
                    ' The package count is written back only for a saved row; a new row carries it
                    ' into the INSERT.
                    If Me.Item(11, rw).Value > 0 Then
                        Dim cmdUpdCOLLI As New OleDbCommand("UPDATE VENDITE SET COLLI = ? WHERE ID_VEN = ?", cn)
                        cmdUpdCOLLI.Parameters.AddWithValue("COLLI", If(Me.Item(5, rw).Value, ""))
                        cmdUpdCOLLI.Parameters.AddWithValue("ID_VEN", Me.Item(11, rw).Value)
                        dr = cmdUpdCOLLI.ExecuteReader
                        dr.Close()
                    End If


                Case 6
                    ' A nonzero rate collapses to Val of the form's Iva_Text: with 10 in column 12
                    ' and 22 in the box, 10 + (22 − 10) = 22. A rate of 0 stays 0.
                    If Me.Item(12, rw).Value > 0 Then
                        Me.Item(12, rw).Value = Val(Me.Item(12, rw).Value) + (Val(My.Forms.Form1.Iva_Text.Text) - Val(Me.Item(12, rw).Value))
                    End If
                    ' Weight × price plus rate percent: 2.5 × 4 = 10, at 22 gives 10 + 10 / 100 ×
                    ' 22 = 12.2. A decimal comma, as in '2,5', counts as a point.
                    Me.Item(8, rw).Value = ((Val(Replace(Me.Item(6, rw).Value, ",", ".")) * Val(Replace(Me.Item(7, rw).Value, ",", "."))) + ((Val(Replace(Me.Item(6, rw).Value, ",", ".")) * Val(Replace(Me.Item(7, rw).Value, ",", "."))) / 100) * Me.Item(12, rw).Value)
                    ' Weight, price and the new subtotal are saved together; the rate in column 12
                    ' reaches the table only through the INSERT.
                    If Me.Item(11, rw).Value > 0 Then
                        Dim cmdUpdPZPRZ As New OleDbCommand("UPDATE VENDITE SET PESO = ?, PREZZO = ?, SUBTOTALE = ? WHERE ID_VEN = ?", cn)
                        cmdUpdPZPRZ.Parameters.AddWithValue("PESO", If(Me.Item(6, rw).Value, ""))
                        cmdUpdPZPRZ.Parameters.AddWithValue("PREZZO", If(Me.Item(7, rw).Value, ""))
                        cmdUpdPZPRZ.Parameters.AddWithValue("SUBTOTALE", If(Me.Item(8, rw).Value, ""))
                        cmdUpdPZPRZ.Parameters.AddWithValue("ID_VEN", Me.Item(11, rw).Value)
                        dr = cmdUpdPZPRZ.ExecuteReader
                        dr.Close()
                    End If


                ' Same rate refresh and subtotal as the weight column, so editing either weight or
                ' price recomputes column 8.
                Case 7
                    If Me.Item(12, rw).Value > 0 Then
                        Me.Item(12, rw).Value = Val(Me.Item(12, rw).Value) + (Val(My.Forms.Form1.Iva_Text.Text) - Val(Me.Item(12, rw).Value))
                    End If
                    Me.Item(8, rw).Value = ((Val(Replace(Me.Item(6, rw).Value, ",", ".")) * Val(Replace(Me.Item(7, rw).Value, ",", "."))) + ((Val(Replace(Me.Item(6, rw).Value, ",", ".")) * Val(Replace(Me.Item(7, rw).Value, ",", "."))) / 100) * Me.Item(12, rw).Value)
                    If Me.Item(11, rw).Value > 0 Then
                        Dim cmdUpdPZPRZ As New OleDbCommand("UPDATE VENDITE SET PESO = ?, PREZZO = ?, SUBTOTALE = ? WHERE ID_VEN = ?", cn)
                        cmdUpdPZPRZ.Parameters.AddWithValue("PESO", If(Me.Item(6, rw).Value, ""))
                        cmdUpdPZPRZ.Parameters.AddWithValue("PREZZO", If(Me.Item(7, rw).Value, ""))
                        cmdUpdPZPRZ.Parameters.AddWithValue("SUBTOTALE", If(Me.Item(8, rw).Value, ""))
                        cmdUpdPZPRZ.Parameters.AddWithValue("ID_VEN", Me.Item(11, rw).Value)
                        dr = cmdUpdPZPRZ.ExecuteReader
                        dr.Close()
                    End If

                Case 9


                    ' The client code in column 9 fills the client name; an unknown code clears
                    ' the name and shows a message.
                    sql = "select CLIENTE from CLIENTI where ID_CLI=?"

                    Dim cmdCLI As New OleDbCommand(sql, cn)

                    cmdCLI.Parameters.AddWithValue("ID_CLI", Me.Item(9, rw).Value)
                    dr = cmdCLI.ExecuteReader

                    If dr.HasRows Then
                        While dr.Read = True
                            Me.Item(10, rw).Value = dr.Item("CLIENTE")
                        End While
                    Else
                        Me.Item(10, rw).Value = ""
                        MsgBox("qui ci scriverò qualcosa")
                    End If
                    dr.Close()
                    ' Column 9, the last field on the Enter path, decides between UPDATE and
                    ' INSERT, so a new row is first stored here.
                    If Me.Item(11, rw).Value > 0 Then
                        Dim cmdUpdCli As New OleDbCommand("UPDATE VENDITE SET ID_CLI = ?, CLIENTE = ? WHERE ID_VEN = ?", cn)
                        cmdUpdCli.Parameters.AddWithValue("ID_CLI", If(Me.Item(9, rw).Value, ""))
                        cmdUpdCli.Parameters.AddWithValue("CLIENTE", If(Me.Item(10, rw).Value, ""))
                        cmdUpdCli.Parameters.AddWithValue("ID_VEN", Me.Item(11, rw).Value)
                        dr = cmdUpdCli.ExecuteReader
                        dr.Close()
                    Else
                        ' OleDb binds ? marks by position, so the AddWithValue calls must keep the
                        ' column order of the INSERT list. If(value, "") sends an empty string for
                        ' an empty cell instead of Nothing.
                        Dim cmdIns As New OleDbCommand("Insert into VENDITE (DATA, ID_FOR, FORNITORE, ID_AR, ARTICOLO, COLLI ,PESO, PREZZO, SUBTOTALE, ID_CLI, CLIENTE, ALIQUOTA) Values (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", cn)
                        ' Column 0 normally holds the date stamped by the Finally of earlier
                        ' validations on this row.
                        cmdIns.Parameters.AddWithValue("DATA", If(Me.Item(0, rw).Value, ""))
                        cmdIns.Parameters.AddWithValue("ID_FOR", If(Me.Item(1, rw).Value, ""))
                        cmdIns.Parameters.AddWithValue("FORNITORE", If(Me.Item(2, rw).Value, ""))
                        cmdIns.Parameters.AddWithValue("ID_AR", If(Me.Item(3, rw).Value, ""))
                        cmdIns.Parameters.AddWithValue("ARTICOLO", If(Me.Item(4, rw).Value, ""))
                        cmdIns.Parameters.AddWithValue("COLLI", If(Me.Item(5, rw).Value, ""))
                        cmdIns.Parameters.AddWithValue("PESO", If(Me.Item(6, rw).Value, ""))
                        cmdIns.Parameters.AddWithValue("PREZZO", If(Me.Item(7, rw).Value, ""))
                        cmdIns.Parameters.AddWithValue("SUBTOTALE", If(Me.Item(8, rw).Value, ""))
                        cmdIns.Parameters.AddWithValue("ID_CLI", If(Me.Item(9, rw).Value, ""))
                        cmdIns.Parameters.AddWithValue("CLIENTE", If(Me.Item(10, rw).Value, ""))
                        cmdIns.Parameters.AddWithValue("ALIQUOTA", If(Me.Item(12, rw).Value, ""))
                        cmdIns.ExecuteNonQuery()

                        ' @@IDENTITY gives the last identity generated on this connection, so it
                        ' has to run right after the INSERT.
                        cmdIns = New OleDbCommand("SELECT @@IDENTITY", cn)
                        Dim id As Integer = cmdIns.ExecuteScalar
                        ' Storing the new ID_VEN marks the row as saved, so later edits take the
                        ' UPDATE branches and F4 can delete it.
                        Me.Item(11, rw).Value = id

                    End If

            End Select
        Catch
            ' Any exception from a branch, whether a failed conversion or a database error, shows
            ' this same empty-fields message.
            MsgBox("Alcuni campi sono stati lasciati vuoti. Si prega di riempirli")
        Finally
            ' Every validation rewrites column 0 with today's date, replacing a date typed by
            ' hand.
            Me.Item(0, rw).Value = Format(Now(), "dd/MM/yyyy")
        End Try

        MyBase.OnCellValidated(e)
    End Sub
    ''' <summary>
    ''' F4 acts only on a saved row (column 11 above 0), and the confirmation defaults to No. rw is
    ''' not read from CurrentCell here; it holds the row recorded by the latest key or validation
    ''' handler.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.F4 Then
            If Me.Item(11, rw).Value > 0 Then
                Me.CurrentRow.Selected = True
                Dim msge = MsgBox("la riga n° " & CurrentCell.RowIndex + 1 & " verrà eliminata, continuare?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question, "Squarcio")
                If msge = MsgBoxResult.Yes Then
                    Dim cmdEli As New OleDbCommand("DELETE FROM VENDITE  WHERE ID_VEN = ?", cn)
                    cmdEli.Parameters.AddWithValue("ID_VEN", Me.Item(11, rw).Value)
                    dr = cmdEli.ExecuteReader
                    dr.Close()
                    ' The grid row is removed only after the DELETE has run, through the selection
                    ' set when F4 was pressed.
                    Me.Rows.Remove(Me.SelectedRows(0))
                Else
                    Me.CurrentRow.Selected = False
                End If
            End If
        End If
        MyBase.OnKeyUp(e)
    End Sub

End Class
