' Exports the dgImport grid to an Excel report, creates inventory items from dgNewItems rows, and
' sends NC and LP for ticked dgImport rows. Export sets a default file name and calls
' ExportToExcel, which creates and opens the workbook through a fresh clsSLExcel and calls
' UpdateSpreadsheet, which has UpdateTab fill the data sheet; failures pass upward as text in
' mstrError. Items are created one at a time, where dgNewItems_CellClick stages a row's values in
' form fields for btnCreateItem_Click, or for all rows through btnCreateItems_Click and
' CreateNewItem. Both paths take the class from cboClass, refilled whenever cboCategory changes.
Imports MelriVex.clsSLSettings
Imports MelriVex.modSLGlobal
Imports System.IO

Partial Public Class frmSLmain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Indexes into mstrTabName; inteData picks the tab name that UpdateSpreadsheet passes to
    ''' UpdateTab.
    ''' </summary>
    Private Enum enumTabs
        inteNone = 0
        inteData
        inteCount
    End Enum

    ''' <summary>
    ''' Falls back to DOQuickReport.xls under the settings reports path when no file name is set,
    ''' and mstrFileName keeps that default for later calls. Returns False after showing the error
    ''' in a message box.
    ''' </summary>
    Public Function Export() As Boolean

        Try

            If mstrFileName = "" Then
                mstrFileName = gclsSLSettings.strReportsPath & "\DOQuickReport.xls"
            End If

            ' ExportToExcel catches its own errors into mstrError, and its failure is shown here.
            If Not ExportToExcel() Then Throw New Exception(mstrError)

            Export = True

        Catch ex As Exception
            MsgBox("Error: " & ex.Message)
            Export = False
        End Try

    End Function

    ''' <summary>
    ''' Creates the file, opens it, then writes the data sheet; a failed step shows clsSLExcel's
    ''' strError in a message box but the following steps still run, and only an exception makes the
    ''' result False with its message in mstrError.
    ''' </summary>
    Private Function ExportToExcel() As Boolean

        Try

            ' Each export takes a new clsSLExcel, so its styles are added to the report workbook
            ' rather than kept from a workbook opened before.
            mclsExcel = New clsSLExcel

            mclsExcel.strPathFile = mstrFileName

            'Cerate the excel file
            If Not mclsExcel.CreateSpreadsheetNoTabs() Then
                MsgBox(mclsExcel.strError)
            End If

            ' Open the excel file
            If Not mclsExcel.OpenSpreadsheet() Then
                MsgBox(mclsExcel.strError)
            End If

            ' Update the report excel file -oneline header
            If Not UpdateSpreadsheet() Then
                MsgBox(mclsExcel.strError)
            End If

            ExportToExcel = True

        Catch ex As Exception
            mstrError = ex.Message
            ExportToExcel = False
        End Try

    End Function

    ''' <summary>
    ''' Writes the data tab as worksheet 1; UpdateTab's error text in mstrError is rethrown so it is
    ''' shown in a message box here before False is returned.
    ''' </summary>
    Private Function UpdateSpreadsheet() As Boolean

        Try

            If Not UpdateTab(1, enumTabs.inteData, mstrTabName(enumTabs.inteData)) Then Throw New Exception(mstrError)

            UpdateSpreadsheet = True

        Catch ex As Exception
            MsgBox(ex.Message)
            UpdateSpreadsheet = False
        End Try

    End Function

    ''' <summary>
    ''' Copies dgImport onto the worksheet: column names as headers in row 4, one sheet row per grid
    ''' row from row 5, then a Total row summing columns F to J, followed by number formats, autofit
    ''' and print setup.
    ''' </summary>
    Private Function UpdateTab(pintActTab As Integer, pintDataTab As Integer, pstrDataTab As String) As Boolean

        Dim intCtr As Integer
        Dim intCol As Integer = 3
        Dim intSheetCol As Integer = 1
        Dim intInvRow As Integer = 3
        Dim intSheetRow As Integer

        Try

            mclsExcel.WSOpen(pintActTab, pstrDataTab)
            mclsExcel.WSClear()

            ' Rewritten with mstrReportName after WSColAutofit, so the final title's length does
            ' not set column A's width.
            mclsExcel.WSValue("A1", "DAC Office Quick Display", "StyleH", 10)

            ' Add new line item headers data
            intSheetCol = 1
            ' WSValueCR gets the column first and the row second; columns count from 1.
            intSheetRow = 4
            ' Headers use each grid column's Name, not its HeaderText.
            For intCol = 0 To dgImport.ColumnCount - 1
                Try
                    ' A failed header cell is skipped, but intSheetCol still advances so later
                    ' headers stay above their data columns.
                    mclsExcel.WSValueCR(intSheetCol, intSheetRow, dgImport.Columns.Item(intCol).Name, "StyleH", 10)

                Catch ex As Exception

                End Try
                intSheetCol += 1
            Next

            intSheetRow = 5
            ' Grid row n goes to sheet row n + 5, e.g. grid row 0 to sheet row 5.
            For intCtr = 0 To dgImport.RowCount - 1
                intSheetCol = 1

                For intCol = 0 To dgImport.ColumnCount - 1
                    Try
                        ' A value CStr cannot convert, such as DBNull, leaves the cell blank; the
                        ' column still advances so the row stays aligned with the headers.
                        mclsExcel.WSValueCR(intSheetCol, intSheetRow, CStr(dgImport.Rows.Item(intCtr).Cells(intCol).Value))
                    Catch ex As Exception

                    End Try
                    intSheetCol += 1
                Next
                intSheetRow += 1
            Next
            ' intSheetRow is now one past the last data row. Example: 3 grid rows fill rows 5 to
            ' 7, so the totals go in row 8 as =sum(F5:F7). With an empty grid the totals land in
            ' row 5 with =sum(F5:F4).
            intInvRow = intSheetRow
            mclsExcel.WSValue("C" & intSheetRow, "Total", "StyleH", 10)

            ' Totals cover sheet columns F to J, which hold the sixth to tenth grid columns.
            mclsExcel.WSValue("F" & intInvRow, "=sum(F5:F" & intInvRow - 1 & ")")
            mclsExcel.WSValue("G" & intInvRow, "=sum(G5:G" & intInvRow - 1 & ")")
            mclsExcel.WSValue("H" & intInvRow, "=sum(H5:H" & intInvRow - 1 & ")")
            mclsExcel.WSValue("I" & intInvRow, "=sum(I5:I" & intInvRow - 1 & ")")
            mclsExcel.WSValue("J" & intInvRow, "=sum(J5:J" & intInvRow - 1 & ")")

            ' A and B get a plain integer format; F to J, matching the totals, show two decimals
            ' with negatives in red parentheses.
            mclsExcel.WSFormat("a:b", "0")
            mclsExcel.WSFormat("f:j", "#,##0.00_);[Red](#,##0.00)")

            ' After the loops intSheetCol is the column count plus 1, e.g. 11 for a 10-column grid.
            mclsExcel.WSColAutofit(1, intSheetCol)

            mclsExcel.WSValue("A1", mstrReportName, "StyleH", 12)
            ' Centers the header row over a fixed A:Z range, whatever the grid's column count.
            mclsExcel.WSCenterAlign("A4:Z4")

            mclsExcel.WSPageSetup()
            ' Rows 1 to 4, the titles and headers, repeat at the top of each printed page.
            mclsExcel.WSPageSetupTitleRows("$1:$4")

            ' Column K, just right of the totals, is set to width 2.
            mclsExcel.WSColWidth("K1", 2)

            UpdateTab = True

        Catch ex As Exception
            mstrError = ex.Message
            UpdateTab = False
        End Try

    End Function


    ''' <summary>
    ''' Creates the import folder named in objSettings when it is missing; Directory.CreateDirectory
    ''' also creates missing parent folders. Errors go to mstrError and return False.
    ''' </summary>
    Private Function InitFolderStructure() As Boolean
        Try

            If Not Directory.Exists(objSettings.strImportPath) Then
                Directory.CreateDirectory(objSettings.strImportPath)
            End If

            InitFolderStructure = True

        Catch ex As Exception
            mstrError = ex.Message
            InitFolderStructure = False
        End Try

    End Function

    ''' <summary>
    ''' Fills cboExcelFiles with the names, not paths, of the .xlsx files directly in the import
    ''' folder, clearing it first so a reload does not duplicate entries. A missing folder makes
    ''' GetFiles throw, reported through mstrError and False.
    ''' </summary>
    Private Function LoadExcelFiles() As Boolean

        Dim dir As DirectoryInfo
        Dim fil As FileInfo()
        Dim fi As FileInfo

        Dim strPath As String

        Try

            mstrMessage = "Loading Templates "
            strPath = objSettings.strImportPath
            mstrMessage = mstrMessage & "from '" & strPath & "'. "

            cboExcelFiles.Items.Clear()
            dir = New DirectoryInfo(strPath)

            fil = dir.GetFiles("*.xlsx")

            For Each fi In fil
                If fi.Name.Length > 0 Then
                    cboExcelFiles.Items.Add(fi.Name)
                End If
            Next

            mstrMessage = "...Found: " & cboExcelFiles.Items.Count
            LoadExcelFiles = True

        Catch ex As Exception
            mstrError = ex.Message
            LoadExcelFiles = False
        End Try

    End Function

    ''' <summary>
    ''' Each category change reloads the class list, whose selected ObjID becomes the class OID for
    ''' created items.
    ''' </summary>
    Private Sub cboCategory_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboCategory.SelectedIndexChanged
        Try
            LoadItemClasses()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LoadItemClasses()
        Dim lngCatOID As Long
        Try

            ' Any error reading or converting SelectedValue falls to the catch, which binds an
            ' empty table.
            lngCatOID = Val(cboCategory.SelectedValue)

            If mobjCategory.Load(lngCatOID) Then
                cboClass.DataSource = mobjCategory.dtClasses
                cboClass.DisplayMember = "Name"
                cboClass.ValueMember = "ObjID"
            Else
                cboClass.DataSource = New DataTable
            End If

        Catch ex As Exception
            ' An empty table empties the class list, so no class of the previous category stays
            ' selectable.
            cboClass.DataSource = New DataTable
        End Try
    End Sub

    ''' <summary>
    ''' Stages the clicked row's values in mintRow, mstrScancode, mstrItemName, mcurNC and mcurLP
    ''' for btnCreateItem_Click, and enables that button only when scancode, item, cost and price
    ''' all read without error.
    ''' </summary>
    Private Sub dgNewItems_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgNewItems.CellClick
        Dim strMessage As String = ""

        Try

            ' Header-row clicks give RowIndex -1 and change nothing.
            If e.RowIndex < 0 Then Exit Sub

            mintRow = e.RowIndex

            ' The same item number, 999, is passed for every created item, as in CreateNewItem.
            mlngItemNum = 999

            Try
                ' .trim is late-bound on the cell's Value, so an empty cell (Nothing or DBNull)
                ' throws and is flagged.
                mstrScancode = dgNewItems.Rows(mintRow).Cells("Scancode").Value.trim
            Catch ex As Exception
                mstrScancode = ""
                strMessage = strMessage & "***SCANCODE"
            End Try

            Try
                mstrItemName = dgNewItems.Rows(mintRow).Cells("Item").Value.trim
            Catch ex As Exception
                strMessage = strMessage & "***ITEM"
            End Try

            Try
                ' The trimmed text is converted implicitly into mcurNC; text that is not a number
                ' also lands in the catch and sets 0.
                mcurNC = dgNewItems.Rows(mintRow).Cells("Cost").Value.trim
            Catch ex As Exception
                strMessage = strMessage & "***NC"
                mcurNC = 0
            End Try

            Try
                mcurLP = dgNewItems.Rows(mintRow).Cells("Price").Value.trim
            Catch ex As Exception
                strMessage = strMessage & "***LP"
                mcurLP = 0
            End Try

            ' Worked cases: cost 0 and price 5 gives both 5; cost 4 and price 0 gives both 4; both
            ' 0 or less gives 999.99 for each.
            If mcurNC <= 0 And mcurLP <= 0 Then
                mcurNC = 999.99
                mcurLP = 999.99
            ElseIf mcurNC <= 0 Then
                mcurNC = mcurLP
            ElseIf mcurLP <= 0 Then
                mcurLP = mcurNC
            End If

            ' Any flagged field blocks the single-item button, e.g. a blank Scancode cell shows
            ' "INVALID: ***SCANCODE".
            If strMessage.Trim.Length = 0 Then
                dgNewItems.Rows(mintRow).Cells("LineMessage").Value = "Click Create Item button to import."
                btnCreateItem.Enabled = True
            Else
                dgNewItems.Rows(mintRow).Cells("LineMessage").Value = "INVALID: " & strMessage.Trim
                btnCreateItem.Enabled = False
            End If

        Catch ex As Exception
            mstrError = ex.Message
            rtbLog.Text &= "*** dgNewItems_CellClick: " & mstrError & "." & vbNewLine
        End Try

    End Sub

    ''' <summary>
    ''' Sends the values staged by the last row click with the selected class.
    ''' </summary>
    Private Sub btnCreateItem_Click(sender As System.Object, e As System.EventArgs) Handles btnCreateItem.Click

        Try

            ' With no selection SelectedValue is Nothing, which converts to 0 and stops here
            ' before anything is created.
            mlngClassOID = cboClass.SelectedValue
            If mlngClassOID <= 0 Then
                Throw New Exception("Select default class for the item.")
            End If

            ' attempt to create item
            If mobjInventory.CreateNewItem(mlngClassOID, mlngItemNum, mstrItemName, mstrScancode, mcurNC, mcurLP) Then
                dgNewItems.Rows(mintRow).Cells("LineMessage").Value = "added item & scancode"
                ' Cleared on success, and the button stays off until another row is clicked, so the
                ' created row's values are not sent again and no empty item is created.
                mstrItemName = ""
                mstrScancode = ""
                mcurNC = 999
                mcurLP = 999
                btnCreateItem.Enabled = False
            Else
                dgNewItems.Rows(mintRow).Cells("LineMessage").Value = "*** failed to add item!" & mobjInventory.strError
            End If


        Catch ex As Exception
            mstrError = ex.Message
            rtbLog.Text &= "*** : " & mstrError & "." & vbNewLine
            MsgBox(mstrError)
        End Try
    End Sub

    ''' <summary>
    ''' Creates an item for each dgNewItems row with a non-blank Item name, reading each row
    ''' directly instead of the staged fields; results go to each row's LineMessage, and failed
    ''' names are gathered into one message box at the end.
    ''' </summary>
    Private Sub btnCreateItems_Click(sender As System.Object, e As System.EventArgs) Handles btnCreateItems.Click
        Dim lngClassOID As Long = 0
        Dim strItem As String = ""
        Dim strMessage As String = ""
        Dim intRow As Integer
        Try

            lngClassOID = cboClass.SelectedValue
            If lngClassOID <= 0 Then
                Throw New Exception("Select default class for the items.")
            End If

            For intRow = 0 To dgNewItems.Rows.Count - 1

                Try
                    strItem = dgNewItems.Rows(intRow).Cells("Item").Value.trim
                    ' A blank or missing name marks the row and moves on to the next row.
                    If strItem.Length = 0 Then Throw New Exception("empty")
                Catch ex As Exception
                    dgNewItems.Rows(intRow).Cells("LineMessage").Value = "Invalid Item Name: " & ex.Message
                    Continue For
                End Try

                If Not CreateNewItem(lngClassOID, strItem, dgNewItems.Rows(intRow)) Then
                    strMessage &= "*** Failed to create: " & strItem
                End If

            Next

            If strMessage.Trim.Length > 0 Then
                MsgBox(strMessage)
            End If


        Catch ex As Exception
            mstrError = ex.Message
            rtbLog.Text &= "*** : " & mstrError & "." & vbNewLine
            MsgBox(mstrError)
        End Try
    End Sub

    ''' <summary>
    ''' Per-row form of the single-item path: the scancode is required, cost and price fall back as
    ''' in dgNewItems_CellClick, and any failure is written to the row's LineMessage with the item
    ''' name and returned as False instead of thrown.
    ''' </summary>
    Private Function CreateNewItem(plngClassOID As Long,
                                   pstrItemName As String,
                                   prow As DataGridViewRow) As Boolean

        Dim lngItemNum As Long = 999
        Dim strScancode As String = ""
        Dim curNC As Single = 999.99
        Dim curLP As Single = 999.99

        Try

            lngItemNum = 999
            Try
                strScancode = prow.Cells("Scancode").Value.trim
                If strScancode.Length = 0 Then Throw New Exception("empty")
            Catch ex As Exception
                strScancode = ""
                ' A missing scancode ends this row here; the outer catch labels it "invalid
                ' scancode".
                Throw New Exception("invalid scancode")
            End Try

            Try
                ' A bad cost or price is not an error here; it becomes 0 and the fallback below
                ' fills it.
                curNC = prow.Cells("Cost").Value.trim
            Catch ex As Exception
                curNC = 0
            End Try

            Try
                curLP = prow.Cells("Price").Value.trim
            Catch ex As Exception
                curLP = 0
            End Try

            If curNC <= 0 And curLP <= 0 Then
                curNC = 999.99
                curLP = 999.99
            ElseIf curNC <= 0 Then
                curNC = curLP
            ElseIf curLP <= 0 Then
                curLP = curNC
            End If

            ' attempt to create item
            If mobjInventory.CreateNewItem(plngClassOID, lngItemNum, pstrItemName, strScancode, curNC, curLP) Then
                prow.Cells("LineMessage").Value = "added item & scancode"
            Else
                Throw New Exception("*** " & mobjInventory.strError)
            End If

            Return True

        Catch ex As Exception
            mstrError = ex.Message
            prow.Cells("LineMessage").Value = "*** " & pstrItemName & ": " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends the NC and LP cells of each dgImport row whose Update box is ticked, with its ClsOID
    ''' and ItemOID, and writes "Updated" or the inventory error into that row's Message cell.
    ''' </summary>
    Private Sub btnUpdateNCLP_Click(sender As System.Object, e As System.EventArgs) Handles btnUpdateNCLP.Click
        Dim blnSelected As Boolean
        Dim intRow As Integer

        Try

            blnSelected = False
            For intRow = 0 To dgImport.Rows.Count - 1
                ' An empty Update cell holding Nothing reads as False, so the row is skipped.
                blnSelected = CBool(dgImport.Rows(intRow).Cells("Update").Value)

                If blnSelected Then
                    If Not mobjInventory.UpdateItemNCLP(dgImport.Rows(intRow).Cells("ClsOID").Value, _
                                                  dgImport.Rows(intRow).Cells("ItemOID").Value, _
                                                  dgImport.Rows(intRow).Cells("NC").Value, _
                                                  dgImport.Rows(intRow).Cells("LP").Value) Then

                        dgImport.Rows(intRow).Cells("Message").Value = mobjInventory.strError
                    Else
                        dgImport.Rows(intRow).Cells("Message").Value = "Updated"
                    End If

                End If
            Next


        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtItemCol_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub dgCats_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgCats.CellContentClick

    End Sub

End Class
