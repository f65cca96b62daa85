Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test builds a Form1 through Griglia.Prova, and the database made on the first run is shared
''' by later tests, so asserts look only at rows the test itself adds or at its own ID_VEN.
''' </summary>
Public Class DGVModTests
    Inherits Griglia

    ''' <summary>
    ''' Gives the column index that Enter leaves the cursor on, so each test can follow the path
    ''' Enter takes across the grid.
    ''' </summary>
    Private Function Colonna() As Integer
        Return g.CurrentCell.ColumnIndex
    End Function

    <Fact>
    Public Sub Invio_SaltaLeColonneCompilateEAggiungeUnaRiga()
        Prova(
            Sub()
                Dim percorso As New List(Of Integer)
                ' One value per stop, starting at column 0: "" moves on to 1, supplier 1 skips
                ' name column 2 to reach 3, article 1 skips 4 to reach 5, then 6 and 7, price 4
                ' skips subtotal column 8 to reach 9, and customer 1 opens row 1 at column 1.
                For Each testo In {"", "1", "1", "3", "2.5", "4", "1"}
                    Digita(testo)
                    percorso.Add(Colonna())
                Next
                Assert.Equal({1, 3, 5, 6, 7, 9, 1}, percorso)
                Assert.Equal(1, g.CurrentCell.RowIndex)
                Assert.Equal(2, g.Rows.Count)
                ' Enter on column 9 of a row that is not the last adds none.
                g.CurrentCell = g(9, 0)
                ' An empty Enter from row 0, column 9 still jumps to row 1, column 1.
                Digita("")
                Assert.Equal(1, g.CurrentCell.RowIndex)
                Assert.Equal(1, Colonna())
                Assert.Equal(2, g.Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub Fornitore_NotoRiempieIlNomeIgnotoAvvisa()
        Prova(
            Sub()
                g.CurrentCell = g(1, 0)
                Digita("1")
                ' Supplier 1 is seeded as Rossi by Griglia.
                Assert.Equal("Rossi", g(2, 0).Value)
                g.CurrentCell = g(1, 0)
                Digita("99")
                Assert.Equal({"CVCB"}, Messaggi)
                ' After the unknown code, the cursor lands on name column 2 instead of skipping
                ' it.
                Assert.Equal(2, Colonna())
            End Sub)
    End Sub

    <Fact>
    Public Sub Fornitore_SuRigaSalvataAggiornaVendite()
        Prova(
            Sub()
                ' A saved row has its ID_VEN in column 11, so edits to it change VENDITE rather
                ' than insert; integer columns come back from SQLite as Long, hence 2L.
                Dim id = Salvata()
                g.CurrentCell = g(1, 0)
                Digita("2")
                Assert.Equal("Verdi", g(2, 0).Value)
                Assert.Equal(2L, Vendita("ID_FOR", id))
                Assert.Equal("Verdi", Vendita("FORNITORE", id))
            End Sub)
    End Sub

    <Fact>
    Public Sub Articolo_NotoRiempieNomeEAliquotaIgnotoAvvisa()
        Prova(
            Sub()
                g.CurrentCell = g(3, 0)
                Digita("1")
                Assert.Equal("Mele", g(4, 0).Value)
                ' Article 1 brings its seeded rate of 10 into column 12.
                Assert.Equal(10.0, g(12, 0).Value)
                g.CurrentCell = g(3, 0)
                Digita("99")
                Assert.Equal({"CVCB"}, Messaggi)
            End Sub)
    End Sub

    <Fact>
    Public Sub Articolo_SuRigaSalvataAggiornaVenditeETieneLAliquota()
        Prova(
            Sub()
                Dim id = Salvata()
                g.CurrentCell = g(3, 0)
                Digita("2")
                Assert.Equal("Pere", g(4, 0).Value)
                ' The saved row keeps the 22 that Salvata put in column 12, not article 2's rate
                ' of 4.
                Assert.Equal(22, g(12, 0).Value)
                Assert.Equal(2L, Vendita("ID_AR", id))
                Assert.Equal("Pere", Vendita("ARTICOLO", id))
            End Sub)
    End Sub

    <Fact>
    Public Sub Colli_SuRigaSalvataAggiornaVendite()
        Prova(
            Sub()
                Dim id = Salvata()
                g.CurrentCell = g(5, 0)
                Digita("7")
                Assert.Equal(7L, Vendita("COLLI", id))
            End Sub)
    End Sub

    <Fact>
    Public Sub Subtotale_PesoPerPrezzoPiuIvaDelForm()
        Prova(
            Sub()
                g(12, 0).Value = 10.0
                ' Worked case: weight 2.5 times price 4 gives 10, and the form's 22% brings it to
                ' 12.2. A nonzero rate in column 12 becomes the form's 22 once the weight is
                ' entered.
                g.CurrentCell = g(6, 0)
                Digita("2.5")
                Assert.Equal(22.0, g(12, 0).Value)
                g(12, 0).Value = 10.0
                Digita("4")
                Assert.Equal(22.0, g(12, 0).Value)
                Assert.Equal(12.2, CDbl(g(8, 0).Value), 9)
                ' A zero rate stays zero.
                g(12, 0).Value = 0
                g.CurrentCell = g(6, 0)
                Digita("2.5")
                ' The price of 4 is still in column 7, so 2.5 × 4 = 10 with no VAT added.
                Assert.Equal(10.0, CDbl(g(8, 0).Value), 9)
                ' A decimal comma counts as a point.
                g.CurrentCell = g(6, 0)
                Digita("2,5")
                Assert.Equal(10.0, CDbl(g(8, 0).Value), 9)
            End Sub)
    End Sub

    <Fact>
    Public Sub Subtotale_SuRigaSalvataAggiornaVendite()
        Prova(
            Sub()
                Dim id = Salvata()
                g.CurrentCell = g(6, 0)
                Digita("2.5", "4")
                ' The data reader hands REAL columns back as Double, so these compare directly
                ' with Double literals.
                Assert.Equal(2.5, Vendita("PESO", id))
                Assert.Equal(4.0, Vendita("PREZZO", id))
                Assert.Equal(12.2, CDbl(Vendita("SUBTOTALE", id)), 9)
            End Sub)
    End Sub

    <Fact>
    Public Sub Cliente_RigaNuovaVieneInseritaConIlSuoId()
        Prova(
            Sub()
                ' Typing the customer on column 9 of a new row inserts it, and the new ID_VEN goes
                ' into column 11.
                Digita("", "1", "1", "3", "2.5", "4", "1")
                Dim id As Integer = g(11, 0).Value
                Assert.Equal(CLng(id), Esegui("SELECT MAX(ID_VEN) FROM VENDITE"))
                Assert.Equal("Bianchi", g(10, 0).Value)
                For Each c In {"DATA", "ID_FOR", "FORNITORE", "ID_AR", "ARTICOLO", "COLLI", "PESO", "PREZZO", "SUBTOTALE", "ID_CLI", "CLIENTE", "ALIQUOTA"}
                    ' Compared as strings, since grid cells and SQLite columns hold different
                    ' types.
                    Assert.Equal(CStr(g.Rows(0).Cells(c).Value), CStr(Vendita(c, id)))
                Next
                ' An unknown customer is blanked and the row is still inserted.
                Digita("1", "1", "3", "2.5", "4", "99")
                Assert.Equal({"qui ci scriverò qualcosa"}, Messaggi)
                Assert.Equal("", g(10, 1).Value)
                Assert.Equal("", Vendita("CLIENTE", g(11, 1).Value))
            End Sub)
    End Sub

    <Fact>
    Public Sub Cliente_SuRigaSalvataAggiornaVendite()
        Prova(
            Sub()
                Dim id = Salvata()
                g.CurrentCell = g(9, 0)
                Digita("2")
                Assert.Equal(2L, Vendita("ID_CLI", id))
                Assert.Equal("Neri", Vendita("CLIENTE", id))
                ' The change only updated the row: no new row has an ID at or above it.
                Assert.Equal(1L, Esegui("SELECT COUNT(*) FROM VENDITE WHERE ID_VEN >= ?", id))
            End Sub)
    End Sub

    <Fact>
    Public Sub F4_ChiedeEEliminaSoloConSi()
        Prova(
            Sub()
                ' On a row with no ID_VEN, F4 asks nothing.
                F4()
                Assert.Empty(Messaggi)
                Dim id = Salvata()
                ' Risposta picks the button that the timer clicks in the confirmation box.
                Risposta = "No"
                F4()
                Assert.Equal({"la riga n° 1 verrà eliminata, continuare?"}, Messaggi)
                Assert.False(g.Rows(0).Selected)
                Assert.Equal(1, g.Rows.Count)
                Risposta = "Yes"
                F4()
                Assert.Equal(0, g.Rows.Count)
                Assert.Equal(0L, Esegui("SELECT COUNT(*) FROM VENDITE WHERE ID_VEN = ?", id))
            End Sub)
    End Sub

    <Fact>
    Public Sub Errore_ColliVuotiNonSalvaEScriveLaData()
        Prova(
            Sub()
                ' The fourth value leaves COLLI in column 5 empty, so the last Enter warns instead
                ' of inserting, leaves column 11 unset and still writes today's date into column
                ' 0.
                Digita("", "1", "1", "", "2.5", "4", "1")
                Assert.Equal({"Alcuni campi sono stati lasciati vuoti. Si prega di riempirli"}, Messaggi)
                Assert.Null(g(11, 0).Value)
                Assert.Equal(Date.Today.ToString("dd/MM/yyyy"), g(0, 0).Value)
            End Sub)
    End Sub

End Class
