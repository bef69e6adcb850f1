''' <summary>
''' The inventory snapshot and creating snapshot batches.
''' </summary>
Module SnapshotTests
    ''' <summary>
    ''' Simulates a left click on the named location by raising MouseDown and MouseUp at a point 20
    ''' px right and 3 px down inside that item's rectangle. If the name is absent, FindStringExact
    ''' returns -1 and GetItemRectangle throws.
    ''' </summary>
    Private Sub ClickLocation(ByVal frm As frmSLmain, ByVal strLoc As String)
        frm.TabControl1.SelectedTab = frm.TabPage1
        Dim intIdx As Integer = frm.clbSnap.FindStringExact(strLoc)
        Dim objRect As Drawing.Rectangle = frm.clbSnap.GetItemRectangle(intIdx)
        Dim objArgs As New MouseEventArgs(MouseButtons.Left, 1, objRect.X + 20, objRect.Y + 3, 0)
        Raise(frm.clbSnap, "MouseDown", objArgs)
        Raise(frm.clbSnap, "MouseUp", objArgs)
    End Sub

    ''' <summary>
    ''' Joins each item's display text with commas, so the checks compare against strings such as
    ''' "A01,B02".
    ''' </summary>
    Private Function Locations(ByVal frm As frmSLmain) As String
        Return String.Join(",", frm.clbSnap.Items.Cast(Of Object).Select(Function(o) frm.clbSnap.GetItemText(o)))
    End Function

    Public Sub TestSnapshotListsLocationsAndItems()
        Dim frm As frmSLmain = NewMainForm()
        ' Index 0 is the negative-inventory mode and index 1 lists by location, as the two checks
        ' below expect.
        frm.cboSnap.SelectedIndex = 0
        Check(Locations(frm) = "A01,B02", "negative inventory lists only locations with stock below zero")
        frm.cboSnap.SelectedIndex = 1
        Check(Locations(frm) = "A01,B02,C03", "by location lists all locations")
        ClickLocation(frm, "B02")
        ' Row order here is the grid's own order, not sorted by ItemOID.
        Check(Column(frm.dgSnap, "ItemOID") = "1004,1006,1007,1005,1008" AndAlso Column(frm.dgSnap, "SSQOH") = "36,2,-1,5,0", "the checked location's items with SSQOH in the sell unit")
        frm.chkExcludeZeros.Checked = True
        Pump()
        Check(Column(frm.dgSnap, "ItemOID") = "1004,1006,1007,1005", "Exclude Zeros drops the zero row")
        Click(frm.btnSelectAll)
        ' The eight rows are two for A01, four for B02 and two for C03. B02 has four rather than
        ' five because Exclude Zeros is still checked.
        Check(Column(frm.dgSnap, "SlotLoc") = "A01,A01,B02,B02,B02,B02,C03,C03", "Select All lists every location's items")
        Click(frm.btnClearAll)
        Check(frm.dgSnap.Rows.Count = 0, "Clear All empties the grid")
    End Sub

    Public Sub TestCreateBatchesForAllAndPerLocation()
        Dim frm As frmSLmain = NewMainForm()
        frm.cboSnap.SelectedIndex = 0
        Click(frm.btnSelectAll)
        frm.cboBatchType.SelectedIndex = 0
        ' Index 1 makes negative quantities 999 on the first Create. The second Create never sets
        ' this box again, yet its lines carry 0.
        frm.cboNegQty.SelectedIndex = 1
        Click(frm.btnCreateSnaps)
        ' Each box still has two entries after Create, so refreshing the tab must not append
        ' duplicates.
        Check(frm.cboSnap.Items.Count = 2 AndAlso frm.cboBatchType.Items.Count = 2 AndAlso frm.cboNegQty.Items.Count = 2, "the tab's choices once each after Create")
        frm.cboSnap.SelectedIndex = 0
        Click(frm.btnSelectAll)
        frm.cboBatchType.SelectedIndex = 1
        Click(frm.btnCreateSnaps)
        ' For each batch, counts its Object rows with ClsID 39 and lists its detail lines as
        ' ItemOID:Unit2Qty.
        Dim dt As DataTable = Query("select B.ObjID, B.BatchID, B.BatchDesc, (select count(*) from seltavo.Object O where O.ClsID = 39 and O.ObjID = B.ObjID) as Objs, " &
            "(select group_concat(D.ItemOID || ':' || D.Unit2Qty, ',') from seltavo.InvBatchDetail D where D.BatchOID = B.ObjID) as Lines from seltavo.InvBatch B order by B.ObjID")
        Check(dt.Rows.Count = 3 AndAlso dt.Rows.Cast(Of DataRow).All(Function(r) r("BatchID") = r("ObjID") AndAlso r("Objs") = 1), "three batches renumbered, each with its Object row")
        ' Batch type 0 yields a single batch covering all checked locations, holding only the
        ' negative items 1002 and 1007.
        Check(dt.Rows(0)("BatchDesc") = "Fix Negatives-A01,B02" AndAlso dt.Rows(0)("Lines") = "1002:999,1007:999", "one batch for all, negatives as 999")
        Check(dt.Rows(1)("BatchDesc") = "Fix Negatives-Loc: A01" AndAlso dt.Rows(2)("BatchDesc") = "Fix Negatives-Loc: B02" AndAlso dt.Rows(1)("Lines") = "1002:0" AndAlso dt.Rows(2)("Lines") = "1007:0", "one batch a location with its own items, negatives as 0")
    End Sub

    Public Sub TestFailingLineRollsItsBatchBack()
        Dim frm As frmSLmain = NewMainForm()
        ' The added column's check constraint rejects any detail row for item 1004, which is in
        ' B02, so creating B02's batch fails partway.
        Query("alter table seltavo.InvBatchDetail add Refused int check (ItemOID <> 1004)")
        ' Gives item 1001 a sell unit of 0 and item 1003 none, for the final check.
        Query("update seltavo.Item set StdSellUnit = case objid when 1001 then 0 else null end where objid in (1001, 1003)")
        frm.cboSnap.SelectedIndex = 1
        ClickLocation(frm, "B02")
        frm.cboBatchType.SelectedIndex = 0
        Click(frm.btnCreateSnaps)
        ' The three counts add to 0, so no batch row, line or Object row survives the failure.
        Check(Query("select (select count(*) from seltavo.InvBatch) + (select count(*) from seltavo.InvBatchDetail) + (select count(*) from seltavo.Object where ClsID = 39)").Rows(0)(0) = 0, "no batch, line or object row kept")
        Check(gcolMessages.Count = 1 AndAlso gcolMessages(0).Contains("Problem creating inv batch") AndAlso frm.dgSnap.Rows.Count = 5, "Create says it failed and keeps the grid")
        ' The first click unchecks B02, dropping item 1004, and the second checks A01, so this
        ' Create can succeed.
        ClickLocation(frm, "B02")
        ClickLocation(frm, "A01")
        Click(frm.btnCreateSnaps)
        ' Item 1002 keeps its quantity in Unit2Qty. For 1001 and 1003 the quantity moves to
        ' Unit1Qty, and the empty column shows as '-'.
        Check(Query("select group_concat(ItemOID || ':' || coalesce(Unit1Qty, '-') || ':' || coalesce(Unit2Qty, '-'), ',') from seltavo.InvBatchDetail").Rows(0)(0) = "1001:0:-,1002:-:0,1003:0:-", "an item with sell unit 0 or none gets its line in Unit1Qty")
    End Sub
End Module
