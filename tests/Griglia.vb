Imports System.Data.OleDb
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports Timer = System.Windows.Forms.Timer

''' <summary>
''' Opens Form1 as Sub Main does, on a fresh database made from the schema, and works the grid
''' with the keys the window would pass it; message boxes are answered by a timer.
''' </summary>
Public MustInherit Class Griglia

    Private Shared cartella As String
    Protected g As DGVMod
    Protected ReadOnly Messaggi As New List(Of String)
    Protected Risposta As String = "OK"

    ' Runs the test on a thread of its own, with the stack that drawing on Mono needs.
    Protected Sub Prova(ByVal corpo As Action)
        Dim errore As ExceptionDispatchInfo = Nothing
        Dim t As New Thread(Sub() errore = Apri(corpo), 64 * 1024 * 1024)
        t.Start()
        t.Join()
        If errore IsNot Nothing Then errore.Throw()
    End Sub

    Private Function Apri(ByVal corpo As Action) As ExceptionDispatchInfo
        If cartella Is Nothing Then
            cartella = Path.Combine(Path.GetTempPath(), "squarcio-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(cartella)
            Environment.CurrentDirectory = cartella
            cn.Open()
            Esegui(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Squarcio.sql")))
            Esegui("INSERT INTO FORNITORI VALUES (1, 'Rossi'), (2, 'Verdi'); INSERT INTO ARTICOLI VALUES (1, 'Mele', 10), (2, 'Pere', 4); INSERT INTO CLIENTI VALUES (1, 'Bianchi'), (2, 'Neri')")
        End If
        F1 = Global.WindowsApplication1.My.MyProject.Forms.Form1
        F1.Iva_Text.Text = "22"
        F1.Show()
        g = F1.DGVMod1
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, AddressOf Rispondi
        timer.Start()
        Try
            corpo()
            Return Nothing
        Catch ex As Exception
            Return ExceptionDispatchInfo.Capture(ex)
        Finally
            timer.Dispose()
            F1.Dispose()
        End Try
    End Function

    ' Mono's message box is a form that keeps its text in msgbox_text.
    Private Sub Rispondi(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms
            Dim testo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If testo IsNot Nothing AndAlso f.Visible Then
                Messaggi.Add(testo.GetValue(f))
                f.Controls.OfType(Of Button)().First(Function(b) b.Text = Risposta).PerformClick()
                Return
            End If
        Next
    End Sub

    Protected Shared Function Esegui(ByVal sql As String, ByVal ParamArray valori() As Object) As Object
        Dim cmd As New OleDbCommand(sql, cn)
        For Each v In valori
            cmd.Parameters.AddWithValue("", v)
        Next
        Return cmd.ExecuteScalar()
    End Function

    Private Sub Tasto(ByVal metodo As String, ByVal arg As Object)
        GetType(DGVMod).GetMethod(metodo, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {arg})
    End Sub

    ' Types testo into the current cell (none when empty), then presses Enter.
    Protected Sub Digita(ByVal ParamArray testi() As String)
        For Each testo In testi
            If testo <> "" Then
                g.BeginEdit(True)
                g.EditingControl.Text = testo
                Tasto("ProcessDialogKey", Keys.Enter)
            Else
                Tasto("ProcessDataGridViewKey", New KeyEventArgs(Keys.Enter))
            End If
            Application.DoEvents()
        Next
    End Sub

    Protected Sub F4()
        Tasto("ProcessDataGridViewKey", New KeyEventArgs(Keys.F4))
        Tasto("OnKeyUp", New KeyEventArgs(Keys.F4))
    End Sub

    ' A row already in VENDITE, shown in the first row of the grid with its ID_VEN.
    Protected Function Salvata() As Integer
        Esegui("INSERT INTO VENDITE (ID_FOR, FORNITORE, ID_AR, ARTICOLO, COLLI, ALIQUOTA) VALUES (1, 'Rossi', 1, 'Mele', 3, 22)")
        Dim id As Integer = Esegui("SELECT @@IDENTITY")
        g(11, 0).Value = id
        g(12, 0).Value = 22
        Return id
    End Function

    Protected Function Vendita(ByVal colonna As String, ByVal id As Integer) As Object
        Dim cmd As New OleDbCommand("SELECT " & colonna & " FROM VENDITE WHERE ID_VEN = ?", cn)
        cmd.Parameters.AddWithValue("ID_VEN", id)
        Dim lettore = cmd.ExecuteReader()
        lettore.Read()
        Vendita = lettore(colonna)
        lettore.Close()
    End Function
End Class
