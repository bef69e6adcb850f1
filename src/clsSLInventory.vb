' Collects item rows in an in-memory DataTable, then writes them to the database as one inventory
' batch inside a single SQL transaction. The batch is written in order: a header row inserted
' under the placeholder BatchID 999999, that row renumbered to its new identity value, a matching
' object row, and one detail line per collected row. Callers read dtItemsDB first, which creates
' the table, then add rows with AddToImportBatchTable, then call CreateQOHImportBatch.
' CreateNewItem and UpdateItemNCLP each open their own connection and run one stored procedure.
' Failures are reported through strError and the shared log file instead of being thrown.
Imports System.Data.SqlClient
Public Class clsSLInventory
    Private mstrError As String = "" ' Will be used to store an error message if applicable.
    Private mstrMessage As String = "" ' Will be used to store application wide messages that have no error associated with it (i.e. record not found, etc.).
    Private mstrLog As String = ""
    Public Property strError() As String
        Get
            Return mstrError
        End Get
        Set(ByVal Value As String)
            mstrError = Value
        End Set
    End Property
    Public Property strMessage() As String
        Get
            Return mstrMessage
        End Get
        Set(ByVal Value As String)
            mstrMessage = Value
        End Set
    End Property
    Public Property strLog() As String
        Get
            Return mstrLog
        End Get
        Set(ByVal Value As String)
            mstrLog = Value
        End Set
    End Property
    Public Sub AddToLog(ByVal pstrMessage As String)
        ' Each message is trimmed and ended with a CR/LF pair, so "  done " is stored as "done"
        ' plus a line break.
        mstrLog &= pstrMessage.Trim & vbCrLf
    End Sub
    Public Sub ClearLog()
        mstrLog = ""
    End Sub
    ''' <summary>
    ''' Members are numbered 0 to 4 in order. Of these, the shown code only ever sets inteNotLoaded.
    ''' </summary>
    Private Enum enumLoadStatus
        inteNotLoaded
        inteSuperficial
        intePartialLoad
        inteFullyLoaded
        inteCount
    End Enum
    Private minteLoadStatus As enumLoadStatus
    ''' <summary>
    ''' Returns the status as its underlying Integer, so it reads 0 right after construction.
    ''' </summary>
    Public ReadOnly Property inteLoadStatus() As Integer
        Get
            inteLoadStatus = minteLoadStatus
        End Get
    End Property
    Public Sub New()
        minteLoadStatus = enumLoadStatus.inteNotLoaded
    End Sub
    ''' <summary>
    ''' This table is created only by the dtItemsDB getter. AddToImportBatchTable and
    ''' CreateQOHImportBatch use this field directly, so the property must be read before rows are
    ''' added. Otherwise NewRow or Rows.Count fails, and the caller gets False or a rolled-back
    ''' batch.
    ''' </summary>
    Private mdtItemsDB As DataTable
    Public ReadOnly Property dtItemsDB() As DataTable
        Get
            ' The table is built lazily on first read. Later reads return the same instance, so
            ' rows added earlier are kept.
            If mdtItemsDB Is Nothing Then
                mdtItemsDB = New DataTable
                CreateNewImportBatchTable()
            End If
            dtItemsDB = mdtItemsDB
        End Get
    End Property
    ''' <summary>
    ''' Adds 14 columns named by the row fields. Columns.Add with only a name makes String columns,
    ''' so numbers and the Update flag are stored as text, for example "True". The column-count
    ''' check means a second call leaves an existing table unchanged. The getter ignores the
    ''' returned flag.
    ''' </summary>
    Private Function CreateNewImportBatchTable() As Boolean
        Try
            If mdtItemsDB.Columns.Count = 0 Then
                mdtItemsDB.Columns.Add("CatOID")
                mdtItemsDB.Columns.Add("Category")
                mdtItemsDB.Columns.Add("ClsOID")
                mdtItemsDB.Columns.Add("Class")
                mdtItemsDB.Columns.Add("ItemOID")
                mdtItemsDB.Columns.Add("ItemNum")
                mdtItemsDB.Columns.Add("Item")
                mdtItemsDB.Columns.Add("Scancode")
                mdtItemsDB.Columns.Add("SSU")
                mdtItemsDB.Columns.Add("QOH")
                mdtItemsDB.Columns.Add("NC")
                mdtItemsDB.Columns.Add("LP")
                mdtItemsDB.Columns.Add("Update")
                mdtItemsDB.Columns.Add("Message")
            End If
            CreateNewImportBatchTable = True
        Catch ex As Exception
            mstrError = ex.Message
            CreateNewImportBatchTable = False
        End Try
    End Function
    ''' <summary>
    ''' Builds one row from the item plus the supplied scancode, quantity and prices, and appends it
    ''' to the batch table. It returns False, with the exception message in strError, if the row
    ''' cannot be added.
    ''' </summary>
    Public Function AddToImportBatchTable(ByVal pobjItem As MelriVex.clsSLItem, ByVal pstrScancode As String, ByVal pintQOH As Integer, ByVal pcurNC As Single, ByVal pcurLP As Single, ByVal pstrMessage As String) As Boolean
        Try
            Dim dr As DataRow
            Dim blnUpdate As Boolean = False

            ' Update is set when either price differs from the item's current value. For example,
            ' curNC 1.50 against pcurNC 1.75 gives True. An exception during the comparison is
            ' swallowed, so the row is still added with Update False.
            Try
                If pobjItem.curNC <> pcurNC Then
                    blnUpdate = True
                End If
                If pobjItem.curLP <> pcurLP Then
                    blnUpdate = True
                End If
            Catch ex As Exception

            End Try


            dr = mdtItemsDB.NewRow()
            dr("CatOID") = pobjItem.lngCategoryOID
            dr("Category") = pobjItem.strCategory
            dr("ClsOID") = pobjItem.lngClassOID
            dr("Class") = pobjItem.strClass
            dr("ItemOID") = pobjItem.lngObjID
            dr("ItemNum") = pobjItem.lngNum
            dr("Item") = pobjItem.strName
            dr("Scancode") = pstrScancode
            dr("SSU") = pobjItem.intSSU
            dr("QOH") = pintQOH
            dr("NC") = pcurNC
            dr("LP") = pcurLP
            dr("Update") = blnUpdate
            dr("Message") = pstrMessage
            mdtItemsDB.Rows.Add(dr)
            AddToImportBatchTable = True
        Catch ex As Exception
            mstrError = ex.Message
            AddToImportBatchTable = False
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when the header, object row and every detail line were written and
    ''' committed. Any failure rolls the whole transaction back and returns False.
    ''' </summary>
    Public Function CreateQOHImportBatch() As Boolean
        Dim cnn As New SqlConnection
        Dim cmdUpdate As New SqlCommand
        Dim dctn As New SqlCommand
        Dim obj As New SqlCommand
        Dim dtl As New SqlCommand
        Dim trn As SqlTransaction
        Dim blnCommit As Boolean
        Dim dr As SqlDataReader
        Dim intBatchID As Integer
        Dim intOBJF As Integer

        Dim strSQL As String = ""
        Dim lngCTR As Integer

        ' intBatchID stays -1 until the identity value is read back. blnCommit starts True, and
        ' any later step can clear it.
        intOBJF = 0
        blnCommit = True
        intBatchID = -1
        Try
            cnn.ConnectionString = gstrAdminCnn
            cnn.Open()
            If cnn.State <> ConnectionState.Open Then
                gclsSLSettings.WriteToLogFile(1, "Connection not open: " & Today & ": " & cnn.State.ToString)
            End If
        Catch dbex As OleDb.OleDbException
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & dbex.Message)
        Catch exInv As InvalidExpressionException
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & exInv.Message)
        Catch ex As Exception
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & ex.Message)
            ' Only the general exception handler copies the message into strError. The other two
            ' handlers only write to the log.
            mstrError = ex.Message
        End Try
        ' A connection that did not open cannot start the transaction, so the batch ends here.
        If cnn.State <> ConnectionState.Open Then Return False

        'Start Transaction 
        trn = cnn.BeginTransaction
        ' Clearing here drops a connection message from the handlers above. The failures that
        ' follow are mostly logged rather than stored in strError.
        mstrError = ""
        Try
            strSQL = sqlCreateQOHImportBatch()
            dctn = New SqlClient.SqlCommand(strSQL, cnn)
            dctn.Transaction = trn
            ' The loop keeps the last value read. The only result the batch SQL returns is the new
            ' identity, so intBatchID becomes that value.
            dr = dctn.ExecuteReader
            While dr.Read()
                intBatchID = dr(0)
            End While
            dr.Close()

            ' Exit Try jumps past the handler when an ID was read. An ID of zero or below, or no
            ' row at all, throws so the handler clears blnCommit.
            If intBatchID > 0 Then
                Exit Try
            Else
                Throw New Exception("couldn't create audit batch " & intBatchID.ToString)
            End If
        Catch ex As Exception
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding audit batch")
            blnCommit = False
        End Try

        ' Renumbers the placeholder row to the identity value and sets its description. Row counts
        ' are only logged here, so a count of zero or less still lets the batch continue; only an
        ' exception stops it.
        If blnCommit Then
            Try
                Dim strBatchDesc As String = "MELRIVEX QOH Import: "
                strSQL = sqlUpdateBatchID(intBatchID, strBatchDesc)
                cmdUpdate = New SqlClient.SqlCommand(strSQL, cnn)
                cmdUpdate.Transaction = trn
                intOBJF = cmdUpdate.ExecuteNonQuery()
                If intOBJF = 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added so object ")
                ElseIf intOBJF > 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added All so object's")
                ElseIf intOBJF = 0 Then
                    gclsSLSettings.WriteToLogFile(1, "No so object exist ")
                Else
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding so object ")
                End If

            Catch ex As Exception
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding so object")
                blnCommit = False
            End Try
        End If

        If blnCommit Then
            Try
                ' This adds the seltavo.Object row for the new batch, with class 39 and ObjID set to
                ' the batch ID. It must use the renumbered batch ID, so it runs after the update.
                strSQL = sqlCreateObject(enumSELTAVOClassID.inteSELTAVOInvBatchClass, intBatchID)
                obj = New SqlClient.SqlCommand(strSQL, cnn)
                obj.Transaction = trn
                intOBJF = obj.ExecuteNonQuery()

                ' Unlike the update step, a negative row count here also clears blnCommit, so the
                ' batch is rolled back.
                If intOBJF = 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added so object ")
                ElseIf intOBJF > 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added All so object's")
                ElseIf intOBJF = 0 Then
                    gclsSLSettings.WriteToLogFile(1, "No so object exist ")
                Else
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding so object ")
                    blnCommit = False
                End If
            Catch exIB_O As Exception
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding inv batch object")
                blnCommit = False
            End Try
        End If

        ' Writes one detail line per table row, numbered from 1. Row index 0 becomes LineNum 1.
        ' The log text shows the zero-based index instead.
        If blnCommit Then
            Try
                Dim intLineCount As Integer = 0
                Dim dr1 As DataRow
                For lngCTR = 0 To mdtItemsDB.Rows.Count - 1
                    dr1 = mdtItemsDB.Rows.Item(lngCTR)
                    intLineCount = lngCTR + 1
                    strSQL = sqlCreateInvBatchDetail(dr1, intBatchID, intLineCount)
                    dtl = New SqlClient.SqlCommand(strSQL, cnn)
                    dtl.Transaction = trn
                    intOBJF = dtl.ExecuteNonQuery()

                    If intOBJF = 1 Then
                        gclsSLSettings.WriteToLogFile(1, "Added inv batch Lines " & dr1("ItemOID") & " Line: " & lngCTR.ToString)
                    ElseIf intOBJF > 1 Then
                        gclsSLSettings.WriteToLogFile(1, "Added All RO Lines's for " & dr1("ItemOID") & " Line: " & lngCTR.ToString)
                    ElseIf intOBJF = 0 Then
                        gclsSLSettings.WriteToLogFile(1, "No RO Lines exist for " & dr1("ItemOID") & " Line: " & lngCTR.ToString)
                    Else
                        gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem Adding RO Lines " & dr1("ItemOID") & " Line: " & lngCTR.ToString)
                        blnCommit = False
                        ' A negative row count on any line stops the loop at once and marks the
                        ' batch for rollback.
                        Exit Try
                    End If
                Next
            Catch exIB_D As Exception
                blnCommit = False
            End Try
        End If

        ' The header, object row and detail lines are committed or rolled back together, so a
        ' partial batch never remains.
        If blnCommit = True Then
            trn.Commit()
        Else
            trn.Rollback()
        End If
        ' Every command was created at declaration, so disposing one that was never executed is
        ' harmless. The return value is set here, so a failure while closing reports False even
        ' after a commit.
        Try
            dctn.Dispose()
            dtl.Dispose()
            cmdUpdate.Dispose()
            obj.Dispose()
            cnn.Close()
            cnn.Dispose()
            cnn = Nothing
            CreateQOHImportBatch = blnCommit
        Catch exClose As Exception
            mstrError = "Problem adding ib" & exClose.Message
            CreateQOHImportBatch = False
        End Try
    End Function
    ''' <summary>
    ''' Builds the INSERT for an object row. Only the class and object IDs vary; the other columns
    ''' get fixed literals and getDate(). NOCOUNT is set OFF so ExecuteNonQuery reports the inserted
    ''' row as 1.
    ''' </summary>
    Private Function sqlCreateObject(ByVal pintClassID As Short, ByVal pintObjID As Integer) As String
        Dim strSQL As String = ""
        Try
            strSQL = " SET NOCOUNT OFF "
            strSQL &= " INSERT INTO [seltavo].[Object] "
            strSQL &= " ([ClsID]"
            strSQL &= " ,[ObjID]"
            strSQL &= " ,[ObjInstance]"
            strSQL &= " ,[ObjCreated]"
            strSQL &= " ,[ObjCreatedByOID]"
            strSQL &= " ,[ObjModified]"
            strSQL &= " ,[ObjModifiedByOID]"
            strSQL &= " ,[ObjDeleted]"
            strSQL &= " ,[ObjReadOnly]"
            strSQL &= " ,[ObjValid]"
            strSQL &= " ,[ObjInvalidMsg])"
            strSQL &= "  VALUES "
            strSQL &= " ( " & pintClassID.ToString
            strSQL &= " , " & pintObjID.ToString
            strSQL &= " , 1"
            strSQL &= " , getDate() "
            strSQL &= " , 1"
            strSQL &= " , getDate() "
            strSQL &= " , 1"
            strSQL &= " , 0"
            strSQL &= " , 0"
            strSQL &= " , 0"
            strSQL &= " , 'Remote')"
            If strSQL.Trim.Length = 0 Then
                Throw New Exception("Problem with query.")
            End If
            sqlCreateObject = strSQL
        Catch ex As Exception
            ' If building fails, the partly built text is still returned. The caller then runs it
            ' and handles the failure in its own handler.
            mstrError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "sqlCreateObject add Error: " & Today & ": " & strError)
            sqlCreateObject = strSQL
        End Try
    End Function
    ''' <summary>
    ''' The header row is inserted with BatchID 999999 and otherwise fixed literal values.
    ''' sqlUpdateBatchID later finds it by that placeholder and renumbers it.
    ''' </summary>
    Private Function sqlCreateQOHImportBatch() As String
        Dim strSQL As String = ""
        Try
            strSQL = " SET NOCOUNT ON "
            strSQL &= " INSERT INTO [seltavo].[InvBatch] "
            strSQL &= " ([BatchID]"
            strSQL &= " ,[BatchStatus]"
            strSQL &= " ,[VendorOID]"
            strSQL &= " ,[BatchType]"
            strSQL &= " ,[BatchDate]"
            strSQL &= " ,[BatchDesc]"
            strSQL &= " ,[DefaultInvTranReasonOID]"
            strSQL &= " ,[SystemUserOID]"
            strSQL &= " ,[SystemLineTotal]"
            strSQL &= " ,[SystemItemTotal]"
            strSQL &= " ,[CountingBy]"
            strSQL &= " ,[CountingThe]"
            strSQL &= " ,[SortBy]"
            strSQL &= " ,[AuditDetailsCreated]"
            strSQL &= " ,[DefaultTaxStampOID]"
            strSQL &= " ,[NegInvOnly])"
            strSQL &= "  VALUES "
            strSQL &= " ( 999999"
            strSQL &= " , 2"
            strSQL &= " , -1"
            strSQL &= " , 3"
            strSQL &= " , getDate() "
            strSQL &= " , 'MELRIVEX QOH Import' "
            strSQL &= " , -1 "
            strSQL &= " , 1 "
            strSQL &= " , 0 "
            strSQL &= " , 160 "
            strSQL &= " , 2 "
            strSQL &= " , 2 "
            strSQL &= " , 1 "
            strSQL &= " , 1 "
            strSQL &= " , 1 "
            strSQL &= " , 0 ) "
            ' SELECT @@IDENTITY returns the identity the insert just generated, and NOCOUNT ON
            ' keeps the insert's row count out of the results so the reader sees only that value.
            ' NOCOUNT is turned OFF again at the end, so the update that follows on this
            ' connection reports its row count.
            strSQL &= " SELECT @@IDENTITY SET NOCOUNT OFF "
            If strSQL.Trim.Length = 0 Then
                Throw New Exception("Problem with query.")
            End If
            sqlCreateQOHImportBatch = strSQL
        Catch ex As Exception
            mstrError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "sqlCreateInvBatch add Error: " & Today & ": " & strError)
            sqlCreateQOHImportBatch = strSQL
        End Try
    End Function
    ''' <summary>
    ''' Builds an UPDATE that moves every row still holding BatchID 999999 to the given ID and sets
    ''' its description.
    ''' </summary>
    Private Function sqlUpdateBatchID(ByVal pintObjID As Integer, ByVal pstrBatchDesc As String) As String
        Dim strSQL As String = ""
        Try
            ' The description is cut to 35 characters. Shorter text is left untrimmed, so "MELRIVEX
            ' QOH Import: " keeps its trailing space.
            If pstrBatchDesc.Trim.Length > 35 Then
                pstrBatchDesc = pstrBatchDesc.Trim.Substring(0, 35)
            End If
            ' Doubling apostrophes keeps a quote in the description from ending the SQL string
            ' literal. For example, O'Neil becomes O''Neil.
            strSQL = " Update [seltavo].[InvBatch] set BatchID = " & pintObjID.ToString & ", BatchDesc = '" & pstrBatchDesc.Replace("'", "''") & "' where BatchID = 999999 "

            If strSQL.Trim.Length = 0 Then
                Throw New Exception("Problem with query.")
            End If
            sqlUpdateBatchID = strSQL
        Catch ex As Exception
            mstrError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "sqlUpdateBatchID add Error: " & Today & ": " & strError)
            sqlUpdateBatchID = strSQL
        End Try
    End Function
    ''' <summary>
    ''' Builds one detail INSERT for a table row. pintOrderID is used as BatchOID, and pintLine as
    ''' LineNum.
    ''' </summary>
    Private Function sqlCreateInvBatchDetail(ByVal dr As DataRow, ByVal pintOrderID As Integer, ByVal pintLine As Integer) As String
        Dim strSQL As String = ""
        Try
            strSQL = " SET NOCOUNT OFF "
            strSQL &= " INSERT INTO [seltavo].[InvBatchDetail]"
            strSQL &= " ([BatchOID]"
            strSQL &= " ,[LineNum]"
            strSQL &= " ,[SubLineNum]"
            strSQL &= " ,[Status]"
            strSQL &= " ,[ItemOID]"
            ' SSU decides which unit quantity column receives QOH. It must be 1 to 4, so that the
            ' column list lines up with the values appended below.
            Select Case dr("SSU")
                Case 1
                    strSQL &= " ,[Unit1Qty]"
                Case 2
                    strSQL &= " ,[Unit2Qty]"
                Case 3
                    strSQL &= " ,[Unit3Qty]"
                Case 4
                    strSQL &= " ,[Unit4Qty]"
            End Select
            strSQL &= " ,[InvTranReasonOID]"
            strSQL &= " ,[TaxStampOID])"
            strSQL &= " VALUES"
            strSQL &= " ( " & pintOrderID.ToString
            strSQL &= " , " & pintLine.ToString
            strSQL &= " , 0 "
            strSQL &= " , 2"
            ' If ItemOID cannot be appended, a message box names the line number and the text is
            ' still built without that value.
            Try
                strSQL += " , " & dr("ItemOID")
            Catch ex As Exception
                MsgBox("problem with line " & pintLine)
            End Try

            ' Val parses the stored text. A negative quantity such as "-3" is written as 0, "12"
            ' is written as 12, and text with no leading number gives 0.
            If Val(dr("QOH")) < 0 Then
                strSQL += " , 0"
            Else
                strSQL += " , " & Val(dr("QOH"))
            End If
            ' Every detail line gets the same fixed reason and tax stamp values.
            strSQL += " , -1 "
            strSQL += " , 1 )"
            If strSQL.Trim.Length = 0 Then
                Throw New Exception("Problem with query.")
            End If
            sqlCreateInvBatchDetail = strSQL
        Catch ex As Exception
            mstrError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "sqlCreateInvBatchDetail add Error: " & Today & ": " & strError)
            sqlCreateInvBatchDetail = strSQL
        End Try
    End Function
    ''' <summary>
    ''' Runs the item-creation stored procedure with the class, item number, name, scancode and both
    ''' prices. It returns True whenever the call raises no exception; the scalar it returns does
    ''' not affect the result.
    ''' </summary>
    Public Function CreateNewItem(ByVal plngClassOID As Long, ByVal plngItemNum As Long, ByVal pstrItemName As String, ByVal pstrScancode As String, ByVal pcurNC As Single, ByVal pcurLP As Single) As Boolean
        Dim cnn As New SqlConnection
        Dim obj As New System.Data.SqlClient.SqlCommand
        Dim strSQL As String = ""
        Dim intOBJF As Integer = 0
        Dim blnInsert As Boolean = False

        Try
            cnn.ConnectionString = gstrAdminCnn
            cnn.Open()
            If cnn.State <> ConnectionState.Open Then
                gclsSLSettings.WriteToLogFile(1, "Connection not open: " & Today & ": " & cnn.State.ToString)
            End If
        Catch dbex As OleDb.OleDbException
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & dbex.Message)
        Catch exInv As InvalidExpressionException
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & exInv.Message)
        Catch ex As Exception
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & ex.Message)
        End Try
        ' Clearing here means a failed connection appears only in the log. The command below then
        ' fails on the closed connection and sets strError itself.
        mstrError = ""

        Try
            pstrItemName = pstrItemName.Replace("'", "''")
            ' The name and scancode have apostrophes doubled. Prices use the invariant culture, so
            ' 1.5 is written as 1.5 even where the locale's decimal separator is a comma.
            strSQL = "execute seltavo.sp_slcreateitem " & plngClassOID.ToString & "," & plngItemNum.ToString & ", '" & pstrItemName & "', '" & pstrScancode.Replace("'", "''") & "', " & pcurNC.ToString(Globalization.CultureInfo.InvariantCulture) & "," & pcurLP.ToString(Globalization.CultureInfo.InvariantCulture) & ""
            obj = New SqlClient.SqlCommand(strSQL, cnn)
            intOBJF = obj.ExecuteScalar()
            blnInsert = True
        Catch ex As Exception
            mstrError = "*** Problem Adding: " & ex.Message
            blnInsert = False
        End Try

        ' Cleanup errors are appended to strError, but they do not change the returned result.
        Try
            obj.Dispose()
            cnn.Close()
            cnn.Dispose()
            cnn = Nothing
        Catch exIB_D As Exception
            mstrError = mstrError & "*** Problem closing" & exIB_D.Message
        End Try
        CreateNewItem = blnInsert
    End Function
    ''' <summary>
    ''' Runs the price-update stored procedure for one item, with the same connection, error and
    ''' cleanup handling as CreateNewItem.
    ''' </summary>
    Public Function UpdateItemNCLP(ByVal plngClassOID As Long, ByVal plngItemOID As Long, ByVal pcurNC As Single, ByVal pcurLP As Single) As Boolean
        Dim cnn As New SqlConnection
        Dim obj As New System.Data.SqlClient.SqlCommand
        Dim strSQL As String = ""
        Dim intOBJF As Integer = 0
        Dim blnInsert As Boolean = False

        Try
            cnn.ConnectionString = gstrAdminCnn
            cnn.Open()
            If cnn.State <> ConnectionState.Open Then
                gclsSLSettings.WriteToLogFile(1, "Connection not open: " & Today & ": " & cnn.State.ToString)
            End If
        Catch dbex As OleDb.OleDbException
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & dbex.Message)
        Catch exInv As InvalidExpressionException
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & exInv.Message)
        Catch ex As Exception
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & ex.Message)
        End Try
        mstrError = ""

        Try
            ' Every argument is numeric, so no quote escaping is needed. The prices use the
            ' invariant culture so that the decimal point stays a dot.
            strSQL = "execute seltavo.sp_slUpdateItemNCLP " & plngClassOID.ToString & "," & plngItemOID.ToString & ", " & pcurNC.ToString(Globalization.CultureInfo.InvariantCulture) & "," & pcurLP.ToString(Globalization.CultureInfo.InvariantCulture) & ""
            obj = New SqlClient.SqlCommand(strSQL, cnn)
            intOBJF = obj.ExecuteScalar()
            blnInsert = True
        Catch ex As Exception
            mstrError = "*** Problem updating: " & ex.Message
            blnInsert = False
        End Try

        Try
            obj.Dispose()
            cnn.Close()
            cnn.Dispose()
            cnn = Nothing
        Catch exIB_D As Exception
            mstrError = mstrError & "*** Problem closing" & exIB_D.Message
        End Try
        UpdateItemNCLP = blnInsert
    End Function
End Class
