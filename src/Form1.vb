' A form loads joined batch rows from an Access database into a FlexGrid and turns the shed ID
' column into a drop-down of shed names. On load, DGGLLoad fills the grid and gives column 3 a
' style whose map holds every shed. It then calls DGGShedList, which builds one cached style per
' supplier ID holding only the sheds that supplier has stock in. When a shed cell starts editing,
' BeforeEdit puts that supplier's style on the cell so the list is narrowed, and LeaveCell removes
' it again. The supplierStyles dictionary is filled once per supplier and is not cleared anywhere
' in this class.
Imports C1.Win.C1FlexGrid
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections.Specialized

Public Class Form1

    Dim oledbAdapter As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' The provider depends on process bitness because the Jet 4.0 provider exists only for 32-bit
    ''' processes, so 64-bit runs use ACE 12.0.
    ''' </summary>
    Dim connectionString As String = GetConnectionString()
    Dim SqlStr As String = ""
    Private OledbDataSet As DataSet
    Private OledbDataSet1 As DataSet
    Dim ClickWS As Integer = 0
    Dim ClickRowS As Integer = 0
    ''' <summary>
    ''' Keys are the Lieferant_ID text and entries outlive reloads, so each supplier's shed list is
    ''' queried from the database only the first time that ID appears.
    ''' </summary>
    Dim supplierStyles As New Dictionary(Of String, CellStyle)()

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DGGLLoad()
    End Sub
    Public Function GetConnectionString() As String
        Return String.Format("Provider={0};Data Source=C:\Temp\C1Combobox.mdb;", IIf(Environment.Is64BitProcess,
                                        "Microsoft.Ace.OLEDB.12.0",
                                        "Microsoft.Jet.OLEDB.4.0"))
    End Function
    Sub DGGLLoad()
        Try
            Cursor.Current = Cursors.WaitCursor
            DGGL.DataSource = Nothing
            ' Starting at 1 keeps the fixed header row 0.
            DGGL.Rows.RemoveRange(1, DGGL.Rows.Count - 1)

            SqlStr = "SELECT " &
                     "GattierungK.GattierungK_ID, " &
                     "GattierungP.GattierungP_ID, " &
                     "HGShed.HGShed_ID, " &
                     "GattierungP.Lieferant_ID, " &
                     "GattierungP.LieferantNr, " &
                     "GattierungP.Lieferant, " &
                     "Verpackung.Verpackung_ID, " &
                     "Verpackung.Verpackung, " &
                     "GattierungP.Stk_Menge_kg, " &
                     "GattierungP.EntnahmeGewichte " &
                     "FROM ((GattierungK " &
                     "LEFT JOIN GattierungP ON GattierungK.GattierungK_ID = GattierungP.GattierungK_ID) " &
                     "LEFT JOIN HGShed ON GattierungP.HGShed_ID = HGShed.HGShed_ID) " &
                     "LEFT JOIN Verpackung ON GattierungP.Verpackung_ID = Verpackung.Verpackung_ID " &
                     "ORDER BY GattierungP.GattierungP_ID"

            Dim adapter As New OleDbDataAdapter(SqlStr, connectionString)
            OledbDataSet = New DataSet()
            adapter.Fill(OledbDataSet, "DGGLList")
            Dim dt As DataTable = OledbDataSet.Tables("DGGLList")

            DGGL.DataSource = dt

            ' The style is looked up by name and reused across reloads, but its DataMap is rebuilt
            ' each time so shed changes in the database show up.
            If Not DGGL.Styles.Contains("ShedColumnStyle") Then
                Dim shedStyle As CellStyle = DGGL.Styles.Add("ShedColumnStyle")
                shedStyle.DataMap = GetUniversalShedMap()
            Else
                DGGL.Styles("ShedColumnStyle").DataMap = GetUniversalShedMap()
            End If

            With DGGL
                ' Column 0 is the fixed column, so the ten selected fields fill columns 1 to 10 in
                ' SELECT order: 3 is HGShed_ID, 4 is Lieferant_ID and 6 is Lieferant. Zero width
                ' hides ID columns while their values stay readable, as BeforeEdit does with
                ' column 4.
                .Cols(1).Width = 0
                .Cols(2).Width = 0
                .Cols(3).Caption = "Shed-Nr."
                .Cols(3).Width = 150
                ' The column-wide map shows HGShedTxT in place of the stored HGShed_ID for every
                ' row, whichever supplier it belongs to.
                .Cols(3).Style = DGGL.Styles("ShedColumnStyle")

                .Cols(4).Width = 0
                .Cols(5).Width = 0
                .Cols(6).Caption = "Supplier"
                .Cols(6).Width = 230
                .Cols(7).Width = 0

                .Cols(8).Caption = "Verpackung"
                .Cols(8).Width = 150

                .Cols(9).Caption = "Anzahl"
                .Cols(9).Width = 100
                ' With this pattern 1234 displays as 1,234 in a culture using commas, and 0
                ' displays as an empty cell.
                .Cols(9).Format = "#,###"
                .Cols(9).TextAlignFixed = TextAlignEnum.CenterCenter
                .Cols(9).TextAlign = TextAlignEnum.CenterCenter

                .Cols(10).Caption = "Zähler"
                .Cols(10).Width = 100
                .Cols(10).TextAlignFixed = TextAlignEnum.CenterCenter
                .Cols(10).TextAlign = TextAlignEnum.CenterCenter
            End With

            ' Must run after DataSource is set, because DGGShedList reads its table back from
            ' DGGL.DataSource.
            DGGShedList()
            Cursor.Current = Cursors.Default

        Catch ex As Exception
            MsgBox("Error 'DGGLLoad' : " & vbCrLf & ex.ToString, vbCritical)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub
    Sub DGGShedList()
        Try
            Dim dt As DataTable = CType(DGGL.DataSource, DataTable)
            If dt Is Nothing Then Exit Sub

            Dim suppliers = dt.AsEnumerable() _
            .Select(Function(r) r("Lieferant_ID").ToString()) _
            .Distinct()
            For Each supplierID As String In suppliers
                ' Skipping cached suppliers also avoids adding a second style with the same name
                ' to DGGL.Styles on a reload.
                If Not supplierStyles.ContainsKey(supplierID) Then
                    Dim filteredSheds As DataTable = GetFilteredShedListFromDB(supplierID)
                    Dim shedMap As New ListDictionary()
                    For Each row As DataRow In filteredSheds.Rows
                        ' Any exception here or in the loop is caught at the end of the method, so
                        ' suppliers after the failing one get no style and BeforeEdit leaves their
                        ' cells on the full map.
                        shedMap.Add(row("HGShed_ID"), row("HGShedTxT").ToString())
                    Next
                    ' Dynamically create a style for this supplier
                    Dim dynamicStyleName As String = "Style_Supplier_" & supplierID
                    Dim newStyle As CellStyle = DGGL.Styles.Add(dynamicStyleName)
                    newStyle.DataMap = shedMap
                    supplierStyles.Add(supplierID, newStyle)
                End If
            Next
        Catch ex As Exception
            Debug.WriteLine("Error in DGGShedList: " & ex.Message)
        End Try
    End Sub
    Public Function GetFilteredShedListFromDB(supplierID As String) As DataTable
        Dim filteredShedsTable As New DataTable()

        ' Only sheds with HGBestand rows for the supplier are returned. The single ? is filled
        ' positionally, since OleDb ignores parameter names.
        Dim sqlQuery As String = "SELECT DISTINCT HGShed.HGShed_ID, " &
                                                 "HGShed.HGShedTxT " &
                                                 "FROM HGBestand " &
                                                 "LEFT JOIN HGShed ON HGShed.HGShed_ID = HGBestand.HGShed_ID " &
                                                 "WHERE HGBestand.Lieferant_ID = ? " &
                                                 "ORDER BY HGShed.HGShedTxT"
        Try
            Using connection As New OleDbConnection(connectionString)
                Using command As New OleDbCommand(sqlQuery, connection)
                    ' Use the supplierID as a parameter
                    command.Parameters.AddWithValue("?", supplierID)

                    Dim adapter As New OleDb.OleDbDataAdapter(command)
                    adapter.Fill(filteredShedsTable)
                End Using
            End Using
        Catch ex As Exception
            ' On failure the returned table is empty, so the supplier gets an empty map. Because
            ' DGGShedList caches that style, the query is not retried until the form is recreated.
            MsgBox("Error fetching filtered sheds: " & ex.Message)
        End Try
        Return filteredShedsTable
    End Function
    Public Function GetUniversalShedMap() As ListDictionary
        Dim universalMap As New ListDictionary()
        Dim shedTable As New DataTable()

        Dim sqlQuery As String = "SELECT HGShed_ID, HGShedTxT FROM HGShed ORDER BY HGShedTxT"

        Try
            Using connection As New OleDbConnection(connectionString)
                Using command As New OleDbCommand(sqlQuery, connection)
                    Dim adapter As New OleDb.OleDbDataAdapter(command)
                    adapter.Fill(shedTable)
                End Using
            End Using

            For Each row As DataRow In shedTable.Rows
                universalMap.Add(row("HGShed_ID"), row("HGShedTxT").ToString())
            Next
        Catch ex As Exception
            ' After a failure, the map is returned holding whatever rows were added before the
            ' error.
            MsgBox("Error creating universal map: " & ex.Message)
        End Try
        Return universalMap
    End Function
    Private Sub DGGL_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles DGGL.BeforeEdit
        ' Only the shed column gets a per-supplier list.
        If e.Col = 3 Then
            ' Column 4 holds Lieferant_ID, and its text must match the keys built with ToString in
            ' DGGShedList.
            Dim supplierID As String = DGGL(e.Row, 4).ToString

            If supplierStyles.ContainsKey(supplierID) Then
                ' A cell style overrides the column style for this one cell, so the editor's
                ' drop-down lists only the sheds this supplier holds stock in. Suppliers without a
                ' cached style keep the full list.
                DGGL.SetCellStyle(e.Row, e.Col, supplierStyles(supplierID))
            End If
        End If
    End Sub
    Private Sub DGGL_LeaveCell(sender As Object, e As EventArgs) Handles DGGL.LeaveCell
        If DGGL.Col = 3 Then
            Try
                ' Setting the cell style to Nothing returns the cell to the column style. Its full
                ' map then shows names again, including for shed IDs that are missing from the
                ' supplier's narrowed list.
                DGGL.SetCellStyle(DGGL.Row, DGGL.Col, CType(Nothing, CellStyle))
            Catch ex As Exception
                ' do nothing
            End Try
        End If
    End Sub
End Class
