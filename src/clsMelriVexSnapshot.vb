' Reads categories, manufacturers, slot locations and items from the SQL Server database named by
' gstrAdminCnn into cached DataTables, then turns the loaded items into inventory batches. The
' chosen filters drive the flow: intLocFilter picks between every item at the chosen locations (1)
' and only items with negative on-hand quantity (any other value), strLocs holds the chosen
' locations, and blnExcZeros leaves out zero quantities. Setting a filter property to a new value
' empties or drops the table it feeds, so the matching Load call must run again; CreateInvBatches
' reads mdtItemsDB as LoadItemsDB left it. Each batch is written in one transaction as an InvBatch
' header, an Object row with the same ID and one InvBatchDetail row per item. Failures show up as
' a False return, strError and the log file, and the manufacturer load also appends to strLog
' rather than the log file.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Public Class clsMelriVexSnapshot
#Region "Declaration"
    ''' <summary>
    ''' Last error text. Load and batch steps clear it before running SQL and fill it from the
    ''' caught exception's message, so it describes the most recent failure; a connection-close
    ''' error can set it even when the load returns True.
    ''' </summary>
    Private mstrError As String = ""
    Public Property strError() As String
        Get
            Return mstrError                                    'Get Error message
        End Get
        Set(ByVal Value As String)
            mstrError = Value                               'Set the Error message
        End Set
    End Property
    'General Message
    Private mstrMessage As String = ""
    Public Property strMessage() As String
        Get
            Return mstrMessage
        End Get
        Set(ByVal Value As String)
            mstrMessage = Value
        End Set
    End Property
    'Detailed Log
    Private mstrLog As String = ""
    ''' <summary>
    ''' Text log built up by AddToLog, one trimmed line per call, and emptied only by ClearLog; in
    ''' this class just the manufacturer load writes to it.
    ''' </summary>
    Public Property strLog() As String
        Get
            Return mstrLog
        End Get
        Set(ByVal Value As String)
            mstrLog = Value
        End Set
    End Property
    ''' <summary>
    ''' Trims the message and ends it with a carriage return and line feed, so repeated calls give
    ''' one message per line; a Nothing message throws because Trim is called on it.
    ''' </summary>
    Public Sub AddToLog(ByVal pstrMessage As String)
        mstrLog = mstrLog & pstrMessage.Trim & vbCrLf
    End Sub
    Public Sub ClearLog()
        mstrLog = ""
    End Sub
    ''' <summary>
    ''' Members take 0 to 4 in order, so inteFullyLoaded is 3 and inteCount is 4; the value leaves
    ''' the class as a plain Integer through inteLoadStatus.
    ''' </summary>
    Private Enum enumLoadStatus As Integer
        inteNotLoaded = 0
        inteSuperficial
        intePartialLoad
        inteFullyLoaded
        inteCount
    End Enum
    ''' <summary>
    ''' Starts at inteNotLoaded; LoadManufacturersFromDB sets it to intePartialLoad (2) after any
    ''' failed step and inteFullyLoaded (3) after a successful table load, and no other method here
    ''' changes it.
    ''' </summary>
    Private minteLoadStatus As enumLoadStatus = enumLoadStatus.inteNotLoaded
    Public ReadOnly Property inteLoadStatus() As Integer
        Get
            Return minteLoadStatus
        End Get
    End Property
#End Region
#Region "Description Level Variables/Collections"
    Sub New()
    End Sub

#Region "Categories"
    ''' <summary>
    ''' Category filter, -1 until set. LoadCatDB sends every value to the same query, so the number
    ''' does not change the rows; setting a different value empties mdtCatsDB, and setting the same
    ''' value keeps it.
    ''' </summary>
    Private mintCatFilter As Integer = -1
    Public Property intCatFilter() As Integer
        Get
            Return mintCatFilter
        End Get
        Set(ByVal Value As Integer)

            If intCatFilter = Value Then
            Else
                mdtCatsDB = New DataTable
            End If
            mintCatFilter = Value
        End Set
    End Property
    Private mintCatDBCount As Integer = 0
    ''' <summary>
    ''' Creates an empty table when none exists, so the count is 0 before the first load and
    ''' dtCatsDB stops returning Nothing once this has been read.
    ''' </summary>
    Public ReadOnly Property intCatDBCount() As Integer
        Get
            If mdtCatsDB Is Nothing Then mdtCatsDB = New DataTable
            Return mdtCatsDB.Rows.Count
        End Get
    End Property
    Private mdtCatsDB As DataTable
    ''' <summary>
    ''' Returns the table object itself: LoadCatsDB and the filter setter replace the field with a
    ''' new table, so a reference taken earlier keeps the old rows.
    ''' </summary>
    Public ReadOnly Property dtCatsDB() As DataTable
        Get
            Return mdtCatsDB
        End Get
    End Property
    Private mstrSelCat As String = ""
    ''' <summary>
    ''' Category used to narrow the manufacturer list; 0 or less means all manufacturers. It is set
    ''' through lngSelCatOID, which drops mdtMnfrDB when the value changes.
    ''' </summary>
    Private mlngSelCatOID As Long = 0
    Public Property strSelCat() As String
        Get
            Return mstrSelCat
        End Get
        Set(ByVal Value As String)
            mstrSelCat = Value
        End Set
    End Property
    ''' <summary>
    ''' Every filter value reaches LoadCatsDB, which catches its own errors and returns False with
    ''' strError set and the error logged; this outer catch covers anything that escapes it.
    ''' </summary>
    Public Function LoadCatDB() As Boolean
        Dim blnRtn As Boolean = False
        Try

            Select Case intCatFilter

                Case Else
                    blnRtn = LoadCatsDB()
            End Select

            Return blnRtn

        Catch ex As Exception
            strError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** Error: " & Today & ": " & strError)
            Return blnRtn
        End Try
    End Function
    ''' <summary>
    ''' Opens a connection, runs the category query into a reader, loads the reader into a new
    ''' mdtCatsDB and closes the connection. Each stage rethrows its error as a plain Exception with
    ''' the same message, so the outer catch is the one place that logs, disposes the connection and
    ''' returns False. A failure before the table stage leaves the previous table in place.
    ''' </summary>
    Private Function LoadCatsDB() As Boolean
        Dim sqlCB As SqlCommand
        Dim sqlCN As SqlConnection
        Dim sqlResults As SqlDataReader
        Dim strSQL As String = ""
        sqlCN = New SqlConnection
        sqlCB = New SqlCommand
        Try
            Try
                sqlCN.ConnectionString = gstrAdminCnn
                sqlCN.Open()
                If sqlCN.State <> ConnectionState.Open Then
                End If
            Catch oleex As OleDbException
                ' All three branches rethrow as a plain Exception carrying the original message,
                ' which the outer catch logs and copies to strError.
                Throw New System.Exception(oleex.Message)
            Catch InvEx As System.Data.InvalidExpressionException
                Throw New System.Exception(InvEx.Message)
            Catch ex As System.Exception
                Throw New System.Exception("" & ex.Message)
            End Try
            Try
                ' Cleared before the query so a successful run ends with strError empty, unless
                ' closing the connection fails afterwards.
                mstrError = ""


                ' MSA is YES when the category has a reportformatcategory row for format 1 and NO
                ' otherwise. The left join keeps categories that have no such row.
                'Build SQL string
                strSQL = " select T.Name, T.num, T.objid, case isnull(M.Categoryoid, 0) when 0 then 'NO' else 'YES' end as MSA "
                strSQL &= " from seltavo.Category T "
                ' The inner join on seltavo.object with objdeleted = 0 drops categories whose
                ' object row is missing or marked deleted; rows come back sorted by name, which is
                ' the order of dtCatsDB.
                strSQL &= " join seltavo.object O on (O.clsid =3 and O.objid =T.objid) "
                strSQL &= " Left join seltavo.reportformatcategory M on (M.formatoid =1 and M.categoryoid = T.objid) "
                strSQL &= " where O.objdeleted = 0 "
                strSQL &= " order by T.Name "
                If strSQL.Trim.Length = 0 Then
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL query: " & Today)
                    Throw New System.Exception("Problem with SQL query: ")
                Else
                    sqlCB = New SqlCommand(strSQL, sqlCN)

                    ' The reader stays open on the connection until the table stage below has
                    ' loaded and closed it.
                    sqlResults = sqlCB.ExecuteReader
                End If
            Catch ex As System.Exception
                strError = ex.Message
                ' Both the message and the full SQL text go to the log file before the rethrow, so
                ' a failing query can be read back from the log.
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL reader: " & Today & ": " & strError)
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** " & strSQL)
                Throw New System.Exception(strError)
            End Try
            Try

                ' The old table is released and a fresh one loaded, so the columns always match
                ' this query: Name, num, objid and MSA.
                If Not mdtCatsDB Is Nothing Then
                    mdtCatsDB = Nothing
                End If
                mdtCatsDB = New DataTable
                mdtCatsDB.Load(sqlResults)
                sqlResults.Close()
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem loading datatable: " & Today & ": " & strError)
                Throw New System.Exception(strError)
            End Try
            ' A close failure is logged and copied to strError but does not change the result,
            ' which is still True.
            Try
                sqlCN.Close()
                sqlCN.Dispose()
                sqlCN = Nothing
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem closing SQL connection: " & Today & ": " & strError)
            End Try
            Return True
        Catch ex As System.Exception
            strError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** Error: " & Today & ": " & strError)
            ' Dispose closes the connection if it was opened, so a failed stage does not leave it
            ' open.
            sqlCN.Dispose()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Changing the category sets mdtMnfrDB to Nothing, so dtMnfrDB returns Nothing until
    ''' LoadManufacturers runs, while intMnfrCount reports 0 by creating an empty table. Setting the
    ''' same value keeps the list.
    ''' </summary>
    Public Property lngSelCatOID() As Long
        Get
            Return mlngSelCatOID
        End Get
        Set(ByVal Value As Long)
            If mlngSelCatOID = Value Then
            Else
                mdtMnfrDB = Nothing
            End If
            mlngSelCatOID = Value
        End Set
    End Property


#End Region
#Region "Manufacturers"
    Private mintMnfrCount As Integer = 0
    ''' <summary>
    ''' Like intCatDBCount, creates an empty table when none exists, so it reads 0 after a category
    ''' change and before a load.
    ''' </summary>
    Public ReadOnly Property intMnfrCount() As Integer
        Get
            If mdtMnfrDB Is Nothing Then mdtMnfrDB = New DataTable
            Return mdtMnfrDB.Rows.Count
        End Get
    End Property
    Private mdtMnfrDB As DataTable
    Public ReadOnly Property dtMnfrDB() As DataTable
        Get
            Return mdtMnfrDB
        End Get
    End Property
    ''' <summary>
    ''' LoadManufacturersFromDB catches its own errors, so the catch here only covers exceptions
    ''' raised outside its blocks.
    ''' </summary>
    Public Function LoadManufacturers() As Boolean
        Dim blnRtn As Boolean = False
        Try
            blnRtn = LoadManufacturersFromDB()
            Return blnRtn
        Catch ex As System.Exception
            strError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** Error: " & Today & ": " & strError)
            Return blnRtn
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other loaders, this one never rethrows: each stage sets blnContinue to False on
    ''' error, adds the message to strLog and skips the later stages, and the connection is closed
    ''' in every case. The result also sets the load status: True and inteFullyLoaded when the table
    ''' loaded, False and intePartialLoad otherwise.
    ''' </summary>
    Private Function LoadManufacturersFromDB() As Boolean
        Dim sqlCB As SqlCommand
        Dim sqlCN As SqlConnection
        Dim blnRtn As Boolean = False
        Dim sqlResults As SqlDataReader
        Dim strSQL As String = ""
        sqlCN = New SqlConnection
        sqlCB = New SqlCommand
        Dim blnContinue As Boolean = True
        Try
            sqlCN.ConnectionString = gstrAdminCnn
            sqlCN.Open()
            If sqlCN.State <> ConnectionState.Open Then
            End If
        Catch oleex As OleDbException
            ' Only the general branch below copies the message into strError; these first two add
            ' it to strLog alone.
            AddToLog(oleex.Message)
            blnContinue = False
        Catch InvEx As System.Data.InvalidExpressionException
            AddToLog(InvEx.Message)
            blnContinue = False
        Catch ex As System.Exception
            mstrError = ex.Message
            AddToLog(mstrError)
            blnContinue = False
        End Try
        If blnContinue Then
            Try
                mstrError = ""
                ' Distinct manufacturers whose object row exists and is not deleted, each with two
                ' counts from correlated subqueries: Brands counts that manufacturer's non-deleted
                ' brands and Items its non-deleted items. A manufacturer with none of either still
                ' appears, with 0.
                strSQL = " select distinct M.objid as MnfrOID, M.code as MnfrCd, M.name as Mnfr "
                strSQL &= " , (select count(B.objid) from seltavo.brand B join seltavo.object O2 on (O2.clsid = 57 and O2.objid = B.objid and O2.ObjDeleted=0) where B.ManufacturerOID = M.objid) as Brands "
                strSQL &= " , (select count(I.objid) from seltavo.item I join seltavo.object O3 on (O3.clsid = 2 and O3.objid = I.objid and O3.ObjDeleted=0) where I.MnfrOID = M.objid) as Items "
                strSQL &= " from seltavo.Manufacturer M "
                strSQL &= " join seltavo.object O on (O.clsid = 5 and O.objid = M.objid and O.ObjDeleted=0) "
                ' A positive category narrows the list to manufacturers with an item in that
                ' category. The ID comes from a Long, so only digits reach the SQL text; for
                ' example 42 adds "I.CategoryOID =42".
                If mlngSelCatOID > 0 Then
                    strSQL &= " where M.objid in (select distinct I.mnfroid from seltavo.item I where I.CategoryOID =" & mlngSelCatOID.ToString & ") "
                End If
                strSQL &= " order by Mnfr "
                sqlCB = New SqlCommand(strSQL, sqlCN)
                sqlResults = sqlCB.ExecuteReader
            Catch ex As System.Exception
                mstrError = ex.Message
                AddToLog(mstrError)
                blnContinue = False
            End Try
        End If
        If blnContinue Then
            Try
                ' The table stage runs only when the query stage succeeded; if Load throws,
                ' mdtMnfrDB already points at the new table and the result is False.
                If Not mdtMnfrDB Is Nothing Then
                    mdtMnfrDB = Nothing
                End If
                mdtMnfrDB = New DataTable
                mdtMnfrDB.Load(sqlResults)
                sqlResults.Close()
                blnRtn = True
            Catch ex As System.Exception
                mstrError = ex.Message
                AddToLog(mstrError)
                blnRtn = False
            End Try
        End If
        ' Runs whether or not the earlier stages passed; a close error goes to strLog and strError
        ' but does not change the result.
        Try
            sqlCN.Close()
            sqlCN.Dispose()
            sqlCN = Nothing
        Catch ex As System.Exception
            mstrError = ex.Message
            AddToLog(mstrError)
        End Try
        ' Example: the query succeeds but Load throws, so blnRtn stays False, the status becomes 2
        ' and the method returns False even though the connection opened.
        If Not blnRtn Then
            minteLoadStatus = enumLoadStatus.intePartialLoad
            Return False
        End If
        minteLoadStatus = enumLoadStatus.inteFullyLoaded
        Return True
    End Function
#End Region
#Region "Locations"
    ''' <summary>
    ''' Location filter, -1 until set. LoadLocDB and LoadItemsDB treat 1 as every item at the chosen
    ''' locations and any other value, -1 included, as only items with negative quantity;
    ''' DetermineBatchDesc uses it for the description prefix. Changing it empties mdtLocDB but
    ''' leaves mdtItemsDB as it was.
    ''' </summary>
    Private mintLocFilter As Integer = -1
    Public Property intLocFilter() As Integer
        Get
            Return mintLocFilter
        End Get
        Set(ByVal Value As Integer)

            If intLocFilter = Value Then
            Else
                mdtLocDB = New DataTable
            End If
            mintLocFilter = Value
        End Set
    End Property

    Private mintLocDBCount As Integer = 0
    ''' <summary>
    ''' Creates an empty table when none exists, so the count is 0 before LoadLocDB and right after
    ''' intLocFilter changes.
    ''' </summary>
    Public ReadOnly Property intLocDBCount() As Integer
        Get
            If mdtLocDB Is Nothing Then mdtLocDB = New DataTable
            Return mdtLocDB.Rows.Count
        End Get
    End Property
    Private mdtLocDB As DataTable
    Public ReadOnly Property dtLocDB() As DataTable
        Get
            Return mdtLocDB
        End Get
    End Property
    ''' <summary>
    ''' Comma-separated list of chosen locations, each optionally wrapped in single quotes with
    ''' inner quotes doubled, for example 'A1','B''2'. AddLocParams turns it into query parameters
    ''' and CreateInvBatches splits it again per location. Changing it empties mdtItemsDB so items
    ''' chosen for the old list are not batched.
    ''' </summary>
    Private mstrLocs As String = ""
    Public Property strLocs() As String
        Get
            Return mstrLocs
        End Get
        Set(ByVal Value As String)
            If mstrLocs = Value Then
            Else
                mdtItemsDB = New DataTable
            End If
            mstrLocs = Value
        End Set
    End Property

    ''' <summary>
    ''' Filter 1 lists every slot location in use; any other value lists only locations holding an
    ''' item whose quantity in its sell unit is below zero. Both replace mdtLocDB with a single
    ''' SlotLoc column.
    ''' </summary>
    Public Function LoadLocDB() As Boolean
        Dim blnRtn As Boolean = False
        Try

            Select Case intLocFilter

                Case 1
                    blnRtn = LoadLocCatClsItmDB()
                Case Else
                    blnRtn = LoadNegLocDB()
            End Select

            Return blnRtn

        Catch ex As Exception
            strError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** Error: " & Today & ": " & strError)
            Return blnRtn
        End Try
    End Function
    ''' <summary>
    ''' Same open, query, load and close stages and error handling as LoadCatsDB, with the distinct
    ''' slot locations of non-deleted items as the query.
    ''' </summary>
    Private Function LoadLocCatClsItmDB() As Boolean
        Dim sqlCB As SqlCommand
        Dim sqlCN As SqlConnection
        Dim sqlResults As SqlDataReader
        Dim strSQL As String = ""
        sqlCN = New SqlConnection
        sqlCB = New SqlCommand
        Try
            Try
                sqlCN.ConnectionString = gstrAdminCnn
                sqlCN.Open()
                If sqlCN.State <> ConnectionState.Open Then
                End If
            Catch oleex As OleDbException
                Throw New System.Exception(oleex.Message)
            Catch InvEx As System.Data.InvalidExpressionException
                Throw New System.Exception(InvEx.Message)
            Catch ex As System.Exception
                Throw New System.Exception("" & ex.Message)
            End Try
            Try
                mstrError = ""


                ' Tax stamp 1 is fixed here and written into the SQL as a number; the items
                ' queries use the same value and also return it as TSOID.
                Dim intTSOID As Integer = 1
                'Build SQL string
                strSQL = " select distinct "
                ' The location falls back in order: the item's own SlotLocation, then its
                ' itemInventorylocation row for the tax stamp, then 'XXX', so an item with neither
                ' is listed as XXX. The middle lookup is a scalar subquery, so two rows for one
                ' item and stamp make SQL Server raise an error and the method return False.
                strSQL &= " isnull(I.SlotLocation, isnull((Select slotlocation from seltavo.itemInventorylocation where itemoid =I.objid and taxstampoid=" & intTSOID.ToString & " ),'XXX')) as SlotLoc "
                strSQL &= " from seltavo.item I "
                strSQL &= " join seltavo.object O on (O.clsid =2 and O.objid =I.objid) "
                strSQL &= " where O.objdeleted = 0 "
                strSQL &= " order by slotloc "
                If strSQL.Trim.Length = 0 Then
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL query: " & Today)
                    Throw New System.Exception("Problem with SQL query: ")
                Else
                    sqlCB = New SqlCommand(strSQL, sqlCN)

                    sqlResults = sqlCB.ExecuteReader
                End If
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL reader: " & Today & ": " & strError)
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** " & strSQL)
                Throw New System.Exception(strError)
            End Try
            Try

                If Not mdtLocDB Is Nothing Then
                    mdtLocDB = Nothing
                End If
                mdtLocDB = New DataTable
                mdtLocDB.Load(sqlResults)
                sqlResults.Close()
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem loading datatable: " & Today & ": " & strError)
                Throw New System.Exception(strError)
            End Try
            Try
                sqlCN.Close()
                sqlCN.Dispose()
                sqlCN = Nothing
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem closing SQL connection: " & Today & ": " & strError)
            End Try
            Return True
        Catch ex As System.Exception
            strError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** Error: " & Today & ": " & strError)
            sqlCN.Dispose()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same stages as LoadLocCatClsItmDB; the extra WHERE clause keeps only locations of items
    ''' whose on-hand quantity, converted to the sell unit, is negative.
    ''' </summary>
    Private Function LoadNegLocDB() As Boolean
        Dim sqlCB As SqlCommand
        Dim sqlCN As SqlConnection
        Dim sqlResults As SqlDataReader
        Dim strSQL As String = ""
        sqlCN = New SqlConnection
        sqlCB = New SqlCommand
        Try
            Try
                sqlCN.ConnectionString = gstrAdminCnn
                sqlCN.Open()
                If sqlCN.State <> ConnectionState.Open Then
                End If
            Catch oleex As OleDbException
                Throw New System.Exception(oleex.Message)
            Catch InvEx As System.Data.InvalidExpressionException
                Throw New System.Exception(InvEx.Message)
            Catch ex As System.Exception
                Throw New System.Exception("" & ex.Message)
            End Try
            Try
                mstrError = ""


                Dim intTSOID As Integer = 1
                'Build SQL string
                strSQL = " select distinct "
                strSQL &= " isnull(I.SlotLocation, isnull((Select slotlocation from seltavo.itemInventorylocation where itemoid =I.objid and taxstampoid=" & intTSOID.ToString & " ),'XXX')) as SlotLoc "
                strSQL &= " from seltavo.item I "
                strSQL &= " join seltavo.object O on (O.clsid =2 and O.objid =I.objid) "
                strSQL &= " where O.objdeleted = 0 "
                ' The CASE turns the summed quantityremaining for the tax stamp (0 when there are
                ' no rows) into the standard sell unit by dividing through each multiplier up to
                ' that unit, a NULL multiplier counting as 1. Example: sum -24, StdSellUnit 2 and
                ' Unit2Multiplier 12 give -2, so the item's location is listed. A sell unit
                ' outside 1 to 4 gives 0 and is never counted as negative.
                strSQL &= " and (case I.StdSellUnit when 1 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =" & intTSOID.ToString & " ),0) "
                strSQL &= " when 2 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =" & intTSOID.ToString & " ),0) / isnull(I.Unit2Multiplier,1) "
                strSQL &= " when 3 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =" & intTSOID.ToString & " ),0) / isnull(I.Unit2Multiplier,1) / isnull(I.Unit3Multiplier,1) "
                strSQL &= " when 4 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =" & intTSOID.ToString & " ),0) / isnull(I.Unit2Multiplier,1) / isnull(I.Unit3Multiplier,1) / isnull(I.Unit4Multiplier,1) "
                strSQL &= " else 0 end) < 0 "
                strSQL &= " order by slotloc "
                If strSQL.Trim.Length = 0 Then
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL query: " & Today)
                    Throw New System.Exception("Problem with SQL query: ")
                Else
                    sqlCB = New SqlCommand(strSQL, sqlCN)

                    sqlResults = sqlCB.ExecuteReader
                End If
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL reader: " & Today & ": " & strError)
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** " & strSQL)
                Throw New System.Exception(strError)
            End Try
            Try

                If Not mdtLocDB Is Nothing Then
                    mdtLocDB = Nothing
                End If
                mdtLocDB = New DataTable
                mdtLocDB.Load(sqlResults)
                sqlResults.Close()
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem loading datatable: " & Today & ": " & strError)
                Throw New System.Exception(strError)
            End Try
            Try
                sqlCN.Close()
                sqlCN.Dispose()
                sqlCN = Nothing
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem closing SQL connection: " & Today & ": " & strError)
            End Try
            Return True
        Catch ex As System.Exception
            strError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** Error: " & Today & ": " & strError)
            sqlCN.Dispose()
            Return False
        End Try
    End Function
#End Region
#Region "Items"
    Private mintItemsDBCount As Integer
    ''' <summary>
    ''' Creates an empty table when none exists, so it reads 0 before LoadItemsDB and after strLocs
    ''' or blnExcZeros changes.
    ''' </summary>
    Public ReadOnly Property intItemsDBCount() As Integer
        Get
            If mdtItemsDB Is Nothing Then mdtItemsDB = New DataTable
            Return mdtItemsDB.Rows.Count
        End Get
    End Property
    Private mdtItemsDB As DataTable
    ''' <summary>
    ''' Returns the live table that CreateInvBatch and CreateInvBatchByLoc read, so edits made to
    ''' rows through this reference end up in the batches.
    ''' </summary>
    Public ReadOnly Property dtItemsDB() As DataTable
        Get
            Return mdtItemsDB
        End Get
    End Property
    ''' <summary>
    ''' Uses the same intLocFilter split as LoadLocDB: 1 loads every item at the chosen locations,
    ''' anything else only the negative ones. Either way strLocs must be set first, and an empty
    ''' strLocs yields an empty table.
    ''' </summary>
    Public Function LoadItemsDB() As Boolean
        Dim blnRtn As Boolean = False
        Try
            Select Case intLocFilter

                Case 1
                    blnRtn = LoadLocItemsDB()
                Case Else
                    blnRtn = LoadNegLocItemsDB()
            End Select
            Return blnRtn
        Catch ex As Exception
            strError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** Error: " & Today & ": " & strError)
            Return blnRtn
        End Try
    End Function
    ''' <summary>
    ''' Loads one row per non-deleted item at a chosen location, with the columns the batch writers
    ''' read: SlotLoc, CatOID, CatNum, Category, ClassOID, ClassNum, Class, ItemOID, ItemNum, Item,
    ''' TSOID, SSU and SSQOH. The inner joins to Category and Class drop items lacking either. Error
    ''' handling matches LoadCatsDB.
    ''' </summary>
    Private Function LoadLocItemsDB() As Boolean

        Dim sqlCB As SqlCommand
        Dim sqlCN As SqlConnection
        Dim sqlResults As SqlDataReader
        Dim strSQL As String = ""
        sqlCN = New SqlConnection
        ' This command object is kept for the whole method because AddLocParams adds the location
        ' parameters to it while the SQL is built; replacing it with a new SqlCommand later would
        ' lose them.
        sqlCB = New SqlCommand
        Try
            Try
                sqlCN.ConnectionString = gstrAdminCnn
                sqlCN.Open()
                If sqlCN.State <> ConnectionState.Open Then
                End If
            Catch oleex As OleDbException
                Throw New System.Exception(oleex.Message)
            Catch InvEx As System.Data.InvalidExpressionException
                Throw New System.Exception(InvEx.Message)
            Catch ex As System.Exception
                Throw New System.Exception("" & ex.Message)
            End Try
            Try
                mstrError = ""


                Dim intTSOID As Integer = 1
                'Build SQL string
                strSQL = " select "
                strSQL &= " isnull(I.SlotLocation, isnull((Select slotlocation from seltavo.itemInventorylocation where itemoid =I.objid and taxstampoid=" & intTSOID.ToString & " ),'XXX')) as SlotLoc "
                strSQL &= " , I.CategoryOID as CatOID, T.Num as CatNum, T.name as Category, " & _
                        " C.objID as ClassOID, C.num as ClassNum, C.name as Class, " & _
                        " I.objID as ItemOID, I.num as ItemNum, I.name as Item, " & intTSOID.ToString & " as TSOID, I.stdsellunit as SSU "
                ' SSQOH is the on-hand quantity for the tax stamp in the item's standard sell
                ' unit, computed with the same CASE as the negatives query; it is the quantity
                ' written into each batch line.
                strSQL &= " , (case I.StdSellUnit when 1 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =" & intTSOID.ToString & " ),0) "
                strSQL &= " when 2 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =" & intTSOID.ToString & " ),0) / isnull(I.Unit2Multiplier,1) "
                strSQL &= " when 3 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =" & intTSOID.ToString & " ),0) / isnull(I.Unit2Multiplier,1) / isnull(I.Unit3Multiplier,1) "
                strSQL &= " when 4 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =" & intTSOID.ToString & " ),0) / isnull(I.Unit2Multiplier,1) / isnull(I.Unit3Multiplier,1) / isnull(I.Unit4Multiplier,1) "
                strSQL &= " else 0 end) as SSQOH "
                strSQL &= " from seltavo.item I "
                strSQL &= " join seltavo.object O on (O.clsid =2 and O.objid =I.objid) "
                strSQL &= " join seltavo.Category T on (T.objid = I.categoryoid) "
                strSQL &= " join seltavo.class C on (C.objid = I.classoid) "
                ' The location expression is repeated because SQL Server does not accept the
                ' SlotLoc alias in WHERE. AddLocParams returns the parameter list, such as
                ' "@Loc0,@Loc1", and registers their values on sqlCB, so the locations never
                ' become SQL text.
                strSQL &= " where O.objdeleted = 0 and (isnull(I.SlotLocation, isnull((Select slotlocation from seltavo.itemInventorylocation where itemoid =I.objid and taxstampoid=" & intTSOID.ToString & " ),'XXX')) in (" & AddLocParams(sqlCB) & "))"
                ' With blnExcZeros set, items whose converted quantity is exactly 0 are left out,
                ' which also drops every item with a sell unit outside 1 to 4. The tax stamp is
                ' written as the literal 1 here, equal to intTSOID.
                If mblnExcZeros Then
                    strSQL &= " and ((case I.StdSellUnit when 1 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =1 ),0) "
                    strSQL &= " when 2 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =1 ),0) / isnull(I.Unit2Multiplier,1)  "
                    strSQL &= " when 3 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =1 ),0) / isnull(I.Unit2Multiplier,1) / isnull(I.Unit3Multiplier,1)  "
                    strSQL &= " when 4 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =1 ),0) / isnull(I.Unit2Multiplier,1) / isnull(I.Unit3Multiplier,1) / isnull(I.Unit4Multiplier,1)  else 0 end) <> 0  )"
                End If

                ' Sorting by location first keeps each location's rows together, and
                ' CreateInvBatch numbers its lines in this order.
                strSQL &= " order by slotloc, catnum, classnum, itemnum "
                If strSQL.Trim.Length = 0 Then
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL query: " & Today)
                    Throw New System.Exception("Problem with SQL query: ")
                Else
                    ' Text and connection are set on the existing command instead of building a
                    ' new one, so the @Loc parameters added above stay attached.
                    sqlCB.CommandText = strSQL
                    sqlCB.Connection = sqlCN

                    sqlResults = sqlCB.ExecuteReader
                End If
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL reader: " & Today & ": " & strError)
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** " & strSQL)
                Throw New System.Exception(strError)
            End Try
            Try

                If Not mdtItemsDB Is Nothing Then
                    mdtItemsDB = Nothing
                End If
                mdtItemsDB = New DataTable
                mdtItemsDB.Load(sqlResults)
                sqlResults.Close()
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem loading datatable: " & Today & ": " & strError)
                Throw New System.Exception(strError)
            End Try
            Try
                sqlCN.Close()
                sqlCN.Dispose()
                sqlCN = Nothing
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem closing SQL connection: " & Today & ": " & strError)
            End Try
            Return True
        Catch ex As System.Exception
            strError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** Error: " & Today & ": " & strError)
            sqlCN.Dispose()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same columns and location filter as LoadLocItemsDB, but always limited to items with a
    ''' negative converted quantity; blnExcZeros is not read because zero quantities cannot pass the
    ''' &lt; 0 test anyway.
    ''' </summary>
    Private Function LoadNegLocItemsDB() As Boolean

        Dim sqlCB As SqlCommand
        Dim sqlCN As SqlConnection
        Dim sqlResults As SqlDataReader
        Dim strSQL As String = ""
        sqlCN = New SqlConnection
        sqlCB = New SqlCommand
        Try
            Try
                sqlCN.ConnectionString = gstrAdminCnn
                sqlCN.Open()
                If sqlCN.State <> ConnectionState.Open Then
                End If
            Catch oleex As OleDbException
                Throw New System.Exception(oleex.Message)
            Catch InvEx As System.Data.InvalidExpressionException
                Throw New System.Exception(InvEx.Message)
            Catch ex As System.Exception
                Throw New System.Exception("" & ex.Message)
            End Try
            Try
                mstrError = ""


                Dim intTSOID As Integer = 1
                'Build SQL string
                strSQL = " select "
                strSQL &= " isnull(I.SlotLocation, isnull((Select slotlocation from seltavo.itemInventorylocation where itemoid =I.objid and taxstampoid=" & intTSOID.ToString & " ),'XXX')) as SlotLoc "
                strSQL &= " , I.CategoryOID as CatOID, T.Num as CatNum, T.name as Category, " & _
                        " C.objID as ClassOID, C.num as ClassNum, C.name as Class, " & _
                        " I.objID as ItemOID, I.num as ItemNum, I.name as Item, " & intTSOID.ToString & " as TSOID, I.stdsellunit as SSU "
                strSQL &= " , (case I.StdSellUnit when 1 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =" & intTSOID.ToString & " ),0) "
                strSQL &= " when 2 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =" & intTSOID.ToString & " ),0) / isnull(I.Unit2Multiplier,1) "
                strSQL &= " when 3 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =" & intTSOID.ToString & " ),0) / isnull(I.Unit2Multiplier,1) / isnull(I.Unit3Multiplier,1) "
                strSQL &= " when 4 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =" & intTSOID.ToString & " ),0) / isnull(I.Unit2Multiplier,1) / isnull(I.Unit3Multiplier,1) / isnull(I.Unit4Multiplier,1) "
                strSQL &= " else 0 end) as SSQOH "
                strSQL &= " from seltavo.item I "
                strSQL &= " join seltavo.object O on (O.clsid =2 and O.objid =I.objid) "
                strSQL &= " join seltavo.Category T on (T.objid = I.categoryoid) "
                strSQL &= " join seltavo.class C on (C.objid = I.classoid) "
                strSQL &= " where O.objdeleted = 0 and (isnull(I.SlotLocation, isnull((Select slotlocation from seltavo.itemInventorylocation where itemoid =I.objid and taxstampoid=" & intTSOID.ToString & " ),'XXX')) in (" & AddLocParams(sqlCB) & "))"

                strSQL &= " and ((case I.StdSellUnit when 1 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =1 ),0) "
                strSQL &= " when 2 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =1 ),0) / isnull(I.Unit2Multiplier,1)  "
                strSQL &= " when 3 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =1 ),0) / isnull(I.Unit2Multiplier,1) / isnull(I.Unit3Multiplier,1)  "
                strSQL &= " when 4 then isnull((select sum(H.quantityremaining) from seltavo.iteminventoryonhand H where H.itemoid = I.objid and H.taxstampoid =1 ),0) / isnull(I.Unit2Multiplier,1) / isnull(I.Unit3Multiplier,1) / isnull(I.Unit4Multiplier,1)  else 0 end) < 0  )"

                strSQL &= " order by slotloc, catnum, classnum, itemnum "
                If strSQL.Trim.Length = 0 Then
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL query: " & Today)
                    Throw New System.Exception("Problem with SQL query: ")
                Else
                    sqlCB.CommandText = strSQL
                    sqlCB.Connection = sqlCN

                    sqlResults = sqlCB.ExecuteReader
                End If
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL reader: " & Today & ": " & strError)
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** " & strSQL)
                Throw New System.Exception(strError)
            End Try
            Try

                If Not mdtItemsDB Is Nothing Then
                    mdtItemsDB = Nothing
                End If
                mdtItemsDB = New DataTable
                mdtItemsDB.Load(sqlResults)
                sqlResults.Close()
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem loading datatable: " & Today & ": " & strError)
                Throw New System.Exception(strError)
            End Try
            Try
                sqlCN.Close()
                sqlCN.Dispose()
                sqlCN = Nothing
            Catch ex As System.Exception
                strError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem closing SQL connection: " & Today & ": " & strError)
            End Try
            Return True
        Catch ex As System.Exception
            strError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** Error: " & Today & ": " & strError)
            sqlCN.Dispose()
            Return False
        End Try
    End Function
    Private Function AddLocParams(ByVal pcmd As SqlCommand) As String
        Dim strNames As String = ""
        ' No location gives IN (NULL), which matches no row; SQL Server refuses an empty IN list.
        If mstrLocs.Trim.Length = 0 Then Return "NULL"
        Dim strParts As String() = mstrLocs.Split(Convert.ToChar(","))
        For intIdx As Integer = 0 To strParts.Length - 1
            Dim strLoc As String = strParts(intIdx).Trim
            ' The length check keeps a lone quote from being cut into a negative-length substring;
            ' such an entry is passed as the quote itself.
            If strLoc.Length >= 2 AndAlso strLoc.StartsWith("'") AndAlso strLoc.EndsWith("'") Then
                strLoc = strLoc.Substring(1, strLoc.Length - 2).Replace("''", "'")
            End If
            Dim strName As String = "@Loc" & intIdx.ToString
            pcmd.Parameters.AddWithValue(strName, strLoc)
            If strNames.Length > 0 Then strNames &= ","
            strNames &= strName
        Next
        Return strNames
    End Function
#End Region
#End Region

#Region "Batching"
    ''' <summary>
    ''' Batch layout: 1 gives one batch per location in CreateInvBatches. DetermineBatchDesc reads
    ''' it too, using the whole strLocs for 0 and the single location for any other value.
    ''' </summary>
    Private mintBatchType As Integer
    Public Property intBatchType() As Integer
        Get
            Return mintBatchType
        End Get
        Set(ByVal Value As Integer)
            mintBatchType = Value
        End Set
    End Property
    ''' <summary>
    ''' Read by sqlCreateInvBatchDetail for rows with negative SSQOH: 1 writes 999 as the line
    ''' quantity, and any other value writes 0.
    ''' </summary>
    Private mintNegQty As Integer
    Public Property intNegQty() As Integer
        ' 0 is negs to 0 = 'Set neg sell qty =Zero'
        Get
            Return mintNegQty
        End Get
        Set(ByVal Value As Integer)
            mintNegQty = Value
        End Set
    End Property
    ''' <summary>
    ''' Backing field for the zero-exclusion flag, read through mblnExcZeros by LoadLocItemsDB.
    ''' </summary>
    Private _mblnExcZeros As Boolean

    Private Property mblnExcZeros() As Boolean
        Get
            Return _mblnExcZeros
        End Get
        Set(ByVal value As Boolean)
            _mblnExcZeros = value
        End Set
    End Property
    ''' <summary>
    ''' Changing the flag empties mdtItemsDB, because the loaded rows were chosen under the old
    ''' setting; setting the same value keeps them.
    ''' </summary>
    Public Property blnExcZeros() As Boolean
        Get
            Return mblnExcZeros
        End Get
        Set(ByVal Value As Boolean)
            If mblnExcZeros = Value Then
            Else
                mdtItemsDB = New DataTable
            End If
            mblnExcZeros = Value
        End Set
    End Property
    ''' <summary>
    ''' Type 1 makes one batch per comma-separated entry in strLocs; any other type makes a single
    ''' batch. Each per-location batch gets only the rows in mdtItemsDB of that location. A batch
    ''' that is rolled back, or a create call that throws, makes this return False with strError
    ''' set; the steps of a rolled-back batch are in the log file.
    ''' </summary>
    Public Function CreateInvBatches() As Boolean
        ' Starts True so the per-location loop can only turn it False; one failed location does
        ' not stop the others.
        Dim blnRtn As Boolean = True
        Try
            Select Case intBatchType
                Case 1 'batch Per Loc
                    ' Entries keep their quotes and spaces here; CreateInvBatchByLoc trims both
                    ' before matching. An empty strLocs still gives one entry, an empty location,
                    ' and so one call.
                    Dim aryLocs As String() = Me.strLocs.Split(Convert.ToChar(","))
                    Dim LocStr As String
                    For Each LocStr In aryLocs
                        ' Each call has its own connection and transaction, so batches for earlier
                        ' locations stay committed when a later one fails and the result is False.
                        If Not CreateInvBatchByLoc(LocStr) Then blnRtn = False
                    Next
                Case Else
                    blnRtn = CreateInvBatch()
            End Select
            ' The batch methods clear mstrError when they start and set it only when a SQL
            ' builder, DetermineBatchDesc or the final cleanup fails, so the text is often just
            ' this prefix; the step details are in the log file.
            If Not blnRtn Then Me.strError = "Problem creating inv batch. " & Me.strError
            Return blnRtn
        Catch ex As System.Exception
            ' Reached when an exception leaves a batch method, such as BeginTransaction on a
            ' connection that did not open; this replaces strError with that message, without the
            ' prefix.
            Me.strError = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes one batch holding every row of mdtItemsDB on one connection and transaction: insert
    ''' the InvBatch header and read its identity, rewrite its BatchID and description, add the
    ''' matching Object row, then add one detail line per row. A failed step skips the rest and
    ''' rolls everything back; only a full pass commits. If mdtItemsDB is Nothing the line loop
    ''' throws and the batch rolls back, and if it is empty a header with no lines is committed.
    ''' </summary>
    Public Function CreateInvBatch() As Boolean
        Dim sqlCBBatch As New SqlCommand
        Dim sqlCNFacil As New SqlConnection
        Dim sqlCBObj As New SqlCommand
        Dim sqlCBBatchline As New SqlCommand
        Dim sqlCBBatchLinelabor As New SqlCommand
        Dim sqlTXN As SqlTransaction
        Dim blnPass As Boolean
        Dim intObjID As Integer
        Dim intRowRtn As Integer
        Dim sqlDRBatch As SqlDataReader
        Dim strSQL As String = ""
        intRowRtn = 0

        blnPass = True
        intObjID = -1
        ' Open errors are only logged; the method carries on, and BeginTransaction then throws on
        ' the closed connection, leaving this method for CreateInvBatches to catch.
        Try
            sqlCNFacil.ConnectionString = gstrAdminCnn
            sqlCNFacil.Open()
            If sqlCNFacil.State <> ConnectionState.Open Then
                gclsSLSettings.WriteToLogFile(1, "Connection not open: " & Today & ": " & sqlCNFacil.State.ToString)
            End If
        Catch oleex As OleDbException
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & oleex.Message)
        Catch InvEx As System.Data.InvalidExpressionException
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & InvEx.Message)
        Catch ex As System.Exception
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & ex.Message)
        End Try
        'try to add object
        sqlTXN = sqlCNFacil.BeginTransaction()
        mstrError = ""
        'Add base object to start with
        Try
            ' add object
            strSQL = sqlCreateInvBatch()
            sqlCBBatch = New SqlCommand(strSQL, sqlCNFacil)
            ' SqlClient requires every command on a connection with an open local transaction to
            ' carry that transaction, so each command below sets it before executing.
            sqlCBBatch.Transaction = sqlTXN
            sqlDRBatch = sqlCBBatch.ExecuteReader
            ' The reader's first result is the SELECT @@IDENTITY row, because the insert runs with
            ' NOCOUNT ON; the loop keeps the last value read.
            While sqlDRBatch.Read
                intObjID = sqlDRBatch.Item(0)
            End While
            sqlDRBatch.Close()
            ' An ID of 0 or less, including the starting -1 when no row came back, is treated as a
            ' failed insert.
            If intObjID <= 0 Then
                Throw New Exception("couldn't create audit batch " & intObjID.ToString)
            End If
        Catch ex As System.Exception
            ' The exception text is not kept; only this fixed line is logged, and blnPass goes
            ' False, which later rolls the transaction back.
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding audit batch")
            blnPass = False
        End Try
        If blnPass Then
            Try
                'fill in audit ID, then add to object so exists in epi
                strSQL = sqlUpdateBatchID(intObjID, DetermineBatchDesc())
                sqlCBObj = New SqlCommand(strSQL, sqlCNFacil)
                sqlCBObj.Transaction = sqlTXN
                ' sqlUpdateBatchID does not set NOCOUNT, so this count follows the setting left by
                ' sqlCreateInvBatch, which turns it OFF. A negative count is only logged here and
                ' does not fail the batch.
                intRowRtn = sqlCBObj.ExecuteNonQuery
                If intRowRtn = 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added so object ")
                ElseIf intRowRtn > 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added All so object's")
                ElseIf intRowRtn = 0 Then
                    gclsSLSettings.WriteToLogFile(1, "No so object exist ")
                Else
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding so object ")
                End If
            Catch ex As System.Exception
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding so object")
                blnPass = False
            End Try
        End If
        If blnPass Then
            Try
                ' Adds a seltavo.Object row of class 39 with the same ID as the InvBatch identity. A
                ' negative count or an error fails the batch.
                strSQL = sqlCreateObject(enumSELTAVOClassID.inteSELTAVOInvBatchClass, intObjID)
                sqlCBBatchLinelabor = New SqlCommand(strSQL, sqlCNFacil)
                sqlCBBatchLinelabor.Transaction = sqlTXN
                intRowRtn = sqlCBBatchLinelabor.ExecuteNonQuery
                If intRowRtn = 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added so object ")
                ElseIf intRowRtn > 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added All so object's")
                ElseIf intRowRtn = 0 Then
                    gclsSLSettings.WriteToLogFile(1, "No so object exist ")
                Else
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding so object ")
                    blnPass = False
                End If
            Catch ex As System.Exception
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding inv batch object")
                blnPass = False
            End Try
        End If
        If blnPass Then
            Try
                Dim intLine As Integer = 0
                Dim row As DataRow    'Go thru each description and add a line per description
                Dim intRow As Integer
                For intRow = 0 To mdtItemsDB.Rows.Count - 1
                    row = mdtItemsDB.Rows(intRow)
                    intLine = intRow + 1
                    strSQL = sqlCreateInvBatchDetail(row, intObjID, intLine)
                    sqlCBBatchline = New SqlCommand(strSQL, sqlCNFacil)
                    sqlCBBatchline.Transaction = sqlTXN
                    ' sqlCreateInvBatchDetail runs with NOCOUNT OFF, so a normal insert reports 1.
                    ' A negative count stops the loop and rolls back; an exception, such as from
                    ' SQL text a builder left incomplete after its own error, is caught below and
                    ' does the same.
                    intRowRtn = sqlCBBatchline.ExecuteNonQuery
                    If intRowRtn = 1 Then
                        gclsSLSettings.WriteToLogFile(1, "Added RO Lines " & row.Item("ItemNum") & " Line: " & intRow.ToString)
                    ElseIf intRowRtn > 1 Then
                        gclsSLSettings.WriteToLogFile(1, "Added All RO Lines's for " & row.Item("ItemNum") & " Line: " & intRow.ToString)
                    ElseIf intRowRtn = 0 Then
                        gclsSLSettings.WriteToLogFile(1, "No RO Lines exist for " & row.Item("Item") & " Line: " & intRow.ToString)
                    Else
                        gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem Adding RO Lines " & row.Item("Item") & " Line: " & intRow.ToString)
                        blnPass = False
                        Exit For
                    End If
                Next
            Catch ex As System.Exception
                blnPass = False
            End Try
        End If
        ' Header, object row and lines are saved together or not at all, so a failed run leaves no
        ' partly built batch.
        If blnPass Then
            sqlTXN.Commit()
        Else
            sqlTXN.Rollback()
        End If
        ' Cleanup runs after the commit or rollback; an error here returns False and sets strError
        ' even though a commit may already have happened.
        Try
            sqlCBBatch.Dispose()
            sqlCBBatchline.Dispose()
            sqlCBObj.Dispose()
            sqlCBBatchLinelabor.Dispose()
            sqlCNFacil.Close()
            sqlCNFacil.Dispose()
            sqlCNFacil = Nothing
            Return blnPass
        Catch ex As System.Exception
            mstrError = "Problem adding ib" & ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same steps and transaction as CreateInvBatch. pstrLoc, one quoted entry of strLocs, names
    ''' the batch and picks its detail rows: only the rows whose SlotLoc is that location, in
    ''' lines numbered from 1.
    ''' </summary>
    Public Function CreateInvBatchByLoc(ByVal pstrLoc As String) As Boolean
        Dim sqlCBBatch As New SqlCommand
        Dim sqlCNFacil As New SqlConnection
        Dim sqlCBObj As New SqlCommand
        Dim sqlCBBatchline As New SqlCommand
        Dim sqlCBBatchLinelabor As New SqlCommand
        Dim sqlTXN As SqlTransaction
        Dim blnPass As Boolean
        Dim intObjID As Integer
        Dim intRowRtn As Integer
        Dim sqlDRBatch As SqlDataReader
        Dim strSQL As String = ""
        intRowRtn = 0

        blnPass = True
        intObjID = -1
        Try
            sqlCNFacil.ConnectionString = gstrAdminCnn
            sqlCNFacil.Open()
            If sqlCNFacil.State <> ConnectionState.Open Then
                gclsSLSettings.WriteToLogFile(1, "Connection not open: " & Today & ": " & sqlCNFacil.State.ToString)
            End If
        Catch oleex As OleDbException
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & oleex.Message)
        Catch InvEx As System.Data.InvalidExpressionException
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & InvEx.Message)
        Catch ex As System.Exception
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & ex.Message)
        End Try
        'try to add object
        sqlTXN = sqlCNFacil.BeginTransaction()
        mstrError = ""
        'Add base object to start with
        Try
            ' add object
            strSQL = sqlCreateInvBatch()
            sqlCBBatch = New SqlCommand(strSQL, sqlCNFacil)
            sqlCBBatch.Transaction = sqlTXN
            sqlDRBatch = sqlCBBatch.ExecuteReader
            While sqlDRBatch.Read
                intObjID = sqlDRBatch.Item(0)
            End While
            sqlDRBatch.Close()
            If intObjID <= 0 Then
                Throw New Exception("couldn't create audit batch " & intObjID.ToString)
            End If
        Catch ex As System.Exception
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding audit batch")
            blnPass = False
        End Try
        If blnPass Then
            Try
                'fill in audit ID, then add to object so exists in epi
                strSQL = sqlUpdateBatchID(intObjID, DetermineBatchDesc(pstrLoc))
                sqlCBObj = New SqlCommand(strSQL, sqlCNFacil)
                sqlCBObj.Transaction = sqlTXN
                ' As in CreateInvBatch, the count is only logged and a negative value does not
                ' fail the batch; only an exception does.
                intRowRtn = sqlCBObj.ExecuteNonQuery
                If intRowRtn = 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added so object ")
                ElseIf intRowRtn > 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added All so object's")
                ElseIf intRowRtn = 0 Then
                    gclsSLSettings.WriteToLogFile(1, "No so object exist ")
                Else
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding so object ")
                End If
            Catch ex As System.Exception
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding so object")
                blnPass = False
            End Try
        End If
        If blnPass Then
            Try
                strSQL = sqlCreateObject(enumSELTAVOClassID.inteSELTAVOInvBatchClass, intObjID)
                sqlCBBatchLinelabor = New SqlCommand(strSQL, sqlCNFacil)
                sqlCBBatchLinelabor.Transaction = sqlTXN
                intRowRtn = sqlCBBatchLinelabor.ExecuteNonQuery
                If intRowRtn = 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added so object ")
                ElseIf intRowRtn > 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added All so object's")
                ElseIf intRowRtn = 0 Then
                    gclsSLSettings.WriteToLogFile(1, "No so object exist ")
                Else
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding so object ")
                    blnPass = False
                End If
            Catch ex As System.Exception
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding inv batch object")
                blnPass = False
            End Try
        End If
        If blnPass Then
            Try
                Dim intLine As Integer = 0
                Dim row As DataRow    'Go thru each description and add a line per description
                Dim intRow As Integer
                ' The whole item table is scanned for each location, so every call in a
                ' per-location run reads the same mdtItemsDB.
                For intRow = 0 To mdtItemsDB.Rows.Count - 1
                    row = mdtItemsDB.Rows(intRow)
                    ' Rows match when trimmed SlotLoc equals pstrLoc stripped of spaces and of
                    ' single quotes at both ends, ignoring case; for example an entry of " 'a1' "
                    ' matches a row whose SlotLoc is A1. Rows that do not match are skipped
                    ' without using a line number.
                    If String.Compare(row.Item("SlotLoc").ToString.Trim, pstrLoc.Trim.Trim(Convert.ToChar("'")).Trim, True) <> 0 Then Continue For
                    ' Counts matched rows only, so each location's lines start at 1 even when its
                    ' rows sit further down the table; the log still shows the table index.
                    intLine = intLine + 1
                    strSQL = sqlCreateInvBatchDetail(row, intObjID, intLine)
                    sqlCBBatchline = New SqlCommand(strSQL, sqlCNFacil)
                    sqlCBBatchline.Transaction = sqlTXN
                    intRowRtn = sqlCBBatchline.ExecuteNonQuery
                    If intRowRtn = 1 Then
                        gclsSLSettings.WriteToLogFile(1, "Added RO Lines " & row.Item("ItemNum") & " Line: " & intRow.ToString)
                    ElseIf intRowRtn > 1 Then
                        gclsSLSettings.WriteToLogFile(1, "Added All RO Lines's for " & row.Item("ItemNum") & " Line: " & intRow.ToString)
                    ElseIf intRowRtn = 0 Then
                        gclsSLSettings.WriteToLogFile(1, "No RO Lines exist for " & row.Item("Item") & " Line: " & intRow.ToString)
                    Else
                        gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem Adding RO Lines " & row.Item("Item") & " Line: " & intRow.ToString)
                        blnPass = False
                        Exit For
                    End If
                Next
            Catch ex As System.Exception
                blnPass = False
            End Try
        End If
        ' A location with no matching rows passes every step and commits a header and object row
        ' with no lines.
        If blnPass Then
            sqlTXN.Commit()
        Else
            sqlTXN.Rollback()
        End If
        Try
            sqlCBBatch.Dispose()
            sqlCBBatchline.Dispose()
            sqlCBObj.Dispose()
            sqlCBBatchLinelabor.Dispose()
            sqlCNFacil.Close()
            sqlCNFacil.Dispose()
            sqlCNFacil = Nothing
            Return blnPass
        Catch ex As System.Exception
            mstrError = "Problem adding ib" & ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds the description from the location filter and batch type: "Snapshot-Locs" for filter
    ''' 1, "Fix Negatives" otherwise, then "-" and the whole strLocs for type 0, or "-Loc: " and
    ''' pstrLoc for any other type, with single quotes removed. Example: filter -1, type 1 and
    ''' pstrLoc 'B2' give "Fix Negatives-Loc: B2". Removing quotes keeps the text from breaking the
    ''' quoted literal in sqlUpdateBatchID.
    ''' </summary>
    Private Function DetermineBatchDesc(Optional ByVal pstrLoc As String = "") As String
        Dim strRtn As String = ""
        Try
            Select Case mintLocFilter
                Case 1
                    strRtn = strRtn & "Snapshot-Locs"
                Case Else
                    strRtn = strRtn & "Fix Negatives"
            End Select

            Select Case mintBatchType
                Case 0
                    ' Each prefix is 14 characters including this dash, so at most 21 characters
                    ' of the location list survive the 35-character cut in sqlUpdateBatchID;
                    ' "A1,B2" fits, a long list is truncated.
                    strRtn = strRtn & "-" & strLocs.Replace("'", "")
                Case Else
                    ' Here the fixed part is 19 characters, leaving 16 for the location name after
                    ' the 35-character cut.
                    strRtn = strRtn & "-Loc: " & pstrLoc.Replace("'", "")
            End Select
            Return strRtn
        Catch ex As System.Exception
            mstrError = ex.Message
            Return strRtn
        End Try
    End Function
#End Region
#Region "SQL"
    ''' <summary>
    ''' Returns an INSERT for one seltavo.Object row with the given class and ID, instance 1,
    ''' created and modified at the server's current time with created-by and modified-by IDs of 1,
    ''' the deleted, read-only and valid flags at 0, and the message 'Remote'. NOCOUNT OFF makes the
    ''' insert report its row count, which the callers check; both values are numbers, so no quoting
    ''' is needed.
    ''' </summary>
    Private Function sqlCreateObject(ByVal pintClassID As Short, ByVal pintObjID As Integer) As String
        Dim strRtn As String = ""
        Try
            strRtn = " SET NOCOUNT OFF "
            strRtn &= " INSERT INTO [seltavo].[Object] "
            strRtn &= " ([ClsID]"
            strRtn &= " ,[ObjID]"
            strRtn &= " ,[ObjInstance]"
            strRtn &= " ,[ObjCreated]"
            strRtn &= " ,[ObjCreatedByOID]"
            strRtn &= " ,[ObjModified]"
            strRtn &= " ,[ObjModifiedByOID]"
            strRtn &= " ,[ObjDeleted]"
            strRtn &= " ,[ObjReadOnly]"
            strRtn &= " ,[ObjValid]"
            strRtn &= " ,[ObjInvalidMsg])"
            strRtn &= "  VALUES "
            strRtn &= " ( " & pintClassID.ToString
            strRtn &= " , " & pintObjID.ToString
            strRtn &= " , 1"
            strRtn &= " , getDate() "
            strRtn &= " , 1"
            strRtn &= " , getDate() "
            strRtn &= " , 1"
            strRtn &= " , 0"
            strRtn &= " , 0"
            strRtn &= " , 0"
            strRtn &= " , 'Remote')"
            If strRtn.Trim.Length = 0 Then
                Throw New System.Exception("Problem with query.")
            End If
            Return strRtn
        Catch ex As System.Exception
            mstrError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "sqlCreateObject add Error: " & Today & ": " & strError)
            Return strRtn
        End Try
    End Function
    Private Function sqlCreateInvBatch() As String
        Dim strRtn As String = ""
        Try
            strRtn = " SET NOCOUNT ON "
            strRtn &= " INSERT INTO [seltavo].[InvBatch] "
            strRtn &= " ([BatchID]"
            strRtn &= " ,[BatchStatus]"
            strRtn &= " ,[VendorOID]"
            strRtn &= " ,[BatchType]"
            strRtn &= " ,[BatchDate]"
            strRtn &= " ,[BatchDesc]"
            strRtn &= " ,[DefaultInvTranReasonOID]"
            strRtn &= " ,[SystemUserOID]"
            strRtn &= " ,[SystemLineTotal]"
            strRtn &= " ,[SystemItemTotal]"
            strRtn &= " ,[CountingBy]"
            strRtn &= " ,[CountingThe]"
            strRtn &= " ,[SortBy]"
            strRtn &= " ,[AuditDetailsCreated]"
            strRtn &= " ,[DefaultTaxStampOID]"
            strRtn &= " ,[NegInvOnly])"
            strRtn &= "  VALUES "
            strRtn &= " ( 999999"
            strRtn &= " , 2"
            strRtn &= " , -1"
            strRtn &= " , 3"
            strRtn &= " , getDate() "
            strRtn &= " , 'MELRIVEX Snapshot' "
            strRtn &= " , -1 "
            strRtn &= " , 1 "
            strRtn &= " , 0 "
            strRtn &= " , 160 "
            strRtn &= " , 2 "
            strRtn &= " , 2 "
            strRtn &= " , 1 "
            strRtn &= " , 1 "
            strRtn &= " , 1 "
            strRtn &= " , 0 ) "
            ' With NOCOUNT ON the insert sends no row count, so the caller's reader gets the
            ' SELECT @@IDENTITY value as its result. NOCOUNT is turned OFF again at the end, so
            ' the BatchID update that follows on this connection reports its row count.
            strRtn &= " SELECT @@IDENTITY SET NOCOUNT OFF "
            If strRtn.Trim.Length = 0 Then
                Throw New System.Exception("Problem with query.")
            End If
            Return strRtn
        Catch ex As System.Exception
            mstrError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "sqlCreateInvBatch add Error: " & Today & ": " & strError)
            Return strRtn
        End Try
    End Function
    ''' <summary>
    ''' Returns an UPDATE that sets BatchID to the header's identity and BatchDesc to the
    ''' description on every row whose BatchID is still 999999. The description goes between single
    ''' quotes in the SQL text, which is why DetermineBatchDesc strips quotes from it.
    ''' </summary>
    Private Function sqlUpdateBatchID(ByVal pintObjID As Integer, ByVal pstrBatchDesc As String) As String
        Dim strRtn As String = ""
        Try
            ' Example: a 40-character description keeps its first 35 characters after trimming;
            ' one of 35 or fewer is used as given, untrimmed.
            If pstrBatchDesc.Trim.Length > 35 Then
                pstrBatchDesc = pstrBatchDesc.Trim.Substring(0, 35)
            End If
            strRtn = " Update [seltavo].[InvBatch] set BatchID = " & pintObjID.ToString & ", BatchDesc = '" & pstrBatchDesc & "' where BatchID = 999999 "

            If strRtn.Trim.Length = 0 Then
                Throw New System.Exception("Problem with query.")
            End If

            Return strRtn
        Catch ex As System.Exception
            mstrError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "sqlUpdateBatchID add Error: " & Today & ": " & strError)
            Return strRtn
        End Try
    End Function
#End Region
#Region "Batching SQL"
    Private Function sqlCreateInvBatchDetail(ByVal dr As DataRow, ByVal pintOrderID As Integer, ByVal pintLine As Integer) As String
        Dim strRtn As String = ""
        Try
            strRtn = " SET NOCOUNT OFF "
            strRtn &= " INSERT INTO [seltavo].[InvBatchDetail]"
            strRtn &= " ([BatchOID]"
            strRtn &= " ,[LineNum]"
            strRtn &= " ,[SubLineNum]"
            strRtn &= " ,[Status]"
            strRtn &= " ,[ItemOID]"
            ' Only the quantity column of the item's standard sell unit is filled. The value added
            ' below is SSQOH, which is already in that unit. An item with no sell unit, or one
            ' outside 1 to 4, fills Unit1Qty; the items queries give it SSQOH 0.
            Select Case Val(dr.Item("SSU").ToString)
                Case 1
                    strRtn &= " ,[Unit1Qty]"
                Case 2
                    strRtn &= " ,[Unit2Qty]"
                Case 3
                    strRtn &= " ,[Unit3Qty]"
                Case 4
                    strRtn &= " ,[Unit4Qty]"
                Case Else
                    strRtn &= " ,[Unit1Qty]"
            End Select
            strRtn &= " ,[InvTranReasonOID]"
            strRtn &= " ,[TaxStampOID])"
            strRtn &= " VALUES"
            strRtn &= " ( " & pintOrderID.ToString
            strRtn &= " , " & pintLine.ToString
            strRtn &= " , 0 "
            strRtn &= " , 2"

            ' A missing or unreadable ItemOID shows a message box naming the line number, and
            ' building the statement carries on.
            Try

                strRtn += " , " & dr.Item("ItemOID")
            Catch ex As System.Exception
                MsgBox("problem with line " & pintLine)
            End Try

            ' Negative quantities are never written as they are: with intNegQty 1 they become 999,
            ' otherwise 0. Example: SSQOH -3 writes 0 by default, while SSQOH 5 writes 5.
            If Val(dr.Item("SSQOH")) < 0 Then
                If mintNegQty = 1 Then
                    strRtn &= " , " & 999
                Else
                    strRtn &= " , " & 0
                End If
            Else
                strRtn &= " , " & Val(dr.Item("SSQOH"))
            End If
            strRtn &= " , -1 "
            ' TSOID is 1 on every row the items queries return, so each line goes to tax stamp 1.
            strRtn &= " , " & Val(dr.Item("TSOID")) & " )"
            If strRtn.Trim.Length = 0 Then
                Throw New System.Exception("Problem with query.")
            End If
            Return strRtn
        Catch ex As System.Exception
            mstrError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "sqlCreateInvBatchDetail add Error: " & Today & ": " & strError)
            Return strRtn
        End Try
    End Function
#End Region
End Class
