' Drives one Excel instance through COM interop to build, reopen, fill, format, chart and pivot
' spreadsheet reports saved at the path held in gstrPathFile. A typical run is CreateSpreadsheet,
' which builds the Control, Data and Report sheets, saves and quits. OpenSpreadsheet then reopens
' the file and adds the named cell styles. After that come WSOpen to select a sheet, the WS
' writers and formatters, PTCreate followed by one of the PTUpdate methods, and finally WBClose,
' WBHide or AppExit. The application, workbook, sheet slots, pivot cache and table, and the last
' error text are instance fields that every method shares. Most cell-level methods act on whatever
' sheet is currently active, so the sheet selected last decides where they write.
Option Strict Off
Imports VB = Microsoft.VisualBasic
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' With Option Strict Off, calls through ActiveSheet, ActiveChart and the Object variables are late
''' bound, and numbers and text convert implicitly, e.g. an Integer column passed where a String is
''' expected. Most methods report failure by returning False or by storing a message in mstrError
''' instead of throwing. The plain writers and sizers have no Try, so their COM errors reach the
''' caller. These include WSValue, WSReplace, WSRange, WSColAutofit, WSRowHeight, WSColWidth,
''' WSColMerge and the align helpers.
''' </summary>
Public Class clsSLExcel

    ''' <summary>
    ''' Win32 PostMessage, used by AppExit to queue a message on Excel's main window and return
    ''' without waiting for it to be handled.
    ''' </summary>
    Public Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' Message number that AppExit posts to end Excel's message loop.
    ''' </summary>
    Private Const WM_QUIT As Integer = &H12

    'Object(s) to make connection to Spreadsheet
    Private WithEvents mapp As Excel.Application
    ''' <summary>
    ''' Workbook created or opened last. StartExcel and WBOpen set it, and StopExcel, WBClose,
    ''' WBHide and WSRange act on it directly.
    ''' </summary>
    Private mwb As Excel.Workbook
    ''' <summary>
    ''' Worksheet slots 0 to 40, keyed by sheet position. WSOpen fills them, and PTCreate and
    ''' PCCreate read ranges from them, so a slot must be filled before a pivot table uses it. Sheet
    ''' positions start at 1, so the WSOpen methods never fill slot 0.
    ''' </summary>
    Private mws(40) As Excel.Worksheet

    'Style to format cells.
    Private styleH As Excel.Style 'For reports headers.
    Private styleC As Excel.Style 'For column headers, gray color.
    Private styleR As Excel.Style 'For regular docs, all cells with same style.
    ''' <summary>
    ''' Each style field stays Nothing until OpenSpreadsheet adds the matching named style: StyleH,
    ''' StyleC, StyleR or StyleBold. Callers pass those names as text to WSValue and WSValueCR, and
    ''' WSFormulaCRa applies StyleBold by name.
    ''' </summary>
    Private styleBold As Excel.Style

    'Pivot Table Variables
    Private mPTCache As Excel.PivotCache
    ''' <summary>
    ''' Pivot cache and table built by PTCreate. The PTUpdate methods reshape mPT, and PCCreate
    ''' builds a second table from the same cache.
    ''' </summary>
    Private mPT As Excel.PivotTable
    ''' <summary>
    ''' Page-field settings in slots 0 to 5. Each slot holds a field name, plus, for PCCreate, the
    ''' sheet, row and column of the cell holding the page item to select.
    ''' </summary>
    Private mstrPageField(5) As String
    Private mstrPageFieldSheet(5) As String
    Private mstrPageFieldRow(5) As String
    Private mstrPageFieldCol(5) As String
    Private mstrSelectedPage As String
    ''' <summary>
    ''' Column and row field names in slots 0 to 5. PTUpdate skips an empty slot.
    ''' </summary>
    Private mstrColField(5) As String
    Private mstrRowField(5) As String
    ''' <summary>
    ''' Data-field settings in slots 0 to 15: field name, calculation code and number format.
    ''' PTUpdate reads them from slot 0 up to the index it is given.
    ''' </summary>
    Private mstrDataField(15) As String
    Private mstrDataFieldCalc(15) As String
    Private mstrDataFieldFormat(15) As String

    ''' <summary>
    ''' Last failure message. Methods overwrite it rather than append to it, and nothing in this
    ''' class clears it after a success.
    ''' </summary>
    Private mstrError As String = ""


    'Specify path and name of file where spreadsheet will be saved.
    Public Property strPathFile() As String
        Set(ByVal Value As String)
            ' Stored in the program-wide gstrPathFile, so every instance shares one target path.
            ' CopySpreadsheet, CreateSpreadsheet, OpenSpreadsheet and StopExcel all read it.
            gstrPathFile = Value
        End Set
        Get
            Return gstrPathFile
        End Get
    End Property

    'SPECIFY FIELD PIVOT TABLE SHOULD PAGE (GROUP BY).
    'Specify field if page by field.  This is the GROUP BY field.
    Default Public Property strPageField(ByVal pindex As Integer) As String
        Get
            ' Because this is the Default property, an instance can be indexed directly, so obj(0)
            ' reads or writes page-field slot 0. Indexes outside 0 to 5 throw.
            strPageField = mstrPageField(pindex)
        End Get
        Set(ByVal Value As String)
            mstrPageField(pindex) = Value
        End Set
    End Property
    'strPageFieldSheet
    Public Property strPageFieldSheet(ByVal pindex As Integer) As String
        Get
            ' Holds a sheet position as text. PCCreate passes it to getWSValue, whose sheet
            ' parameter is an Integer, so it must be numeric text.
            strPageFieldSheet = mstrPageFieldSheet(pindex)
        End Get
        Set(ByVal Value As String)
            mstrPageFieldSheet(pindex) = Value
        End Set
    End Property
    'strPageFieldRow
    Public Property strPageFieldRow(ByVal pindex As Integer) As String
        Get
            ' Row number as text, e.g. "4", read by PCCreate to find the page item's cell.
            strPageFieldRow = mstrPageFieldRow(pindex)
        End Get
        Set(ByVal Value As String)
            mstrPageFieldRow(pindex) = Value
        End Set
    End Property
    'strPageFieldCol
    Public Property strPageFieldCol(ByVal pindex As Integer) As String
        Get
            ' Column as a number or a single letter in text. getWSValue turns a letter into its
            ' number through intExcelCol.
            strPageFieldCol = mstrPageFieldCol(pindex)
        End Get
        Set(ByVal Value As String)
            mstrPageFieldCol(pindex) = Value
        End Set
    End Property
    'SPECIFY SELECTED PIVOT TABLE PAGE (SELECTED GROUP)
    'Specify the value of the page field that will be used in page.  This is the SELECTED GROUP
    'that should be included in the page.
    Public Property strSelectedPage() As String
        Set(ByVal Value As String)
            mstrSelectedPage = Value
        End Set
        Get
            Return mstrSelectedPage
        End Get
    End Property

    'SPECIFY HEADERS ONCE EXCEL SPREADSHEET IS POPULATED
    'Specify what fields should be in column or row when report is populated
    'with page value.
    Public Property strColField(ByVal pindex As Integer) As String
        Get
            ' Slots 0 to 5. PTUpdate turns each non-empty name into a column field in slot order.
            strColField = mstrColField(pindex)
        End Get
        Set(ByVal Value As String)
            mstrColField(pindex) = Value
        End Set
    End Property
    Public Property strRowField(ByVal pindex As Integer) As String
        Get
            ' Slots 0 to 5. PTUpdate places these as row fields, collapses them and then expands
            ' only the first item of slot 0.
            strRowField = mstrRowField(pindex)
        End Get
        Set(ByVal Value As String)
            mstrRowField(pindex) = Value
        End Set
    End Property

    'SPECIFY DATA, CALC, FORMAT
    'Specify data field that will be shown in the body of the Pivot report.
    'Specify if the Data to be displayed need to be averaged (with this value, calculated or not.
    'Specify the format of the data.
    Public Property strDataField(ByVal pindex As Integer) As String
        Get
            strDataField = mstrDataField(pindex)
        End Get
        Set(ByVal Value As String)
            mstrDataField(pindex) = Value
        End Set
    End Property
    Public Property strDataFieldCalc(ByVal pindex As Integer) As String
        Get
            ' PTUpdate recognises "Avg", "Cnt", "Min" and "Max". Any other value, including empty,
            ' gives a plain sum.
            strDataFieldCalc = mstrDataFieldCalc(pindex)
        End Get
        Set(ByVal Value As String)
            mstrDataFieldCalc(pindex) = Value
        End Set
    End Property
    Public Property strDataFieldFormat(ByVal pindex As Integer) As String
        Get
            ' Excel number format string such as "#,##0.00", applied to the data field exactly as
            ' given.
            strDataFieldFormat = mstrDataFieldFormat(pindex)
        End Get
        Set(ByVal Value As String)
            mstrDataFieldFormat(pindex) = Value
        End Set
    End Property
    'Returns "Excel Column Row" from ROW (Number) and COL (Number).
    'ie. CR(2, 4) = B4 (Not C12).  Column always preceeded letter.  Subsequent Rs
    'result is A, B, C....Z, AA, BB, CC...etc. 
    'pstrcol - is column and row as string ie. CR(1, 4) = $A$4 (Zero begin)
    Public ReadOnly Property strExcelColRow(ByVal pstrRow As String, ByVal pstrcol As String) As String
        Get
            ' Arguments are the row first, then the column number, both as text. For example,
            ' ("4", "2") gives "$B$4" and ("7", "28") gives "$AB$7".
            Return striExcelColRow(pstrRow, pstrcol)
        End Get
    End Property
    'Return Excel Column Letter From Number (Vs. R1C1)
    Public ReadOnly Property strExcelCol(ByVal pstrcol As String) As String
        Get
            ' Column number as text gives its letters without $ or a row, e.g. "3" gives "C".
            Return striExcelCol(pstrcol)
        End Get 'R1C1 is not valid.
    End Property
    Public ReadOnly Property intExcelCol(ByVal pstrcol As String) As Integer
        Get
            ' Turns a single letter into its column number, e.g. "C" gives 3. Two-letter columns
            ' and unmatched text give 0.
            Return intiExcelCol(pstrcol)
        End Get
    End Property
    ''' <summary>
    ''' Looks the column up in one long string. Index 0 is a padding A, so letters A to Z sit at
    ''' indexes 1 to 26. From index 27 onward come the two-letter names AA to JZ, packed two
    ''' characters each. Column 27+k therefore starts at index 27+2k, which is what 2*intCol-27
    ''' computes, so columns 1 to 286 are covered. Val gives 0 for non-numeric text, which lands on
    ''' the padding A. A column past 286 or below 0 makes Substring throw, and the catch returns the
    ''' relative "A1" instead of an absolute address.
    ''' </summary>
    Private Function striExcelColRow(ByVal pstrRow As String, ByVal pstrcol As String) As String
        Dim ptrAlphabet As String
        Dim intPtrC As Integer
        Dim intPtrR As Integer
        Dim intCol As Integer

        ptrAlphabet = "AABCDEFGHIJKLMNOPQRSTUVWXYZ"

        intCol = Val(pstrcol)
        Try
            ptrAlphabet = ptrAlphabet + "AAABACADAEAFAGAHAIAJAKALAMANAOAPAQARASATAUAVAWAXAYAZ"
            ptrAlphabet = ptrAlphabet + "BABBBCBDBEBFBGBHBIBJBKBLBMBNBOBPBQBRBSBTBUBVBWBXBYBZ"
            ptrAlphabet = ptrAlphabet + "CACBCCCDCECFCGCHCICJCKCLCMCNCOCPCQCRCSCTCUCVCWCXCYCZ"
            ptrAlphabet = ptrAlphabet + "DADBDCDDDEDFDGDHDIDJDKDLDMDNDODPDQDRDSDTDUDVDWDXDYDZ"
            ptrAlphabet = ptrAlphabet + "EAEBECEDEEEFEGEHEIEJEKELEMENEOEPEQERESETEUEVEWEXEYEZ"
            ptrAlphabet = ptrAlphabet + "FAFBFCFDFEFFFGFHFIFJFKFLFMFNFOFPFQFRFSFTFUFVFWFXFYFZ"
            ptrAlphabet = ptrAlphabet + "GAGBGCGDGEGFGGGHGIGJGKGLGMGNGOGPGQGRGSGTGUGVGWGXGYGZ"
            ptrAlphabet = ptrAlphabet + "HAHBHCHDHEHFHGHHHIHJHKHLHMHNHOHPHQHRHSHTHUHVHWHXHYHZ"
            ptrAlphabet = ptrAlphabet + "IAIBICIDIEIFIGIHIIIJIKILIMINIOIPIQIRISITIUIVIWIXIYIZ"
            ptrAlphabet = ptrAlphabet + "JAJBJCJDJEJFJGJHJIJJJKJLJMJNJOJPJQJRJSJTJUJVJWJXJYJZ"

            ' Single letters come straight from the index: column 1 reads index 1 (A) and column
            ' 26 reads index 26 (Z).
            If intCol <= 26 Then
                Return "$" & ptrAlphabet.Substring(intCol, 1) & "$" & pstrRow
            Else
                intPtrC = intCol + intCol - 27     'Works Letter 1 - 26, 2 - 29, 3-31....
                intPtrR = intPtrC + 2              'No Wroking
                ' Example: column 53 gives 2*53-27 = 79. The pair at index 79 is the 27th pair,
                ' which is BA, the 53rd column.
                Return "$" & ptrAlphabet.Substring(intPtrC, 2) & "$" & pstrRow
            End If
        Catch ex As Exception
            Return "A1"
        End Try
    End Function
    ''' <summary>
    ''' Uses the same padded table and arithmetic as striExcelColRow but returns only the letters.
    ''' Any failure, such as a column past 286, gives "A".
    ''' </summary>
    Private Function striExcelCol(ByVal pstrcol As String) As String
        Dim ptrAlphabet As String
        Dim intPtrC As Integer
        Dim intPtrR As Integer
        Dim intCol As Integer

        ptrAlphabet = "AABCDEFGHIJKLMNOPQRSTUVWXYZ"

        intCol = Val(pstrcol)
        Try
            ptrAlphabet = ptrAlphabet + "AAABACADAEAFAGAHAIAJAKALAMANAOAPAQARASATAUAVAWAXAYAZ"
            ptrAlphabet = ptrAlphabet + "BABBBCBDBEBFBGBHBIBJBKBLBMBNBOBPBQBRBSBTBUBVBWBXBYBZ"
            ptrAlphabet = ptrAlphabet + "CACBCCCDCECFCGCHCICJCKCLCMCNCOCPCQCRCSCTCUCVCWCXCYCZ"
            ptrAlphabet = ptrAlphabet + "DADBDCDDDEDFDGDHDIDJDKDLDMDNDODPDQDRDSDTDUDVDWDXDYDZ"
            ptrAlphabet = ptrAlphabet + "EAEBECEDEEEFEGEHEIEJEKELEMENEOEPEQERESETEUEVEWEXEYEZ"
            ptrAlphabet = ptrAlphabet + "FAFBFCFDFEFFFGFHFIFJFKFLFMFNFOFPFQFRFSFTFUFVFWFXFYFZ"
            ptrAlphabet = ptrAlphabet + "GAGBGCGDGEGFGGGHGIGJGKGLGMGNGOGPGQGRGSGTGUGVGWGXGYGZ"
            ptrAlphabet = ptrAlphabet + "HAHBHCHDHEHFHGHHHIHJHKHLHMHNHOHPHQHRHSHTHUHVHWHXHYHZ"
            ptrAlphabet = ptrAlphabet + "IAIBICIDIEIFIGIHIIIJIKILIMINIOIPIQIRISITIUIVIWIXIYIZ"
            ptrAlphabet = ptrAlphabet + "JAJBJCJDJEJFJGJHJIJJJKJLJMJNJOJPJQJRJSJTJUJVJWJXJYJZ"

            If intCol <= 26 Then
                Return ptrAlphabet.Substring(intCol, 1)
            Else
                intPtrC = intCol + intCol - 27     'Works Letter 1 - 26, 2 - 29, 3-31....
                intPtrR = intPtrC + 1              'No Wroking
                Return ptrAlphabet.Substring(intPtrC, 2)
            End If
        Catch ex As Exception
            Return "A"
        End Try
    End Function
    ''' <summary>
    ''' Scans the padded alphabet from index 1, so A gives 1 and Z gives 26. A value that matches no
    ''' letter runs the loop to index 27, one past the end. Indexing there throws, and the catch
    ''' returns 0. Multi-letter text takes the same route, because it never equals a single
    ''' character.
    ''' </summary>
    Private Function intiExcelCol(ByVal pstrcol As String) As String
        Dim ptrAlphabet As String
        Dim intCol As Integer

        ptrAlphabet = "AABCDEFGHIJKLMNOPQRSTUVWXYZ"

        intCol = 0
        Try
            For intCol = 1 To ptrAlphabet.Length
                If pstrcol = ptrAlphabet(intCol) Then
                    Exit For
                End If
            Next
            Return intCol
        Catch ex As Exception
            Return 0
        End Try

    End Function

    'Return error description after a procedure fails.
    Public Property strError() As String
        Get
            Return mstrError
        End Get
        Set(ByVal Value As String)
            mstrError = Value
        End Set
    End Property

    'FUNCTION: CopySpreadsheet
    'Copy spreadsheet to paso folder.
    Public Function CopySpreadsheet(ByVal pstrPathFileToCopy As String) As Boolean
        ' Copies the file to gstrPathFile and then opens the copy with OpenSpreadsheet, so on
        ' success the copy is open in Excel with the named styles added. File.Copy is called
        ' without overwrite, so an existing file at the destination makes it throw, and the method
        ' returns False with "Could not copy source." A missing source returns False before any
        ' copy is tried.
        Try
            If System.IO.File.Exists(pstrPathFileToCopy) Then
                Try
                    System.IO.File.Copy(pstrPathFileToCopy, gstrPathFile)
                    If Not OpenSpreadsheet() Then
                        mstrError = "Copied but couldn't open. "
                        ' Exit Function leaves the return value at its default of False, so the
                        ' caller sees a failure even though the copy exists on disk.
                        Exit Function
                    End If
                    CopySpreadsheet = True
                Catch ex As Exception
                    mstrError = "Could not copy source. " & ex.Message
                    CopySpreadsheet = False
                End Try
            Else
                mstrError = "File doesn't exist, cannot copy it."
                CopySpreadsheet = False
            End If
        Catch excom As System.Runtime.InteropServices.COMException
            mapp.Interactive = True
            strError = "Excel Error: " & excom.Source & "  " & Hex(excom.ErrorCode) & " " & excom.Message
            'After an error, should we do everything from beginning, Will go back, First close - Second Open.
            CopySpreadsheet = False
        Catch ex As Exception
            mapp.Interactive = True
            strError = "Net Error: " & ex.Source & " " & ex.Message
            CopySpreadsheet = False
        Finally
            Try
            Catch exfinally As Exception

            End Try
        End Try
    End Function

    'FUNCTION: CreateSpreadsheet
    'From begining, assuming spreadsheet doesn't exist.  Create it and add headers for:
    'Control, Data and Report tabs.
    'strPathFile is id for which spreadsheet are we using.
    Public Function CreateSpreadsheet() As Boolean
        ' Runs its steps in a fixed order. The version check creates the Excel application if none
        ' exists, and StartExcel reuses it and adds a new workbook. WSOpen then names sheets 1 to
        ' 3, and StopExcel saves to gstrPathFile and quits. Each failing step throws with its
        ' stage as a prefix, so strError shows which step stopped the run. After success Excel is
        ' closed and mapp is Nothing, so OpenSpreadsheet must run before any sheet work.
        Try
            If AppCheckXLVersion() = False Then Throw New Exception("Version conflict: " & mstrError)
            ' A failed path check only shows a message box, and creation carries on with the same
            ' path.
            If PerformPathFileValidation(gclsSLSettings.strImportPath, gstrPathFile, mstrError) = False _
            Then MsgBox(mstrError)

            'Start excel app and create spreadsheet.
            If StartExcel() = False Then Throw New Exception("Excel Start: " & mstrError)

            ' Interactive is turned off while sheets are selected and renamed, which blocks
            ' keyboard and mouse input that could change the active sheet between WSOpen's select
            ' and rename. It is turned back on before saving.
            mapp.Interactive = False
            'Move to building spreadsheet.  Make sheets with names.
            'There are 3 sheets: Control, Data, Report.
            If WSOpen(1, "Control") = False Then Throw New Exception("WSOpen1: " & mstrError)
            If WSOpen(2, "Data") = False Then Throw New Exception("WSOpen2: " & mstrError)
            If WSOpen(3, "Report") = False Then Throw New Exception("WSOpen3: " & mstrError)
            mapp.Interactive = True

            If StopExcel() = False Then Throw New Exception("Excel Stop: " & mstrError)
        Catch excom As System.Runtime.InteropServices.COMException
            mapp.Interactive = True
            strError = "Excel Error: " & excom.Source & "  " & Hex(excom.ErrorCode) & " " & excom.Message
            'After an error, should we do everything from beginning, Will go back, First close - Second Open.
            Return False
        Catch ex As Exception
            mapp.Interactive = True
            strError = "Net Error: " & ex.Source & " " & ex.Message
            Return False
        Finally
            Try
            Catch ex As Exception

            End Try
        End Try
        Return True
    End Function
    'Part of it but without creating Data and Report Tabs.
    Public Function CreateSpreadsheetNoTabs() As Boolean
        ' Follows the same sequence as CreateSpreadsheet, but only position 1 is renamed Control.
        ' Any other sheets the new workbook starts with keep Excel's default names.
        Try
            If AppCheckXLVersion() = False Then Throw New Exception("Version conflict: " & mstrError)
            If PerformPathFileValidation(gclsSLSettings.strImportPath, gstrPathFile, mstrError) = False _
           Then MsgBox(mstrError)

            'Start excel app and create spreadsheet.
            If StartExcel() = False Then Throw New Exception("Excel Start: " & mstrError)

            mapp.Interactive = False
            'Move to building spreadsheet.  Make the Control sheet only.
            If WSOpen(1, "Control") = False Then Throw New Exception("WSOpen1: " & mstrError)
            mapp.Interactive = True

            If StopExcel() = False Then Throw New Exception("Excel Stop: " & mstrError)
        Catch excom As System.Runtime.InteropServices.COMException
            mapp.Interactive = True
            strError = "Excel Error: " & excom.Source & "  " & Hex(excom.ErrorCode) & " " & excom.Message
            'After an error, should we do everything from beginning, Will go back, First close - Second Open.
            Return False
        Catch ex As Exception
            mapp.Interactive = True
            strError = "Net Error: " & ex.Source & " " & ex.Message
            Return False
        Finally
            Try
            Catch ex As Exception

            End Try
        End Try
        Return True
    End Function

    'FUNCTION: OpenSpreadsheet
    'Open spreadsheet already created.  Including styles for formating.
    'strPathFile is id for which spreadsheet are we using.
    Public Function OpenSpreadsheet() As Boolean

        Try

            ' WBOpen also makes the opened file the active workbook, so the styles below are added
            ' to that file.
            If Not WBOpen(gstrPathFile) Then Throw New Exception("WB Open: " & mstrError)

            ' Each style is added only while its field is Nothing. The styles are therefore
            ' created on this instance's first successful open, and the cached objects are reused
            ' after that.
            If styleH Is Nothing Then
                'Create default style for reports headers.
                styleH = mapp.ActiveWorkbook.Styles.Add("StyleH")
                styleH.Font.Name = "Arial"
                styleH.Font.Size = 10
                ' ToOle turns the .NET color into the integer BGR value that Excel's Color
                ' properties expect.
                styleH.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black)
                styleH.Font.Bold = True
            End If
            If styleC Is Nothing Then
                'Create default style for columns headers.
                styleC = mapp.ActiveWorkbook.Styles.Add("StyleC")
                styleC.Font.Name = "Arial"
                styleC.Font.Size = 10
                styleC.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black)
                styleC.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Gray)
                styleC.Interior.Pattern = Excel.XlPattern.xlPatternSolid
                styleC.Font.Bold = True
            End If

            If styleR Is Nothing Then
                'Create default style for details.
                styleR = mapp.ActiveWorkbook.Styles.Add("StyleR")
                styleR.Font.Name = "Arial"
                styleR.Font.Size = 10
                styleR.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black)
            End If

            If styleBold Is Nothing Then
                'Create default style bold .
                styleBold = mapp.ActiveWorkbook.Styles.Add("StyleBold")
                styleBold.Font.Name = "Arial"
                styleBold.Font.Size = 10
                styleBold.Font.Bold = True
            End If

            ' Alerts are turned off before saving so Excel writes without asking. Nothing here
            ' turns them back on, so they stay off for the rest of the session, including merges
            ' and later saves.
            mapp.AlertBeforeOverwriting = False
            mapp.DisplayAlerts = False
            mapp.SaveWorkspace()
            mapp.Save()
        Catch excom As System.Runtime.InteropServices.COMException
            mapp.Interactive = True
            strError = "Excel Error: " & excom.Source & "  " & Hex(excom.ErrorCode) & " " & excom.Message
            'After an error, should we do everything from beginning, Will go back, First close - Second Open.
            Return True
        Catch ex As Exception
            mapp.Interactive = True
            strError = "Net Error: " & ex.Source & " " & ex.Message
            Return False
        End Try
        Return True
    End Function

    'Return worksheet object designated by index, wsIndex.
    Public Sub WSOpen(ByVal pstrname As String)
        ' Looks for a worksheet with exactly this name and stores it in the slot equal to its
        ' position. It neither selects nor activates the sheet, so methods working on ActiveSheet
        ' still write to the sheet that was active before.
        Dim blnFound As Boolean = False
        Dim i As Integer
        Try
            For i = 1 To mapp.Worksheets.Count
                If mapp.Worksheets(i).Name = pstrname Then
                    mws(i) = mapp.Worksheets(i)
                    blnFound = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Rethrows with only the message, so the caller gets a plain Exception and not the
            ' original COMException with its error code.
            Throw New Exception(ex.Message)
        End Try
        If Not blnFound Then
            WSAdd(pstrname)
        End If
    End Sub

    'PRESET TO PRINT SHEET IN LANDSCAPE, FIT TO ONE PAGE WIDE
    Public Sub WSPageSetup()
        ' Zoom must be False for FitToPagesWide and FitToPagesTall to take effect. The width is
        ' then shrunk to one page, while the rows flow onto as many pages as needed, up to 100.
        ' Errors are swallowed and not recorded in mstrError.
        Try
            mapp.ActiveSheet.pageSetup.Orientation = Excel.XlPageOrientation.xlLandscape
            mapp.ActiveSheet.PageSetup.Zoom = False
            mapp.ActiveSheet.PageSetup.FitToPagesWide = 1
            mapp.ActiveSheet.PageSetup.FitToPagesTall = 100
        Catch ex As Exception

        End Try

    End Sub
 
    Public Sub WSFormat(ByVal pstrRC As String)
        ' Adds a data bar conditional format to the given range of the active sheet. Errors are
        ' ignored without touching mstrError.
        Dim fc As Excel.FormatConditions
        Dim rng As Excel.Range
        Try
            rng = mapp.ActiveSheet.Range(pstrRC)
            fc = rng.FormatConditions.AddDatabar
        Catch ex As Exception

        End Try
    End Sub
    Public Sub WSFormat(ByVal pstrRC As String, ByVal pstrFormat As String)
        Dim rng As Excel.Range
        ' Sets the number format on the range, e.g. "0.00%". A bad address or format is silently
        ' ignored.
        Try
            rng = mapp.ActiveSheet.Range(pstrRC)
            rng.NumberFormat = pstrFormat
        Catch ex As Exception

        End Try
    End Sub
    Public Sub WSFormatCol(ByVal pintCol As Integer, ByVal pstrFormat As String)
        Dim rng As Excel.Range
        Dim pstrcol As String
        Try
            'convert column from numeric value to letter.
            pstrcol = striExcelCol(pintCol)
            rng = mapp.ActiveSheet.Range(pstrcol & ":" & pstrcol)
            rng.NumberFormat = pstrFormat
        Catch ex As Exception

        End Try
    End Sub

    Public Sub WSFormatColAlign(ByVal pintCol As Integer, ByVal pstrAlign As String)
        Dim rng As Excel.Range
        Dim pstrcol As String
        Try
            'convert column from numeric value to letter.
            pstrcol = striExcelCol(pintCol)
            rng = mapp.ActiveSheet.Range(pstrcol & ":" & pstrcol)
            ' "NONE" leaves the column untouched, while "CENTER" and "RIGHT" call the matching
            ' helpers. Any other text, including empty, left-aligns the column.
            Select Case pstrAlign
                Case "NONE"
                    Exit Sub
                Case "CENTER"
                    WSCenterAlign(pstrcol & ":" & pstrcol)
                Case "RIGHT"
                    WSRightAlign(pstrcol & ":" & pstrcol)
                Case Else
                    WSLeftAlign(pstrcol & ":" & pstrcol)
            End Select
        Catch ex As Exception

        End Try
    End Sub

    'PRESET TO PRINT SHEET IN PORTRAIT AT 60% ZOOM
    Public Sub WSPageSetupP()
        Dim rng As Excel.Range
        ' Prints portrait at a fixed 60 percent scale. A numeric Zoom means Excel scales by that
        ' percentage instead of fitting to pages.
        Try
            mapp.ActiveSheet.pageSetup.Orientation = Excel.XlPageOrientation.xlPortrait
            mapp.ActiveSheet.PageSetup.Zoom = 60
            rng = mapp.ActiveSheet.range("A:C")
        Catch ex As Exception

        End Try
    End Sub
    Public Sub WSPageSetupP(ByVal pintZoom As Integer, ByVal pblnGridLines As Boolean, ByVal psngLM As Single, ByVal psngRM As Single)
        ' Margins here go straight through in points, unlike WSPageSetupMargin, which takes
        ' inches. Gridlines print only when pblnGridLines is True.
        Try
            mapp.ActiveSheet.pageSetup.Orientation = Excel.XlPageOrientation.xlPortrait
            mapp.ActiveSheet.PageSetup.Zoom = pintZoom
            mapp.ActiveSheet.PageSetup.PrintGridLines = pblnGridLines
            mapp.ActiveSheet.PageSetup.FitToPagesWide = 1
            mapp.ActiveSheet.PageSetup.LeftMargin = psngLM
            mapp.ActiveSheet.pagesetup.RightMargin = psngRM
        Catch ex As Exception

        End Try

    End Sub
    Public Sub WSPageSetupZoom(ByVal pint As Integer)
        Try
            ' Zoom is the print scale as a percentage. Excel accepts 10 to 400, and an
            ' out-of-range value is rejected and the error swallowed here.
            mapp.ActiveSheet.PageSetup.Zoom = pint
        Catch ex As Exception

        End Try

    End Sub
    Public Sub WSPageSetupTitleRows(ByVal pstr As String)
        Try
            ' Rows to repeat at the top of every printed page, given as an address such as
            ' "$1:$3".
            mapp.ActiveSheet.PageSetup.PrintTitleRows = pstr
        Catch ex As Exception

        End Try
    End Sub
    'Set page margins, given in inches and converted to points (72 points per inch).
    Public Sub WSPageSetupMargin(ByVal psngLeft As Single, ByVal psngRight As Single, ByVal psngTop As Single, ByVal psngBottom As Single)
        Try
            ' Example: a left margin of 0.5 inch becomes 36 points.
            mapp.ActiveSheet.pageSetup.LeftMargin = psngLeft * 72
            mapp.ActiveSheet.PageSetup.RightMargin = psngRight * 72
            mapp.ActiveSheet.PageSetup.TopMargin = psngTop * 72
            mapp.ActiveSheet.PageSetup.BottomMargin = psngBottom * 72
            ' Header and footer are set in their own Try, so their errors are ignored separately
            ' from the margin settings above.
            Try
                mapp.ActiveSheet.PageSetup.Header = 0
                mapp.ActiveSheet.PageSetup.Footer = 0
            Catch ex As Exception

            End Try
        Catch ex As Exception

        End Try
    End Sub
    Public Sub WSValue(ByVal pstrRC As String, ByVal pstrValue As String)
        Dim rng As Excel.Range
        ' Writes to the active sheet. There is no Try, so a bad address or protected cell raises a
        ' COMException to the caller.
        rng = mapp.ActiveSheet.Range(pstrRC)
        rng.Value2 = pstrValue
    End Sub
    Public Sub WSReplace(ByVal pstrRC As String, ByVal pstrValueToFind As String, ByVal pstrNewValue As String)
        Dim rng As Excel.Range
        rng = mapp.ActiveSheet.Range(pstrRC)
        ' Replaces every occurrence of the text inside the range. Only the two texts are passed,
        ' so Excel applies its remembered Find/Replace options for case and whole-cell matching.
        rng.Replace(pstrValueToFind, pstrNewValue)
    End Sub
    Public Sub WSValue(ByVal pstrRC As String, ByVal pstrValue As String, ByVal pstrStyle As String)
        Dim rng As Excel.Range
        rng = mapp.ActiveSheet.Range(pstrRC)
        rng.Value2 = pstrValue
        ' The style is a named style of the workbook, such as StyleH from OpenSpreadsheet. A name
        ' the workbook lacks raises an error to the caller.
        rng.Style = pstrStyle
    End Sub
    Public Sub WSValue(ByVal pstrRC As String, ByVal pstrValue As String, ByVal pstrStyle As String, ByVal pstrFormat As String)
        Dim rng As Excel.Range
        rng = mapp.ActiveSheet.Range(pstrRC)
        rng.Value2 = pstrValue
        rng.Style = pstrStyle
        ' NumberFormat is set after Style because applying a style also replaces the cell's number
        ' format.
        rng.NumberFormat = pstrFormat
    End Sub
   
    Public Sub WSValue(ByVal pstrRC As String, ByVal pstrValue As String, ByVal pstrStyle As String, ByVal pstrFormat As String, ByVal pblnBold As Boolean, ByVal pblnUnderline As Boolean)
        Dim rng As Excel.Range
        rng = mapp.ActiveSheet.Range(pstrRC)
        rng.Value2 = pstrValue
        rng.Style = pstrStyle
        ' An empty format keeps whatever the style set. Bold and underline are only ever turned
        ' on, so False leaves the style's own setting in place.
        If pstrFormat <> "" Then rng.NumberFormat = pstrFormat
        If pblnBold Then
            rng.Font.Bold = pblnBold
        End If
        If pblnUnderline Then
            rng.Font.Underline = pblnUnderline
        End If
    End Sub
    Public Sub WSValue(ByVal pstrRC As String, ByVal pstrValue As String, ByVal pstrStyle As String, ByVal pintSize As Integer)
        Dim rng As Excel.Range
        rng = mapp.ActiveSheet.Range(pstrRC)
        rng.Value2 = pstrValue
        rng.Style = pstrStyle
        ' A size of 0 or less keeps the style's font size, which is 10 for every style
        ' OpenSpreadsheet adds.
        If pintSize > 0 Then rng.Font.Size = pintSize
    End Sub
 
    Public Sub WSRange(ByVal pstrNm As String, ByVal pstrValue As String)
        ' Adds a workbook-level name on mwb. pstrValue is formula text such as
        ' "='YTD'!$A$5:$A$20", which chart series can then refer to by name.
        mwb.Names.Add(Name:=pstrNm, RefersTo:=pstrValue)
    End Sub
    Public Sub WSColAutofit(ByVal pstrRange As String)
        Dim rng As Excel.Range
        ' An empty address does nothing. Otherwise every column touched by the range is fitted to
        ' its widest content.
        If pstrRange.Length > 0 Then
            rng = mapp.ActiveSheet.Range(pstrRange)
            rng.Columns.AutoFit()
        End If
    End Sub
    Public Sub WSColAutofit(ByVal pintBegCol As Integer, ByVal pintEndCol As Integer)

        Dim rng As Excel.Range
        Dim pstrBegCol As String = ""
        Dim pstrEndCol As String = ""
        Dim pstrRangeCol As String = ""

        ' Both columns must be above 0. For example, (2, 5) fits "B:E" and (3, 3) fits "C:C".
        If pintBegCol > 0 And pintEndCol > 0 Then
            If pintBegCol = pintEndCol Then
                pstrBegCol = Me.strExcelCol(pintBegCol)
                pstrEndCol = pstrBegCol
                pstrRangeCol = pstrBegCol & ":" & pstrEndCol
            Else
                pstrBegCol = Me.strExcelCol(pintBegCol)
                pstrEndCol = Me.strExcelCol(pintEndCol)
                pstrRangeCol = pstrBegCol & ":" & pstrEndCol
            End If
            rng = mapp.ActiveSheet.Range(pstrRangeCol)
            rng.Columns.AutoFit()
        End If
    End Sub
    ''' <summary>
    ''' Height in points, rounded to an Integer. WSRowHeightSNG takes fractional heights.
    ''' </summary>
    Public Sub WSRowHeight(ByVal pstrRange As String, ByVal pintHeight As Integer)
        Dim rng As Excel.Range
        If pstrRange.Length > 0 Then
            rng = mapp.ActiveSheet.Range(pstrRange)
            rng.RowHeight = pintHeight
        End If
    End Sub
    Public Sub WSRowHeightSNG(ByVal pstrRange As String, ByVal psngHeight As Single)
        Dim rng As Excel.Range
        If pstrRange.Length > 0 Then
            rng = mapp.ActiveSheet.Range(pstrRange)
            rng.RowHeight = psngHeight
        End If
    End Sub
    ''' <summary>
    ''' Width in Excel's character-width units. WSColWidthSNG accepts fractions.
    ''' </summary>
    Public Sub WSColWidth(ByVal pstrRange As String, ByVal pintWidth As Integer)
        Dim rng As Excel.Range
        If pstrRange.Length > 0 Then
            rng = mapp.ActiveSheet.Range(pstrRange)
            rng.ColumnWidth = pintWidth
        End If
    End Sub
    Public Sub WSColWidthSNG(ByVal pstrRange As String, ByVal psngWidth As Single)
        Dim rng As Excel.Range
        If pstrRange.Length > 0 Then
            rng = mapp.ActiveSheet.Range(pstrRange)
            rng.ColumnWidth = psngWidth
        End If
    End Sub
    Public Sub WSColMerge(ByVal pstrRange As String)
        Dim rng As Excel.Range
        ' Merges the range and turns on wrapping, so text in the merged cell breaks across the
        ' combined width. With alerts off, as OpenSpreadsheet leaves them, Excel keeps only the
        ' top-left value without asking.
        If pstrRange.Length > 0 Then
            rng = mapp.ActiveSheet.Range(pstrRange)
            rng.MergeCells = True
            rng.WrapText = True
        End If
    End Sub
    'Return Worksheet Value
    Public Function getWSValue(ByVal pintSheet As Integer, ByVal pstrRow As String, ByVal pstrCol As String) As String
        ' Reads from any sheet by workbook position without activating it. A letter column such as
        ' "B" is first turned into "2", because strExcelColRow expects a column number. Errors
        ' store the message in mstrError and return an empty string.
        Dim wks As Excel.Worksheet
        Dim strvalue As String = ""
        Dim pstrWSRC As String = ""

        Try
            If Not IsNumeric(pstrCol) Then
                pstrCol = Me.intExcelCol(pstrCol).ToString
            End If
            wks = mapp.ActiveWorkbook.Sheets(pintSheet)
            pstrWSRC = strExcelColRow(pstrRow, pstrCol)   'get the column
            ' An empty cell gives Nothing. Numbers come back as text, with a decimal point under any
            ' regional settings.
            Dim objValue As Object = wks.Range(pstrWSRC).Value
            If TypeOf objValue Is Double Then strvalue = CDbl(objValue).ToString(Globalization.CultureInfo.InvariantCulture) Else strvalue = objValue
            Return strvalue
        Catch ex As Exception
            Me.mstrError = ex.Message
            Return strvalue
        End Try
    End Function

    'Return row and column location than contain value for field.
    Public Function findWSValue(ByVal pstrFind As String, ByVal pintSheet As Integer, ByVal pstrCol As String, ByVal pintStartRow As Integer) As String

        ' Searches one column, given as a column number in text, for a row whose text equals the
        ' trimmed target, and returns that row number as text. It treats the column as sorted
        ' ascending by number. A cell whose numeric value is larger than the target ends a pass,
        ' and so does an empty cell. Rows above 4 are never searched.
        Dim wks As Excel.Worksheet
        Dim strvalue As String = ""
        Dim pstrWSCR As String = ""

        Try
            wks = mapp.ActiveWorkbook.Sheets(pintSheet)
            pstrWSCR = strExcelCol(pstrCol) & ":" & strExcelCol(pstrCol)   'get the column
            ' Start rows below 4 are raised to 4, so the first pass never looks above row 4.
            If pintStartRow < 4 Then pintStartRow = 4
            ' The upper bound is the row count of the whole column, so the first pass normally
            ' ends through one of the stops below.
            For r As Integer = pintStartRow To wks.Range(pstrWSCR).Rows.Count
                strvalue = Me.getWSValue(pintSheet, r.ToString, pstrCol)
                ' Example: searching for "15" in rows holding 10, 12 and 17 leaves this pass at 17
                ' without a match. Val treats empty and non-numeric text as 0.
                If Val(strvalue) > Val(pstrFind) Then Exit For
                If strvalue Is Nothing Then Exit For
                If strvalue = Trim(pstrFind) Then
                    Return r.ToString
                End If
            Next
            'Didn't find it from the start row on.  Look before the start row.
            For r As Integer = 4 To pintStartRow
                strvalue = Me.getWSValue(pintSheet, r.ToString, pstrCol)
                ' In this pass, a larger value or an empty cell ends the whole search with "0"
                ' instead of just leaving the loop.
                If Val(strvalue) > Val(pstrFind) Then Return 0
                If strvalue Is Nothing Then Return 0
                If strvalue = Trim(pstrFind) Then
                    Return r.ToString
                End If
            Next
            ' A value found in neither pass returns "0", as the early stops above do.
            Return 0
        Catch ex As Exception
            Me.mstrError = ex.Message
            Return strvalue
        End Try
    End Function

    'ADD A DATA BAR TO THE FORMAT CONDITIONS OF THE COLUMN
    Public Sub WSCondFormatCol(ByVal pstrCol As String, ByVal pstrValue1 As String, ByVal pstrValue2 As String)
        Dim rng As Excel.Range

        ' The range is fetched outside the Try, so a bad address throws to the caller. Only the
        ' data bar step is guarded.
        rng = mapp.ActiveSheet.Range(pstrCol)
        Try
            rng.FormatConditions.AddDatabar()
        Catch ex As Exception
            mstrError = ex.Message
        End Try

    End Sub

    'PRESET SPREADSHEET DATA FOR INCREMENCE OF COLUMN VALUES IS ASCENDING ORDER
    Public Sub WSSort(ByVal pstrDataRange As String, ByVal pstrSortRange As String)
        Dim rng As Excel.Range

        Try

            rng = mapp.ActiveSheet.Range(pstrDataRange)

            ' Sorts the rows of the range ascending on the single key column. Header xlYes keeps
            ' the range's first row in place as a header. Order2 and Order3 are given without
            ' keys, so only Key1 affects the order.
            rng.Sort(Key1:=mapp.ActiveSheet.range(pstrSortRange),
                Order1:=Excel.XlSortOrder.xlAscending, Order2:=Excel.XlSortOrder.xlAscending,
                Order3:=Excel.XlSortOrder.xlAscending, Header:=Excel.XlYesNoGuess.xlYes,
                Orientation:=Excel.XlSortOrientation.xlSortColumns, SortMethod:=Excel.XlSortMethod.xlPinYin,
                DataOption1:=Excel.XlSortDataOption.xlSortNormal, DataOption2:=Excel.XlSortDataOption.xlSortNormal,
                DataOption3:=Excel.XlSortDataOption.xlSortNormal)
        Catch ex As Exception
            mstrError = ex.Message
        End Try

    End Sub
    Public Sub WSSort(ByVal pstrDataRange As String, ByVal pstrSort1Range As String, ByVal pstrSort2Range As String, ByVal pstrSort3Range As String)
        Dim rng As Excel.Range

        Try
            rng = mapp.ActiveSheet.Range(pstrDataRange)

            ' Three ascending keys in priority order. For example, ("A4:F50", "B4", "C4", "A4")
            ' sorts by column B, then C, then A. Each key can be any cell in its column.
            rng.Sort(Key1:=mapp.ActiveSheet.range(pstrSort1Range),
                Order1:=Excel.XlSortOrder.xlAscending, Key2:=mapp.ActiveSheet.range(pstrSort2Range), Type:=Type.Missing, Order2:=Excel.XlSortOrder.xlAscending,
                Key3:=mapp.ActiveSheet.range(pstrSort3Range), Order3:=Excel.XlSortOrder.xlAscending, Header:=Excel.XlYesNoGuess.xlYes, OrderCustom:=Type.Missing, MatchCase:=Type.Missing,
                Orientation:=Excel.XlSortOrientation.xlSortColumns, SortMethod:=Excel.XlSortMethod.xlPinYin,
                DataOption1:=Excel.XlSortDataOption.xlSortNormal, DataOption2:=Excel.XlSortDataOption.xlSortNormal,
                DataOption3:=Excel.XlSortDataOption.xlSortNormal)
        Catch ex As Exception
            mstrError = ex.Message
        End Try

    End Sub

    Public Sub WSSortDesc(ByVal pstrDataRange As String, ByVal pstrSort1Range As String, ByVal pstrSort2Range As String, ByVal pstrSort3Range As String)
        Dim rng As Excel.Range

        Try
            rng = mapp.ActiveSheet.Range(pstrDataRange)

            ' Same as the three-key WSSort, except every key sorts descending.
            rng.Sort(Key1:=mapp.ActiveSheet.range(pstrSort1Range),
                Order1:=Excel.XlSortOrder.xlDescending,
                Key2:=mapp.ActiveSheet.range(pstrSort2Range),
                Type:=Type.Missing,
                Order2:=Excel.XlSortOrder.xlDescending,
                Key3:=mapp.ActiveSheet.range(pstrSort3Range),
                Order3:=Excel.XlSortOrder.xlDescending,
                Header:=Excel.XlYesNoGuess.xlYes,
                OrderCustom:=Type.Missing,
                MatchCase:=Type.Missing,
                Orientation:=Excel.XlSortOrientation.xlSortColumns,
                SortMethod:=Excel.XlSortMethod.xlPinYin,
                DataOption1:=Excel.XlSortDataOption.xlSortNormal,
                DataOption2:=Excel.XlSortDataOption.xlSortNormal,
                DataOption3:=Excel.XlSortDataOption.xlSortNormal)
        Catch ex As Exception
            mstrError = ex.Message
        End Try

    End Sub
    Public Sub WSBorder(ByVal pstrCR As String, Optional ByVal pintStyle As Excel.XlLineStyle = Excel.XlLineStyle.xlContinuous, Optional ByVal pintWeight As Excel.XlBorderWeight = Excel.XlBorderWeight.xlThin)
        Dim rng As Excel.Range

        ' Draws only the outer edge of the whole range, not the lines between cells. The address
        ' is resolved outside the Try, so a bad one throws.
        rng = mapp.ActiveSheet.Range(pstrCR)
        Try
            rng.BorderAround(pintStyle, pintWeight)
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub
    Public Sub WSBorderCR(ByVal pintCol As Integer, ByVal pintRow As Integer, Optional ByVal pintStyle As Excel.XlLineStyle = Excel.XlLineStyle.xlContinuous, Optional ByVal pintWeight As Excel.XlBorderWeight = Excel.XlBorderWeight.xlThin)
        Dim rng As Excel.Range
        Dim pstrCR As String = ""

        ' Column and row numbers become an absolute address, e.g. (3, 5) gives "$C$5".
        pstrCR = Me.strExcelColRow(pintRow.ToString, pintCol.ToString)

        rng = mapp.ActiveSheet.Range(pstrCR)
        Try
            rng.BorderAround(pintStyle, pintWeight)
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub
    Public Sub WSColor(ByVal pstrCR As String, Optional ByVal pintColor As Integer = 2, Optional ByVal pintFontColor As Integer = 1)
        Dim rng As Excel.Range

        rng = mapp.ActiveSheet.Range(pstrCR)
        Try
            ' Values 1 to 49 are taken as palette indexes. Anything else, including 0 and
            ' negatives, is taken as an RGB color value. For example, 15 sets ColorIndex 15, while
            ' 255 sets Color 255. The font color is always a palette index.
            If pintColor > 0 And pintColor < 50 Then
                rng.Interior.ColorIndex = pintColor
            Else
                rng.Interior.Color = pintColor
            End If
            rng.Font.ColorIndex = pintFontColor
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub
    Public Sub WSColorCR(ByVal pintCol As Integer, ByVal pintRow As Integer, Optional ByVal pdblColor As Double = 2, Optional ByVal pdblFontColor As Double = 1)
        Dim rng As Excel.Range
        Dim pstrCR As String = ""
        pstrCR = Me.strExcelColRow(pintRow.ToString, pintCol.ToString)

        rng = mapp.ActiveSheet.Range(pstrCR)
        Try
            ' Same split as WSColor, applied to a single cell given by column and row numbers.
            If pdblColor > 0 And pdblColor < 50 Then
                rng.Interior.ColorIndex = pdblColor
            Else
                rng.Interior.Color = pdblColor
            End If
            rng.Font.ColorIndex = pdblFontColor
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub

    Public Sub WSRightAlign(ByVal pstrRange As String)
        Dim rng As Excel.Range
        ' Every alignment helper also centers vertically. An empty address does nothing.
        If pstrRange.Length > 0 Then
            rng = mapp.ActiveSheet.Range(pstrRange)
            rng.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
            rng.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
        End If
    End Sub
    Public Sub WSLeftAlign(ByVal pstrRange As String)
        Dim rng As Excel.Range
        If pstrRange.Length > 0 Then
            rng = mapp.ActiveSheet.Range(pstrRange)
            rng.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
            rng.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
        End If
    End Sub
    Public Sub WSCenterAlign(ByVal pstrRange As String)
        Dim rng As Excel.Range
        If pstrRange.Length > 0 Then
            rng = mapp.ActiveSheet.Range(pstrRange)
            rng.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
            rng.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        End If
    End Sub

    'Assign column, row value to cell (Starting Column, Row = 0)
    Public Sub WSFormulaCRa(ByVal pintCol As Integer, ByVal pintRow As Integer, ByVal pstrValue As String, ByVal pintAlign As Integer, ByVal pblnBold As Boolean)
        Dim rng As Excel.Range
        Dim pstrCR As String = ""
        ' Writes through Formula, so text starting with = becomes a formula. An alignment code of
        ' 1 right-aligns, 3 centers, and any other value left-aligns. Bold applies the StyleBold
        ' named style, which exists only once OpenSpreadsheet has added it to the workbook.
        pstrCR = Me.strExcelColRow(pintRow.ToString, pintCol.ToString)

        rng = mapp.ActiveSheet.Range(pstrCR)
        Try
            rng.Formula = pstrValue
            Select Case pintAlign
                Case 1
                    WSRightAlign(pstrCR)
                Case 3
                    WSCenterAlign(pstrCR)
                Case Else
                    WSLeftAlign(pstrCR)
            End Select
            If pblnBold Then
                rng.Style = "StyleBold"
            End If
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub
    Public Sub WSFormulaCR(ByVal pintCol As Integer, ByVal pintRow As Integer, ByVal pstrValue As String)
        Dim rng As Excel.Range
        Dim pstrCR As String = ""
        ' Column 0 maps to column A through the padding letter. A column below 0 or past 286 makes
        ' strExcelColRow return "A1", so the write lands in A1.
        pstrCR = Me.strExcelColRow(pintRow.ToString, pintCol.ToString)

        rng = mapp.ActiveSheet.Range(pstrCR)
        Try
            rng.Formula = pstrValue
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub
    Public Sub WSValueCRa(ByVal pintCol As Integer, ByVal pintRow As Integer, ByVal pstrValue As String, ByVal pintAlign As Integer, ByVal pblnBold As Boolean)
        Dim rng As Excel.Range
        Dim pstrCR As String = ""
        pstrCR = Me.strExcelColRow(pintRow.ToString, pintCol.ToString)

        rng = mapp.ActiveSheet.Range(pstrCR)
        Try
            ' Uses the same alignment codes and bold style as WSFormulaCRa, but assigns Value
            ' instead of Formula.
            rng.Value = pstrValue
            Select Case pintAlign
                Case 1
                    WSRightAlign(pstrCR)
                Case 3
                    WSCenterAlign(pstrCR)
                Case Else
                    WSLeftAlign(pstrCR)
            End Select
            If pblnBold Then
                rng.Style = "StyleBold"
            End If
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub

    Public Sub WSValueCR(ByVal pintCol As Integer, ByVal pintRow As Integer, ByVal pstrValue As String)
        Dim rng As Excel.Range
        Dim pstrCR As String = ""
        pstrCR = Me.strExcelColRow(pintRow.ToString, pintCol.ToString)

        rng = mapp.ActiveSheet.Range(pstrCR)
        Try
            rng.Value = pstrValue
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub
    Public Sub WSValueTCR(ByVal pintTab As Integer, ByVal pintCol As Integer, ByVal pintRow As Integer, ByVal pstrValue As String)
        Dim rng As Excel.Range
        Dim ws As Excel.Worksheet
        Dim pstrCR As String = ""

        ' Writes to a sheet chosen by its workbook position without selecting it, so the active
        ' sheet stays as it was. An invalid position throws before the Try.
        ws = mapp.ActiveWorkbook.Sheets(pintTab)
        pstrCR = Me.strExcelColRow(pintRow.ToString, pintCol.ToString)
        rng = ws.Range(pstrCR)
        Try
            rng.Value = pstrValue
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub
    Public Sub WSValueCR(ByVal pintCol As Integer, ByVal pintRow As Integer, ByVal pstrValue As String, ByVal pstrStyle As String)
        Dim rng As Excel.Range
        Dim pstrCR As String = ""
        pstrCR = Me.strExcelColRow(pintRow.ToString, pintCol.ToString)

        ' Unlike the three-argument WSValueCR, there is no Try here, so a style name the workbook
        ' lacks raises an error to the caller.
        rng = mapp.ActiveSheet.Range(pstrCR)
        rng.Value2 = pstrValue
        rng.Style = pstrStyle
    End Sub
    Public Sub WSValueCR(ByVal pintCol As Integer, ByVal pintRow As Integer, ByVal pstrValue As String, ByVal pstrStyle As String, ByVal pstrFormat As String)
        Dim rng As Excel.Range
        Dim pstrCR As String = ""
        pstrCR = Me.strExcelColRow(pintRow.ToString, pintCol.ToString)

        ' Style comes first, then the format, because applying a style resets the number format.
        rng = mapp.ActiveSheet.Range(pstrCR)
        rng.Value2 = pstrValue
        rng.Style = pstrStyle
        rng.NumberFormat = pstrFormat
    End Sub
    'PRESET COLUMN COLOR FOR VISUAL INDICATION THAT INVENTORY CATEGORY
    'TOTALS ARE INCLUDED/NOT INCLUDED IN AN ACTION'S MINIMUM ORDER AMOUNT.
    Public Sub WSChangeColor(ByVal pintPage As Integer, ByVal pintCol As Integer, ByVal pintRow As Integer, ByVal pintCol2 As Integer, ByVal pintRow2 As Integer)
        Dim rng As Excel.Range
        Dim pstrCR As String = ""
        Dim pstrCR2 As String = ""
        pstrCR = Me.strExcelColRow(pintRow.ToString, pintCol.ToString)
        pstrCR2 = Me.strExcelColRow(pintRow2.ToString, pintCol2.ToString)


        ' Fills the rectangle between the two cells according to which block of four pintPage
        ' falls in. Blocks 5–8 through 33–36 each get their own palette color, e.g. page 10 gives
        ' ColorIndex 36. Pages 1 to 4, 37 to 40 and anything outside 1 to 40 leave the range
        ' unchanged.
        Select Case pintPage
            Case 1 To 4
            Case 5 To 8
                rng = mapp.ActiveSheet.Range(pstrCR & ":" & pstrCR2)
                rng.Interior.ColorIndex = 38 'mway 38 cherry 36 teal 35
            Case 9 To 12
                rng = mapp.ActiveSheet.Range(pstrCR & ":" & pstrCR2)
                rng.Interior.ColorIndex = 36 'mway 38 cherry 36 teal 35
            Case 13 To 16
                rng = mapp.ActiveSheet.Range(pstrCR & ":" & pstrCR2)
                rng.Interior.ColorIndex = 35 'mway 38 cherry 36 teal 35
            Case 17 To 20
                rng = mapp.ActiveSheet.Range(pstrCR & ":" & pstrCR2)
                rng.Interior.ColorIndex = 19 'Grey 15, blue 19, lt tngl 21, dk tngl 46
            Case 21 To 24
                rng = mapp.ActiveSheet.Range(pstrCR & ":" & pstrCR2)
                rng.Interior.ColorIndex = 20 'Grey 15, blue 19, lt tngl 21, dk tngl 46
            Case 25 To 28
                rng = mapp.ActiveSheet.Range(pstrCR & ":" & pstrCR2)
                rng.Interior.ColorIndex = 15 'Grey 15, blue 19, lt tngl 21, dk tngl 46
            Case 29 To 32
                rng = mapp.ActiveSheet.Range(pstrCR & ":" & pstrCR2)
                rng.Interior.ColorIndex = 44 'light gold 41, dark gold 44
            Case 33 To 36
                rng = mapp.ActiveSheet.Range(pstrCR & ":" & pstrCR2)
                rng.Interior.ColorIndex = 24 '24=green
            Case 37
            Case 38
            Case 39
            Case 40

        End Select
    End Sub
    Public Sub WSValueCRbarcode(ByVal pstrFilename As String, ByVal pintCol As Integer, ByVal pintRow As Integer, ByVal psngSpace As Single)
        Dim xlPic As System.Drawing.Image
        Dim rng As Excel.Range
        Dim pstrCR As String = ""
        pstrCR = Me.strExcelColRow(pintRow.ToString, pintCol.ToString)
        Dim pstrFile As String = ""

        'Assign cell in Excel sheet where Picture will be placed. 
        rng = mapp.ActiveSheet.Range(pstrCR)
        pstrFile = pstrFilename
        ' Image.FromFile throws when the file is missing or is not a readable image, so a bad file
        ' fails before Excel is called. Disposing at once releases the lock Image.FromFile holds
        ' on the file.
        xlPic = System.Drawing.Image.FromFile(pstrFile)
        xlPic.Dispose()
        ' AddPicture embeds a copy rather than a link and saves it with the document. The picture
        ' sits at the cell's top-left corner, as wide as the cell and psngSpace points shorter.
        ' For example, a 15-point row with psngSpace 2 gives a 13-point picture.
        mapp.ActiveSheet.Shapes.AddPicture(pstrFile, False, True, rng.Left, rng.Top, rng.Width, rng.Height - psngSpace)
    End Sub
    Public Sub WSValueCRlogo(ByVal pstrFilename As String, ByVal pintCol As Integer, ByVal pintRow As Integer, ByVal psngYPos As Single, ByVal psngHeight As Single, ByVal psngSpace As Single)
        Dim xlPic As System.Drawing.Image
        Dim rng As Excel.Range
        Dim pstrCR As String = ""
        pstrCR = Me.strExcelColRow(pintRow.ToString, pintCol.ToString)
        Dim pstrFile As String = ""

        'Assign cell in Excel sheet where Picture will be placed. 
        rng = mapp.ActiveSheet.Range(pstrCR)
        pstrFile = pstrFilename
        xlPic = System.Drawing.Image.FromFile(pstrFile)
        xlPic.Dispose()
        ' The height comes from psngHeight less psngSpace rather than from the cell, and the top
        ' moves down by psngYPos points. A logo can therefore run past the row it is anchored to.
        mapp.ActiveSheet.Shapes.AddPicture(pstrFile, False, True, rng.Left, rng.Top + psngYPos, rng.Width, psngHeight - psngSpace)
    End Sub
    Public Sub WSValueCRlogo(ByVal pstrFilename As String, ByVal pintCol As Integer, ByVal pintRow As Integer, ByVal psngXPos As Single, ByVal psngYPos As Single, ByVal psngHeight As Single, ByVal psngSpace As Single, ByVal psngWidth As Single)
        Dim xlPic As System.Drawing.Image
        Dim rng As Excel.Range
        Dim pstrCR As String = ""
        pstrCR = Me.strExcelColRow(pintRow.ToString, pintCol.ToString)
        Dim pstrFile As String = ""

        'Assign cell in Excel sheet where Picture will be placed. 
        rng = mapp.ActiveSheet.Range(pstrCR)
        pstrFile = pstrFilename
        xlPic = System.Drawing.Image.FromFile(pstrFile)
        xlPic.Dispose()
        ' A width of 0 means use the cell's own width.
        If psngWidth = 0 Then psngWidth = rng.Width
        ' psngXPos and psngYPos move the picture right and down from the cell's top-left corner.
        psngXPos = rng.Left + psngXPos
        mapp.ActiveSheet.Shapes.AddPicture(pstrFile, False, True, psngXPos, rng.Top + psngYPos, psngWidth, psngHeight - psngSpace)

    End Sub

    'ASSIGN VARIABLE DATA TO CHART SERIES OBJECT
    Public Sub WSChart(ByVal pstrSource As String, ByVal pstrType As String)
        Dim rng As Excel.Range
        Dim wks As Excel.Worksheet
        Dim cht As Excel.Chart

        Try
            ' Adds a new chart to the active sheet on every call, fed from the source range. "PIE"
            ' gives a 3D pie, and any other type gives a line chart.
            rng = mapp.ActiveSheet.Range(pstrSource)
            ' Add chart to spreadsheet.
            wks = CType(mapp.ActiveSheet, Excel.Worksheet)

            cht = wks.Shapes.AddChart().Chart
            ' Set chart range.
            cht.SetSourceData(rng)
            ' Set the chart type.
            Select Case pstrType
                Case "PIE"
                    cht.ChartType = Excel.XlChartType.xl3DPie
                Case Else
                    cht.ChartType = Excel.XlChartType.xlLine
            End Select
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub
    Public Sub WSChartPie(ByVal pstrSource As String, ByVal pstrType As String)
        Dim cht As Excel.Chart
        Dim ser As Excel.Series
        Dim wks As Excel.Worksheet

        Try
            'Add chart to spreadsheet.
            wks = CType(mapp.ActiveSheet, Excel.Worksheet)
            Dim chart As Excel.Chart
            ' Removes the previous chart first: the active chart if there is one, otherwise the
            ' object named "Chart 1". When neither exists, the failure is recorded in mstrError
            ' and the new chart is still built.
            Try
                chart = mapp.ActiveChart
                If chart Is Nothing Then
                    chart = wks.ChartObjects("Chart 1").Chart
                End If
                chart.Delete()
            Catch ex As Exception
                mstrError = ex.Message
            End Try
            cht = wks.Shapes.AddChart().Chart
            cht.ChartType = Excel.XlChartType.xl3DPie

            ' The pie has one series. Its categories and values come from the names Categories and
            ' CategoryValues on the YTD sheet. A failure on either is recorded, and the chart
            ' stays on the sheet.
            cht.SeriesCollection().newseries()
            ser = cht.SeriesCollection(1)
            ser.Name = "YTD Category Sales"
            Try
                ser.XValues = "='YTD'!Categories"
            Catch ex As Exception
                mstrError = ex.Message
            End Try
            Try
                ser.Values = "='YTD'!CategoryValues"
            Catch ex As Exception
                mstrError = ex.Message
            End Try
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub
    Public Sub WSChartLine(ByVal pstrSource As String, ByVal pstrType As String)
        Dim ser1, ser2, ser3, ser4, ser5, ser6, ser7, ser8, ser9, ser10, ser11, ser12 As Excel.Series
        Dim wks As Excel.Worksheet
        Dim cht As Excel.Chart

        Try
            'Add chart to spreadsheet.
            wks = CType(mapp.ActiveSheet, Excel.Worksheet)
            ' Builds a line chart with twelve series, P1 to P12, each reading the name PnCatValues
            ' on the sheet of the same name; series 3, for example, reads ='P3'!P3CatValues. Each
            ' series is fetched by position right after it is added. If a sheet or name is
            ' missing, the outer catch stops the build, and the series already added remain.
            cht = wks.Shapes.AddChart().Chart
            cht.ChartType = Excel.XlChartType.xlLine

            cht.SeriesCollection().newseries()
            ser1 = cht.SeriesCollection(1)
            ser1.Name = "P1"
            ser1.Values = "='P1'!P1CatValues"
            cht.SeriesCollection().newseries()
            ser2 = cht.SeriesCollection(2)
            ser2.Name = "P2"
            ser2.Values = "='P2'!P2CatValues"
            cht.SeriesCollection().newseries()
            ser3 = cht.SeriesCollection(3)
            ser3.Name = "P3"
            ser3.Values = "='P3'!P3CatValues"
            cht.SeriesCollection().newseries()
            ser4 = cht.SeriesCollection(4)
            ser4.Name = "P4"
            ser4.Values = "='P4'!P4CatValues"
            cht.SeriesCollection().newseries()
            ser5 = cht.SeriesCollection(5)
            ser5.Name = "P5"
            ser5.Values = "='P5'!P5CatValues"
            cht.SeriesCollection().newseries()
            ser6 = cht.SeriesCollection(6)
            ser6.Name = "P6"
            ser6.Values = "='P6'!P6CatValues"
            cht.SeriesCollection().newseries()
            ser7 = cht.SeriesCollection(7)
            ser7.Name = "P7"
            ser7.Values = "='P7'!P7CatValues"
            cht.SeriesCollection().newseries()
            ser8 = cht.SeriesCollection(8)
            ser8.Name = "P8"
            ser8.Values = "='P8'!P8CatValues"
            cht.SeriesCollection().newseries()
            ser9 = cht.SeriesCollection(9)
            ser9.Name = "P9"
            ser9.Values = "='P9'!P9CatValues"
            cht.SeriesCollection().newseries()
            ser10 = cht.SeriesCollection(10)
            ser10.Name = "P10"
            ser10.Values = "='P10'!P10CatValues"
            cht.SeriesCollection().newseries()
            ser11 = cht.SeriesCollection(11)
            ser11.Name = "P11"
            ser11.Values = "='P11'!P11CatValues"
            cht.SeriesCollection().newseries()
            ser12 = cht.SeriesCollection(12)
            ser12.Name = "P12"
            ser12.Values = "='P12'!P12CatValues"
            ' Categories are set on the first series only. In a line chart, all series share those
            ' category axis labels.
            Try
                ser1.XValues = "='YTD'!Categories"
            Catch ex As Exception
                mstrError = ex.Message
            End Try
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub

    'SET UP PIVOT TABLE SOURCE DATA RANGE.
    Public Sub PTCreate(ByVal pintDestTab As Integer, ByVal pstrDestCR As String, ByVal pintSrcTab As Integer)
        Dim rngDest As Excel.Range

        Try
            ' The destination slot must already hold a worksheet from WSOpen, otherwise the lookup
            ' throws into mstrError. The cache takes the source sheet's whole used range, so the
            ' first used row must hold the column headers.
            rngDest = mws(pintDestTab).Range(pstrDestCR)

            mPTCache = mapp.ActiveWorkbook.PivotCaches.Add(SourceType:=Excel.XlPivotTableSourceType.xlDatabase, SourceData:=mws(pintSrcTab).UsedRange)
            ' The table is always named PT_Report and replaces mPT, so the PTUpdate methods act on
            ' the table created last.
            mPT = mws(pintDestTab).PivotTables.Add(PivotCache:=mPTCache, TableDestination:=rngDest, TableName:="PT_Report")
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub
    Public Sub PTCreate(ByVal pintDestTab As Integer, ByVal pstrDestCR As String, ByVal pintSrcTab As Integer, ByVal pintBegCol As Integer, ByVal pintBegRow As Integer,
        ByVal pintEndCol As Integer, ByVal pintEndRow As Integer)
        Dim rngDest As Excel.Range
        Dim pstrCRBeg As String = ""
        Dim pstrCREnd As String = ""
        Dim pstrCRRange As String = ""

        ' The corners are built without $, e.g. (1, 4, 6, 120) gives "A4:F120".
        pstrCRBeg = Me.strExcelCol(pintBegCol.ToString) & pintBegRow.ToString
        pstrCREnd = Me.strExcelCol(pintEndCol.ToString) & pintEndRow.ToString
        pstrCRRange = pstrCRBeg & ":" & pstrCREnd

        Try
            rngDest = mws(pintDestTab).Range(pstrDestCR)

            mPTCache = mapp.ActiveWorkbook.PivotCaches.Add(SourceType:=Excel.XlPivotTableSourceType.xlDatabase, SourceData:=mws(pintSrcTab).Range(pstrCRRange))
            mPT = mws(pintDestTab).PivotTables.Add(PivotCache:=mPTCache, TableDestination:=rngDest, TableName:="PT_Report")
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub
    Public Sub PTCreate(ByVal pintDestTab As Integer, ByVal pstrDestCR As String, ByVal pintSrcTab As Integer, ByVal pstrSrcRng As String)
        Dim rngDest As Excel.Range

        Try
            rngDest = mws(pintDestTab).Range(pstrDestCR)

            mPTCache = mapp.ActiveWorkbook.PivotCaches.Add(SourceType:=Excel.XlPivotTableSourceType.xlDatabase, SourceData:=mws(pintSrcTab).Range(pstrSrcRng))
            mPT = mws(pintDestTab).PivotTables.Add(PivotCache:=mPTCache, TableDestination:=rngDest, TableName:="PT_Report")
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub


    'REFORMAT PIVOT TABLE SUCH AS.
    Public Sub PTUpdate(ByVal pint As Integer)
        Dim pt As Excel.PivotTable

        If IsNothing(mPT) Then Exit Sub

        Try
            pt = mPT
            ' ManualUpdate defers recalculation while fields move. It is turned off at the end, or
            ' in the catch if the update fails, so the table refreshes once.
            pt.ManualUpdate = True

            'SPECIFY THOSE FIELDS WHICH SHOULD APPEAR IN THE PAGE FIELD(S)
            'My Data: Salesperson, CustNum Name, Item Description, ORDER ENTERED
            For i As Integer = 0 To 5
                Try
                    ' Each field is placed inside its own Try, so a name missing from the cache is
                    ' skipped and the other fields are still placed.
                    If Me.strPageField(i).Length > 0 Then
                        pt.PivotFields(Me.strPageField(i)).Orientation = Excel.XlPivotFieldOrientation.xlPageField
                    End If
                Catch ex As Exception

                End Try
            Next
            Try
                ' The first page field's selected item is read from sheet 2, cell B4 (row "4",
                ' column "2"). Any error, such as an item the field lacks, leaves the selection
                ' unchanged.
                pt.PivotFields(Me.strPageField(0)).CurrentPage = Me.getWSValue(2, "4", "2")
            Catch ex As Exception

            End Try

            'SPECIFY THOSE FIELDS WHICH SHOULD APPEAR IN THE ROW FIELD(S)
            'Name of Field when entered by Date, Cat Number, Check Time, Checked By (yes or No)
            'Fld 0: Date (Create and add multiple row lables) 
            'Fld 1: Category Number (if product is Traditional)
            'Fld 2: Category Number (If product is contact lens)
            'Fld 3: Check Time (when checked by = yes)
            'Fld 4: Checked By (Which one checked the audit).
            For i As Integer = 0 To 5
                Try
                    If Me.strRowField(i).Length > 0 Then
                        pt.PivotFields(Me.strRowField(i)).Orientation = Excel.XlPivotFieldOrientation.xlRowField
                    End If
                Catch ex As Exception

                End Try
            Next

            'SPECIFY THOSE FIELDS WHICH SHOULD APPEAR IN THE COLUMN FIELD(S)
            'Tabs: Daily Sales (Loc (Column (Row Fields) - Data),
            'YTD Sales - Customer Name (Column (Row Fields)
            'Customer Sales - Salesperson (Column (Row Fields) - Customer Name(Column (Row Fields)
            For i As Integer = 0 To 5
                Try
                    If Me.strColField(i).Length > 0 Then
                        pt.PivotFields(Me.strColField(i)).Orientation = Excel.XlPivotFieldOrientation.xlColumnField
                    End If
                Catch ex As Exception

                End Try
            Next

            'STATE DATA FIELD TO DISPLAY, DATA CALCULATION TO INITIAL SUM, THEN NUMBER AND CURRENCY FORMATT OF DATA.
            For i As Integer = 0 To pint
                ' Indexes run from 0 to pint inclusive. A pint above 15 reaches past the data
                ' arrays and ends the whole update in the outer catch.
                If Len(Me.strDataField(i)) > 0 Then
                    Try
                        pt.PivotFields(Me.strDataField(i)).Orientation = Excel.XlPivotFieldOrientation.xlDataField
                        'DATA FIELD CALC METHOD
                        Dim pt1 As Object = pt.PivotFields("Sum of " & Me.strDataField(i))
                        Select Case Me.strDataFieldCalc(i)
                            Case "Avg"
                                ' Example: field Amount with "Avg" gets the caption "Amount (Avg)"
                                ' and is averaged. The sum case keeps Excel's own caption.
                                pt1.Caption = Me.strDataField(i) & " " & "(" & Me.strDataFieldCalc(i) & ")"
                                pt1.Function = Excel.XlConsolidationFunction.xlAverage
                                pt1.NumberFormat = Me.strDataFieldFormat(i)
                            Case "Cnt"
                                pt1.Caption = Me.strDataField(i) & " " & "(" & Me.strDataFieldCalc(i) & ")"
                                pt1.Function = Excel.XlConsolidationFunction.xlCount
                                pt1.NumberFormat = Me.strDataFieldFormat(i)
                            Case "Min"
                                pt1.Caption = Me.strDataField(i) & " " & "(" & Me.strDataFieldCalc(i) & ")"
                                pt1.Function = Excel.XlConsolidationFunction.xlMin
                                pt1.NumberFormat = Me.strDataFieldFormat(i)
                            Case "Max"
                                pt1.Caption = Me.strDataField(i) & " " & "(" & Me.strDataFieldCalc(i) & ")"
                                pt1.Function = Excel.XlConsolidationFunction.xlMax
                                pt1.NumberFormat = Me.strDataFieldFormat(i)
                            Case Else
                                pt1.Function = Excel.XlConsolidationFunction.xlSum
                                pt1.NumberFormat = Me.strDataFieldFormat(i)
                        End Select
                        pt1 = Nothing
                    Catch ex As Exception

                    End Try
                End If
            Next

            'SHOW GROUPS WITHIN THE PAGE
            pt.Format(Excel.XlPivotFormatType.xlReport2)

            'HIDE ALL LEVELS ON GROUPED FIELD (LEVEL 5 TO LEVEL 1)
            For i As Integer = 5 To 0 Step -1
                ' Collapses the row fields from the last slot back to the first. Only the first
                ' item of slot 0 is then expanded, so the report opens at the top level.
                Try
                    If Me.strRowField(i).Length > 0 Then
                        pt.PivotFields(Me.strRowField(i)).ShowDetail = False
                    End If
                Catch ex As Exception

                End Try
            Next
            'SHOW LEVEL1 ON GROUPED FIELD
            Try
                If Me.strRowField(0).Length > 0 Then
                    pt.PivotFields(Me.strRowField(0)).PivotItems(1).ShowDetail = True 'Shows column 1 (yyyy).
                End If
            Catch ex As Exception

            End Try

            'FORMAT PIVOT REPORT W/BANDING.
            pt.TableStyle2 = "PivotStyleMedium19"
            pt.ShowTableStyleRowStripes = True  'For some reason I have to show the rows and columns then 
            pt.ShowTableStyleRowStripes = False 'remove it as false to show only the banding and not filters.
            pt.ShowTableStyleColumnStripes = True
            pt.ShowTableStyleColumnStripes = False

            'MOVE 'WEEK' FIELD FROM ROW FIELD TO FIRST COLUMN FIELD.
            Try
                ' WEEK and CAT # move to column position 1 only when the table has such fields;
                ' otherwise the error is ignored. CAT # is moved second, so when both exist it
                ' ends up first and WEEK second.
                With pt.PivotFields("WEEK")
                    .Orientation = Excel.XlPivotFieldOrientation.xlColumnField
                    .Position = 1
                End With
            Catch ex As Exception

            End Try

            'MOVE 'CAT NUM' FIELD FROM ROW FIELD TO FIRST COLUMN FIELD.
            Try
                With pt.PivotFields("CAT #")
                    .Orientation = Excel.XlPivotFieldOrientation.xlColumnField
                    .Position = 1
                End With
            Catch ex As Exception

            End Try

            'MOVE DATA FIELD IN FIRST COLUMN FIELD (ROW FIELD).
            Try
                ' DataPivotField is the Values pseudo-field that groups the data fields. Moving it
                ' to the rows lists the data captions as row labels at position 3, and any failure
                ' is ignored.
                With pt.DataPivotField
                    .Orientation = Excel.XlPivotFieldOrientation.xlRowField
                    .Position = 3
                End With
            Catch ex As Exception

            End Try

            pt.ManualUpdate = False
            pt = Nothing
        Catch ex As Exception
            mstrError = ex.Message
            ' Restores automatic updates even when the update failed partway through.
            mPT.ManualUpdate = False
        End Try
    End Sub
    'Update vendor deals pivot table (3 shows customers and subtotals).
    Public Sub PTUpdateVendorDeals(ByVal pint As Integer)
        Dim pt As Excel.PivotTable

        If IsNothing(mPT) Then Exit Sub

        Try
            pt = mPT
            ' Expects the fields Salesperson, Customer or SlsNum, Week, Qualified, Chances and
            ' Amount. Unlike PTUpdate, a missing field ends the whole update in the outer catch. A
            ' pint of 3 puts Customer second in the rows and turns subtotals on. Any other value
            ' uses SlsNum and turns subtotals off.
            pt.ManualUpdate = True

            'SPECIFY THOSE FIELDS WHICH SHOULD APPEAR IN THE ROW FIELD(S)
            Dim pt1 As Object
            pt1 = pt.PivotFields("Salesperson")
            With pt1
                .Orientation = Excel.XlPivotFieldOrientation.xlRowField
                .Position = 1
            End With
            pt1 = Nothing

            If pint = 3 Then
                pt1 = pt.PivotFields("Customer")
                With pt1
                    .Orientation = Excel.XlPivotFieldOrientation.xlRowField
                    .Position = 2
                End With
                pt1 = Nothing
            Else
                pt1 = pt.PivotFields("SlsNum")
                With pt1
                    .Orientation = Excel.XlPivotFieldOrientation.xlRowField
                    .Position = 2
                End With
                pt1 = Nothing
            End If

            pt1 = pt.PivotFields("Week")
            With pt1
                .Orientation = Excel.XlPivotFieldOrientation.xlColumnField
                .Position = 1
            End With
            pt1 = Nothing

            pt1 = pt.PivotFields("Qualified")
            With pt1
                .Orientation = Excel.XlPivotFieldOrientation.xlDataField
                .Position = 1
            End With
            pt1 = Nothing

            pt1 = pt.PivotFields("Chances")
            With pt1
                .Orientation = Excel.XlPivotFieldOrientation.xlDataField
                .Position = 2
            End With
            pt1 = Nothing

            pt1 = pt.PivotFields("Amount")
            With pt1
                .Orientation = Excel.XlPivotFieldOrientation.xlDataField
                .Position = 3
            End With
            pt1 = Nothing

            'FORMAT PIVOT REPORT W/BANDING.
            pt.TableStyle2 = "PivotStyleMedium19"
            pt.ShowTableStyleRowStripes = True  'For some reason I have to show the rows and columns then 
            pt.ShowTableStyleRowStripes = False 'remove it as false to show only the banding and not filters.
            pt.ShowTableStyleColumnStripes = True
            pt.ShowTableStyleColumnStripes = False

            'SHOW OR REMOVE SUBTOTALS
            For Each obj In mPT.PivotFields
                Try
                    If pint = 3 Then
                        ' Subtotals(1) is the Automatic subtotal. Fields that throw when it is set
                        ' are skipped by the inner Try.
                        obj.Subtotals(1) = True
                    Else
                        obj.Subtotals(1) = False
                    End If
                Catch ex As Exception

                End Try
            Next obj
            pt.ManualUpdate = False
            pt = Nothing
        Catch ex As Exception
            mstrError = ex.Message
            mPT.ManualUpdate = False
        End Try
    End Sub
    Public Sub PTUpdateVendorDeals2(ByVal pint As Integer)
        Dim pt As Excel.PivotTable

        If IsNothing(mPT) Then Exit Sub

        Try
            pt = mPT
            ' Same layout as PTUpdateVendorDeals, but SlsNum is always the second row field and
            ' Amount is the only data field. The subtotals still depend on pint and are on only
            ' for 3.
            pt.ManualUpdate = True

            'SPECIFY THOSE FIELDS WHICH SHOULD APPEAR IN THE ROW FIELD(S)
            Dim pt1 As Object
            pt1 = pt.PivotFields("Salesperson")
            With pt1
                .Orientation = Excel.XlPivotFieldOrientation.xlRowField
                .Position = 1
            End With
            pt1 = Nothing

            pt1 = pt.PivotFields("SlsNum")
            With pt1
                .Orientation = Excel.XlPivotFieldOrientation.xlRowField
                .Position = 2
            End With
            pt1 = Nothing

            pt1 = pt.PivotFields("Week")
            With pt1
                .Orientation = Excel.XlPivotFieldOrientation.xlColumnField
                .Position = 1
            End With
            pt1 = Nothing

            pt1 = pt.PivotFields("Amount")
            With pt1
                .Orientation = Excel.XlPivotFieldOrientation.xlDataField
                .Position = 1
            End With
            pt1 = Nothing

            'FORMAT PIVOT REPORT W/BANDING.
            pt.TableStyle2 = "PivotStyleMedium19"
            pt.ShowTableStyleRowStripes = True  'For some reason I have to show the rows and columns then 
            pt.ShowTableStyleRowStripes = False 'remove it as false to show only the banding and not filters.
            pt.ShowTableStyleColumnStripes = True
            pt.ShowTableStyleColumnStripes = False

            'SHOW OR REMOVE SUBTOTALS
            For Each obj In mPT.PivotFields
                Try
                    If pint = 3 Then
                        obj.Subtotals(1) = True
                    Else
                        obj.Subtotals(1) = False
                    End If
                Catch ex As Exception

                End Try
            Next obj
            pt.ManualUpdate = False
            pt = Nothing
        Catch ex As Exception
            mstrError = ex.Message
            mPT.ManualUpdate = False
        End Try
    End Sub

    'CREATE PIVOT CHART
    Public Sub PCCreate(ByVal pintDestTab As Integer, ByVal pstrDestCR As String, ByVal pintSrcTab As Integer, ByVal pstrField As String, ByVal pstrGroup As String)
        ' Builds a second pivot table from the cache made by PTCreate, so PTCreate must run first.
        ' The table name is "PivotTable" plus the field, e.g. "PivotTableAmount". Later steps look
        ' it up on the active sheet, so the destination sheet must be active.
        Dim pcName As String = "PivotTable" & pstrField
        Dim pstrSrcRange As String
        Dim rngDest As Excel.Range
        Dim rngSrc As Excel.Range
        Try

            rngDest = mws(pintDestTab).Range(pstrDestCR)
            pstrSrcRange = Me.FindRange(pintSrcTab, "A4")
            rngSrc = mws(pintSrcTab).Range(pstrSrcRange)

            mPTCache.CreatePivotTable(TableDestination:=rngDest, TableName:=pcName)
            mapp.ActiveWorkbook.ShowPivotChartActiveFields = True
            ' Page slots 1 to 5 are placed, and slot 0 is not. The loop stops at the slot naming
            ' the grouping field, because that field becomes the row field below. Each slot's page
            ' item is read from the cell named by its sheet, row and column settings, and any
            ' failure is ignored.
            For i As Integer = 1 To 5
                Try
                    If Me.strPageField(i).Length > 0 Then
                        If Me.strPageField(i) = pstrGroup Then Exit For
                        mapp.ActiveSheet.PivotTables(pcName).PivotFields(Me.strPageField(i)).Orientation = Excel.XlPivotFieldOrientation.xlPageField
                    End If
                    mapp.ActiveSheet.PivotTables(pcName).PivotFields(Me.strPageField(i)).CurrentPage = Me.getWSValue(strPageFieldSheet(i), strPageFieldRow(i), strPageFieldCol(i))
                Catch ex As Exception

                End Try
            Next

            Dim pt1 As Object
            pt1 = mapp.ActiveSheet.PivotTables(pcName).PivotFields(pstrGroup)
            With pt1
                .Orientation = Excel.XlPivotFieldOrientation.xlRowField
            End With
            pt1 = Nothing

            Dim pt2 As Object
            pt2 = mapp.ActiveSheet.PivotTables(pcName)
            ' Sums the chosen field under the caption "Sum of" plus its name, which is the caption
            ' the next line looks up to apply the number format.
            pt2.AddDataField(mapp.ActiveSheet.PivotTables(pcName).PivotFields(pstrField), "Sum of " & pstrField, Excel.XlConsolidationFunction.xlSum)
            pt2.PivotFields("Sum of " & pstrField).NumberFormat = "#,##0.00"
            pt2.TableStyle2 = "PivotStyleDark16"
            pt2 = Nothing

            mapp.ActiveWorkbook.ShowPivotChartActiveFields = False

            ' Reuses the chart named Chart 1 when it exists. Otherwise a new chart is added to the
            ' destination sheet and selected, so ActiveChart below refers to it.
            Try
                mapp.ActiveSheet.ChartObjects("Chart 1").Activate()
            Catch ex As Exception
                mws(pintDestTab).Shapes.AddChart().Select()
            End Try

            ' FindRange always starts at A6, so the table's header row must be row 6 in column A.
            ' The body stops before the Grand Total row. Field Amount grouped by Salesperson gets
            ' the title "Total Amount by Salesperson".
            Dim pcr As String = Me.FindRange(pintDestTab, "A6")
            rngSrc = mws(pintDestTab).Range(pcr)
            With mapp.ActiveChart
                .SetSourceData(Source:=rngSrc)
                .ChartType = Excel.XlChartType.xl3DPie
                .ApplyLayout(2)
                .ChartStyle = 42
                .ClearToMatchStyle()
                .ChartTitle.Text = "Total " & pstrField & " by " & pstrGroup
            End With
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub

    'APPLICATION LEVEL FUNCTIONS
    'FUNCTION: AppCheckXLVersion
    'Check version of Excel application. Requires Excel 2007 or later.
    Private Function AppCheckXLVersion() As Boolean
        Try
            ' Creates the Excel application when none exists, so StartExcel then reuses this
            ' instance. Version is text such as "12.0", which is compared with 12 as a number.
            If IsNothing(mapp) Then mapp = New Excel.Application
            If mapp.Version < 12 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            mstrError = "This application requires Excel 2007, some features may not work as intended. (" & Str(mapp.Version) & ")"
            Return False
        End Try
    End Function

    'FUNCTION: StartExcel
    'Open application, make app visible and create a worksheet based on wb.
    Private Function StartExcel() As Boolean
        Try
            ' Reuses the application if one is held and makes it visible. It adds a new blank
            ' workbook, which becomes mwb, and leaves other open workbooks alone.
            If IsNothing(mapp) Then mapp = New Excel.Application
            mapp.Visible = True
            mwb = mapp.Workbooks.Add()
        Catch excom As System.Runtime.InteropServices.COMException
            strError = "Excel Error: " & excom.Source & "  " & Hex(excom.ErrorCode) & " " & excom.Message
            Return False
        Catch ex As Exception
            strError = "Net Error: " & ex.Source & " " & ex.Message
            Return False
        End Try
        Return True
    End Function

    'FUNCTION: StopExcel
    'Save worksheet (to specified pathfile) and close application.
    Private Function StopExcel() As Boolean
        Try
            'In case the application excel wasnt running anymore.
            If IsNothing(mapp) Then mapp = New Excel.Application
            ' The workbook is saved to gstrPathFile before Excel quits.
            mwb.SaveAs(gstrPathFile)
            mapp.Quit()
            mapp = Nothing
            ' Releasing the reference and forcing a collection lets the interop wrapper be
            ' finalized, so the Excel process can end.
            GC.Collect()
        Catch excom As System.Runtime.InteropServices.COMException
            strError = "Excel Error: " & excom.Source & "  " & Hex(excom.ErrorCode) & " " & excom.Message
            Return False
        Catch ex As Exception
            strError = "Net Error: " & ex.Source & " " & ex.Message
            Return False
        End Try
        Return True
    End Function

    'FUNCTION: WBOpen
    'Open pre existent worksheet.  Does not require to close application until it is decided.
    'This method should be used every time a batch of new data needs to be updated on the existing worksheet.
    'New Data means that new rows as well as rows already created needs to be updated.  New Columns should
    'not be necessary other that Format and release date.
    Private Function WBOpen(ByVal pstrPathFile As String) As Boolean
        Try
            'In case the application excel wasnt running anymore.
            If IsNothing(mapp) Then mapp = New Excel.Application
            mapp.Visible = True
            ' Opening makes the file the active workbook. Activate ensures that later
            ' ActiveWorkbook and ActiveSheet calls target it.
            mwb = mapp.Workbooks.Open(pstrPathFile)
            mwb.Activate()
        Catch ex As Exception
            mstrError = ex.Message
            Return False
        End Try
        Return True
    End Function
    'FUNCTION: WBClose
    'Close Application and release workbook and worksheet object.
    'This method should be used every time, independently of the application was called by PrintExcel or OpenExcel.
    'NOTE: This function should be called when all excel function have been called.  Any excel function called after
    'this function has succesfully finished in any class or module would throw an exception.
    'When the applicaition is called when OpenExcel or EditExcel, this function is to be used in the form closing.
    'Release objects.
    Public Function WBClose(ByVal pstrPathFile As String) As Boolean
        Try
            If mwb Is Nothing Then
                Return True
            Else
                ' Saves, closes with changes saved under pstrPathFile, then hides and quits Excel.
                ' When no workbook was ever opened, it returns True without touching Excel.
                mwb.Save()
                mwb.Close(True, pstrPathFile)
                mapp.Visible = False
                mapp.Quit()
            End If
        Catch ex As Exception
            mstrError = ex.Message
            Return False
        End Try
        Return True
    End Function
    Public Function AppExit(ByVal pstrPathFile As String) As Boolean
        Try
            If mwb Is Nothing Then
                Return True
            Else
                ' Posts the quit message to Excel's main window and returns at once, without
                ' saving or waiting for Excel to end. Nothing is sent when no workbook was opened.
                PostMessage(mapp.Hwnd, WM_QUIT, 0, 0)

            End If
        Catch ex As Exception
            mstrError = ex.Message
            Return False
        End Try
        Return True
    End Function

    'FUNCTION: HIDE WB
    'hide workbook for next screen prep or hide workbook/minimize while creating report
    Public Function WBHide(ByVal pstrPathFile As String) As Boolean
        Try
            If mwb Is Nothing Then
                Return True
            Else
                ' Saves and hides Excel but leaves it running. WBOpen and StartExcel make it
                ' visible again.
                mwb.Save()
                mapp.Visible = False
            End If
        Catch ex As Exception
            mstrError = ex.Message
            Return False
        End Try
        Return True
    End Function


    Friend Function WSOpen(ByVal pintIndex As Integer, Optional ByVal pstrTabName As String = "Tab") As Boolean
        'Set activate the worksheet
        Dim iIndex As Integer = 0

        Try
            ' Selects the sheet at position pintIndex, stores it in that mws slot and renames it.
            ' When no sheet sits at that position, indexing throws, one sheet is added after the
            ' last, and the position is selected again. That works only when pintIndex is one past
            ' the current count. The default name "Tab" becomes "Tab" plus the count taken before
            ' any add, e.g. "Tab3" in a three-sheet workbook.
            iIndex = mwb.Sheets.Count
            Try 'Sheet empty
                CType(mapp.ActiveWorkbook.Sheets(pintIndex), Excel.Worksheet).Select()
                mws(pintIndex) = mapp.ActiveSheet
                If pstrTabName = "Tab" Then
                    mws(pintIndex).Name = pstrTabName & iIndex.ToString
                Else
                    mws(pintIndex).Name = pstrTabName
                End If
            Catch ex As Exception   'Sheet needs to be added
                mapp.ActiveWorkbook.Sheets.Add(after:=mapp.ActiveWorkbook.Sheets(iIndex))
                CType(mapp.ActiveWorkbook.Sheets(pintIndex), Excel.Worksheet).Select()
                mws(pintIndex) = mapp.ActiveSheet
                If pstrTabName = "Tab" Then
                    mws(pintIndex).Name = pstrTabName & iIndex.ToString
                Else
                    mws(pintIndex).Name = pstrTabName
                End If
            End Try
            Return True
        Catch ex As Exception
            ' Renaming to a name another sheet already uses throws, because Excel sheet names must
            ' be unique, and the method returns False here.
            mstrError = ex.Message
            Return False
        End Try
    End Function

    'Delete sheet names and sheets, charts objects or anchor to use chart empty.
    Public Sub WSClear()
        Dim i As Integer
        Try
            ' Clears the contents and formats of every row on the active sheet. It then deletes
            ' the chart objects from the last index down, because each deletion renumbers the ones
            ' after it.
            CType(mapp.ActiveWorkbook.ActiveSheet, Excel.Worksheet).Rows.Clear()

            For i = mapp.ActiveWorkbook.ActiveSheet.ChartObjects.Count To 1 Step -1
                Try
                    mapp.ActiveWorkbook.ActiveSheet.ChartObjects(i).Activate()
                    mapp.ActiveWorkbook.ActiveSheet.ChartObjects(i).Delete()
                Catch ex As Exception
                    mstrError = ex.Message
                End Try
            Next
            'If chart object doesn't exists, it will permanently take charts available on sheet.
            Try
                mapp.ActiveWorkbook.ActiveSheet.ChartObjects("Chart 1").Activate()
                mapp.ActiveWorkbook.ActiveSheet.ChartObjects("Chart 1").Delete()
            Catch ex As Exception
                mstrError = ex.Message
            End Try
        Catch ex As Exception
            mstrError = ex.Message
        End Try
    End Sub


    'Add a sheet to a worksheet object designated by index, wsIndex.  Should increment the default sheet name.
    Public Sub WSAdd(ByVal pstrname As String)
        If mapp.ActiveSheet Is Nothing Then
        End If
    End Sub
    'Delete sheet name.
    Public Sub WSDelete(ByVal pstrname As String)
        Try

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    'Add Ranges
    Private Function AddRange(ByVal pintWS As Integer) As Boolean
        Dim rng As Excel.Range
        Dim i As Integer
        Try
            ' Activates the sheet at position pintWS, then fills row 1, columns A to J, with
            ' powers of two: 2, 4, 8 and so on up to 1024.
            mapp.Worksheets(pintWS).activate()
            For i = 1 To 10
                rng = mwb.Worksheets(pintWS).cells(1, i)
                rng.Value = 2 ^ i
            Next
        Catch excom As System.Runtime.InteropServices.COMException
            strError = "Excel Error: " & excom.Source & "  " & Hex(excom.ErrorCode) & " " & excom.Message
            Return False
        Catch ex As Exception
            strError = "Net Error: " & ex.Source & " " & ex.Message
            Return False
        End Try
        Return True
    End Function
    
    Private Function getErrCode(ByVal hresult As Integer) As Integer
        ' Keeps the low 16 bits of an HRESULT, its code part; e.g. &H8004ABCD gives &HABCD.
        Return hresult And &HFFFF
    End Function

    'Get the Column, Row for decimal
    'FIND RANGE DESIGNATING BEGIN CELL RANGE TO END CELL RANGE.
    Private Function FindRange(ByVal pintSrcTab As Integer, ByVal pstrSrcCR As String) As String

        Dim pintSrcRowEnd As Integer
        Dim pintSrcColEnd As Integer

        Dim intSrcRowBeg As Integer
        Dim intSrcColBeg As Integer
        Dim intSrcRowEnd As Integer
        ' Reads the start cell as one letter followed by one digit, so "A4" gives column 1 and row
        ' 4. The start must therefore be a one-letter column and a one-digit row.
        intSrcColBeg = intExcelCol(pstrSrcCR.Substring(0, 1))
        intSrcRowBeg = Val(pstrSrcCR.Substring(1, 1))
        pintSrcColEnd = intSrcColBeg
        pintSrcRowEnd = intSrcRowBeg

        Try
            ' Walks down the first column. The row holding "Grand Total" is left out of the range.
            ' Empty cells up to row 50 are passed over and still extend the range, and past row 50
            ' the first empty cell ends it. A short table with no Grand Total row therefore
            ' reaches down to row 50.
            For intSrcRowEnd = intSrcRowBeg To 99999
                If getWSValue(pintSrcTab, intSrcRowEnd, intSrcColBeg) = "Grand Total" Then Exit For
                ' An empty cell comes back from getWSValue as Nothing, which VB's = treats as
                ' equal to "".
                If intSrcRowEnd > 50 And getWSValue(pintSrcTab, intSrcRowEnd, intSrcColBeg) = "" Then Exit For
                pintSrcRowEnd = intSrcRowEnd
            Next
            'Calc number of columns in data source
            For intSrcColEnd As Integer = intSrcColBeg To 100
                If getWSValue(pintSrcTab, intSrcRowBeg, intSrcColEnd) = "" Then Exit For

                pintSrcColEnd = intSrcColEnd
            Next
            ' Example: a start of A4, six header columns and Grand Total in row 30 give
            ' "$A$4:$F$29".
            Return strExcelColRow(intSrcRowBeg.ToString, intSrcColBeg.ToString) & ":" & strExcelColRow(pintSrcRowEnd.ToString, pintSrcColEnd.ToString)
        Catch ex As Exception
            mstrError = ex.Message
            Return "A1"
        End Try
    End Function
End Class
