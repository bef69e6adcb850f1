''' <summary>
''' Holds one row from seltavo.class with its manufacturer, brand, tax stamp denomination, unit,
''' price and user-defined attribute values, and fetches the items that belong to it on demand.
''' SuperficialLoad sets only the ID, number and name. Load queries the database by object ID and
''' hands the reader to FillClass, which copies the single expected row into the fields and decides
''' whether the load succeeded. Load errors go to strError and the in-object log, while item loading
''' writes to the shared settings log file instead. dtItems calls LoadItems, which filters on
''' lngObjID, so the ID must be set by SuperficialLoad or Load first.
''' </summary>
Public Class clsSLClass

    ''' <summary>
    ''' Holds the message of the most recently caught exception. It is blanked only just before each
    ''' query is built, so after a failed connection it can still hold a message from an earlier
    ''' call.
    ''' </summary>
    Private mstrError As String = ""
    Private mstrMessage As String = ""
    ''' <summary>
    ''' Collects the entries added by AddToLog until ClearLog is called.
    ''' </summary>
    Private mstrLog As String = ""
    Public Property strError() As String
        Get
            strError = mstrError
        End Get
        Set(ByVal Value As String)
            mstrError = Value
        End Set
    End Property

    Public Property strMessage() As String
        Get
            strMessage = mstrMessage
        End Get
        Set(ByVal Value As String)
            mstrMessage = Value
        End Set
    End Property
    Public Property strLog() As String
        Get
            strLog = mstrLog
        End Get
        Set(ByVal Value As String)
            mstrLog = Value
        End Set
    End Property
    Public Sub AddToLog(ByVal pstrMessage As String)
        ' Trims the message and ends it with a newline, so each call adds one line, e.g. "  x "
        ' then "y" gives "x" & vbNewLine & "y" & vbNewLine.
        mstrLog += pstrMessage.Trim + vbNewLine
    End Sub
    Public Sub ClearLog()
        mstrLog = ""
    End Sub

    ''' <summary>
    ''' Values are numbered from 0 in this order, so inteLoadStatus reports 0 for not loaded, 1 for
    ''' superficial, 2 for partial and 3 for fully loaded.
    ''' </summary>
    Private Enum enumLoadStatus
        inteNotLoaded
        inteSuperficial
        intePartialLoad
        inteFullyLoaded
        inteCount
    End Enum
    Private minteLoadStatus As enumLoadStatus = enumLoadStatus.inteNotLoaded
    ''' <summary>
    ''' Exposes the private enum as its integer value, because the enum type itself is not visible
    ''' outside the class.
    ''' </summary>
    Public ReadOnly Property inteLoadStatus() As Integer
        Get
            inteLoadStatus = minteLoadStatus
        End Get
    End Property

    Public Sub New()
    End Sub
    '---------------------------------------------------------------------------- LOAD PROPERTIES
    Private mlngObjid As Long = 0
    Private mlngNum As Long = 0
    Private mstrName As String = ""
    ''' <summary>
    ''' Read-only from outside. Within this class it is set by SuperficialLoad and FillClass and
    ''' reset by InitializeMembers, and LoadItems uses it as the class filter for the item query.
    ''' </summary>
    Public ReadOnly Property lngObjID() As Long
        Get
            lngObjID = mlngObjid
        End Get
    End Property
    Public Property lngNum() As Long
        Get
            lngNum = mlngNum
        End Get
        Set(ByVal value As Long)
            mlngNum = value
        End Set
    End Property
    Public Property strName() As String
        Get
            strName = mstrName
        End Get
        Set(ByVal value As String)
            mstrName = value
        End Set
    End Property
    ''' <summary>
    ''' Fills only the ID, number and name and marks the object superficial. Every other field keeps
    ''' whatever it held before, so the manufacturer, unit and price fields are not valid after this
    ''' call alone.
    ''' </summary>
    Friend Function SuperficialLoad(ByVal plngObjID As Long, ByVal plngNum As Long, ByVal pstrName As String) As Boolean
        Try
            mlngObjid = plngObjID
            mlngNum = plngNum
            mstrName = pstrName
            minteLoadStatus = enumLoadStatus.inteSuperficial
            SuperficialLoad = True
        Catch ex As Exception
            mstrError = ex.Message
            minteLoadStatus = enumLoadStatus.inteNotLoaded
            Return False
        End Try
    End Function
    '---------------------------------------------------------------------------- ADDITIONAL PROPERTIES
    Private mlngMnfrOID As Long = 0
    Public Property lngMnfrOID() As Long
        Get
            lngMnfrOID = mlngMnfrOID
        End Get
        Set(ByVal Value As Long)
            ' Only a real change clears the cached manufacturer code and name, so they never
            ' describe a different manufacturer than the ID. Setting the same ID keeps them, and
            ' only FillClass fills them again.
            If mlngMnfrOID <> Value Then
                mlngMnfrOID = Value
                mstrMnfrCd = ""
                mstrMnfr = ""
            End If
        End Set
    End Property
    Private mstrMnfrCd As String = ""
    Public ReadOnly Property strMnfrCd() As String
        Get
            strMnfrCd = mstrMnfrCd
        End Get
    End Property
    Private mstrMnfr As String = ""
    Public ReadOnly Property strMnfr() As String
        Get
            strMnfr = mstrMnfr
        End Get
    End Property

    Private mlngBrandOID As Long = 0
    Public Property lngBrandOID() As Long
        Get
            lngBrandOID = mlngBrandOID
        End Get
        Set(ByVal Value As Long)
            ' Follows the same rule as lngMnfrOID: changing the ID blanks the brand name, which
            ' only a later Load fills again.
            If mlngBrandOID <> Value Then
                mlngBrandOID = Value
                mstrBrand = ""
            End If
        End Set
    End Property
    Private mstrBrand As String = ""
    Public ReadOnly Property strBrand() As String
        Get
            strBrand = mstrBrand
        End Get
    End Property

    Private mstrU1UM As String = ""
    Public Property strU1UM() As String
        Get
            strU1UM = mstrU1UM
        End Get
        Set(ByVal Value As String)
            mstrU1UM = Value
        End Set
    End Property

    Private msngU1Oz As Single = 0
    Public Property sngU1Oz() As Single
        Get
            sngU1Oz = msngU1Oz
        End Get
        Set(ByVal Value As Single)
            msngU1Oz = Value
        End Set
    End Property

    Private mintPSize As Integer = 0
    Public Property intPSize() As Integer
        Get
            intPSize = mintPSize
        End Get
        Set(ByVal Value As Integer)
            mintPSize = Value
        End Set
    End Property

    Private mstrU2UM As String = ""
    Public Property strU2UM() As String
        Get
            strU2UM = mstrU2UM
        End Get
        Set(ByVal Value As String)
            mstrU2UM = Value
        End Set
    End Property

    Private mintU2QM As Integer = 0
    Public Property intU2QM() As Integer
        Get
            intU2QM = mintU2QM
        End Get
        Set(ByVal Value As Integer)
            mintU2QM = Value
        End Set
    End Property

    Private mstrU3UM As String = ""
    Public Property strU3UM() As String
        Get
            strU3UM = mstrU3UM
        End Get
        Set(ByVal Value As String)
            mstrU3UM = Value
        End Set
    End Property

    Private mintU3QM As Integer = 0
    Public Property intU3QM() As Integer
        Get
            intU3QM = mintU3QM
        End Get
        Set(ByVal Value As Integer)
            mintU3QM = Value
        End Set
    End Property

    Private mstrU4UM As String = ""
    Public Property strU4UM() As String
        Get
            strU4UM = mstrU4UM
        End Get
        Set(ByVal Value As String)
            mstrU4UM = Value
        End Set
    End Property

    Private mintU4QM As Integer = 0
    Public Property intU4QM() As Integer
        Get
            intU4QM = mintU4QM
        End Get
        Set(ByVal Value As Integer)
            mintU4QM = Value
        End Set
    End Property

    Private mintStdBuyUnit As Integer = 0
    Public Property intStdBuyUnit() As Integer
        Get
            intStdBuyUnit = mintStdBuyUnit
        End Get
        Set(ByVal Value As Integer)
            mintStdBuyUnit = Value
        End Set
    End Property

    Private mintStdSellUnit As Integer = 0
    Public Property intStdSellUnit() As Integer
        Get
            intStdSellUnit = mintStdSellUnit
        End Get
        Set(ByVal Value As Integer)
            mintStdSellUnit = Value
        End Set
    End Property

    Private msngNetCost As Single = 0
    Public Property sngNetCost() As Single
        Get
            sngNetCost = msngNetCost
        End Get
        Set(ByVal Value As Single)
            msngNetCost = Value
        End Set
    End Property

    Private msngListPrice As Single = 0
    Public Property sngListPrice() As Single
        Get
            sngListPrice = msngListPrice
        End Get
        Set(ByVal Value As Single)
            msngListPrice = Value
        End Set
    End Property

    Private mblnComboItem As Boolean = False
    Public Property blnComboItem() As Boolean
        Get
            blnComboItem = mblnComboItem
        End Get
        Set(ByVal Value As Boolean)
            mblnComboItem = Value
        End Set
    End Property

    Private mblnStampable As Boolean = False
    Public Property blnStampable() As Boolean
        Get
            blnStampable = mblnStampable
        End Get
        Set(ByVal Value As Boolean)
            mblnStampable = Value
        End Set
    End Property

    Private mlngTSDenomOID As Long = 0
    Public Property lngTSDenomOID() As Long
        Get
            lngTSDenomOID = mlngTSDenomOID
        End Get
        Set(ByVal Value As Long)
            ' Changing the denomination ID blanks its description until the next Load.
            If mlngTSDenomOID <> Value Then
                mlngTSDenomOID = Value
                mstrTSDenom = ""
            End If
        End Set
    End Property

    Private mstrTSDenom As String = ""
    Public ReadOnly Property strTSDenom() As String
        Get
            strTSDenom = mstrTSDenom
        End Get
    End Property

    Private mblnPromo As Boolean = False
    Public Property blnPromo() As Boolean
        Get
            blnPromo = mblnPromo
        End Get
        Set(ByVal Value As Boolean)
            mblnPromo = Value
        End Set
    End Property

    Private mstrPromoDesc As String = ""
    Public Property strPromoDesc() As String
        Get
            strPromoDesc = mstrPromoDesc
        End Get
        Set(ByVal Value As String)
            mstrPromoDesc = Value
        End Set
    End Property

    Private mstrMSACatCd As String = ""
    Public Property strMSACatCd() As String
        Get
            strMSACatCd = mstrMSACatCd
        End Get
        Set(ByVal Value As String)
            mstrMSACatCd = Value
        End Set
    End Property
    '---------------------------------------------------------------------------- INITIALIZE MEMBERS
    Friend Sub InitializeMembers()
        ' Resets every data field to its default but leaves the load status, error text, log and
        ' item table unchanged, so inteLoadStatus can still report a loaded state afterwards.
        mlngObjid = 0
        mlngNum = 0
        mstrName = ""
        mlngMnfrOID = 0
        mstrMnfrCd = ""
        mstrMnfr = ""
        mlngBrandOID = 0
        mstrBrand = ""
        mstrU1UM = ""
        msngU1Oz = 0
        mintPSize = 0
        mstrU2UM = ""
        mintU2QM = 0
        mstrU3UM = ""
        mintU3QM = 0
        mstrU4UM = ""
        mintU4QM = 0
        mintStdBuyUnit = 0
        mintStdSellUnit = 0
        msngNetCost = 0
        msngListPrice = 0
        mblnComboItem = False
        mblnStampable = False
        mlngTSDenomOID = 0
        mstrTSDenom = ""
        mblnPromo = False
        mstrPromoDesc = ""
        mstrMSACatCd = ""
    End Sub
    '---------------------------------------------------------------------------- LOAD
    Friend Function Load(ByVal plngObjID As Long) As Boolean
        ' Reads the class row with the given object ID and fills the fields through FillClass. It
        ' returns True only when exactly one row was read. The status ends fully loaded on True
        ' and partial on any failure, including a failed connection; it never returns to not
        ' loaded.
        Dim pcmdSQLCommand As SqlClient.SqlCommand
        Dim pcnSQLConnection As SqlClient.SqlConnection
        Dim blnResult As Boolean = False
        Dim pdrSQLDataReader As SqlClient.SqlDataReader
        Dim pstrSQL As String = ""
        pcnSQLConnection = New SqlClient.SqlConnection
        pcmdSQLCommand = New SqlClient.SqlCommand
        Try   ' General error trapping
            Try ' for connection initialization
                ' Uses the shared connection string gstrAdminCnn. An open failure skips the query
                ' and reaches cleanup with a False result.
                pcnSQLConnection.ConnectionString = gstrAdminCnn
                pcnSQLConnection.Open()
                If pcnSQLConnection.State <> ConnectionState.Open Then
                End If
            Catch cnerror As OleDb.OleDbException
                ' These two catches only log the message; only the general catch below also stores
                ' it in strError.
                AddToLog(cnerror.Message)
                blnResult = False
                GoTo cleanup
            Catch cnerror As System.Data.InvalidExpressionException
                AddToLog(cnerror.Message)
                blnResult = False
                GoTo cleanup
            Catch ex As Exception
                mstrError = ex.Message
                AddToLog(mstrError)
                blnResult = False
                GoTo cleanup
            End Try
            Try
                mstrError = ""
                ' Note that the query allows for missing UOM. In this case, the returned
                ' UOMs will be blank
                pstrSQL = " select C.Objid as ClsOID, C.Num as ClsNum, C.Name as Class "
                ' The left joins plus isnull mean that a class with no manufacturer, brand or tax
                ' stamp denomination still returns its row, with 0 for the missing IDs and empty
                ' text for the names.
                pstrSQL += " , isnull(M.objid, 0) as MnfrOID, isNull(M.Code,'') as MnfrCd, isNull(M.Name,'') as Mnfr, isnull(B.ObjID,0) as BrandOID, isnull(B.Name,'') as Brand "
                pstrSQL += " , Unit1UM, isnull(Unit1Ounces,0) as U1Oz "
                ' PSize is the raw value of the 'Product Size' attribute stored for this class
                ' object, or 0 when none is set; FillClass converts it to Integer.
                pstrSQL += " , isnull((select udavalue from seltavo.udaobjectvalue where udaoid = (Select objid from seltavo.uda where typecid = 2 and name like 'Product Size') and typecid=4 and objectoid =C.objid),0) as PSize "
                pstrSQL += " , isnull( C.Unit2UM,'') as U2UM, isnull(C.Unit2Multiplier,'') as U2QM "
                pstrSQL += " , isnull( C.Unit3UM,'') as U3UM, isnull(C.Unit3Multiplier,'') as U3QM "
                pstrSQL += " , isnull(C.Unit4um,'') as U4UM, isnull(C.Unit4Multiplier,'') as U4QM "
                pstrSQL += " , C.StdBuyUnit, C.StdSellUnit, C.NetCost, C.ListPrice, C.ComboItem "
                pstrSQL += " , C.Stampable, isnull(C.TaxStampDenomOID,0) as TSDenomOID, isnull(T.Description, '') as TSDenom "
                ' Promo and MSACatCd hold the name of the chosen value from seltavo.udavalue. PSize
                ' and PromoDesc hold the raw udavalue text stored on the object.
                pstrSQL += " , isnull((select name from seltavo.udavalue where objid = ( select udavalueOID from seltavo.udaobjectvalue where udaoid = (Select objid from seltavo.uda where typecid = 2 and name like 'Promotional Item') and typecid=4 and objectoid =C.objid)),'') as Promo  "
                pstrSQL += " , isnull((select udavalue from seltavo.udaobjectvalue where udaoid = (Select objid from seltavo.uda where typecid = 2 and name like 'Promotion Description') and typecid=4 and objectoid =C.objid),'') as PromoDesc "
                pstrSQL += " , isnull((select name from seltavo.udavalue where objid = ( select udavalueOID from seltavo.udaobjectvalue where udaoid = (Select objid from seltavo.uda where typecid = 2 and name like 'MSA Category Code') and typecid=4 and objectoid =C.objid)),'') as MSACatCd "
                pstrSQL += " from seltavo.class C "
                pstrSQL += " left Join seltavo.Manufacturer M on (M.ObjID = C.MnfrOID) "
                pstrSQL += " left join seltavo.Brand B on (B.ObjID= C.BrandOID) "
                pstrSQL += " left join seltavo.TaxStampDenom T on (T.objid = C.TaxStampDenomOID) "
                ' The inner join on seltavo.object requires a matching object row with clsid 4, or no
                ' row comes back and the load fails.
                pstrSQL += " JOIN seltavo.object O on (O.clsid =4 and O.objid = C.objid) "
                ' The ID is passed as the @ObjID parameter rather than joined into the SQL text.
                pstrSQL = pstrSQL & " WHERE C.objid = @ObjID"
                pstrSQL += " order by Mnfr, Brand, class "
                pcmdSQLCommand = New SqlClient.SqlCommand(pstrSQL, pcnSQLConnection)
                pcmdSQLCommand.Parameters.AddWithValue("@ObjID", plngObjID)
                pdrSQLDataReader = pcmdSQLCommand.ExecuteReader()
            Catch ex As Exception
                mstrError = ex.Message
                AddToLog(mstrError)
                blnResult = False
                ' Closes the connection here because nothing at the cleanup label closes it.
                pcnSQLConnection.Close()
                GoTo cleanup
            End Try
            ' FillClass decides the result. The reader is closed before the connection because an
            ' open reader keeps its connection busy.
            blnResult = FillClass(pdrSQLDataReader)
            pdrSQLDataReader.Close()
            Try
                pcnSQLConnection.Close()
                pcnSQLConnection.Dispose()
                pcnSQLConnection = Nothing
                ' Jumps past the outer catch to cleanup. If closing fails, the error is logged but
                ' blnResult keeps the result from FillClass.
                GoTo cleanup
            Catch ex As Exception
                mstrError = ex.Message
                AddToLog(mstrError)
            End Try
        Catch ex As Exception
            mstrError = ex.Message
            AddToLog(mstrError)
            blnResult = False
        End Try
cleanup:

        ' Maps the result to the load status; e.g. a query that returns no row gives False and
        ' status 2.
        If blnResult Then
            minteLoadStatus = enumLoadStatus.inteFullyLoaded
            Return True
        Else
            minteLoadStatus = enumLoadStatus.intePartialLoad
            Return False
        End If
    End Function
    ''' <summary>
    ''' Copies each row of the reader into the fields and counts the rows. With the query filtered
    ''' on one object ID, at most one row is expected, and the count picks the result.
    ''' </summary>
    Private Function FillClass(ByVal pdr As SqlClient.SqlDataReader) As Boolean
        Dim intRecordsRead As Integer
        Try

            FillClass = False
            intRecordsRead = 0
            If pdr.HasRows Then
                Do While pdr.Read()
                    ' Each row overwrites all fields, so with two rows the object ends up holding
                    ' the second row even though False is returned.
                    intRecordsRead += 1
                    ' SUPERFICIAL LOAD
                    mlngObjid = pdr.Item("ClsOID")
                    ' These assignments rely on implicit conversion from the reader's Object
                    ' values. A database null in a column the query does not wrap in isnull, such
                    ' as NetCost or StdBuyUnit, throws, and the catch returns False after the
                    ' earlier fields were already overwritten.
                    mlngNum = pdr.Item("ClsNum")
                    mstrName = pdr.Item("Class")
                    mlngMnfrOID = pdr.Item("MnfrOID")
                    mstrMnfrCd = pdr.Item("MnfrCd")
                    mstrMnfr = pdr.Item("Mnfr")
                    mlngBrandOID = pdr.Item("BrandOID")
                    mstrBrand = pdr.Item("Brand")
                    ' Unit 1 UM is always set to "1" here, not to the Unit1UM column that the
                    ' query selects.
                    mstrU1UM = "1"
                    msngU1Oz = pdr.Item("U1Oz")
                    mintPSize = pdr.Item("PSize")
                    mstrU2UM = pdr.Item("U2UM")
                    mintU2QM = pdr.Item("U2QM")
                    mstrU3UM = pdr.Item("U3UM")
                    mintU3QM = pdr.Item("U3QM")
                    mstrU4UM = pdr.Item("U4UM")
                    mintU4QM = pdr.Item("U4QM")
                    mintStdBuyUnit = pdr.Item("StdBuyUnit")
                    mintStdSellUnit = pdr.Item("StdSellUnit")

                    msngNetCost = pdr.Item("NetCost")
                    msngListPrice = pdr.Item("ListPrice")

                    ' Any nonzero value counts as True, e.g. 1 or -1; only 0 gives False.
                    If pdr.Item("ComboItem") = 0 Then
                        mblnComboItem = False
                    Else
                        mblnComboItem = True
                    End If

                    If pdr.Item("Stampable") = 0 Then
                        mblnStampable = False
                    Else
                        mblnStampable = True
                    End If

                    mlngTSDenomOID = pdr.Item("TSDenomOID")
                    mstrTSDenom = pdr.Item("TSDenom")

                    ' The text "No", or the empty string that the query returns when no promotion
                    ' value is set, maps to False.
                    If pdr.Item("Promo") = "No" Or pdr.Item("Promo") = "" Then
                        mblnPromo = False
                    Else
                        mblnPromo = True
                    End If

                    mstrPromoDesc = pdr.Item("PromoDesc")
                    mstrMSACatCd = pdr.Item("MSACatCd")

                Loop
            End If
            ' Return value
            Select Case intRecordsRead
                ' With zero rows the fields are not touched, so the logged ID is whatever
                ' mlngObjid held before, e.g. 0 on a fresh object, not the requested ID.
                Case 0
                    AddToLog("Class: " & mlngObjid.ToString & " -No data found.")
                    Return False
                Case 1
                    Return True
                ' More than one row is reported as a failure, and the fields hold the last row
                ' read.
                Case Else
                    AddToLog("Class: " & mlngObjid.ToString & " Shouldn't have more than one record.")

                    Return False
            End Select
        Catch ex As Exception
            mstrError = ex.Message
            AddToLog(mstrError)
            Return False
        End Try
    End Function
    ' -------------------------------------------------------------------------- ITEMS
    Public ReadOnly Property intItemDBCount() As Integer
        Get
            ' Creates an empty table on first use so that Rows.Count is never read on Nothing;
            ' before any item load this reports 0.
            If mdtItems Is Nothing Then
                mdtItems = New DataTable
            End If
            intItemDBCount = mdtItems.Rows.Count
        End Get
    End Property
    Private mdtItems As DataTable
    Public ReadOnly Property dtItems() As DataTable
        Get
            ' Loads on demand whenever the table is empty, so a class with no items queries the
            ' database again on every access. The return value of LoadItems is ignored, so on
            ' failure the caller gets whatever table is held at that point, possibly the empty
            ' one, with the reason in strError.
            If intItemDBCount = 0 Then
                Call LoadItems()
            End If
            dtItems = mdtItems
        End Get
    End Property
    ''' <summary>
    ''' Reads the non-deleted items whose classOID equals lngObjID into a new DataTable, ordered by
    ''' name, and returns True. On failure it writes to the settings log file and returns False;
    ''' unlike Load, it does not use AddToLog.
    ''' </summary>
    Private Function LoadItems() As Boolean
        Dim pcmdSQLCommand As SqlClient.SqlCommand
        Dim pcnSQLConnection As SqlClient.SqlConnection
        Dim pdrSQLDataReader As SqlClient.SqlDataReader
        Dim pstrSQL As String = ""
        pcnSQLConnection = New SqlClient.SqlConnection
        pcmdSQLCommand = New SqlClient.SqlCommand
        Try   ' General error trapping
            Try ' for connection initialization
                pcnSQLConnection.ConnectionString = gstrAdminCnn
                pcnSQLConnection.Open()
                If pcnSQLConnection.State <> ConnectionState.Open Then
                End If
            Catch cnerror As OleDb.OleDbException
                ' Connection failures are rethrown with the same message, so the outer catch logs
                ' them and returns False.
                Throw New Exception(cnerror.Message)
            Catch cnerror As System.Data.InvalidExpressionException
                Throw New Exception(cnerror.Message)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Try
                mstrError = ""
                pstrSQL = " select I.Name, I.num, I.objid, I.SlotLocation "
                pstrSQL += " from seltavo.Item I "
                ' Only items whose object row has clsid 2 and objdeleted 0 are included, so
                ' deleted items drop out.
                pstrSQL += " join seltavo.object O on (O.clsid =2 and O.objid =I.objid) "
                pstrSQL = pstrSQL & " where O.objdeleted = 0 and I.classOID = @ClassOID"
                pstrSQL += " order by I.Name "
                If pstrSQL.Trim.Length = 0 Then
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL query: " & Today)
                    Throw New Exception("Problem with SQL query: ")
                End If
                pcmdSQLCommand = New SqlClient.SqlCommand(pstrSQL, pcnSQLConnection)
                pcmdSQLCommand.Parameters.AddWithValue("@ClassOID", lngObjID)
                pdrSQLDataReader = pcmdSQLCommand.ExecuteReader()
            Catch ex As Exception
                mstrError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL reader: " & Today & ": " & Me.strError)
                ' Writes the full SQL text as a separate log entry after the error message.
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** " & pstrSQL)
                Throw New Exception(mstrError)
            End Try
            Try

                If mdtItems IsNot Nothing Then
                    mdtItems = Nothing
                End If
                ' The old table is replaced rather than cleared, so a caller still holding the
                ' previous DataTable keeps its old rows.
                mdtItems = New DataTable()
                ' DataTable.Load builds the columns Name, num, objid and SlotLocation from the
                ' reader's schema and reads every row.
                mdtItems.Load(pdrSQLDataReader)
                pdrSQLDataReader.Close()
            Catch ex As Exception
                mstrError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem loading datatable: " & Today & ": " & Me.strError)
                Throw New Exception(mstrError)
            End Try
            Try
                ' A close failure is only logged; the method still returns True because the table
                ' is already filled.
                pcnSQLConnection.Close()
                pcnSQLConnection.Dispose()
                pcnSQLConnection = Nothing
            Catch ex As Exception
                mstrError = ex.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem closing SQL connection: " & Today & ": " & Me.strError)
            End Try
        Catch ex As Exception
            mstrError = ex.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** Error: " & Today & ": " & Me.strError)
            ' Closes the connection on any failure before returning False. mdtItems keeps
            ' whichever table was assigned before the failure, which may be the empty one created
            ' by intItemDBCount.
            pcnSQLConnection.Close()
            Return False
        End Try
        LoadItems = True
    End Function
End Class
