Imports System.Reflection

''' <summary>
''' Manufacturers and brands, a new brand, assigning items, similar items and the log.
''' </summary>
Module BrandTests
    ''' <summary>
    ''' Builds a fresh main form and picks category 102 in the manufacturer-category combo. It then
    ''' pumps messages so the selection's handlers fill dgMnfrs before any test reads it.
    ''' </summary>
    Private Function CandyForm() As frmSLmain
        Dim frm As frmSLmain = NewMainForm()
        frm.cboMnfrCat.SelectedValue = 102
        Pump()
        Return frm
    End Function

    ''' <summary>
    ''' Types the name and clicks New Brand, then reads the new ID back from seltavo.Brand by name.
    ''' Rows(0) throws if no row was created, so a failed create surfaces as an exception; if the
    ''' name occurs more than once, the first row returned is used.
    ''' </summary>
    Private Function CreateBrand(ByVal frm As frmSLmain, ByVal strName As String) As Long
        frm.txtNewBrand.Text = strName
        Click(frm.btnNewBrand)
        Return Query("select ObjID from seltavo.Brand where Name = @p0", strName).Rows(0)(0)
    End Function

    Public Sub TestManufacturersBrandsAndItems()
        Dim frm As frmSLmain = CandyForm()
        ' The expected names and counts come from the demo data loaded into each fresh database.
        Check(frm.dgMnfrs.Rows.Count = 1 AndAlso frm.dgMnfrs.Rows(0).Cells("Mnfr").Value = "Sweetland Foods", "the Candy category's one manufacturer")
        Check(frm.dgMnfrs.Rows(0).Cells("Brands").Value = 3 AndAlso frm.dgMnfrs.Rows(0).Cells("Items").Value = 5, "its Brands and Items counts")
        Check(frm.cboMnfr.Items.Count = 1, "the class's manufacturer combo bound to the list")
        ' Only the RowEnter handler runs here; the grid's current cell is not moved. Row 0 loads
        ' that manufacturer's brands into dgBrands.
        Raise(frm.dgMnfrs, "RowEnter", New DataGridViewCellEventArgs(0, 0))
        Check(Column(frm.dgBrands, "Brand") = "Chewtown,Choco Joy", "the manufacturer's Candy brands")
        ' The arguments are (column, row), so this enters row 1, Choco Joy, the second brand in
        ' the list checked above.
        Raise(frm.dgBrands, "RowEnter", New DataGridViewCellEventArgs(0, 1))
        Check(Column(frm.dgMnfrItems, "Item") = "Choco Joy Dark Bar,Choco Joy Milk Bar", "the brand's items")
    End Sub

    Public Sub TestNewBrand()
        Dim frm As frmSLmain = CandyForm()
        ' Raising Validated alone runs the length check, with no Save or Click needed.
        frm.txtNewBrand.Text = New String("x"c, 36)
        Raise(frm.txtNewBrand, "Validated", EventArgs.Empty)
        Check(gcolMessages.Any(Function(m) m.Contains("Brand Name: Invalid length")), "the long name refused")
        Dim lngID As Long = CreateBrand(frm, "Sweetie")
        ' The brand comes out under manufacturer 302, the manufacturer of the row CandyForm left
        ' selected (see the log check in TestLogAndClose).
        Check(Query("select * from seltavo.Brand B join seltavo.Object O on O.ObjID = B.ObjID and O.ClsID = 57 where B.ObjID = @p0 and B.ManufacturerOID = 302", lngID).Rows.Count = 1, "Brand row of manufacturer 302 with its Object row of class 57")
        Check(gcolMessages.Last.Contains("Brand created") AndAlso gcolMessages.Last.Contains(lngID.ToString), "the created message")
        frm.txtNewBrand.Text = "Sweetie Two"
        ' Unreachable points the program's own server setting at port 1 just for this click and
        ' restores it afterward, even if the click throws.
        Unreachable(Sub() Click(frm.btnNewBrand))
        ' Query connects through gstrServer, not the program's settings, so this count reads the
        ' real database after the failed create.
        Check(gcolMessages.Last.Contains("Create Error: ") AndAlso Query("select * from seltavo.Brand where Name = 'Sweetie Two'").Rows.Count = 0, "an unreachable server gives the create error")
        ' Save on a new brand keeps its ID and makes its Object row, so a second Save updates it.
        Dim objBrand As New clsSLBrand With {.strName = "Sweetie Two", .lngMnfrOID = 302}
        ' AndAlso runs the second Save only when the first returns True. The second must update
        ' the row the first inserted, not add another.
        Check(objBrand.Save() AndAlso objBrand.Save(), "a new brand saved twice")
        Dim dt As DataTable = Query("select B.ObjID from seltavo.Brand B join seltavo.Object O on O.ObjID = B.ObjID and O.ClsID = 57 where B.Name = 'Sweetie Two' and B.ManufacturerOID = 302")
        Check(dt.Rows.Count = 1 AndAlso dt.Rows(0)(0) = objBrand.lngObjID, "one Brand row with its Object row, under the brand's ID")
        ' Entering brand row 1 loads Choco Joy into the form's private mobjBrand, which only
        ' reflection can read.
        Raise(frm.dgBrands, "RowEnter", New DataGridViewCellEventArgs(0, 1))
        objBrand = GetType(frmSLmain).GetField("mobjBrand", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
        objBrand.lngMnfrOID = 301
        ' Only the manufacturer is changed before Save, so the stored name must still be the
        ' loaded one.
        Check(objBrand.Save() AndAlso Query("select Name from seltavo.Brand where ObjID = @p0 and ManufacturerOID = 301", objBrand.lngObjID).Rows(0)(0) = "Choco Joy", "a loaded brand saved with a new manufacturer keeps its name")
    End Sub

    Public Sub TestClickAssignsItemToBrand()
        Dim frm As frmSLmain = CandyForm()
        ' This loads Choco Joy's items into dgMnfrItems; CreateBrand then makes the new brand the
        ' current one.
        Raise(frm.dgBrands, "RowEnter", New DataGridViewCellEventArgs(0, 1))
        Dim lngID As Long = CreateBrand(frm, "Sweetie")
        ' A click on column 4 of the first item row assigns that item, 1007 in the demo data, to
        ' the current brand.
        CellClick(frm.dgMnfrItems, 0, 4)
        Check(Query("select BrandOID from seltavo.Item where objid = 1007").Rows(0)(0) = lngID, "the clicked item's BrandOID is the new brand")
        ' The typed-ID path assigns the item and echoes its ID in lblBrandAssign.
        frm.txtBrandAssign.Text = "1006"
        Click(frm.btnBrandAssign)
        Check(Query("select BrandOID from seltavo.Item where objid = 1006").Rows(0)(0) = lngID AndAlso frm.lblBrandAssign.Text = "Assign Item: 1006", "the typed item's BrandOID is the new brand")
        frm.txtBrandAssign.Text = "abc"
        Click(frm.btnBrandAssign)
        Check(gcolMessages.Last.Contains("abc"), "text that is no number gives a message")
    End Sub

    Public Sub TestSimilarItems()
        Dim frm As frmSLmain = CandyForm()
        Raise(frm.dgBrands, "RowEnter", New DataGridViewCellEventArgs(0, 1))
        Click(frm.btnMnfrSimilar)
        ' The harness timer moves each modal frmSLSimilarItems into gcolDialogs and closes it, so
        ' the grid is read after the dialog is gone.
        Check(gcolDialogs.Count = 1 AndAlso Column(CType(gcolDialogs(0), frmSLSimilarItems).dgItems, "Name") = "Chocolate Chews", "Choco Joy's similar items: other brands' Cho... items")
        ' A brand just created is the current brand too.
        CreateBrand(frm, "Chocolate Club")
        Click(frm.btnMnfrSimilar)
        Check(gcolDialogs.Count = 2 AndAlso CType(gcolDialogs(1), frmSLSimilarItems).dgItems.Rows.Count = 3, "the new brand's similar items")
        ' A name shorter than 3 letters searches by the whole name.
        CreateBrand(frm, "Ch")
        ' "Ch" has two letters, so the whole name is the search text.
        Click(frm.btnMnfrSimilar)
        Check(gcolDialogs.Count = 3 AndAlso CType(gcolDialogs(2), frmSLSimilarItems).dgItems.Rows.Count = 3, "the short-named brand's similar items")
        ' With no brand loaded (the first manufacturer has none), the error is shown.
        CloseForms()
        ' The SQL runs before the form loads, so the first manufacturer has no brands when Load
        ' picks it.
        frm = NewMainForm("delete from seltavo.Brand where ManufacturerOID = 301")
        Click(frm.btnMnfrSimilar)
        ' NewMainForm cleared both lists, so exactly one message and no dialog means only the
        ' error appeared.
        Check(gcolDialogs.Count = 0 AndAlso gcolMessages.Count = 1, "no brand: the error shown")
    End Sub

    Public Sub TestLogAndClose()
        Dim frm As frmSLmain = CandyForm()
        ' These Object rows are deleted after the form loaded, so only the lookups that follow
        ' fail to find them.
        Query("delete from seltavo.Object where ObjID in (302, 403)")
        Raise(frm.dgBrands, "RowEnter", New DataGridViewCellEventArgs(0, 1))
        ' The brand row is entered first, then the manufacturer row, so the log refresh sees both
        ' selections.
        Raise(frm.dgMnfrs, "RowEnter", New DataGridViewCellEventArgs(0, 0))
        Click(frm.btnRefreshLog)
        Check(frm.rtbLog.Text.Contains("Mnfr: 302 -No data found.") AndAlso frm.rtbLog.Text.Contains("Brand: 0 -No data found."), "the manufacturer's and brand's logs")
        Click(frm.btnClearLog)
        Check(frm.rtbLog.Text = "", "Clear Log empties the log")
        Click(frm.OK_Button)
        Check(frm.IsDisposed, "OK closes the window")
        ' With no brand loaded (the first manufacturer has none), the other logs show with the error.
        frm = NewMainForm("delete from seltavo.Brand where ManufacturerOID = 301")
        Click(frm.btnRefreshLog)
        ' This form is new; the earlier one was already disposed by OK.
        Check(frm.rtbLog.Text.Contains("Brand Log") AndAlso gcolMessages.Count = 1, "no brand: the logs and the error shown")
        Click(frm.Cancel_Button)
        Check(frm.IsDisposed, "Cancel closes the window")
    End Sub
End Module
