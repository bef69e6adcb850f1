Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Importing a spreadsheet, the QOH batch, creating items, cost and price, and the export, on a
''' spreadsheet the test writes into the Import folder through the Excel stand-in.
''' </summary>
Module ImportTests
    ''' <summary>
    ''' Writes a six-column sheet (Item, Scancode, OHQ, ItemNum, NC, LP) as Import\ImportTest.xlsx
    ''' through Excel interop, then opens a fresh main form and imports that file. Column B gets the
    ''' text format before any value is written, so scancodes keep their leading zeros.
    ''' </summary>
    Private Function ImportForm() As frmSLmain
        Dim app As New Excel.Application
        Dim wb As Excel.Workbook = app.Workbooks.Add()
        wb.ActiveSheet.Range("B:B").NumberFormat = "@"
        ' The rows are built to match an item by number, scancode, name and part number (CJ-DARK,
        ' in the scancode column). Two unknown items follow: one with a negative quantity, and one
        ' with a zero cost.
        Dim aryRows()() As Object = {
            New Object() {"Item", "Scancode", "OHQ", "ItemNum", "NC", "LP"},
            New Object() {"Cola", "012345100011", 5, 10001, 8.4, 11.49},
            New Object() {"Lemon", "012345100035", 3, Nothing, 8.4, 10.99},
            New Object() {"Bubbly Water 2L", "099999999999", 7, Nothing, 1.05, 1.69},
            New Object() {"Dark", "CJ-DARK", -2, Nothing, 28.8, 37.44},
            New Object() {"Choco Joy Mint Bar", "023456100099", -4, Nothing, 8.1, 10.5},
            New Object() {"Choco Joy Caramel Bar", "023456100098", 6, Nothing, 0, 10.75}}
        For intRow As Integer = 0 To aryRows.Length - 1
            For intCol As Integer = 0 To 5
                ' Chr(65 + intCol) gives letters A to F, and Excel rows start at 1; for example,
                ' intRow 0 and intCol 2 write cell "C1".
                wb.ActiveSheet.Range(Chr(65 + intCol) & (intRow + 1)).Value = aryRows(intRow)(intCol)
            Next
        Next
        wb.SaveAs(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Import", "ImportTest.xlsx"))
        Dim frm As frmSLmain = NewMainForm()
        ' Selecting the file name as the combo's item is what tells Import which workbook to open.
        frm.cboExcelFiles.SelectedItem = "ImportTest.xlsx"
        Click(frm.btnImport)
        Return frm
    End Function

    ''' <summary>
    ''' The sheet of the workbook the form's clsSLExcel has open (the WithEvents field mapp is _mapp).
    ''' </summary>
    Private Function Sheet(ByVal frm As frmSLmain) As Excel.Worksheet
        ' Both fields are private, so they are read by reflection. In VB, the field behind a
        ' WithEvents variable named mapp is _mapp.
        Dim objExcel As Object = GetType(frmSLmain).GetField("mclsExcel", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
        Dim app As Excel.Application = GetType(clsSLExcel).GetField("_mapp", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objExcel)
        Return app.ActiveWorkbook.ActiveSheet
    End Function

    Private Function Cell(ByVal frm As frmSLmain, ByVal strCell As String) As String
        ' An empty cell gives Nothing, which & joins as an empty string, so the checks below
        ' expect "" for empty cells.
        Return CStr(Sheet(frm).Range(strCell).Value)
    End Function

    ''' <summary>
    ''' Runs a step under Swedish regional settings, whose decimal separator is a comma.
    ''' </summary>
    Private Function CommaDecimal(ByVal fnStep As Func(Of Boolean)) As Boolean
        ' Saves the current culture so that Finally can restore it even when the step throws.
        Dim objCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("sv-SE")
        Try
            Return fnStep()
        Finally
            Thread.CurrentThread.CurrentCulture = objCulture
        End Try
    End Function

    Public Sub TestImportMatchesRowsAndWritesTheSheet()
        Dim frm As frmSLmain = ImportForm()
        Check(frm.cboExcelFiles.Items.Contains("ImportTest.xlsx"), "the Import folder's spreadsheet listed")
        ' Only matched rows reach dgImport, and the -2 quantity is kept as it is there.
        Check(Column(frm.dgImport, "ItemOID") = "1001,1002,1004,1007" AndAlso Column(frm.dgImport, "QOH") = "5,3,7,-2", "matched rows in dgImport with their quantities")
        Check(Column(frm.dgImport, "Message") = "Found: by Item Num,Found: by Scancode,Found: by Item Name,Found: by MnfrPartNum", "each row matched its own way")
        ' Only row 1 is flagged: its sheet price, 11.49, differs from the stored one.
        Check(Column(frm.dgImport, "Update") = "True,False,False,False", "Update set where cost or price differs")
        Check(Column(frm.dgNewItems, "Item") = "Choco Joy Mint Bar,Choco Joy Caramel Bar" AndAlso Column(frm.dgNewItems, "QOH") = "0,6", "unknown rows in dgNewItems, negatives as 0")
        ' The result headers start at G, right after the last header in F, and J1 must be empty
        ' again after the run.
        Check(Cell(frm, "G1") & Cell(frm, "H1") & Cell(frm, "I1") & "|" & Cell(frm, "J1") = "ItemOIDItemNumLog|", "result headers written after the last header, progress cell cleared")
        ' G6 is an unmatched row, so its ItemOID cell stays empty.
        Check(Cell(frm, "G2") & "," & Cell(frm, "H3") & "," & Cell(frm, "I4") & "," & Cell(frm, "G6") = "1001,10002,Found: by Item Name,", "ItemOID, ItemNum and Log written for matched rows only")
        ' Load again on the sheet, now holding the results, a row whose item number is text and a
        ' row with no scancode: the results stay in their columns and only the new rows are matched.
        For Each objCell In {"A8:Fizzy Orange 2L", "B8:012345100099", "C8:2", "D8:n/a", "A9:Sour Drops", "C9:4"}
            Sheet(frm).Range(objCell.Split(":")(0)).Value = objCell.Split(":")(1)
        Next
        Click(frm.btnImport)
        ' Rows 6 and 7 are still unmatched, so they come back in dgNewItems ahead of the new row
        ' 9.
        Check(Column(frm.dgImport, "ItemOID") = "1003" AndAlso Column(frm.dgNewItems, "Item") = "Choco Joy Mint Bar,Choco Joy Caramel Bar,Sour Drops", "the rows below a text item number or a missing scancode read")
        Check(Cell(frm, "G1") & Cell(frm, "I1") & "|" & Cell(frm, "J1") & "|" & Cell(frm, "G2") & "," & Cell(frm, "G8") = "ItemOIDLog||1001,1003", "results written in the same columns again")
        ' A file that does not open fails the import with its error.
        frm.cboExcelFiles.Text = "Missing.xlsx"
        Check(Not frm.Import() AndAlso gcolMessages.Last.Contains("Missing.xlsx"), "a file that does not open fails the import")
    End Sub

    Public Sub TestCreateQOHBatch()
        Dim frm As frmSLmain = ImportForm()
        Click(frm.btnCreateQOHBatch)
        ' The query returns one row per batch, with the count of its class-39 Object rows and its
        ' lines as LineNum:ItemOID:Unit1Qty/Unit2Qty, where a null quantity shows as empty.
        Dim dt As DataTable = Query("select B.ObjID, B.BatchID, B.BatchDesc, (select count(*) from seltavo.Object O where O.ClsID = 39 and O.ObjID = B.ObjID) as Objs, " &
            "(select group_concat(D.LineNum || ':' || D.ItemOID || ':' || coalesce(D.Unit1Qty, '') || '/' || coalesce(D.Unit2Qty, ''), ',') from seltavo.InvBatchDetail D where D.BatchOID = B.ObjID) as Lines from seltavo.InvBatch B")
        Check(dt.Rows.Count = 1 AndAlso dt.Rows(0)("BatchID") = dt.Rows(0)("ObjID") AndAlso dt.Rows(0)("Objs") = 1 AndAlso dt.Rows(0)("BatchDesc").StartsWith("MELRIVEX QOH Import"), "one batch with its Object row")
        ' Item 1004's quantity goes in Unit1 and the others' in Unit2, and -2 is stored as 0.
        Check(dt.Rows(0)("Lines") = "1:1001:/5,2:1002:/3,3:1004:7/,4:1007:/0", "a line per dgImport row in the item's sell unit, negatives as 0")
        gcolMessages.Clear()
        Unreachable(Sub() Click(frm.btnCreateQOHBatch))
        Check(gcolMessages.Count = 1 AndAlso Query("select count(*) from seltavo.InvBatch").Rows(0)(0) = 1, "an unreachable server: the error shown, no batch")
    End Sub

    Public Sub TestCreateItems()
        Dim frm As frmSLmain = ImportForm()
        ' Index -1 leaves no class picked, which Create Item refuses.
        frm.cboClass.SelectedIndex = -1
        Click(frm.btnCreateItem)
        Check(gcolMessages.Any(Function(m) m.Contains("Select default class for the item.")), "no class picked is refused")
        ' Pumping lets the category change fill cboClass before class 203 is picked.
        frm.cboCategory.SelectedValue = 102
        Pump()
        frm.cboClass.SelectedValue = 203
        ' Row 1 is Choco Joy Caramel Bar; its sheet cost is 0, so the check expects the cost taken
        ' from its 10.75 price.
        CellClick(frm.dgNewItems, 1)
        Click(frm.btnCreateItem)
        Check(Column(frm.dgNewItems, "LineMessage") = ",added item & scancode", "Create Item on the clicked row")
        Check(Not frm.btnCreateItem.Enabled, "Create Item off until another row is clicked")
        Dim dt As DataTable = Query("select I.objid, I.NetCost, I.ListPrice, S.Scancode from seltavo.Item I join seltavo.Scancode S on S.ItemOID = I.objid where I.Name = 'Choco Joy Caramel Bar' and I.ClassOID = 203 and I.CategoryOID = 102")
        Check(dt.Rows.Count = 1 AndAlso dt.Rows(0)("NetCost") = 10.75D AndAlso dt.Rows(0)("Scancode") = "023456100098", "the item with its scancode in the picked class, cost from the price")
        Click(frm.btnCreateItems)
        Check(Column(frm.dgNewItems, "LineMessage") = "added item & scancode,added item & scancode", "Create Items for every row")
        ' The one item from Create Item plus one for each of the two rows of Create Items make
        ' three.
        Check(Query("select count(*) from seltavo.Item where ClassOID = 203 and Name like 'Choco Joy %' and objid > 1012").Rows(0)(0) = 3, "three items stored in the class")
        ' Calls CreateNewItem directly under sv-SE, so 8.1 and 10.5 must be stored with their
        ' decimals intact despite the comma separator.
        Check(CommaDecimal(Function() New clsSLInventory().CreateNewItem(203, 999, "Choco Joy Toffee Bar", "023456100097", 8.1, 10.5)), "an item created under comma-decimal settings")
        dt = Query("select NetCost, ListPrice from seltavo.Item where Name = 'Choco Joy Toffee Bar'")
        Check(dt.Rows.Count = 1 AndAlso dt.Rows(0)("NetCost") = 8.1D AndAlso dt.Rows(0)("ListPrice") = 10.5D, "its cost and price with their decimals")
    End Sub

    Public Sub TestUpdateCostAndPrice()
        Dim frm As frmSLmain = ImportForm()
        ' Ticks Update on row 2 (item 1004), which the import left unflagged, so that row is
        ' updated too.
        frm.dgImport.Rows(2).Cells("Update").Value = True
        Click(frm.btnUpdateNCLP)
        Check(Column(frm.dgImport, "Message") = "Updated,Found: by Scancode,Updated,Found: by MnfrPartNum", "Message says Updated on the set rows")
        Dim dt As DataTable = Query("select objid, NetCost, ListPrice from seltavo.Item where objid in (1001, 1004) order by objid")
        Check(dt.Rows(0)("ListPrice") = 11.49D AndAlso dt.Rows(1)("NetCost") = 1.05D AndAlso dt.Rows(1)("ListPrice") = 1.69D, "cost and price stored")
        ' The same under comma-decimal settings: the sheet's prices are read and stored with their
        ' decimals.
        CloseForms()
        ' The whole import runs under sv-SE, so the sheet is read with a comma decimal separator.
        ' Item 1004 is zeroed first so the stored values can only come from this run; the lambda
        ' returns True only to fit Func(Of Boolean).
        CommaDecimal(Function()
                         frm = ImportForm()
                         Query("update seltavo.Item set NetCost = 0, ListPrice = 0 where objid = 1004")
                         frm.dgImport.Rows(2).Cells("Update").Value = True
                         Click(frm.btnUpdateNCLP)
                         Return True
                     End Function)
        dt = Query("select NetCost, ListPrice from seltavo.Item where objid = 1004")
        Check(dt.Rows(0)("NetCost") = 1.05D AndAlso dt.Rows(0)("ListPrice") = 1.69D, "cost and price stored with their decimals under comma-decimal settings")
    End Sub

    Public Sub TestExportAfterImport()
        Dim frm As frmSLmain = ImportForm()
        Dim strFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Reports", "DOQuickReport.xls")
        ' Deleting the file first means File.Exists afterward proves this export wrote it.
        File.Delete(strFile)
        Check(frm.Export() AndAlso File.Exists(strFile), "DOQuickReport.xls created in Reports")
        Check(gcolMessages.Count = 0, "no error shown")
        ' After Export, the form's clsSLExcel has the report as its active sheet, so Cell reads
        ' the report rather than the import.
        Check(Cell(frm, "A1") = "SupplyLogic - Quick Report" AndAlso Cell(frm, "A4") = "CatOID" AndAlso Cell(frm, "N4") = "Message", "title and header row")
        Check(Cell(frm, "E5") & "," & Cell(frm, "G8") = "1001,Choco Joy Dark Bar", "one row per grid row")
        ' Rows 5 to 8 hold the four dgImport rows, and row 9 has the totals; J9 is 5 + 3 + 7 − 2 =
        ' 13, with the negative quantity counted.
        Check(Cell(frm, "C9") = "Total" AndAlso Cell(frm, "F9") = "40014" AndAlso Cell(frm, "J9") = "13", "the totals row sums the rows above")
    End Sub
End Module
