' Holds one category record, loads it from SQL Server by object id, writes its number and name
' back, and lazily fetches the category's classes into a DataTable. SuperficialLoad fills the
' fields from caller values without a query, while Load runs a query and hands the reader to Fill,
' which accepts exactly one row; the load status records which of these ran and whether it
' succeeded. Load and Save catch their own errors, putting the message in strError and appending
' it to strLog. LoadClasses instead writes to the settings log file. Load discards the cached
' class table, so the next dtClasses access re-queries for the newly loaded id.
Imports System.Data.SqlClient


Public Class clsSLCategory

    ''' <summary>
    ''' Holds the latest exception message; Load, Save and LoadClasses reset it to empty just before
    ''' running their query, though some connection failures only reach the log and leave it
    ''' unchanged.
    ''' </summary>
    Dim mstrError As String = ""
    Dim mstrMessage As String = ""

    ''' <summary>
    ''' Accumulates messages across calls until ClearLog empties it.
    ''' </summary>
    Dim mstrLog As String = ""

    Property strError() As String
        Get
            strError = mstrError
        End Get
        Set(ByVal Value As String)
            mstrError = Value
        End Set
    End Property

    Property strMessage() As String
        Get
            strMessage = mstrMessage
        End Get
        Set(ByVal Value As String)
            mstrMessage = Value
        End Set
    End Property

    Property strLog() As String
        Get
            strLog = mstrLog
        End Get
        Set(ByVal Value As String)
            mstrLog = Value
        End Set
    End Property
    ''' <summary>
    ''' Each entry is trimmed and ended with CR LF; passing Nothing would raise an exception at
    ''' Trim.
    ''' </summary>
    Sub AddToLog(ByVal pstrMessage As String)
        '**********************************************************************************************
        ' Procedure:	AddToLog
        ' Description:	This procedure takes a the passed string and adds it
        '               the the class' log.
        '**********************************************************************************************
        mstrLog = mstrLog & pstrMessage.Trim & vbCrLf
    End Sub

    Sub ClearLog()
        mstrLog = ""
    End Sub


    ''' <summary>
    ''' Exposed as an Integer ordinal: 0 after New, 1 after SuperficialLoad, 3 after a successful
    ''' Load, and 2 whenever Load fails.
    ''' </summary>
    Private minteLoadStatus As enumLoadStatus                       'Which parts of the class are filled
    ReadOnly Property inteLoadStatus() As Integer
        Get
            inteLoadStatus = minteLoadStatus
        End Get
    End Property

    ''' <summary>
    ''' Values follow declaration order, so inteCount is 4, one past the last real status.
    ''' </summary>
    Private Enum enumLoadStatus                                     'load status enum 
        inteNotLoaded                                               '  0 - Record not loaded (Empty)
        inteSuperficial                                             '      Superficial data filled 
        intePartialLoad                                             '      One or more (NOT ALL!!)
        '      detailed objects (collections) loaded
        inteFullyLoaded                                             '  3 - Fully loaded
        inteCount                                                   '  4 - Number of statuses
    End Enum

    Public Sub New()
        minteLoadStatus = enumLoadStatus.inteNotLoaded           'Which parts of the class are filled
    End Sub

    ''' <summary>
    ''' There is no public setter; only SuperficialLoad and Fill assign it, and Save and LoadClasses
    ''' use it to pick rows.
    ''' </summary>
    Private mlngObjid As Long = 0
    ReadOnly Property lngObjID() As Long
        Get
            lngObjID = mlngObjid
        End Get
    End Property

    Private mlngNum As Long = 0
    Property lngNum() As Long
        Get
            lngNum = mlngNum
        End Get
        Set(ByVal Value As Long)
            mlngNum = Value
        End Set
    End Property

    Private mstrName As String = ""
    Property strName() As String
        Get
            strName = mstrName
        End Get
        Set(ByVal Value As String)
            mstrName = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the three values in without touching the database and marks the record as
    ''' superficial; Friend limits callers to the same assembly.
    ''' </summary>
    Friend Function SuperficialLoad(ByVal plngObjID As Long, ByVal plngNum As Long, ByVal pstrName As String) As Boolean

        Try

            mlngObjid = plngObjID
            mlngNum = plngNum
            mstrName = pstrName

            'Set the Load Status properly
            minteLoadStatus = enumLoadStatus.inteSuperficial

            Return True

        Catch objException As Exception

            mstrError = objException.Message
            minteLoadStatus = enumLoadStatus.inteNotLoaded           'Which parts of the class are filled
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Stays False unless Fill reads a ShowInSummary value equal to 1; the query turns a database
    ''' null into 0.
    ''' </summary>
    Private mblnShowInSummary As Boolean
    Property blnShowInSummary() As Boolean
        Get
            blnShowInSummary = mblnShowInSummary
        End Get
        Set(ByVal Value As Boolean)
            mblnShowInSummary = Value
        End Set
    End Property

    ''' <summary>
    ''' Fill reads '0-None' when the column is null; Save does not write this field back.
    ''' </summary>
    Private mstrTobCat As String = ""
    Property strTobCat() As String
        Get
            strTobCat = mstrTobCat
        End Get
        Set(ByVal Value As String)
            mstrTobCat = Value
        End Set
    End Property

    ''' <summary>
    ''' Fill reads 0 when CatDiscount is null; Save does not write this field back.
    ''' </summary>
    Private msngCatDisc As Single = 0
    Property sngCatDisc() As Single
        Get
            sngCatDisc = msngCatDisc
        End Get
        Set(ByVal Value As Single)
            msngCatDisc = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True and sets status 3 only when the query yields exactly one row; every failure
    ''' path jumps to SetLoadStatus or falls through to it with blnFill False, setting status 2.
    ''' </summary>
    Friend Function Load(ByVal plngObjID As Long) As Boolean

        Dim cmdSQL As SqlCommand                    'sql command to send query
        Dim cnn As SqlConnection                    'sql connection
        Dim objReader As SqlDataReader
        Dim blnFill As Boolean = False      'was fill succesfull?
        Dim strSQL As String = ""           'sql statement

        cnn = New SqlConnection
        cmdSQL = New SqlCommand

        Load = False
        Try

            ' Drops the cached class table so dtClasses reloads it for whatever id this call
            ' loads.
            mdtClasses = Nothing

            Try
                cnn.ConnectionString = gstrAdminCnn
                cnn.Open()
                If cnn.State <> ConnectionState.Open Then
                End If
            Catch errOleDb As OleDb.OleDbException
                AddToLog(errOleDb.Message)
                blnFill = False
                GoTo SetLoadStatus
            Catch errOleDb As System.Data.InvalidExpressionException
                AddToLog(errOleDb.Message)
                blnFill = False
                GoTo SetLoadStatus
            Catch errOleDb As System.Exception
                mstrError = errOleDb.Message
                AddToLog(mstrError)
                blnFill = False
                GoTo SetLoadStatus
            End Try

            Try
                mstrError = ""

                ' The isnull wrappers keep DBNull out of ShowInSummary, TobCat and CatDisc. The
                ' join keeps only categories whose object row has clsid 3, and the id is inserted
                ' as the text of a Long.
                strSQL = " select T.Objid as CatOID, T.Num as CatNum, T.Name as Category, isnull(T.ShowInSummary, 0) as ShowInSummary  "
                strSQL = strSQL & " , isNull(T.TobCat,'0-None') as TobCat, isNull(T.CatDiscount,0) as CatDisc "
                strSQL = strSQL & " from seltavo.Category T "
                strSQL = strSQL & " JOIN seltavo.object O on (O.clsid =3 and O.objid = T.objid) "
                strSQL = strSQL & " WHERE T.objid = " & plngObjID.ToString
                strSQL = strSQL & " order by Category "

                cmdSQL = New SqlCommand(strSQL, cnn)
                objReader = cmdSQL.ExecuteReader()

            Catch errOleDb As System.Exception
                mstrError = errOleDb.Message
                AddToLog(mstrError)
                blnFill = False
                cnn.Close()
                GoTo SetLoadStatus
            End Try

            blnFill = Fill(objReader)

            objReader.Close()

            ' Close errors are recorded but leave blnFill alone, so a good read still returns
            ' True.
            Try
                cnn.Close()
                cnn.Dispose()
                cnn = Nothing
            Catch errOleDb As System.Exception
                mstrError = errOleDb.Message
                AddToLog(mstrError)
            End Try
        Catch errOleDb As System.Exception
            mstrError = errOleDb.Message				'Set global error status
            AddToLog(mstrError)
            blnFill = False
        End Try

SetLoadStatus:
        'Set the Load Status properly
        If blnFill Then
            minteLoadStatus = enumLoadStatus.inteFullyLoaded
            Return True
        Else
            minteLoadStatus = enumLoadStatus.intePartialLoad
            Return False
        End If

    End Function

    ''' <summary>
    ''' Reads every row, overwriting the fields each time and counting rows, then judges the count.
    ''' For example, with two rows the fields hold the second row's values but the result is False.
    ''' A database null in CatOID, CatNum or Category raises an exception, which is caught below and
    ''' returns False.
    ''' </summary>
    Private Function Fill(ByVal pdr As SqlDataReader) As Boolean

        Try
            Dim intReadCount As Integer = 0

            'Load the values into class

            If pdr.HasRows Then
                While pdr.Read()
                    intReadCount = intReadCount + 1
                    mlngObjid = pdr("CatOID")
                    mlngNum = pdr("CatNum")
                    mstrName = pdr("Category")
                    If pdr("ShowInSummary") = 1 Then
                        mblnShowInSummary = True
                    Else
                        mblnShowInSummary = False
                    End If
                    mstrTobCat = pdr("TobCat")
                    msngCatDisc = pdr("CatDisc")

                End While
            End If

            Select Case intReadCount
                Case 0
                    ' Fill never receives the requested id, so the message shows the previous
                    ' mlngObjid. A fresh object asked for id 57 with no match logs "Category: 0
                    ' -No data found."
                    AddToLog("Category: " & mlngObjid.ToString & " -No data found.")
                    Return False
                Case 1
                    Return True
                Case Else
                    AddToLog("Category: " & mlngObjid.ToString & " Shouldn't have more than one record.")
                    Return False
            End Select

        Catch objException As Exception

            mstrError = objException.Message
            AddToLog(mstrError)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Updates only num and name for the row whose objid equals lngObjID. It returns True only if
    ''' at least one row changed, so an id that matches nothing returns False without any message.
    ''' The name goes in as a parameter, with Nothing sent as an empty string.
    ''' </summary>
    Function Save() As Boolean
        Dim cmdSQL As SqlCommand                    'sql command to send query
        Dim cnn As SqlConnection                    'sql connection
        Dim strSQL As String = ""                   'sql statement
        Dim blnSaveSucceeded As Boolean = False     'Was the save succesfull?

        Save = False

        cnn = New SqlConnection
        cmdSQL = New SqlCommand

        Try
            cnn.ConnectionString = gstrAdminCnn
            cnn.Open()
            If cnn.State <> ConnectionState.Open Then
            End If
        Catch errOleDb As OleDb.OleDbException
            AddToLog(errOleDb.Message)
            blnSaveSucceeded = False
            GoTo CloseConnection
        Catch errOleDb As System.Data.InvalidExpressionException
            AddToLog(errOleDb.Message)
            blnSaveSucceeded = False
            GoTo CloseConnection
        Catch errOleDb As System.Exception
            mstrError = errOleDb.Message
            AddToLog(mstrError)
            blnSaveSucceeded = False
            GoTo CloseConnection
        End Try

        Dim intCount As Integer

        Try
            mstrError = ""

            ' Overwritten by ExecuteNonQuery; if that call throws, blnSaveSucceeded stays False.
            intCount = 1
            strSQL = " Update seltavo.Category Set num = " & mlngNum.ToString & ", name = @name "

            strSQL = strSQL & " where objid = " & Me.lngObjID
            cmdSQL = New SqlCommand(strSQL, cnn)
            cmdSQL.Parameters.AddWithValue("@name", If(mstrName, ""))
            intCount = cmdSQL.ExecuteNonQuery()
            If intCount > 0 Then
                blnSaveSucceeded = True
            End If

        Catch errOleDb As System.Exception
            mstrError = errOleDb.Message
            AddToLog(mstrError)
            blnSaveSucceeded = False
        End Try

' Reached both after the update and, through GoTo, after a failed open; a failure here is logged
' but does not change the returned result.
CloseConnection:
        Try
            cnn.Close()
            cnn.Dispose()
            cnn = Nothing
        Catch errOleDb As System.Exception
            mstrError = errOleDb.Message
            AddToLog(mstrError)
        End Try

        Return blnSaveSucceeded

    End Function

    ''' <summary>
    ''' Caches the category's classes. The count property creates an empty table when the field is
    ''' Nothing, so it returns 0 instead of throwing.
    ''' </summary>
    Private mdtClasses As DataTable
    ReadOnly Property intClassDBCount() As Integer
        Get
            If mdtClasses Is Nothing Then
                mdtClasses = New DataTable
            End If
            intClassDBCount = mdtClasses.Rows.Count
        End Get
    End Property

    ''' <summary>
    ''' Loads the classes when the cached count is 0, so a category with no classes queries again on
    ''' every access. The returned reference is the cached table itself, and LoadClasses's result is
    ''' ignored.
    ''' </summary>
    ReadOnly Property dtClasses() As DataTable
        Get
            If Me.intClassDBCount = 0 Then
                LoadClasses()
            End If
            dtClasses = mdtClasses
        End Get
    End Property

    ''' <summary>
    ''' Each step's failure is rethrown as a new Exception to the outer handler, which logs it and
    ''' returns False. A failure before the table is replaced leaves the earlier cached table in
    ''' place.
    ''' </summary>
    Private Function LoadClasses() As Boolean

        Dim cmdSQL As SqlCommand                    'sql command to send query
        Dim cnn As SqlConnection                    'sql connection
        Dim objReader As SqlDataReader              'data reader
        Dim strSQL As String = ""           'sql statement

        cnn = New SqlConnection
        cmdSQL = New SqlCommand

        Try

            Try
                cnn.ConnectionString = gstrAdminCnn
                cnn.Open()
                If cnn.State <> ConnectionState.Open Then
                End If
            Catch errOleDb As OleDb.OleDbException
                Throw New Exception(errOleDb.Message)
            Catch errOleDb As System.Data.InvalidExpressionException
                Throw New Exception(errOleDb.Message)
            Catch errOleDb As System.Exception
                Throw New Exception(errOleDb.Message)
            End Try

            Try
                mstrError = ""

                ' Selects the name, num and objid of classes whose CategoryOID is this object's id
                ' and whose object row has clsid 4 and objdeleted 0, ordered by name.
                strSQL = " select C.Name, C.num, C.objid "
                strSQL = strSQL & " from seltavo.Class C "
                strSQL = strSQL & " join seltavo.object O on (O.clsid =4 and O.objid =C.objid) "
                strSQL = strSQL & " where O.objdeleted = 0 and C.CategoryOID = " & Me.lngObjID
                strSQL = strSQL & " order by C.Name "

                If strSQL.Trim.Length = 0 Then
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL query: " & Today)
                    Throw New Exception("Problem with SQL query: ")
                End If

                cmdSQL = New SqlCommand(strSQL, cnn)
                objReader = cmdSQL.ExecuteReader()

            Catch errOleDb As System.Exception
                mstrError = errOleDb.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL reader: " & Today & ": " & strError)
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** " & strSQL)
                Throw New Exception(mstrError)
            End Try

            Try
                ' Replaces the table rather than adding to it, so rows from earlier loads never
                ' pile up.
                If Not mdtClasses Is Nothing Then
                    mdtClasses = Nothing
                End If
                mdtClasses = New DataTable
                mdtClasses.Load(objReader)

                objReader.Close()
            Catch errOleDb As System.Exception
                mstrError = errOleDb.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem loading datatable: " & Today & ": " & strError)
                Throw New Exception(mstrError)
            End Try

            ' A close failure is only written to the log file; the method still returns True.
            Try
                cnn.Close()
                cnn.Dispose()
                cnn = Nothing
            Catch errOleDb As System.Exception
                mstrError = errOleDb.Message
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem closing SQL connection: " & Today & ": " & strError)
            End Try

            Return True

        Catch objException As System.Exception
            ' Messages are stamped with Today, the current date, before they reach the settings
            ' log.
            mstrError = objException.Message				'Set global error status
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "*** Error: " & Today & ": " & strError)
            cnn.Close()
            Return False

        End Try

    End Function

End Class
