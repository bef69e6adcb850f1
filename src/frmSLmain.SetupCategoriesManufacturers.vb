' Drives the main maintenance form. On load it creates the shared snapshot object, reads the
' connection settings from the registry and fills the category, manufacturer, snapshot and import
' tabs. Grids and combo boxes bind directly to DataTables held by the snapshot object: the
' category table feeds the category grid and two combo boxes, and the manufacturer table feeds its
' grid and the class-detail manufacturer combo. Clicking a category row fills the class grid,
' clicking a class row fills the class details and item grid, and entering a manufacturer row
' loads that manufacturer's brands. Most handlers catch their own errors and then append them to
' the log box, show them in a message box, or ignore them.
Partial Public Class frmSLmain
    Inherits System.Windows.Forms.Form

#Region "Control Declarations..."

#End Region

#Region "Value Methods"
    ''' <summary>
    ''' Wraps mstrError, the same field that Load and the tab loaders write their last caught
    ''' message into, so a caller can read the most recent failure from the form.
    ''' </summary>
    Public Property strError() As String
        Get
            strError = mstrError
        End Get
        Set(ByVal Value As String)
            mstrError = Value
        End Set
    End Property
    ''' <summary>
    ''' Plain read/write wrapper over mstrMessage, with no checks.
    ''' </summary>
    Public Property strMessage() As String
        Get
            strMessage = mstrMessage
        End Get
        Set(ByVal Value As String)
            mstrMessage = Value
        End Set
    End Property
    ''' <summary>
    ''' Plain read/write wrapper over mstrLog; the on-screen log itself is rtbLog, which the
    ''' handlers below append to directly.
    ''' </summary>
    Public Property strLog() As String
        Get
            strLog = mstrLog
        End Get
        Set(ByVal Value As String)
            mstrLog = Value
        End Set
    End Property
#End Region


#Region "Initial Setup (Load & Close Form, Open & Close Connection) and View Other Assembly Objects"
    '======================
    ' Menu Form and Sub-forms Functions
    '======================
    Private Sub frmSLmain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The snapshot object must exist before the tab loaders run, because each one reads
            ' its tables and counts.
            mobjInvSnapshot = New clsMelriVexSnapshot

            ' Load the Settings (connection) data
            LoadSettingsSection()
            ' Binding cboMnfrCat inside LoadCategoryTab can raise its SelectedIndexChanged
            ' handler, which itself calls LoadManufacturerTab; the explicit call on the next line
            ' then rebinds the manufacturer grid again.
            LoadCategoryTab()
            LoadManufacturerTab()
            LoadInvSnapshotTab()
            LoadImportTab()
        Catch ex As Exception
            ' An exception escaping any loader skips every loader after it; the message is both
            ' logged and shown to the user.
            mstrError = ex.Message
            Me.rtbLog.Text = Me.rtbLog.Text & "*** Load: " & mstrError & "." & vbCrLf
            MsgBox(mstrError)
            Exit Sub
        End Try
    End Sub
#End Region


#Region "Settings Tab"
    '======================
    ' Settings Tab Subs
    '======================
    Private Sub LoadSettingsSection()
        '---------------------------------------------------------------------------------
        'Load the settings page
        '---------------------------------------------------------------------------------
        Try
            ' Creates the global settings object only the first time and reuses it otherwise.
            If gclsSLSettings Is Nothing Then
                gclsSLSettings = New clsSLSettings
            End If
            ' Registry values are read before the boxes are filled, so the boxes show the stored
            ' server and database names.
            gclsSLSettings.LoadGlobalRegistrySettings()

            txtDBServerName.Text = gclsSLSettings.strDBServerName
            txtDatabaseName.Text = gclsSLSettings.strDatabaseName

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the two text boxes into the global settings object and writes them to the registry.
    ''' gclsSLSettings is created by LoadSettingsSection during form load, before this button can be
    ''' clicked.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        '---------------------------------------------------------------------------------
        'Save the settings when prompted
        '---------------------------------------------------------------------------------
        Try
            gclsSLSettings.strDBServerName = txtDBServerName.Text
            gclsSLSettings.strDatabaseName = txtDatabaseName.Text

            gclsSLSettings.SaveGlobalRegistrySettings()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region

#Region "Close Form Gracefully"
    '---------------------------------------------------------------------------------
    'OK and CANCEL buttons will gracefully close the form.
    '---------------------------------------------------------------------------------
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Setting DialogResult before Close lets a caller that opened the form with ShowDialog
        ' tell which button ended it.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

#Region "Category Tab"

    ''' <summary>
    ''' Categories are fetched from the database only while the snapshot's count is zero, so later
    ''' calls reuse the cached table. That one DataTable then becomes the source for the grid and
    ''' both combo boxes, so a change to it shows in all three. Returns True on success, or False
    ''' after logging the error.
    ''' </summary>
    Private Function LoadCategoryTab() As Boolean
        '---------------------------------------------------------------------------------
        'Refreshes Category Tab data in the maintenance screen 
        '---------------------------------------------------------------------------------
        Try
            If mobjInvSnapshot.intCatDBCount = 0 Then
                mobjInvSnapshot.LoadCatDB()
            End If

            Me.dgCats.DataSource = mobjInvSnapshot.dtCatsDB
            Me.dgCats.AutoResizeColumns()

            ' ObjID and MSA stay in the grid although hidden, because dgCats_CellClick reads ObjID
            ' and dgCats_DataBindingComplete reads MSA from each row's cells.
            Me.dgCats.Columns("ObjID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.dgCats.Columns("ObjID").Visible = False

            Me.dgCats.Columns("MSA").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.dgCats.Columns("MSA").Visible = False

            Me.dgCats.Columns("Num").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            ' With ValueMember set to ObjID, SelectedValue yields the category's ID, which
            ' cboMnfrCat_SelectedIndexChanged reads.
            Me.cboMnfrCat.DataSource = mobjInvSnapshot.dtCatsDB
            Me.cboMnfrCat.DisplayMember = "Name"
            Me.cboMnfrCat.ValueMember = "ObjID"

            Me.cboCategory.DataSource = mobjInvSnapshot.dtCatsDB
            Me.cboCategory.DisplayMember = "Name"
            Me.cboCategory.ValueMember = "ObjID"

            Return True
        Catch ex As Exception
            mstrError = ex.Message
            Me.rtbLog.Text = Me.rtbLog.Text & "*** LoadInvSnapshotTab: " & mstrError & "." & vbCrLf
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Reads the clicked row's ObjID, Num and Name, keeps or replaces the current category object,
    ''' and fills the class grid through SuperficialLoad, which is given the values already in the
    ''' grid rather than only the ID.
    ''' </summary>
    Private Sub dgCats_CellClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgCats.CellClick
        '---------------------------------------------------------------------------------
        'Establish the selected category and display existing classes
        '---------------------------------------------------------------------------------
        Try
            Dim varID As Long  'so can display both text and value
            Dim lngNum As Long
            Dim strName As String

            Dim lngColumnIndex As Integer = e.ColumnIndex
            ' A click on a row header gives ColumnIndex -1, so it is clamped to 0 to keep the
            ' Columns lookup in range; a click on the column header row gives RowIndex -1 and is
            ' ignored.
            If lngColumnIndex < 0 Then lngColumnIndex = 0
            If e.RowIndex < 0 Then
                Exit Sub
            End If

            'what column user selected
            Dim strColumnName As String = Me.dgCats.Columns(lngColumnIndex).Name

            'OID of the user selected row
            ' Dictionary is ObjID, Name
            varID = Me.dgCats.Rows(e.RowIndex).Cells("ObjID").Value
            ' Cell values arrive as Object and are converted implicitly to Long and String; a
            ' value that cannot convert throws, and the Catch logs it.
            lngNum = Me.dgCats.Rows(e.RowIndex).Cells("Num").Value
            strName = Me.dgCats.Rows(e.RowIndex).Cells("Name").Value

            If mobjCategory Is Nothing Then
                mobjCategory = New clsSLCategory
            Else
                ' Selecting a different category discards the old object so none of its class data
                ' carries over; clicking the same category again reuses it.
                If mobjCategory.lngObjID <> varID Then
                    mobjCategory = Nothing
                    mobjCategory = New clsSLCategory
                End If
            End If

            ' On failure both grids are blanked, so the previous category's classes are not left
            ' on screen.
            If mobjCategory.SuperficialLoad(varID, lngNum, strName) Then
                LoadClasses()
            Else
                ResetClasses()
            End If

        Catch ex As Exception
            mstrError = ex.Message
            Me.rtbLog.Text = Me.rtbLog.Text & "*** LoadInvSnapshotTab: " & mstrError & "." & vbCrLf
        End Try
    End Sub

    ''' <summary>
    ''' Runs after every rebinding of dgCats, so the colouring is reapplied each time the DataSource
    ''' is set. Only rows whose MSA cell equals exactly "YES" turn green; all others keep the
    ''' default colour.
    ''' </summary>
    Private Sub dgCats_DataBindingComplete(sender As System.Object, e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles dgCats.DataBindingComplete
        'color the MAS categories bright GREEN
        Dim rowIndex As Integer
        For rowIndex = 0 To Me.dgCats.Rows.Count - 1
            If Me.dgCats.Rows(rowIndex).Cells("MSA").Value = "YES" Then
                Me.dgCats.Rows(rowIndex).DefaultCellStyle.BackColor = Color.Green
            End If
        Next

    End Sub

    ''' <summary>
    ''' Handling DataError, even with an empty body, stops the DataGridView from showing its default
    ''' error dialog for cell values it cannot display.
    ''' </summary>
    Private Sub dgCats_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgCats.DataError
        'do nothing

    End Sub

    Private Sub ResetClasses()
        ' Reset/empty the Class grid and items grid. This is run if adding or editing a category fails, or the category has no classes.
        ' This removes the previous entries, and prevents them from mistakenly adding items to it.
        Try
            ' Binding new empty DataTables clears both rows and columns instead of leaving the old
            ' tables attached.
            Me.dgClasses.DataSource = New DataTable
            Me.dgItems.DataSource = New DataTable
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Binds the current category's class table. If a named column is missing, the exception is
    ''' swallowed and the grid stays bound but unformatted.
    ''' </summary>
    Private Sub LoadClasses()
        '---------------------------------------------------------------------------------
        'Refreshes the Class and items grids in the maintenance screen 
        '---------------------------------------------------------------------------------
        Try

            Me.dgClasses.DataSource = mobjCategory.dtClasses
            Me.dgClasses.AutoResizeColumns()
            Me.dgClasses.Columns("objid").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.dgClasses.Columns("objid").Visible = False
            Me.dgClasses.Columns("num").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Works like the category click, but calls a full Load by ID instead of SuperficialLoad.
    ''' </summary>
    Private Sub dgClasses_CellClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgClasses.CellClick
        '---------------------------------------------------------------------------------
        'When a user clicks on a cell, prepare to display the selected category data 
        '---------------------------------------------------------------------------------
        Try
            Dim varID As Long  'so can display both text and value
            Dim lngNum As Long
            Dim strName As String

            Dim lngColumnIndex As Integer = e.ColumnIndex
            If lngColumnIndex < 0 Then lngColumnIndex = 0
            If e.RowIndex < 0 Then
                Exit Sub
            End If

            'what column user selected
            Dim strColumnName As String = Me.dgClasses.Columns(lngColumnIndex).Name

            'OID of the user selected row
            ' Dictionary is ObjID, Name
            varID = Me.dgClasses.Rows(e.RowIndex).Cells("ObjID").Value
            lngNum = Me.dgClasses.Rows(e.RowIndex).Cells("Num").Value
            strName = Me.dgClasses.Rows(e.RowIndex).Cells("Name").Value

            If mobjClass Is Nothing Then
                mobjClass = New clsSLClass
            Else
                ' A different class ID replaces the object; the same ID reuses it, though Load
                ' below still runs again.
                If mobjClass.lngObjID <> varID Then
                    mobjClass = Nothing
                    mobjClass = New clsSLClass
                End If
            End If

            ' False is passed so the number and name boxes stay read-only after a plain selection.
            If mobjClass.Load(varID) Then
                DisplayClassDetails(False)
            Else
                ResetClassDetails()
            End If

        Catch ex As Exception
            mstrError = ex.Message
            Me.rtbLog.Text = Me.rtbLog.Text & "*** dgClasses_CellClick: " & mstrError & "." & vbCrLf
        End Try
    End Sub

    ''' <summary>
    ''' Disabling grpItems keeps the item controls unusable until a class loads successfully, and
    ''' DisplayClassDetails enables it again.
    ''' </summary>
    Private Sub ResetClassDetails()
        ' Reset/empty the item grid. This is run if adding or editing a class fails, or the class has no items.
        ' This removes the previous entries, and prevents them from mistakenly adding items to it.
        Try
            Me.grpItems.Text = "Items in Class: " & "Not Selected"
            Me.grpItems.Enabled = False
            Me.dgItems.DataSource = New DataTable
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' pblnEdit only decides whether the class number and name boxes can be edited; every other
    ''' field is filled the same way either way.
    ''' </summary>
    Private Sub DisplayClassDetails(ByVal pblnEdit As Boolean)
        ' If any line below throws, the remaining fields keep the previous class's values, and the
        ' error goes to the log.
        Try
            ' Populates the Classes and Items groups with details for the relevant Class.
            grpItems.Text = "Items in Class: " & mobjClass.strName
            ' The group may have been disabled by ResetClassDetails after an earlier class failed.
            grpItems.Enabled = True
            Me.lblClassOID.Text = "ID: " & mobjClass.lngObjID
            Me.txtClsNum.Text = mobjClass.lngNum
            Me.txtClsName.Text = mobjClass.strName
            ' The value is matched against cboMnfr's ValueMember, MnfrOID, bound in
            ' LoadManufacturerTab, so the combo shows the class's manufacturer when that OID is
            ' present in dtMnfrDB.
            Me.cboMnfr.SelectedValue = mobjClass.lngMnfrOID
            ' Numeric class fields are put into Text through implicit conversion to string.
            Me.txtU1Oz.Text = mobjClass.sngU1Oz
            Me.txtPSize.Text = mobjClass.intPSize
            Me.txtU1UM.Text = mobjClass.strU1UM
            Me.txtU2UM.Text = mobjClass.strU2UM
            Me.txtU3UM.Text = mobjClass.strU3UM
            Me.txtU4UM.Text = mobjClass.strU4UM
            Me.txtU2QM.Text = mobjClass.intU2QM
            Me.txtU3QM.Text = mobjClass.intU3QM
            Me.txtU4QM.Text = mobjClass.intU4QM
            Me.txtNC.Text = mobjClass.sngNetCost
            Me.txtLP.Text = mobjClass.sngListPrice
            Me.txtClsNum.Enabled = pblnEdit
            Me.txtClsName.Enabled = pblnEdit
            ' The items grid is rebound to the newly loaded class's items, replacing any empty
            ' table left by ResetClassDetails.
            Me.dgItems.DataSource = mobjClass.dtItems
            Me.dgItems.AutoResizeColumns()
            Me.dgItems.Columns("objid").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.dgItems.Columns("objid").Visible = False
            Me.dgItems.Columns("num").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Catch ex As Exception
            mstrError = ex.Message
            Me.rtbLog.Text = Me.rtbLog.Text & "*** DisplayClassDetails: " & mstrError & "." & vbCrLf
        End Try
    End Sub
#End Region

#Region "Manufacturer Tab"

    ''' <summary>
    ''' Uses the same caching as the category tab: manufacturers are fetched only while the count is
    ''' zero. This runs at form load and on every category combo change, so the grid and cboMnfr are
    ''' rebound each time.
    ''' </summary>
    Private Function LoadManufacturerTab() As Boolean
        '---------------------------------------------------------------------------------
        'Refreshes Manufacturer Tab data in the maintenance screen 
        '---------------------------------------------------------------------------------
        Try
            If mobjInvSnapshot.intMnfrCount = 0 Then
                mobjInvSnapshot.LoadManufacturers()
            End If

            Me.dgMnfrs.DataSource = mobjInvSnapshot.dtMnfrDB
            Me.dgMnfrs.AutoResizeColumns()
            ' MnfrOID is hidden but still read by dgMnfrs_RowEnter; Mnfr stays visible and
            ' supplies the brand group's header text.
            Me.dgMnfrs.Columns("MnfrOID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.dgMnfrs.Columns("MnfrOID").Visible = False
            Me.dgMnfrs.Columns("MnfrCd").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.dgMnfrs.Columns("MnfrCd").Visible = False
            Me.dgMnfrs.Columns("Brands").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.dgMnfrs.Columns("Items").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            ' SelectedValue of cboMnfr is a manufacturer OID, which DisplayClassDetails sets from
            ' the class.
            Me.cboMnfr.DataSource = mobjInvSnapshot.dtMnfrDB
            Me.cboMnfr.DisplayMember = "Mnfr"
            Me.cboMnfr.ValueMember = "MnfrOID"

            Return True
        Catch ex As Exception
            mstrError = ex.Message
            Me.rtbLog.Text = Me.rtbLog.Text & "*** LoadManufacturerTab: " & mstrError & "." & vbCrLf
            Return False
        End Try
    End Function

#End Region

#Region "Category Combo Box Sub"


    Private Sub cboMnfrCat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMnfrCat.SelectedIndexChanged
        '---------------------------------------------------------------------------------
        'Each time a new item is selected in the category dropdown update the labels 
        '---------------------------------------------------------------------------------
        Dim lngOID As Long

        Try
            ' Val reads leading digits, so "12" gives 12 and text with no leading digits gives 0.
            ' If SelectedValue is Nothing, ToString throws and the empty Catch leaves the labels
            ' unchanged.
            lngOID = Val(cboMnfrCat.SelectedValue.ToString)
            If mobjCategory Is Nothing Then
                'shouldn't really happen that the object doesn't exist, but let's just double-check
                mobjCategory = New clsSLCategory
            End If

            ' Only a different ID triggers a full Load. With the same ID the existing object is
            ' kept, even if it was built by SuperficialLoad in the grid click.
            If mobjCategory.lngObjID <> lngOID Then
                mobjCategory = Nothing
                mobjCategory = New clsSLCategory
                mobjCategory.Load(lngOID)
            End If

            If Me.cboMnfrCat.SelectedIndex >= 0 Then
                ' The selected category ID is recorded in the snapshot before the manufacturer tab
                ' reloads, and that reload runs in both branches.
                mobjInvSnapshot.lngSelCatOID = mobjCategory.lngObjID

                Me.lblCatID.Text = "Category ID: " & mobjCategory.lngObjID
                Me.txtCatNum.Text = mobjCategory.lngNum.ToString
                Me.txtCatName.Text = mobjCategory.strName
                LoadManufacturerTab()
            Else
                ' With no selection, the snapshot's category is set to 0 and the category fields
                ' are blanked.
                mobjInvSnapshot.lngSelCatOID = 0
                Me.lblCatID.Text = "Category ID: "
                Me.txtCatNum.Text = ""
                Me.txtCatName.Text = ""
                LoadManufacturerTab()
            End If

        Catch ex As Exception
            'do nothing
        End Try
    End Sub
#End Region

#Region "Category Save Button Event and Sub"

    ''' <summary>
    ''' Validated runs after focus leaves the box. Both checks add to one message: "1234567" fails
    ''' only on length, and "abc" fails only on digits because Val gives 0. The Throw just routes
    ''' into the Catch, which shows the message and puts focus back.
    ''' </summary>
    Private Sub txtCatNum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCatNum.Validated
        Dim strError As String = ""
        Try
            If txtCatNum.Text.Trim.Length > 6 Then
                strError &= "Category Number: Invalid length, needs to be 6 or less." & vbCrLf
            End If
            ' Val stops at the first non-digit, so "12ab" passes as 12, while "0", a blank box or
            ' leading letters fail.
            If Val(txtCatNum.Text) = 0 Then
                strError &= "Category Number: Invalid digits, needs to be > 0." & vbCrLf
            End If
            If strError.Trim.Length > 0 Then
                Throw New Exception(strError)
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            txtCatNum.Focus()
        End Try
    End Sub

    Private Sub txtCatName_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCatName.Validated
        Dim strError As String = ""
        Try

            ' Length is checked on the trimmed text, so up to 35 characters pass and an empty name
            ' is not rejected here.
            If txtCatName.Text.Trim.Length > 35 Then
                strError &= "Category Name: Invalid length, needs to be 35 or less." & vbCrLf
            End If
            If strError.Trim.Length > 0 Then
                Throw New Exception(strError)
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            txtCatName.Focus()
        End Try
    End Sub
    ''' <summary>
    ''' Writes the trimmed number and name into the current category object and saves it, showing
    ''' the object's own strError when Save returns False.
    ''' </summary>
    Private Sub btnCatSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCatSave.Click
        '---------------------------------------------------------------------------------
        'Save Category details when clicked  
        '---------------------------------------------------------------------------------
        Try

            ' Val returns a Double, which is converted implicitly to the Long property; "12ab" is
            ' stored as 12.
            mobjCategory.lngNum = Val(txtCatNum.Text.Trim)
            mobjCategory.strName = txtCatName.Text.Trim

            ' Write the new or updated information back to the database.
            If Not mobjCategory.Save Then
                Throw New Exception("Update Error: " & mobjCategory.strError)
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region

#Region "Manufacturers Grid Select Sub"

    ''' <summary>
    ''' Fires whenever the current row changes, including keyboard navigation, not just mouse
    ''' clicks. There is no Try here, so an error reading these cells is not caught in this handler.
    ''' </summary>
    Private Sub dgMnfrs_RowEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgMnfrs.RowEnter
        '---------------------------------------------------------------------------------
        'Load the Manufacturer Datagrid, multiselect is not allowed.  
        '---------------------------------------------------------------------------------
        Dim varMnfrOID As Long
        Dim strColumnName As String

        Dim lngColumnIndex As Integer = e.ColumnIndex
        If lngColumnIndex < 0 Then lngColumnIndex = 0
        If e.RowIndex < 0 Then Exit Sub

        ' Get what column user selected
        strColumnName = Me.dgMnfrs.Columns(lngColumnIndex).Name

        ' OID of the user selected row
        varMnfrOID = Me.dgMnfrs.Rows(e.RowIndex).Cells("MnfrOID").Value

        ' Set Brand & Item Pane header's textboxes which show the Manufacturer's selected name
        Me.grpMnfrBrand.Text = Me.dgMnfrs.Rows(e.RowIndex).Cells("Mnfr").Value
        ' Fills the brand pane for the OID taken from the hidden MnfrOID column.
        UpdateMnfrDetails(varMnfrOID)

    End Sub

    Private Sub dgMnfrs_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgMnfrs.DataError
        'do nothing

    End Sub

    ''' <summary>
    ''' Unlike the category and class handlers, this calls Load even when the ID is unchanged, so
    ''' re-entering the same row reloads that manufacturer.
    ''' </summary>
    Private Sub UpdateMnfrDetails(ByVal plngOID As Long)
        '---------------------------------------------------------------------------------
        'Loads the Brands for the selected Manufacturer  
        '---------------------------------------------------------------------------------
        If mobjManufacturer Is Nothing Then
            mobjManufacturer = New clsSLManufacturer
        Else
            If mobjManufacturer.lngObjID <> plngOID Then
                mobjManufacturer = Nothing
                mobjManufacturer = New clsSLManufacturer
            End If
        End If

        ' When Load fails, ResetBrands clears the brand and item grids so another manufacturer's
        ' brands are not left showing.
        If Not mobjManufacturer.Load(plngOID) Then
            ResetBrands()
        Else
            LoadBrands()
        End If
    End Sub

    Private Sub ResetBrands()
        '---------------------------------------------------------------------------------
        ' empty the brands & items grid. This is run if adding or editing a Manufacturer or Category fails, or the Manufacturer has no items.
        ' This removes the previous entries, and preventing them from mistakenly adding items from other Manufacturers by mistake.
        '---------------------------------------------------------------------------------
        Try
            ' Puts back the generic headers, because dgMnfrs_RowEnter had set the brand group
            ' header to the manufacturer's name.
            Me.grpMnfrBrand.Text = "Brands"
            Me.grpMnfrItems.Text = "Items"
            ' Binding new empty DataTables clears the brand and manufacturer-item grids
            ' completely, columns included.
            Me.dgBrands.DataSource = New DataTable
            Me.dgMnfrItems.DataSource = New DataTable
        Catch ex As Exception
            'do nothing
        End Try
    End Sub


#End Region

End Class
