' Keeps one brand record from seltavo.Brand in memory and reads or writes it through SQL Server
' commands, each method opening its own connection from gstrAdminCnn and closing it before
' returning. Load sends the selected row through Fill into the private fields. Save and CreateNew
' write the name and manufacturer back, and the identity value of a newly inserted row becomes
' lngObjID. dtItems loads this brand's items on demand, optionally limited to one category by
' lngSelCatOID, and LoadSimItems fills dtSimItems with other brands' items whose names start with
' given text. Errors raised inside the methods' Try blocks are caught and recorded in strError and
' the log, and each method reports success as a Boolean.
Imports System.Data.SqlClient

Public Class clsSLBrand
#Region " PROPERTIES AND METHODS COMMON TO ALL CLASSES "
    Private mstrError As String = ""
    ''' <summary>
    ''' Holds the latest error message that was received, if any
    ''' </summary>
    ''' <value>String containing last error message</value>
    ''' <returns>String containing last error message</returns>
    Public Property strError() As String
        Get
            Return mstrError
        End Get
        Set(ByVal Value As String)
            mstrError = Value
        End Set
    End Property

    Private mstrMessage As String = ""
    ''' <summary>
    ''' Holds the latest message that was generated, if any
    ''' </summary>
    ''' <value>String containing last message</value>
    ''' <returns>String containing last message</returns>
    Public Property strMessage() As String
        Get
            Return mstrMessage
        End Get
        Set(ByVal Value As String)
            mstrMessage = Value
        End Set
    End Property

    Private mstrLog As String = ""
    ''' <summary>
    ''' Holds the log (typically containing problems found)
    ''' </summary>
    ''' <value>String containing log of problems encountered</value>
    ''' <returns>String containing log of problems encountered</returns>
    Public Property strLog() As String
        Get
            Return mstrLog
        End Get
        Set(ByVal Value As String)
            mstrLog = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds a string to the log (typically containing problems found)
    ''' </summary>
    Public Sub AddToLog(ByVal pstrMessage As String)
        ' Entries build up one per line, trimmed and ended with CrLf, until ClearLog empties the
        ' log; nothing else in this class clears it.
        mstrLog &= pstrMessage.Trim & ControlChars.CrLf
    End Sub

    ''' <summary>
    ''' Clears the log
    ''' </summary>
    Public Sub ClearLog()
        mstrLog = ""
    End Sub

    ''' <summary>
    ''' SuperficialLoad sets inteSuperficial. A successful Load, LoadItems or LoadSimItems sets
    ''' inteFullyLoaded, and a failed one sets intePartialLoad, so the status shows the outcome of
    ''' whichever of these ran last.
    ''' </summary>
    Private Enum enumLoadStatus
        inteNotLoaded = 0
        inteSuperficial = 1
        intePartialLoad = 2
        inteFullyLoaded = 3
        inteCount = 4
    End Enum
    Private minteLoadStatus As enumLoadStatus = enumLoadStatus.inteNotLoaded
    Public ReadOnly Property inteLoadStatus() As Integer
        Get
            ' Callers see the enum as its integer value, so 0 means not loaded and 3 means the
            ' last load succeeded.
            Return CInt(minteLoadStatus)
        End Get
    End Property
#End Region

#Region " SPECIFIC CODE FOR THIS CLASS "

    Public Sub New()
        MyBase.New()

    End Sub
#Region " Brand CODE "
    ''' <summary>
    ''' Stays 0 until SuperficialLoad, Fill, Save or CreateNew assigns it. Save treats a value of 0
    ''' or less as a brand that is not yet in the database and inserts it.
    ''' </summary>
    Private mlngObjid As Long = 0
    Public ReadOnly Property lngObjID() As Long
        Get
            Return mlngObjid
        End Get
    End Property
    ''' <summary>
    ''' Only SuperficialLoad and this setter change it; Load does not read it and no method writes
    ''' it to the database.
    ''' </summary>
    Private mlngNum As Long = 0
    Public Property lngNum() As Long
        Get
            Return mlngNum
        End Get
        Set(ByVal Value As Long)
            mlngNum = Value
        End Set
    End Property
    ''' <summary>
    ''' This is the value Save and CreateNew write as the brand name, so changing strBrand alone
    ''' does not rename the brand.
    ''' </summary>
    Private mstrName As String = ""
    Public Property strName() As String
        Get
            Return mstrName
        End Get
        Set(ByVal Value As String)
            mstrName = Value
        End Set
    End Property
    ''' <summary>
    ''' Sets only the id, number and name from values the caller already has, without going to the
    ''' database; every other field keeps its previous value.
    ''' </summary>
    Friend Function SuperficialLoad(ByVal plngObjID As Long, ByVal plngNum As Long, ByVal pstrName As String) As Boolean
        'Tries to load the class superficially. Should rarely be used.
        Try
            mlngObjid = plngObjID
            mlngNum = plngNum
            mstrName = pstrName
            minteLoadStatus = enumLoadStatus.inteSuperficial
            Return True
        Catch ex As Exception
            mstrError = ex.Message
            minteLoadStatus = enumLoadStatus.inteNotLoaded
            Return False
        End Try
    End Function

    ''' <summary>
    ''' No method in this class fills it from the database; Fill puts the BrandOID column into
    ''' mlngObjid instead.
    ''' </summary>
    Private mlngBrandOID As Long = 0
    Public Property lngBrandOID() As Long
        Get
            Return mlngBrandOID
        End Get
        Set(ByVal Value As Long)
            mlngBrandOID = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled by Fill, and copied from mstrName by CreateNew; Save does not read it.
    ''' </summary>
    Private mstrBrand As String = ""
    Public Property strBrand() As String
        Get
            Return mstrBrand
        End Get
        Set(ByVal Value As String)
            mstrBrand = Value
        End Set
    End Property
    ''' <summary>
    ''' Save and sqlCreateBrand put this value into the SQL as numeric text. Load gives 0 when the
    ''' database column is null.
    ''' </summary>
    Private mlngMnfrOID As Long = 0
    Public Property lngMnfrOID() As Long
        Get
            Return mlngMnfrOID
        End Get
        Set(ByVal Value As Long)
            mlngMnfrOID = Value
        End Set
    End Property
    ''' <summary>
    ''' Load gives '' for a null column. Save does not write this field, and CreateNew inserts ''
    ''' regardless of its value.
    ''' </summary>
    Private mstrBrandID As String = ""
    Public Property strBrandID() As String
        Get
            Return mstrBrandID
        End Get
        Set(ByVal Value As String)
            mstrBrandID = Value
        End Set
    End Property
    ''' <summary>
    ''' Load gives '' for a null column. CreateNew inserts the name here instead of this field, and
    ''' Save leaves the column unchanged.
    ''' </summary>
    Private mstrLegalName As String = ""
    Public Property strLegalName() As String
        Get
            Return mstrLegalName
        End Get
        Set(ByVal Value As String)
            mstrLegalName = Value
        End Set
    End Property
    ''' <summary>
    ''' Load gives '' for a null column. CreateNew always inserts 'None', and Save leaves the column
    ''' unchanged.
    ''' </summary>
    Private mstrBrandType As String = ""
    Public Property strBrandType() As String
        Get
            Return mstrBrandType
        End Get
        Set(ByVal Value As String)
            mstrBrandType = Value
        End Set
    End Property

    ''' <summary>
    ''' Opens a connection, selects the brand row by objid, and lets Fill copy it into the fields.
    ''' Any failure, including no row found, returns False and leaves the status at intePartialLoad.
    ''' </summary>
    Friend Function Load(ByVal plngObjID As Long) As Boolean
        Dim blnLoaded As Boolean = False
        Dim blnContinue As Boolean = True
        Dim drData As SqlDataReader
        Dim strSQL As String = ""
        Dim cnAdmin As New SqlConnection
        Dim cmdLocal As New SqlCommand
        Try

            'Make the connection to the Admin database
            Try
                cnAdmin.ConnectionString = gstrAdminCnn
                cnAdmin.Open()
                If cnAdmin.State <> ConnectionState.Open Then
                End If
            Catch excConnect As OleDb.OleDbException
                ' A connection failure turns blnContinue off, so the query and Fill are skipped.
                AddToLog(excConnect.Message)
                blnLoaded = False
                blnContinue = False
            Catch excConnect As InvalidExpressionException
                AddToLog(excConnect.Message)
                blnLoaded = False
                blnContinue = False
            Catch excConnect As Exception
                mstrError = excConnect.Message
                AddToLog(mstrError)
                blnLoaded = False
                blnContinue = False
            End Try
            ' Exit Try jumps past the rest of the outer Try, so blnLoaded is still False when the
            ' status is set.
            If Not blnContinue Then Exit Try

            Try
                ' Clears any earlier error, so after a successful load strError reflects only this
                ' call.
                mstrError = ""
                strSQL = " select B.Objid as BrandOID, B.Name as Brand, isnull(B.ManufacturerOID, 0) as MnfrOID  "
                strSQL &= " , isNull(B.BrandID,'') as BrandID, isNull(B.LegalName,'') as LegalName, isnull(B.BrandType,'') as BrandType "
                strSQL &= " from seltavo.Brand B "
                ' Only brands that have a seltavo.object row with clsid 57 are found. A seltavo.Brand row
                ' without one returns no data.
                strSQL &= " JOIN seltavo.object O on (O.clsid =57 and O.objid = B.objid) "
                ' The id is a Long, so its text can only be digits and a sign.
                strSQL &= " WHERE B.objid = " & plngObjID.ToString
                strSQL &= " order by Brand "
                cmdLocal = New SqlCommand(strSQL, cnAdmin)
                drData = cmdLocal.ExecuteReader
            Catch excSelect As Exception
                mstrError = excSelect.Message
                AddToLog(mstrError)
                blnLoaded = False
                blnContinue = False
                ' The connection is closed here because Exit Try skips the close that follows
                ' Fill.
                cnAdmin.Close()
            End Try
            If Not blnContinue Then Exit Try
            blnLoaded = Fill(drData)

            ' The reader has to be closed before its connection is closed and disposed.
            drData.Close()
            Try
                cnAdmin.Close()
                cnAdmin.Dispose()
                cnAdmin = Nothing
            Catch excClose As Exception
                mstrError = excClose.Message
                AddToLog(mstrError)
            End Try
        Catch excFill As Exception
            mstrError = excFill.Message
            AddToLog(mstrError)
            blnLoaded = False
        End Try
        ' A row not found, more than one row found, or an exception all come through here as
        ' False.
        If blnLoaded Then
            minteLoadStatus = enumLoadStatus.inteFullyLoaded
            Return True
        Else
            minteLoadStatus = enumLoadStatus.intePartialLoad
            Return False
        End If
    End Function

    ''' <summary>
    ''' Counts the rows it reads. Each row overwrites the fields, so if there are several, the
    ''' values of the last row stay.
    ''' </summary>
    Private Function Fill(ByVal pdr As SqlDataReader) As Boolean
        Try
            Dim lngCount As Integer = 0
            If pdr.HasRows Then
                Do While pdr.Read()
                    lngCount += 1
                    ' The query already replaces a null manufacturer, id, legal name or type with
                    ' 0 or '', so those columns can be converted directly.
                    mlngObjid = pdr("BrandOID")
                    ' The name goes to strName as well, because Save writes strName back.
                    mstrBrand = pdr("Brand")
                    mstrName = pdr("Brand")
                    mlngMnfrOID = pdr("MnfrOID")
                    mstrBrandID = pdr("BrandID")
                    mstrLegalName = pdr("LegalName")
                    mstrBrandType = pdr("BrandType")
                Loop
            End If
            ' For example, a fresh object asked for an objid with no matching row reads no rows,
            ' logs "Brand: 0 -No data found." using the id it already held, and returns False.
            Select Case lngCount
                Case 0
                    AddToLog("Brand: " & mlngObjid.ToString & " -No data found.")
                    Return False
                Case 1
                    'Exactly what we expect every time!
                    'Don't do anything here
                    Return True
                Case Else
                    AddToLog("Brand: " & mlngObjid.ToString & " Shouldn't have more than one record.")
                    'Should never have more than one record unless there is a database problem
                    Return False
            End Select
        Catch excFill As Exception
            ' After the catch the function reaches its end without a Return, so it returns False,
            ' the default for Boolean.
            mstrError = excFill.Message
            AddToLog(mstrError)
        End Try
    End Function

    ''' <summary>
    ''' Chooses insert or update from lngObjID and returns True only when the final statement
    ''' reports at least one affected row.
    ''' </summary>
    Public Function Save() As Boolean
        'Saves the class to the database - either inserts or updates as appropriate
        Dim blnSaved As Boolean = False
        Dim strSQL As String = ""
        Dim cnLocal As New SqlConnection
        Dim cmdLocal As New SqlCommand

        'Make the connection to the Admin database
        Try
            cnLocal.ConnectionString = gstrAdminCnn
            cnLocal.Open()
            If cnLocal.State <> ConnectionState.Open Then
            End If
        Catch excConnect As OleDb.OleDbException
            AddToLog(excConnect.Message)
            blnSaved = False
            ' Exit Function returns the default False, and the connection is not reached by the
            ' close further down.
            Exit Function
        Catch excConnect As InvalidExpressionException
            AddToLog(excConnect.Message)
            blnSaved = False
            Exit Function
        Catch excConnect As Exception
            mstrError = excConnect.Message
            AddToLog(mstrError)
            blnSaved = False
            Exit Function
        End Try

        Try
            mstrError = ""
            Dim intRecordsAffected As Integer

            If lngObjID <= 0 Then
                ' The insert and the SELECT @@IDENTITY run as one batch, so ExecuteScalar below
                ' receives the new row's identity.
                strSQL = " Insert into seltavo.Brand (name, ManufacturerOID) values (@Name, " & mlngMnfrOID.ToString & ") SELECT @@IDENTITY "
            Else
                ' The manufacturer and objid are numeric and are added as text, while the name
                ' goes in through the @Name parameter.
                strSQL = " Update seltavo.Brand Set ManufacturerOID = " & mlngMnfrOID.ToString & ", name = @Name "
                strSQL &= " where objid = " & lngObjID
            End If

            cmdLocal = New SqlCommand(strSQL, cnLocal)
            ' A Nothing name is sent as an empty string.
            cmdLocal.Parameters.AddWithValue("@Name", If(mstrName, ""))
            ' A new brand keeps its identity as its objid and gets the seltavo.object row of class
            ' 57 that Load joins on, so the next Save updates it.
            If lngObjID <= 0 Then
                ' mlngObjid keeps this new identity even if the following object insert fails, so
                ' a later Save takes the update path.
                mlngObjid = cmdLocal.ExecuteScalar
                cmdLocal = New SqlCommand(sqlCreateObject(enumSELTAVOClassID.inteSELTAVOBrandClass, mlngObjid), cnLocal)
            End If
            ' For an existing brand this runs the update. For a new brand the command was just
            ' replaced, so it runs the object insert instead.
            intRecordsAffected = cmdLocal.ExecuteNonQuery

            ' An update whose objid matches no row affects 0 rows and returns False without
            ' logging anything.
            If intRecordsAffected > 0 Then
                blnSaved = True
            End If
        Catch excSelect As Exception
            mstrError = excSelect.Message
            AddToLog(mstrError)
            blnSaved = False
        End Try
        Try
            cnLocal.Close()
            cnLocal.Dispose()
            cnLocal = Nothing
        Catch excClose As Exception
            mstrError = excClose.Message
            AddToLog(mstrError)
        End Try
        Return blnSaved
    End Function

    ''' <summary>
    ''' Always inserts a new brand, whatever lngObjID holds, then inserts its object row in the same
    ''' transaction, and returns whether the transaction was committed.
    ''' </summary>
    Public Function CreateNew() As Boolean
        'Inserts the class to the database 
        Dim cnLocal As New SqlConnection
        Dim cmdLocal As New SqlCommand
        Dim cmdObject As New SqlCommand
        Dim cmdItem As New SqlCommand
        Dim cmdSODetail As New SqlCommand
        Dim strSQL As String = ""
        Dim tran As SqlTransaction
        Dim blnSaved As Boolean
        Dim drResults As SqlDataReader
        Dim intRet As Integer = 0
        Dim lngNewID As Long = 0

        blnSaved = True

        'Make the connection
        Try
            cnLocal.ConnectionString = gstrAdminCnn
            cnLocal.Open()
            If cnLocal.State <> ConnectionState.Open Then
                ' An open that fails without throwing is only logged. The state check below still
                ' stops the method.
                gclsSLSettings.WriteToLogFile(1, "Connection not open: " & Today & ": " & cnLocal.State.ToString)
            End If
        Catch excConnect As OleDb.OleDbException
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & excConnect.Message)
        Catch excConnect As InvalidExpressionException
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & excConnect.Message)
        Catch excConnect As Exception
            gclsSLSettings.WriteToLogFile(1, "Connection exception: " & Today & ": " & excConnect.Message)
            mstrError = excConnect.Message
        End Try
        ' A connection that did not open cannot start the transaction, so the brand is not made.
        If cnLocal.State <> ConnectionState.Open Then Return False
        tran = cnLocal.BeginTransaction()

        mstrError = ""
        'Create a new Brand
        Try
            strSQL = sqlCreateBrand()

            cmdLocal = New SqlCommand(strSQL, cnLocal)
            cmdLocal.Transaction = tran
            cmdLocal.Parameters.AddWithValue("@Name", If(mstrName, ""))
            ' The reader keeps the last value in column 0. For example, an identity of 42 gives
            ' lngNewID and mlngObjid the value 42.
            drResults = cmdLocal.ExecuteReader
            While drResults.Read
                lngNewID = drResults(0)
            End While
            mlngObjid = lngNewID
            mstrBrand = mstrName
            ' The reader must be closed before another command can run on the same connection
            ' inside the transaction.
            drResults.Close()
            ' An id of 0, which means no identity row came back, is turned into an exception so
            ' that blnSaved becomes False and the transaction is rolled back.
            If lngNewID > 0 Then
                'Good
            Else
                Throw New Exception("couldn't create " & lngNewID.ToString)
            End If
        Catch excSelect As Exception
            ' Only the general message goes to the log file; the exception text goes to strError.
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding " & "")
            mstrError = excSelect.Message
            blnSaved = False
        End Try
        'new so  object
        If blnSaved Then
            Try
                ' The object row uses the same id as the new brand row, so a Load with that id
                ' will find the brand through the join.
                strSQL = sqlCreateObject(enumSELTAVOClassID.inteSELTAVOBrandClass, lngNewID)
                cmdObject = New SqlCommand(strSQL, cnLocal)
                cmdObject.Transaction = tran
                intRet = cmdObject.ExecuteNonQuery
                ' sqlCreateObject turns NOCOUNT off, so ExecuteNonQuery returns the real number of
                ' inserted rows; 1 is the normal result.
                If intRet = 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added so object " & "")
                ElseIf intRet > 1 Then
                    gclsSLSettings.WriteToLogFile(1, "Added All so object's" & "")
                ElseIf intRet = 0 Then
                    gclsSLSettings.WriteToLogFile(1, "No so object exist " & "")
                Else
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding so object " & "")
                    blnSaved = False
                End If
            Catch excSelect As Exception
                gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem adding inv batch object")
                blnSaved = False
            End Try
        End If

        ' The brand row and its seltavo.object row are committed together or rolled back together.
        ' Only a negative row count or an exception counts as failure.
        If blnSaved Then
            tran.Commit()
        Else
            tran.Rollback()
        End If
        Try
            cmdLocal.Dispose()
            cmdItem.Dispose()
            cmdSODetail.Dispose()
            cmdObject.Dispose()
            cnLocal.Close()
            cnLocal.Dispose()
            cnLocal = Nothing
            ' The result is set only after cleanup succeeds. If cleanup throws, the method returns
            ' False even though the transaction has already been committed.
            CreateNew = blnSaved
        Catch excClose As Exception
            mstrError = "Problem adding ib" & excClose.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Points one item at this brand by setting its BrandOID to mlngObjid. If mlngObjid is still 0,
    ''' the item's BrandOID is set to 0. Returns True when the item's objid matched a row.
    ''' </summary>
    Public Function AssignItem(ByVal plngItemOID As Long) As Boolean
        'Updates a item to be assigned to this brand
        Dim blnSaved As Boolean = False
        Dim strSQL As String = ""
        Dim cnLocal As New SqlConnection
        Dim cmdLocal As New SqlCommand

        'Make the connection to the Admin database
        Try
            cnLocal.ConnectionString = gstrAdminCnn
            cnLocal.Open()
            If cnLocal.State <> ConnectionState.Open Then
            End If
        Catch excConnect As OleDb.OleDbException
            AddToLog(excConnect.Message)
            blnSaved = False
            Exit Function
        Catch excConnect As InvalidExpressionException
            AddToLog(excConnect.Message)
            blnSaved = False
            Exit Function
        Catch excConnect As Exception
            mstrError = excConnect.Message
            AddToLog(mstrError)
            blnSaved = False
            Exit Function
        End Try

        Try
            mstrError = ""
            Dim intRecordsAffected As Integer

            ' A cached mdtItems is not refreshed by this change; dtItems reloads only when its
            ' table is empty or lngSelCatOID changes.
            strSQL = " Update seltavo.Item Set BrandOID = " & mlngObjid.ToString & " "
            strSQL &= " where objid = " & plngItemOID

            cmdLocal = New SqlCommand(strSQL, cnLocal)
            intRecordsAffected = cmdLocal.ExecuteNonQuery

            If intRecordsAffected > 0 Then
                blnSaved = True
            End If
        Catch excSelect As Exception
            mstrError = excSelect.Message
            AddToLog(mstrError)
            blnSaved = False
        End Try
        Try
            cnLocal.Close()
            cnLocal.Dispose()
            cnLocal = Nothing
        Catch excClose As Exception
            mstrError = excClose.Message
            AddToLog(mstrError)
        End Try
        Return blnSaved
    End Function

    ''' <summary>
    ''' Builds one INSERT for seltavo.Object from a class id and an object id. Both the created and
    ''' modified times use getDate(), and the deleted, read-only and valid flags are set to 0.
    ''' </summary>
    Private Function sqlCreateObject(ByVal pintClassID As Short, ByVal pintObjID As Integer) As String
        'Creates the sql to insert a generic seltavo.object record
        Dim strSQL As String = ""
        Try
            ' NOCOUNT OFF makes ExecuteNonQuery return the inserted-row count that Save and
            ' CreateNew test.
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
            ' Callers pass a Long id to this Integer parameter, so an id above Integer.MaxValue
            ' would raise an OverflowException in the narrowing conversion.
            strSQL &= " , " & pintObjID.ToString
            strSQL &= " , 1"
            strSQL &= " , getDate() "
            strSQL &= " , 1"
            strSQL &= " , getDate() "
            strSQL &= " , 1"
            strSQL &= " , 0"
            strSQL &= " , 0"
            strSQL &= " , 0"
            strSQL &= " , 'MELRIVEX')"

            If strSQL.Trim.Length = 0 Then

                Throw New Exception("Problem with query.")
            Else
                sqlCreateObject = strSQL
            End If
        Catch excAdd As Exception
            mstrError = excAdd.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "sqlCreateObject add Error: " & Today & ": " & strError)
            sqlCreateObject = strSQL
        End Try
    End Function

    Private Function sqlCreateBrand() As String
        'Creates the sql to insert a generic seltavo.brand record
        Dim strSQL As String = ""
        Try
            ' NOCOUNT ON keeps the insert from reporting a row count ahead of the identity result
            ' that the reader in CreateNew reads.
            strSQL = " SET NOCOUNT ON "

            strSQL &= " INSERT INTO [seltavo].[Brand] "
            strSQL &= " ([Name]"
            strSQL &= " ,[ManufacturerOID]"
            strSQL &= " ,[BrandID]"
            strSQL &= " ,[LegalName]"
            strSQL &= " ,[BrandType])"

            strSQL &= "  VALUES "
            strSQL &= " ( @Name "
            ' The manufacturer id is added as numeric text, and 0 is inserted as 0.
            strSQL &= " , " & mlngMnfrOID
            strSQL &= " , '' "
            strSQL &= " , @Name "
            strSQL &= " , 'None' ) "

            ' The identity value read back here becomes the new brand's objid and the key of its
            ' seltavo.object row.
            strSQL &= " SELECT @@IDENTITY SET NOCOUNT ON "

            If strSQL.Trim.Length = 0 Then

                Throw New Exception("Problem with query.")
            Else
                sqlCreateBrand = strSQL
            End If
        Catch excAdd As Exception
            mstrError = excAdd.Message
            gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "sqlCreateBrand add Error: " & Today & ": " & strError)
            sqlCreateBrand = strSQL
        End Try
    End Function

    ''' <summary>
    ''' The category filter for dtItems; 0 or less means all categories of this brand.
    ''' </summary>
    Private mlngSelCatOID As Long = 0
    Public Property lngSelCatOID() As Long
        Get
            Return mlngSelCatOID
        End Get
        Set(ByVal value As Long)
            ' Setting the value it already holds keeps the cached table. A real change drops the
            ' table, so the next dtItems call reloads it with the new filter.
            If mlngSelCatOID <> value Then
                'Set the record count to 0 and set the current record to nothing as well so that everything is recreated
                mdtItems = Nothing
                mlngSelCatOID = value
            End If
        End Set
    End Property

    Private mdtItems As DataTable
    ''' <summary>
    ''' Creates an empty table when none exists, so it returns 0 instead of failing before the first
    ''' load.
    ''' </summary>
    Public ReadOnly Property intItemCount() As Integer
        Get
            If mdtItems Is Nothing Then
                mdtItems = New DataTable
            End If
            Return mdtItems.Rows.Count
        End Get
    End Property
    Public ReadOnly Property dtItems() As DataTable
        Get
            ' Items load when the table is empty, so a brand with no items queries the database on
            ' every call. If the load fails, the empty table created by intItemCount is returned.
            If intItemCount = 0 Then
                LoadItems()
            End If
            Return mdtItems
        End Get
    End Property
    ''' <summary>
    ''' Loads the item list for this brand into a new mdtItems and sets the object's load status
    ''' from the outcome. A failed item load therefore marks a brand that Load read successfully as
    ''' partially loaded.
    ''' </summary>
    Private Function LoadItems() As Boolean
        Dim blnLoaded As Boolean = False
        Dim blnContinue As Boolean = True
        Dim drData As SqlDataReader
        Dim strSQL As String = ""
        Dim cnAdmin As New SqlConnection
        Dim cmdLocal As New SqlCommand
        'Make the connection to the Admin database
        Try
            cnAdmin.ConnectionString = gstrAdminCnn
            cnAdmin.Open()
            If cnAdmin.State <> ConnectionState.Open Then
            End If
        Catch excConnect As OleDb.OleDbException
            AddToLog(excConnect.Message)
            blnLoaded = False
            blnContinue = False
        Catch excConnect As InvalidExpressionException
            AddToLog(excConnect.Message)
            blnLoaded = False
            blnContinue = False
        Catch excConnect As Exception
            mstrError = excConnect.Message
            AddToLog(mstrError)
            blnLoaded = False
            blnContinue = False
        End Try

        If blnContinue Then
            Try
                mstrError = ""
                ' Items with no manufacturer or brand show 'Misc'. Category and class come from
                ' inner joins and are never 'Misc'.
                strSQL = " select T.name as Category, ISNULL(M.name,'Misc') as Mnfr, ISNULL(B.Name, 'Misc') as Brand, C.name as Class, I.Name as Item "
                ' These lookups compare with = against subqueries, so if more than one UDA or
                ' value row matches, SQL Server raises an error and the load fails. No value gives
                ' 'None'.
                strSQL &= " , ISNULL((select L.name from seltavo.udavalue L where L.ObjID = (select V.UDAValueOID from seltavo.udaobjectvalue V where V.udaoid =(select objid from seltavo.uda U where U.Name ='MSA Category Code') and V.typecid =2 and V.objectoid = I.objid)),'None') as MSACatCd "
                strSQL &= " , I.unit1UM as U1UM, (select V.udavalue from seltavo.udaobjectvalue V where V.udaoid =(select objid from seltavo.uda U where U.Name ='Product Size') and V.typecid =2 and V.objectoid = i.objid) as U1Size "
                ' 'top 1' over grouped scan codes returns only one code per unit, and '0' when the
                ' item has none.
                strSQL &= " , isnull(I.unit1ounces,0) as U1OZ, isnull((select top 1 S1.scancode from seltavo.scancode S1 where S1.itemoid = I.objid and S1.unit =1 group by S1.scancode),'0') as U1UPC "
                strSQL &= " , I.unit2um as U2UM, I.unit2Multiplier as U2QM, isnull((select top 1 S2.scancode from seltavo.scancode S2 where S2.itemoid = I.objid and S2.unit =2 group by S2.Scancode),'0') as U2UPC "
                strSQL &= " , I.StdSellUnit as SSU, I.NetCost as NC, I.ListPrice as LP "
                ' Items with stampable set to 1 show 'Multiple' in place of their slot, and a null
                ' slot shows 'None'.
                strSQL &= " , case I.stampable when 1 then 'Multiple' else isnull(I.SlotLocation,'None') end as SlotLoc "
                strSQL &= " , T.ObjID as CatID, M.objid as MnfrID, B.objid as BrandID, C.objid as ClsID, I.objid as ItemID "
                strSQL &= " from seltavo.Item I "
                ' Only items with a seltavo.object row of clsid 2 that is not deleted are listed. The
                ' inner joins also drop items that have no category or class.
                strSQL &= " join seltavo.object O on (O.clsid =2 and O.objid =I.objid) "
                strSQL &= " join seltavo.category T on (T.objid = I.CategoryOID) "
                strSQL &= " join seltavo.class C on (C.objid =I.classOID) "
                strSQL &= " left join seltavo.manufacturer M on (M.objid = I.mnfrOID) "
                strSQL &= " left join seltavo.Brand B on (B.objid =I.brandOID) "
                ' Uses lngObjID as it is, so an unsaved brand with id 0 lists items whose BrandOID
                ' is 0.
                strSQL &= " where O.objdeleted = 0 and I.brandOID = " & lngObjID.ToString
                If mlngSelCatOID > 0 Then
                    strSQL &= " and I.CategoryOID =" & mlngSelCatOID.ToString & " "
                End If

                strSQL &= " order by T.name, C.name, I.Name "

                If strSQL.Trim.Length = 0 Then
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL query: " & Today)
                    Throw New Exception("Problem with SQL query: " & "")
                Else

                End If

                cmdLocal = New SqlCommand(strSQL, cnAdmin)
                drData = cmdLocal.ExecuteReader

            Catch excSelect As Exception
                mstrError = excSelect.Message
                AddToLog(mstrError)
                blnLoaded = False
                blnContinue = False
            End Try
        End If

        If blnContinue Then
            Try
                ' The new table replaces the old one completely, so columns or rows from a
                ' previous load do not remain.
                If mdtItems Is Nothing = False Then
                    mdtItems = Nothing
                End If
                mdtItems = New DataTable
                ' DataTable.Load takes its columns from the reader, so the column names are the
                ' aliases in the SELECT, such as Category, MSACatCd and ItemID.
                mdtItems.Load(drData)
                drData.Close()
                blnLoaded = True

            Catch excSelect As Exception
                mstrError = excSelect.Message
                AddToLog(mstrError)
                blnLoaded = False
            End Try
        End If
        Try
            cnAdmin.Close()
            cnAdmin.Dispose()
            cnAdmin = Nothing
        Catch excClose As Exception
            mstrError = excClose.Message
            AddToLog(mstrError)
        End Try
        If blnLoaded Then
            minteLoadStatus = enumLoadStatus.inteFullyLoaded
            Return True
        Else
            minteLoadStatus = enumLoadStatus.intePartialLoad
            Return False
        End If
    End Function

    ''' <summary>
    ''' Stays Nothing until LoadSimItems succeeds. dtSimItems can therefore return Nothing, while
    ''' intSimItemCount creates an empty table first.
    ''' </summary>
    Private mdtSimItems As DataTable
    Public ReadOnly Property intSimItemCount() As Integer
        Get
            If mdtSimItems Is Nothing Then
                mdtSimItems = New DataTable
            End If
            Return mdtSimItems.Rows.Count
        End Get
    End Property
    Public ReadOnly Property dtSimItems() As DataTable
        Get
            Return mdtSimItems
        End Get
    End Property
    ''' <summary>
    ''' Fills dtSimItems with items that are not deleted, are not on this brand and whose names
    ''' start with pstrCriteria. For example, "Cola" becomes LIKE 'Cola%'.
    ''' </summary>
    Public Function LoadSimItems(ByVal pstrCriteria As String) As Boolean
        Dim blnLoaded As Boolean = False
        Dim blnContinue As Boolean = True
        Dim drData As SqlDataReader
        Dim strSQL As String = ""
        Dim cnAdmin As New SqlConnection
        Dim cmdLocal As New SqlCommand
        'Make the connection to the Admin database
        Try
            cnAdmin.ConnectionString = gstrAdminCnn
            cnAdmin.Open()
            If cnAdmin.State <> ConnectionState.Open Then
            End If
        Catch excConnect As OleDb.OleDbException
            AddToLog(excConnect.Message)
            blnLoaded = False
            blnContinue = False
        Catch excConnect As InvalidExpressionException
            AddToLog(excConnect.Message)
            blnLoaded = False
            blnContinue = False
        Catch excConnect As Exception
            mstrError = excConnect.Message
            AddToLog(mstrError)
            blnLoaded = False
            blnContinue = False
        End Try

        If blnContinue Then
            Try
                mstrError = ""
                strSQL = " select I.Name, I.num, I.objid, I.SlotLocation "
                strSQL &= " from seltavo.Item I "
                strSQL &= " join seltavo.object O on (O.clsid =2 and O.objid =I.objid) "
                ' Under SQL comparison rules, items whose BrandOID is null do not satisfy <> and
                ' are left out.
                strSQL &= " where O.objdeleted = 0 and I.brandOID <> " & lngObjID
                strSQL &= " and I.name Like @Criteria + '%' "
                strSQL &= " order by I.Name "

                If strSQL.Trim.Length = 0 Then
                    gclsSLSettings.WriteToLogFile(enumLogItem.inteError, "Problem with SQL query: " & Today)
                    Throw New Exception("Problem with SQL query: " & "")
                Else

                End If

                cmdLocal = New SqlCommand(strSQL, cnAdmin)
                ' Any % or _ in the text acts as a LIKE wildcard, and an empty or Nothing criteria
                ' matches every non-null name.
                cmdLocal.Parameters.AddWithValue("@Criteria", If(pstrCriteria, ""))
                drData = cmdLocal.ExecuteReader

            Catch excSelect As Exception
                mstrError = excSelect.Message
                AddToLog(mstrError)
                blnLoaded = False
                blnContinue = False
            End Try
        End If

        If blnContinue Then
            Try
                If mdtSimItems Is Nothing = False Then
                    mdtSimItems = Nothing
                End If
                mdtSimItems = New DataTable
                mdtSimItems.Load(drData)
                drData.Close()
                blnLoaded = True

            Catch excSelect As Exception
                mstrError = excSelect.Message
                AddToLog(mstrError)
                blnLoaded = False
            End Try
        End If
        Try
            cnAdmin.Close()
            cnAdmin.Dispose()
            cnAdmin = Nothing
        Catch excClose As Exception
            mstrError = excClose.Message
            AddToLog(mstrError)
        End Try
        ' Like LoadItems, this sets the status of the whole object, so a failed search replaces a
        ' successful earlier Load's inteFullyLoaded.
        If blnLoaded Then
            minteLoadStatus = enumLoadStatus.inteFullyLoaded
            Return True
        Else
            minteLoadStatus = enumLoadStatus.intePartialLoad
            Return False
        End If
    End Function

#End Region

#End Region

End Class
