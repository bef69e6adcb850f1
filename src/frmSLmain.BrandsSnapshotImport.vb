' Backs three tabs of the form: a manufacturer's brands with their items, an inventory snapshot
' builder, and a spreadsheet quantity import. Entering a brand row loads a clsSLBrand into
' mobjBrand, which the item grid, item assignment, the similar-items search and the log display
' then share. Checked locations are joined into a quoted list for mobjInvSnapshot, which fills the
' preview grid and later creates batches from the dropdown choices. For the import, OpenExcelFile
' must run before LoadDatatableFromExcel, which matches each sheet row to an item, writes the
' results back into the sheet and feeds mobjInventory's batch table. mblnGlobalChange keeps bulk
' check changes from reloading the preview once per item.
Imports System.Data.SqlClient
Imports System.IO

Partial Public Class frmSLmain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Titles the brand group with the manufacturer's name and ID, then binds its brand table. The
    ''' selected category is stored on mobjManufacturer before dtBrands is read. Any error, such as
    ''' a missing column, is swallowed and leaves the grid as far as it got.
    ''' </summary>
    Private Sub LoadBrands()
        Try
            grpMnfrBrand.Text = "Brands (" & mobjManufacturer.strMnfr & "-ID:" & mobjManufacturer.lngObjID.ToString & ")"
            grpMnfrItems.Text = "Items"
            ' Val turns the selected value's text into a number. With no category selected, the
            ' OID is 0.
            If cboMnfrCat.SelectedIndex >= 0 Then mobjManufacturer.lngSelCatOID = Val(cboMnfrCat.SelectedValue.ToString) Else mobjManufacturer.lngSelCatOID = 0
            dgBrands.DataSource = mobjManufacturer.dtBrands
            dgBrands.AutoResizeColumns()
            dgBrands.Columns.Item("BrandOID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' The ID columns stay in the table but are hidden, so that dgBrands_RowEnter can still
            ' read BrandOID from the row's cells.
            dgBrands.Columns.Item("BrandOID").Visible = False
            dgBrands.Columns.Item("MnfrOID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgBrands.Columns.Item("MnfrOID").Visible = False
            dgBrands.Columns.Item("MnfrCd").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgBrands.Columns.Item("MnfrCd").Visible = False

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs as focus moves onto a brand row. It reads that row's BrandOID and Brand cells, titles
    ''' the item group with the brand name and reloads the brand's items. A negative row index
    ''' (header) does nothing, and a negative column index is clamped to 0 so the column lookup
    ''' stays in range.
    ''' </summary>
    Private Sub dgBrands_RowEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgBrands.RowEnter
        Dim plngOID As Long
        Dim pintColIndex As Integer = e.ColumnIndex
        Dim pintRowIndex As Integer = e.RowIndex
        Dim pstrColName As String
        If pintColIndex < 0 Then pintColIndex = 0
        If pintRowIndex < 0 Then Exit Sub
        pstrColName = dgBrands.Columns(pintColIndex).Name
        plngOID = dgBrands.Rows(pintRowIndex).Cells("BrandOID").Value
        grpMnfrItems.Text = dgBrands.Rows(pintRowIndex).Cells("Brand").Value
        UpdateBrandDetails(plngOID)
    End Sub

    ''' <summary>
    ''' Keeps the current mobjBrand when its ID matches and builds a new one otherwise. In both
    ''' cases Load runs again, so re-entering the same row still refreshes the data. A failed load
    ''' empties the item grid, and a successful one shows the brand's items.
    ''' </summary>
    Private Sub UpdateBrandDetails(ByVal plngOID As Long)
        'Reload business object if it no longer exists or object ID is different
        If mobjBrand Is Nothing Then
            mobjBrand = New clsSLBrand
        Else
            If mobjBrand.lngObjID <> plngOID Then
                mobjBrand = Nothing
                mobjBrand = New clsSLBrand
            End If
        End If
        'Load business object by ID, display record
        If Not mobjBrand.Load(plngOID) Then
            'Failed to load
            ResetBrandDetail()
        Else
            DisplayBrandDetail()
        End If
    End Sub

    ''' <summary>
    ''' Binding an empty table clears the items of the previously shown brand, so none are left on
    ''' screen after a failed load.
    ''' </summary>
    Private Sub ResetBrandDetail()
        Try
            grpMnfrItems.Text = "Items"
            dgMnfrItems.DataSource = New DataTable
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors LoadBrands for the item grid. It titles the group with the brand name and ID, stores
    ''' the selected category (0 when none is selected) on mobjBrand, then binds dtItems. Errors are
    ''' swallowed.
    ''' </summary>
    Private Sub DisplayBrandDetail()
        Try

            grpMnfrItems.Text = "Item (" & mobjBrand.strBrand & "-ID:" & mobjBrand.lngObjID.ToString & ")"
            If cboMnfrCat.SelectedIndex >= 0 Then mobjBrand.lngSelCatOID = Val(cboMnfrCat.SelectedValue.ToString) Else mobjBrand.lngSelCatOID = 0
            dgMnfrItems.DataSource = mobjBrand.dtItems
            dgMnfrItems.AutoResizeColumns()
            dgMnfrItems.Columns.Item("objid").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' The objid column is hidden, but it stays in the bound table.
            dgMnfrItems.Columns.Item("objid").Visible = False
            dgMnfrItems.Columns.Item("num").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Checks the trimmed brand name after the box loses focus. A 36-character name produces the
    ''' message, shows it and puts focus back in the box. Messages are collected in pstrMsg and
    ''' thrown once, so further rules can append lines to the same message box.
    ''' </summary>
    Private Sub txtNewBrand_Validated(sender As Object, e As System.EventArgs) Handles txtNewBrand.Validated
        Dim pstrMsg As String = ""
        Try
            If (txtNewBrand.Text.Trim.Length > 35) Then
                pstrMsg &= "Brand Name: Invalid length, needs to be 35 or less." & vbCrLf
            End If

            If pstrMsg.Trim.Length > 0 Then Throw New Exception(pstrMsg)

        Catch ex As Exception
            MsgBox(ex.Message)
            txtNewBrand.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' Always replaces mobjBrand with a fresh object, so the brand last entered in the grid is
    ''' dropped. Later item clicks and manual assignments then go to the newly created brand. Its
    ''' name comes from the text box and its manufacturer from mobjManufacturer. A CreateNew failure
    ''' is shown with the brand's strError, and on success the new ID is shown.
    ''' </summary>
    Private Sub btnNewBrand_Click(sender As Object, e As System.EventArgs) Handles btnNewBrand.Click
        Try
            If mobjBrand Is Nothing Then
                mobjBrand = New clsSLBrand
            Else
                mobjBrand = Nothing
                mobjBrand = New clsSLBrand
            End If
            mobjBrand.strName = txtNewBrand.Text.Trim
            mobjBrand.lngMnfrOID = mobjManufacturer.lngObjID
            If Not mobjBrand.CreateNew Then Throw New Exception("Create Error: " & mobjBrand.strError)
            MsgBox("Brand created, click an item in the grid to assign it to this brand: " & mobjBrand.lngObjID & ".")

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Assigns the clicked item's ItemID to the current mobjBrand and shows that ID in the label. A
    ''' click on the header row (index -1) is ignored. Exceptions, including a conversion failure or
    ''' having no brand yet, go only to the log box, not to a message box.
    ''' </summary>
    Private Sub dgMnfrItems_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgMnfrItems.CellClick
        Try
            Dim plngOID As Long
            Dim pintColIndex As Integer = e.ColumnIndex
            Dim pintRowIndex As Integer = e.RowIndex
            Dim pstrColName As String
            Dim pstrVal As String
            If pintColIndex < 0 Then pintColIndex = 0
            If pintRowIndex < 0 Then Exit Sub
            pstrColName = dgMnfrItems.Columns(pintColIndex).Name
            plngOID = CLng(dgMnfrItems.Rows(pintRowIndex).Cells("ItemID").Value)
            pstrVal = dgMnfrItems.Rows(pintRowIndex).Cells("Item").Value
            lblBrandAssign.Text = "Assign Item: " & plngOID
            If Not mobjBrand.AssignItem(plngOID) Then MsgBox("Can't assign item.")
        Catch ex As Exception
            mstrError = ex.Message
            rtbLog.Text &= "*** LoadInvSnapshotTab: " & mstrError & "." & vbCrLf
        End Try
    End Sub

    ''' <summary>
    ''' Assigns an item typed in by ID to the current brand. CLng throws on text that is not a
    ''' number, and that error is shown in a message box before any assignment is tried.
    ''' </summary>
    Private Sub btnBrandAssign_Click(sender As Object, e As System.EventArgs) Handles btnBrandAssign.Click
        Try
            Dim plngOID As Long = CLng(txtBrandAssign.Text.Trim)
            lblBrandAssign.Text = "Assign Item: " & plngOID
            If Not mobjBrand.AssignItem(plngOID) Then MsgBox("Can't assign item.")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

#Region "Inv Snapshot Tab"

    ''' <summary>
    ''' Rebuilds the snapshot dropdowns. Clearing first keeps repeated calls, such as the one from
    ''' ClearUI, from duplicating entries. cboSnap is left with no selection, so locations load only
    ''' once the user picks a mode. The batch type defaults to index 1 (one batch per checked
    ''' location), and the negative-quantity option defaults to index 0 (set negatives to 0).
    ''' </summary>
    Private Function LoadInvSnapshotTab() As Boolean
        Try
            '-- Populate dropdowns
            cboSnap.Items.Clear()
            cboBatchType.Items.Clear()
            cboNegQty.Items.Clear()
            cboSnap.Items.Add("Create Inv Snapshot for Negative Inventory") '0
            cboSnap.Items.Add("Create Inv Snapshot by Location, Category, Class, Item") '1
            ' With CheckOnClick, a single click toggles an item's check instead of needing one
            ' click to select and a second to check.
            clbSnap.CheckOnClick = True
            cboBatchType.Items.Add("Create One Batch for All Checked Locations")
            cboBatchType.Items.Add("Create Batch for Each Checked Location")
            cboBatchType.SelectedIndex = 1
            cboNegQty.Items.Add("Set Negatives to 0")
            cboNegQty.Items.Add("Set Negatives to 999")
            cboNegQty.SelectedIndex = 0

            LoadInvSnapshotTab = True
        Catch ex As Exception
            mstrError = ex.Message
            rtbLog.Text &= "*** LoadInvSnapshotTab: " & mstrError & "." & vbCrLf
            LoadInvSnapshotTab = False
        End Try
    End Function

    ''' <summary>
    ''' The chosen mode's index is passed as the location filter, then the location list is rebound.
    ''' </summary>
    Private Sub cboSnap_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboSnap.SelectedIndexChanged
        mobjInvSnapshot.intLocFilter = cboSnap.SelectedIndex
        LoadInvLocations()
    End Sub

    ''' <summary>
    ''' LoadLocDB runs only while intLocDBCount is 0. After the first load, later calls, including
    ''' those after a mode change, rebind the existing dtLocDB without reloading it.
    ''' </summary>
    Private Function LoadInvLocations() As Boolean
        Try
            If mobjInvSnapshot.intLocDBCount = 0 Then mobjInvSnapshot.LoadLocDB()
            clbSnap.DataSource = mobjInvSnapshot.dtLocDB
            clbSnap.DisplayMember = "Slotloc"
            LoadInvLocations = True
        Catch ex As Exception
            mstrError = ex.Message
            rtbLog.Text &= "*** LoadInvLocations: " & mstrError & "." & vbCrLf
            LoadInvLocations = False
        End Try
    End Function

    ''' <summary>
    ''' Skipped while btnClearAll or btnSelectAll are looping, because those recompute the list and
    ''' reload once themselves.
    ''' </summary>
    Private Sub clbSnap_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles clbSnap.SelectedIndexChanged
        If mblnGlobalChange Then Exit Sub

        mobjInvSnapshot.strLocs = CalculateLocs()
        LoadInvSnapshot()
    End Sub

    ''' <summary>
    ''' Joins the checked locations into a comma-separated list of quoted values, skipping blank
    ''' slotloc values. For example, checked items A1, blank and B2 give 'A1','B2'. With nothing
    ''' checked, the result is an empty string. On an error, whatever was joined so far is returned.
    ''' </summary>
    Private Function CalculateLocs() As String
        Dim strChecked As String = ""
        Dim pdrView As DataRowView
        Dim strSelVal As String
        Try
            For Each pdrView In clbSnap.CheckedItems
                strSelVal = pdrView.Item("slotloc").ToString
                If strSelVal.Length = 0 Then
                ElseIf strChecked.Length = 0 Then
                    strChecked = "'" & strSelVal & "'"
                Else
                    strChecked &= ",'" & strSelVal & "'"
                End If
            Next
            CalculateLocs = strChecked
        Catch ex As Exception
            mstrError = ex.Message
            rtbLog.Text &= "*** CalculateLocs: " & mstrError & "." & vbCrLf
            CalculateLocs = strChecked
        End Try
    End Function

    ''' <summary>
    ''' Unchecks every location with the SelectedIndexChanged handler muted, then computes the list
    ''' and reloads the preview once. The flag is reset after the Try block, so it clears even when
    ''' an error occurs.
    ''' </summary>
    Private Sub btnClearAll_Click(sender As Object, e As System.EventArgs) Handles btnClearAll.Click
        Try
            Dim int1 As Integer
            mblnGlobalChange = True
            For int1 = 0 To clbSnap.Items.Count - 1
                clbSnap.SetItemChecked(int1, False)
            Next
            mobjInvSnapshot.strLocs = CalculateLocs()
            LoadInvSnapshot()
        Catch ex As Exception
            mstrError = ex.Message
            MsgBox(mstrError)
        End Try
        mblnGlobalChange = False
    End Sub

    ''' <summary>
    ''' Checks every location in the same way as btnClearAll: the handler is muted during the loop,
    ''' there is one recompute and one reload, and the flag is reset after the Try block.
    ''' </summary>
    Private Sub btnSelectAll_Click(sender As Object, e As System.EventArgs) Handles btnSelectAll.Click
        Try
            Dim int1 As Integer
            mblnGlobalChange = True
            For int1 = 0 To clbSnap.Items.Count - 1
                clbSnap.SetItemChecked(int1, True)
            Next
            mobjInvSnapshot.strLocs = CalculateLocs()
            LoadInvSnapshot()
        Catch ex As Exception
            mstrError = ex.Message
            MsgBox(mstrError)
        End Try
        mblnGlobalChange = False
    End Sub

    ''' <summary>
    ''' The exclude-zeros choice is passed on before the preview reloads.
    ''' </summary>
    Private Sub chkExcludeZeros_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkExcludeZeros.CheckedChanged
        mobjInvSnapshot.blnExcZeros = chkExcludeZeros.Checked
        LoadInvSnapshot()
    End Sub

    ''' <summary>
    ''' Fills and formats the preview grid. LoadItemsDB runs only while intItemsDBCount is 0, so
    ''' once items are loaded, later location or zero-filter changes rebind the same dtItemsDB
    ''' without reloading it. OID columns are hidden, and SSQOH is right-aligned with N0 formatting,
    ''' which shows 12345 as 12,345 in a culture that groups digits with commas.
    ''' </summary>
    Private Function LoadInvSnapshot() As Boolean
        Try
            If mobjInvSnapshot.intItemsDBCount = 0 Then mobjInvSnapshot.LoadItemsDB()
            dgSnap.DataSource = mobjInvSnapshot.dtItemsDB
            dgSnap.AutoResizeColumns()
            dgSnap.Columns.Item("SlotLoc").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgSnap.Columns.Item("CatOID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgSnap.Columns.Item("CatOID").Visible = False
            dgSnap.Columns.Item("CatNum").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgSnap.Columns.Item("ClassOID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgSnap.Columns.Item("ClassOID").Visible = False
            dgSnap.Columns.Item("ClassNum").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgSnap.Columns.Item("ItemOID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgSnap.Columns.Item("ItemOID").Visible = False
            dgSnap.Columns.Item("ItemNum").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgSnap.Columns.Item("SSQOH").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgSnap.Columns.Item("SSQOH").DefaultCellStyle.Format = "N0"

            LoadInvSnapshot = True
        Catch ex As Exception
            mstrError = ex.Message
            rtbLog.Text &= "*** LoadInvBatch: " & mstrError & "." & vbCrLf
            LoadInvSnapshot = False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Refuses when the preview grid has no rows. Otherwise it copies the dropdown indexes and the
    ''' zero filter into mobjInvSnapshot and creates the batches. Success resets the tab, and a
    ''' failure is both logged and shown.
    ''' </summary>
    Private Sub btnCreateSnaps_Click(sender As Object, e As System.EventArgs) Handles btnCreateSnaps.Click
        Try
            If dgSnap.Rows.Count = 0 Then Throw New Exception("No locations selected.")
            mobjInvSnapshot.intBatchType = cboBatchType.SelectedIndex
            mobjInvSnapshot.intNegQty = cboNegQty.SelectedIndex
            mobjInvSnapshot.blnExcZeros = chkExcludeZeros.Checked

            If Not mobjInvSnapshot.CreateInvBatches Then Throw New Exception(mobjInvSnapshot.strError)
            ClearUI()
        Catch ex As Exception
            mstrError = ex.Message
            rtbLog.Text &= "*** : " & mstrError & "." & vbCrLf
            MsgBox(mstrError)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the preview and rebuilds the dropdowns, which returns the batch type and
    ''' negative-quantity choices to their defaults and clears the mode selection. The location
    ''' check list itself is not touched here.
    ''' </summary>
    Private Sub ClearUI()
        Try
            dgSnap.DataSource = New DataTable
            LoadInvSnapshotTab()
        Catch ex As Exception


        End Try
    End Sub

    ''' <summary>
    ''' Replaces the log box with the snapshot log, then adds the manufacturer log and the brand
    ''' log, each under a banner line. The category and class banners have no log text added after
    ''' them.
    ''' </summary>
    Private Sub btnRefreshLog_Click(sender As Object, e As System.EventArgs) Handles btnRefreshLog.Click
        Try
            rtbLog.Text = ""
            rtbLog.Text &= mobjInvSnapshot.strLog
            rtbLog.Text &= "************************** Category Log " & vbCrLf
            rtbLog.Text &= "************************** Class Log " & vbCrLf
            rtbLog.Text &= "************************** Manufacturer Log " & vbCrLf
            rtbLog.Text &= mobjManufacturer.strLog
            rtbLog.Text &= "************************** Brand Log " & vbCrLf
            ' With no brand loaded or created yet, mobjBrand is Nothing and the error is shown.
            rtbLog.Text &= mobjBrand.strLog
        Catch ex As Exception
            mstrError = ex.Message
            rtbLog.Text &= "*** btnRefreshLog_Click: " & mstrError & "." & vbCrLf
            MsgBox(mstrError)
        End Try
    End Sub

    Private Sub btnClearLog_Click(sender As Object, e As System.EventArgs) Handles btnClearLog.Click
        rtbLog.Text = ""
    End Sub

    Private Sub dgMnfrs_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgMnfrs.CellContentClick

    End Sub

    ''' <summary>
    ''' Opens the similar-items search for the current brand, passing the brand object so the search
    ''' form holds the same mobjBrand.
    ''' </summary>
    Private Sub btnMnfrSimilar_Click(sender As Object, e As System.EventArgs) Handles btnMnfrSimilar.Click
        Try
            Dim frmSimItems As New frmSLSimilarItems
            frmSimItems.mobjBrand = mobjBrand
            ' The search takes the brand name's first 3 characters, or the whole name when it is
            ' shorter. With no brand loaded or created yet, the error is shown.
            frmSimItems.LoadSearchScreen("Brand", "Like", Strings.Left(mobjBrand.strBrand, 3))
        Catch ex As Exception
            mstrError = ex.Message
            rtbLog.Text &= "*** btnMnfrSimilar_Click: " & mstrError & "." & vbCrLf
            MsgBox(mstrError)
        End Try
    End Sub

#Region "Inv Import Tab"

    ''' <summary>
    ''' Shows the import path and checks it, but a failed check only shows a message and loading
    ''' continues. It then sets up the folders, lists the spreadsheet files and selects the first
    ''' one. If no files are listed, setting SelectedIndex to 0 throws, and the error is logged and
    ''' False returned.
    ''' </summary>
    Private Function LoadImportTab() As Boolean
        Try
            txtImportPath.Text = objSettings.strImportPath
            If Not PerformPathFileValidation(objSettings.strImportPath, objSettings.strImportPathFile, mstrError) Then MsgBox(mstrError)
            InitFolderStructure()
            LoadExcelFiles()
            cboExcelFiles.SelectedIndex = 0
            Return True
        Catch ex As Exception
            mstrError = ex.Message
            rtbLog.Text &= "*** LoadImportTab: " & mstrError & "." & vbCrLf
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts every import with a new clsSLInventory, so the batch table holds only this file's
    ''' rows. The grid is bound before the import and again after it. A failed import binds an empty
    ''' table, and any other error is swallowed.
    ''' </summary>
    Private Sub btnLoadImport_Click(sender As Object, e As System.EventArgs) Handles btnImport.Click
        Try
            If Not mobjInventory Is Nothing Then mobjInventory = Nothing
            mobjInventory = New clsSLInventory
            dgImport.DataSource = mobjInventory.dtItemsDB

            If Import() Then
                dgImport.DataSource = mobjInventory.dtItemsDB
            Else
                dgImport.DataSource = New DataTable
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the sheet, then reads it, in that order. Each step reports its own failure through
    ''' mstrError, which is thrown and shown in one message box.
    ''' </summary>
    Public Function Import() As Boolean
        Try
            If Not OpenExcelFile() Then Throw New Exception(mstrError)
            If Not LoadDatatableFromExcel() Then Throw New Exception(mstrError)
            Return True
        Catch ex As Exception
            MsgBox("Error: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the QOH batch from the rows that btnLoadImport_Click matched. Before any import,
    ''' mobjInventory is Nothing, and the resulting error is logged and shown.
    ''' </summary>
    Private Sub btnCreateQOHBatch_Click(sender As Object, e As System.EventArgs) Handles btnCreateQOHBatch.Click
        Try
            If Not mobjInventory.CreateQOHImportBatch() Then Throw New Exception(mobjInventory.strError)
        Catch ex As Exception
            mstrError = ex.Message
            rtbLog.Text &= "*** : " & mstrError & "." & vbCrLf
            MsgBox(mstrError)
        End Try
    End Sub


    ''' <summary>
    ''' Reuses one clsSLExcel across imports. The chosen file name is stored in
    ''' objSettings.strImportFile first, and strImportPathFile is then read as the file to open. A
    ''' blank selection fails before any file is touched.
    ''' </summary>
    Private Function OpenExcelFile() As Boolean
        Try
            If mclsExcel Is Nothing Then mclsExcel = New clsSLExcel
            If cboExcelFiles.Text.Trim.Length = 0 Then Throw New Exception("Invalid file")
            objSettings.strImportFile = cboExcelFiles.Text.Trim

            mclsExcel.strPathFile = objSettings.strImportPathFile
            If Not mclsExcel.OpenSpreadsheet Then
                Throw New Exception(mclsExcel.strError)
            End If
            ' The column maximum starts from 0 on each import, so the header scan alone sets it.
            mintImportColMax = 0
            OpenExcelFile = True

        Catch ex As Exception
            mstrError = ex.Message
            OpenExcelFile = False
        End Try
    End Function


    ''' <summary>
    ''' Reads the sheet row by row up to mintImportRowMax. Row 1 maps the header names to column
    ''' indexes and writes three result headers after the last mapped column. Each later row is
    ''' matched to an existing item. Matched rows get the item's ID, number and a log text written
    ''' back into the sheet, and an entry in mobjInventory's batch table. Unmatched rows go only to
    ''' the new-items table.
    ''' </summary>
    Private Function LoadDatatableFromExcel() As Boolean
        Try
            Dim pstrScancode As String = ""
            Dim pstrItem As String = ""
            Dim pstrItemNum As String = ""
            Dim plngItemOID As Long = 0
            Dim pintQOH As Integer = 0
            Dim pcurNC As Single = 0
            Dim pcurLP As Single = 0
            Dim pintRow As Integer
            Dim pintCol As Integer
            Dim pstrHeader As String = ""
            Dim pstrLog As String = ""

            ' The new-items table is rebuilt for every import, so rows from an earlier file do not
            ' carry over.
            If Not mdtNewItems Is Nothing Then mdtNewItems = Nothing
            mdtNewItems = New DataTable
            dgNewItems.DataSource = mdtNewItems

            For pintRow = 1 To mintImportRowMax

                ' A fresh item object per row keeps the ID and number of a previous row's match
                ' from being reused.
                If Not mobjItem Is Nothing Then mobjItem = Nothing
                mobjItem = New clsSLItem
                ' Row 1 is the header row and data starts at row 2. Headers are read left to
                ' right, at most 20 of them, up to the first blank cell, so any column after a gap
                ' is never mapped. They also end at the ItemOID header of an earlier import, so its
                ' result columns are written in place again.
                If pintRow = 1 Then
                    For pintCol = 1 To 20
                        Try
                            pstrHeader = mclsExcel.getWSValue(mintSheetID, pintRow.ToString, pintCol.ToString)
                        Catch ex As Exception
                        End Try
                        If pstrHeader Is Nothing Then
                            Exit For
                        ElseIf pstrHeader.Trim.Length = 0 OrElse pstrHeader = "ItemOID" Then
                            Exit For
                        Else
                            ' Unrecognised headers still raise the maximum. For example, headers
                            ' in columns 1 to 4 and a blank in column 5 give a maximum of 4, so
                            ' ItemOID goes in column 5, ItemNum in 6 and Log in 7.
                            If pintCol > mintImportColMax Then mintImportColMax = pintCol
                            Select Case pstrHeader
                                Case "Scancode"
                                    mintScancodeCol = pintCol
                                Case "ItemNum"
                                    mintItemNumCol = pintCol
                                Case "Item"
                                    mintItemCol = pintCol
                                Case "QOH", "OHQ"
                                    mintQOHCol = pintCol
                                Case "NC"
                                    mintNCCol = pintCol
                                Case "LP"
                                    mintLPCol = pintCol
                            End Select
                        End If
                    Next
                    mintItemOIDCol = mintImportColMax + 1
                    mclsExcel.WSValueCR(mintItemOIDCol, pintRow, "ItemOID")
                    mclsExcel.WSValueCR(mintItemOIDCol + 1, pintRow, "ItemNum")
                    mclsExcel.WSValueCR(mintItemOIDCol + 2, pintRow, "Log")

                Else
                    pstrScancode = mclsExcel.getWSValue(mintSheetID, pintRow.ToString, mintScancodeCol)
                    pstrItemNum = mclsExcel.getWSValue(mintSheetID, pintRow.ToString, mintItemNumCol)
                    pstrItem = mclsExcel.getWSValue(mintSheetID, pintRow.ToString, mintItemCol)
                    ' The first row with no scancode, item number or item name ends the data.
                    If (pstrScancode & pstrItemNum & pstrItem).Trim.Length = 0 Then Exit For
                    pintQOH = Val(mclsExcel.getWSValue(mintSheetID, pintRow.ToString, mintQOHCol))
                    pcurNC = Val(mclsExcel.getWSValue(mintSheetID, pintRow.ToString, mintNCCol))
                    pcurLP = Val(mclsExcel.getWSValue(mintSheetID, pintRow.ToString, mintLPCol))
                    ' Reads the ItemOID written by an earlier import. Rows that already hold a
                    ' positive ID are left untouched: nothing is written and nothing is added to
                    ' the batch.
                    plngItemOID = mclsExcel.getWSValue(mintSheetID, pintRow.ToString, mintItemOIDCol)
                    If plngItemOID > 0 Then
                    Else
                        pstrLog = "Not Found"
                        ' Matching tries four ways in a fixed order and the first hit wins: item
                        ' number, numeric scancode, exact item name, then the scancode text as a
                        ' manufacturer part number. An item number that is not a number, or a
                        ' missing scancode, skips that way.
                        If mintItemNumCol > 0 AndAlso IsNumeric(pstrItemNum) AndAlso mobjItem.FindExactMatchItemNum(CLng(pstrItemNum)) Then
                            plngItemOID = mobjItem.lngObjID
                            pstrLog = "Found: by Item Num"
                        ElseIf Val(If(pstrScancode, "").Trim) > 0 AndAlso mobjItem.FindExactMatchScancode(pstrScancode) Then
                            plngItemOID = mobjItem.lngObjID
                            pstrLog = "Found: by Scancode"
                        ElseIf mobjItem.FindExactMatchItem(pstrItem) Then
                            plngItemOID = mobjItem.lngObjID
                            pstrLog = "Found: by Item Name"
                        ElseIf mobjItem.FindExactMatchMnfrPartNum(pstrScancode) Then
                            plngItemOID = mobjItem.lngObjID
                            pstrLog = "Found: by MnfrPartNum"
                        Else
                            ' Only rows with no match reach this point. A negative quantity
                            ' becomes 0 for the new-items table, so -3 is stored as 0.
                            If pintQOH < 0 Then pintQOH = 0

                            If plngItemOID = 0 Then
                                If AddToNewItemGrid(pstrScancode, pstrItem, pintQOH, pcurNC, pcurLP) Then
                                    mstrMessage = "Added item"
                                Else
                                    mstrMessage = "Failed to add item"
                                End If
                                ' The jump skips the sheet write-back and the batch table, so new
                                ' items appear only in the new-items grid.
                                GoTo NextRow
                            End If
                        End If
                        ' The item's ID and number go into the two result columns beside the row.
                        ' A failure to add the row to the batch is appended to that row's log
                        ' text, so a matched row can still show an error.
                        mclsExcel.WSValueCR(mintItemOIDCol, pintRow, plngItemOID.ToString)

                        mclsExcel.WSValueCR(mintItemOIDCol + 1, pintRow, mobjItem.lngNum)
                        If Not mobjInventory.AddToImportBatchTable(mobjItem, pstrScancode, pintQOH, pcurNC, pcurLP, pstrLog) Then
                            pstrLog &= " ERROR: " & mobjInventory.strError
                        End If
                        mclsExcel.WSValueCR(mintItemOIDCol + 2, pintRow, pstrLog)

                    End If
                End If
NextRow:
                ' Row 1, one column past Log, shows the number of the row being processed as
                ' progress. It is cleared once the loop ends and also in the error path.
                mclsExcel.WSValueCR(mintItemOIDCol + 3, 1, pintRow.ToString)
            Next
            mclsExcel.WSValueCR(mintItemOIDCol + 3, 1, "")
            ' Mono's grid takes no columns that its bound table gains later, so the table's view is
            ' bound once they exist.
            dgNewItems.DataSource = mdtNewItems.DefaultView
            LoadDatatableFromExcel = True
        Catch ex As Exception
            mstrError = ex.Message
            ' On an error, the rows collected so far are still shown, and the progress cell is
            ' cleared.
            dgNewItems.DataSource = mdtNewItems.DefaultView
            mclsExcel.WSValueCR(mintItemOIDCol + 3, 1, "")
            LoadDatatableFromExcel = False
        End Try
    End Function


    ''' <summary>
    ''' Adds one unmatched sheet row to the new-items table. The columns are created on the first
    ''' call, so the table has none when every row matches. They are added without a type, so each
    ''' value is stored as text; a cost of 1.5, for example, is held as "1.5". LineMessage is
    ''' created but left empty.
    ''' </summary>
    Private Function AddToNewItemGrid(ByVal pstrScancode As String, ByVal pstrItem As String, _
                                      ByVal pintQOH As Integer, ByVal pcurNC As Single, _
                                      ByVal pcurLP As Single) As Boolean
        Try
            If mdtNewItems Is Nothing Then mdtNewItems = New DataTable
            If mdtNewItems.Columns.Count = 0 Then
                mdtNewItems.Columns.Add("Scancode")
                mdtNewItems.Columns.Add("Item")
                mdtNewItems.Columns.Add("QOH")
                mdtNewItems.Columns.Add("Cost")
                mdtNewItems.Columns.Add("Price")
                mdtNewItems.Columns.Add("LineMessage")
            End If

            Dim drNewItemRow As DataRow = mdtNewItems.NewRow
            drNewItemRow("Scancode") = pstrScancode
            drNewItemRow("Item") = pstrItem
            drNewItemRow("QOH") = pintQOH
            drNewItemRow("Cost") = pcurNC
            drNewItemRow("Price") = pcurLP
            mdtNewItems.Rows.Add(drNewItemRow)
            Return True
        Catch ex As Exception
            mstrError = ex.Message
            Return False
        End Try
    End Function


#End Region

End Class
