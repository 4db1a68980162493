Public Class Form1Tests
    ' Points the OLE DB stand-in at a new folder; with rows given, makes its database from src/C1Combobox.sql.
    Private Shared Function NewForm(Optional rows As String = Nothing) As Form1
        ' A random folder under the temp path gives each test its own database, so no test sees
        ' rows another test wrote.
        Dim drive As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Environment.SetEnvironmentVariable("DRIVE_C", drive)
        If rows IsNot Nothing Then
            Directory.CreateDirectory(Path.Combine(drive, "Temp"))
            Using connection As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(drive, "Temp", "C1Combobox.mdb"))
                connection.Open()
                Using command As New Mono.Data.Sqlite.SqliteCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "C1Combobox.sql")) & rows, connection)
                    command.ExecuteNonQuery()
                End Using
            End Using
        End If
        Dim form As New Form1()
        form.Show()
        Return form
    End Function

    ''' <summary>
    ''' HGBestand pairs shed 2 and shed 3 with 10, and shed 1 with 20, while 30 appears in none of
    ''' its rows; the tests on offered sheds rest on this.
    ''' </summary>
    Private Const Sheds As String = "INSERT INTO HGShed VALUES (1, 'Nord'), (2, 'Süd'), (3, 'West');
        INSERT INTO HGBestand VALUES (1, 2, 10), (2, 3, 10), (3, 1, 20);
        INSERT INTO GattierungK VALUES (1), (2);
        INSERT INTO GattierungP VALUES (7, 1, 3, 10, 'L10', 'Lieferant 10', NULL, 1500, 'x'), (5, 1, 1, 20, 'L20', 'Lieferant 20', NULL, 20, 'y'),
            (9, 1, NULL, 30, 'L30', 'Lieferant 30', NULL, 5, 'z');"

    ' The DataGridView cell behind the grid's row and column.
    Private Shared Function Cell(form As Form1, row As Integer, col As Integer) As DataGridViewCell
        Return DirectCast(form.DGGL, DataGridView).Rows(row - 1).Cells(col - 1)
    End Function

    ' Starts editing the Shed-Nr. cell of a row and gives the sheds offered.
    Private Shared Function Offered(form As Form1, row As Integer) As ComboBox
        form.DGGL.CurrentCell = Cell(form, row, 3)
        ' BeginEdit goes through the stub's override, so any BeforeEdit handler runs before the
        ' editing control is set up.
        Assert.True(form.DGGL.BeginEdit(True))
        ' The editor is a combo box only when MapCell finds a DataMap for the cell; its Items then
        ' list the map's values in order.
        Return form.DGGL.EditingControl
    End Function

    <Fact>
    Public Sub LoadShowsPositionsWithShedNames()
        Using form As Form1 = NewForm(Sheds)
            Dim grid = form.DGGL
            ' Grid rows 2 to 4 are DataGridView rows 1 to 3. The values are Long because SQLite
            ' integers come back as Int64.
            Assert.Equal({5L, 7L, 9L}, Enumerable.Range(2, 3).Select(Function(r) grid(r, 2)))
            Assert.Equal({"Shed-Nr.", "Supplier", "Verpackung", "Anzahl", "Zähler"},
                         grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).Select(Function(c) c.HeaderText))
            ' The cell holds the shed id 3, and OnCellFormatting shows it through the DataMap as
            ' West.
            Assert.Equal(3L, grid(3, 3))
            Assert.Equal("West", Cell(form, 3, 3).FormattedValue)
            ' The expectation is formatted with the current culture, just as the cell is, so the
            ' group separator in the expected text matches whatever culture runs the test.
            Assert.Equal(1500.ToString("#,###"), Cell(form, 3, 9).FormattedValue)
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingAShedOffersOnlyTheSuppliersSheds()
        Using form As Form1 = NewForm(Sheds)
            Dim box = Offered(form, 3)
            Assert.Equal({"Süd", "West"}, box.Items.Cast(Of String))
            box.SelectedItem = "Süd"
            Assert.True(form.DGGL.EndEdit())
            form.DGGL.CurrentCell = Cell(form, 2, 3)
            ' Grid row 3 is DataGridView row 2, so with the table unsorted this is the same
            ' DataTable row that was just edited.
            Assert.Equal(2L, CType(form.DGGL.DataSource, DataTable).Rows(2)("HGShed_ID"))
            Assert.Equal("Süd", Cell(form, 3, 3).FormattedValue)
            ' Row 2's record appears only with shed 1 in HGBestand, so Nord is the only shed
            ' offered.
            Assert.Equal({"Nord"}, Offered(form, 2).Items.Cast(Of String))
        End Using
    End Sub

    <Fact>
    Public Sub SupplierWithoutStockIsOfferedNoShed()
        Using form As Form1 = NewForm(Sheds)
            Assert.Empty(Offered(form, 4).Items)
        End Using
    End Sub

    <Fact>
    Public Sub MissingDatabaseIsReported()
        Dim message As String = Nothing
        ' The load error shows a modal dialog that blocks NewForm. The timer's ticks still run
        ' inside that dialog's message loop, so the handler can close it and let the test go on.
        Using timer As New Timer With {.Interval = 200, .Enabled = True}
            AddHandler timer.Tick, Sub()
                                       For Each dialog As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) TypeOf f IsNot Form1).ToList()
                                           ' The dialog's text is read by reflection from the
                                           ' non-public field msgbox_text, so this step depends on
                                           ' the Windows Forms implementation in use.
                                           message = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog)
                                           dialog.Close()
                                       Next
                                   End Sub
            Using form As Form1 = NewForm()
                Assert.StartsWith("Error 'DGGLLoad'", message)
                Assert.True(form.Visible)
                ' A count of 1 means only the fixed header row is present; no data row was loaded.
                Assert.Equal(1, form.DGGL.Rows.Count)
            End Using
        End Using
    End Sub
End Class
