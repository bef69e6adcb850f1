' Represents one item record: its ids, number, name, part number, sell unit, two prices and the
' category and class labels taken from related tables. The Friend Load and each public finder open
' their own SqlConnection from gstrAdminCnn and run one select that joins the item to its object,
' category and class rows. They then pass the reader to the private Fill, which copies the columns
' into the fields. Fill accepts the result only when exactly one row came back, and the caller
' then sets the load status to fully loaded; any failure sets it to partial. Exceptions raised
' while connecting, querying or reading are caught rather than thrown, and their messages go to
' strError and the log.
Imports System.Data.SqlClient
Imports MelriVex.modSLGlobal

Public Class clsSLItem

#Region "Item Information"
	''' <summary>
	''' Holds the message of the most recent exception caught by a general handler. The finders
	''' clear it just before building their query, so after a successful call it is empty unless
	''' closing the connection failed.
	''' </summary>
	Private mstrError As String = ""
	Private mstrMessage As String = ""
	''' <summary>
	''' Collects messages across calls. Only ClearLog or the strLog setter empties it, so it grows
	''' with each failure until the caller resets it.
	''' </summary>
	Private mstrLog As String = ""
	''' <summary>
	''' Starts as not loaded. Every finder and Load overwrite it, with fully loaded on success or
	''' partial load on any failure, so after the first search it never reads 0 again.
	''' </summary>
	Private minteLoadStatus As enumLoadStatus = enumLoadStatus.inteNotLoaded

	'Superficial Load Variables
	Private mlngObjID As Long = 0
	Private mlngNum As Long = 0
	Private mstrName As String = ""
	Private mlngCategoryOID As Long = 0
	Private mlngClassOID As Long = 0
	''' <summary>
	''' Defaults to 1 rather than 0 until Fill copies StdSellUnit into it.
	''' </summary>
	Private mintSSU As Integer = 1
	Private mstrMnfrPartNum As String = ""
	Private mcurNC As Single = 0
	Private mcurLP As Single = 0
    ''' <summary>
    ''' Fill reads no column into this field, so it keeps 0 or whatever the intQOH setter stored,
    ''' across every load.
    ''' </summary>
    Private mintQOH As Integer = 0

    'Partial Load Variables
    Private mstrCategory As String = ""
	''' <summary>
	''' This field and mstrCategory are set only by Fill and are exposed read-only. Each holds the
	''' SQL CONCAT of the related row's num, a hyphen and its name: num 12 with name Tools gives
	''' '12-Tools'. When the LEFT JOIN finds no related row, CONCAT treats the nulls as empty and
	''' the label is '-'.
	''' </summary>
	Private mstrClass As String = ""
#End Region

#Region "Properties"
	''' <summary>
	''' The public setter lets a caller clear or replace the message; the class itself writes only
	''' caught exception messages or an empty string.
	''' </summary>
	Public Property strError() As String
		Get
			strError = mstrError
		End Get
		Set(ByVal vstrNewValue As String)
			mstrError = vstrNewValue
		End Set
	End Property

	Public Property strMessage() As String
		Get
			strMessage = mstrMessage
		End Get
		Set(ByVal vNewValue As String)
			mstrMessage = vNewValue
		End Set
	End Property

	Public Property strLog() As String
		Get
			strLog = mstrLog
		End Get
		Set(ByVal vNewValue As String)
			mstrLog = vNewValue
		End Set
	End Property
	''' <summary>
	''' Trims the message and ends it with CRLF, so the log reads one message per line; a message of
	''' only spaces still adds an empty line.
	''' </summary>
	Public Sub AddToLog(ByVal pstrMessage As String)
		mstrLog &= pstrMessage.Trim & vbCrLf
	End Sub

	Public Sub ClearLog()
		mstrLog = ""
	End Sub

	''' <summary>
	''' Returned as Integer because enumLoadStatus is private. Callers see 0 before any load, 3
	''' after a successful find and 2 after a failed one.
	''' </summary>
	Public ReadOnly Property inteLoadStatus() As Integer
		Get
			inteLoadStatus = CInt(minteLoadStatus)
		End Get
	End Property

	'Superficial Properties
	Public Property lngObjID() As Long
		'get the objID
		Get
			lngObjID = mlngObjID
		End Get

		'set the obj id
		Set(ByVal plngObjID As Long)
			mlngObjID = plngObjID
		End Set
	End Property

	Public Property lngNum() As Long
		'get the lngNum
		Get
			lngNum = mlngNum
		End Get

		'set the lngNum
		Set(ByVal plngNum As Long)
			mlngNum = plngNum
		End Set
	End Property


	Public Property strName() As String
		'get the name
		Get
			strName = mstrName
		End Get

		'set the name
		Set(ByVal pstrName As String)
			mstrName = pstrName
		End Set
	End Property

	Public Property lngCategoryOID() As Long
		'get the lngCategoryOID
		Get
			lngCategoryOID = mlngCategoryOID
		End Get

		'set the lngCategoryOID
		Set(ByVal plngCategoryOID As Long)
			mlngCategoryOID = plngCategoryOID
		End Set
	End Property

	Public Property lngClassOID() As Long
		'get the lngClassOID
		Get
			lngClassOID = mlngClassOID
		End Get

		'set the lngClassOID
		Set(ByVal plngClassOID As Long)
			mlngClassOID = plngClassOID
		End Set
	End Property

	Public Property strMnfrPartNum() As String
		'get the mnfr part num
		Get
			strMnfrPartNum = mstrMnfrPartNum
		End Get

		'set the mnfr part num
		Set(ByVal pstrMnfrPartNum As String)
			mstrMnfrPartNum = pstrMnfrPartNum
		End Set
	End Property

	Public Property intSSU() As Integer
		Get
			'gets standard sell unit
			intSSU = mintSSU
		End Get
		Set(ByVal pintSSU As Integer)
			mintSSU = pintSSU
		End Set
	End Property

	''' <summary>
	''' Stored as Single; Fill converts the NetCost column to it on assignment.
	''' </summary>
	Public Property curNC() As Single
		'get the net cost
		Get
			curNC = mcurNC
		End Get

		'set the net cost
		Set(ByVal pcurNC As Single)
			mcurNC = pcurNC
		End Set
	End Property

	Public Property curLP() As Single
		'get the list price
		Get
			curLP = mcurLP
		End Get

		'set the list price
		Set(ByVal pcurLP As Single)
			mcurLP = pcurLP
		End Set
	End Property

	Public Property intQOH() As Integer
		Get
			'gets quantity on hand
			intQOH = mintQOH
		End Get
		Set(ByVal pintQOH As Integer)
			mintQOH = pintQOH
		End Set
	End Property

	'Partial Properties
	Public ReadOnly Property strCategory() As String
		Get
			strCategory = mstrCategory
		End Get
	End Property

	Public ReadOnly Property strClass() As String
		Get
			strClass = mstrClass
		End Get
	End Property

#End Region

#Region "Search Methods"

	''' <summary>
	''' Friend, so only code in the same assembly can load by object id. It follows the same open,
	''' query, Fill and close sequence as each finder below and differs only in its WHERE clause on
	''' I.objid.
	''' </summary>
	Friend Function Load(ByVal plngObjID As Long) As Boolean
		'******************************************************************************************************
		' loads the item with the given object id
		'******************************************************************************************************
		Dim rsTemp As SqlDataReader
		Dim cn As SqlConnection
		Dim cmTemp As SqlCommand
		Dim strSQL As String = ""
		Dim blnFound As Boolean = False

		cn = New SqlConnection
		cmTemp = New SqlCommand

		Try
			Try
				cn.ConnectionString = gstrAdminCnn
				cn.Open()
				If Not cn.State = ConnectionState.Open Then
				End If
			Catch ex As OleDb.OleDbException
				' Only the general handler below also copies the message into mstrError; this
				' handler and the next write only to the log. Any connection failure jumps to
				' ExitFunction and skips the query and Fill, so the fields keep their previous
				' values.
				AddToLog(ex.Message)
				blnFound = False
				GoTo ExitFunction
			Catch ex As InvalidExpressionException
				AddToLog(ex.Message)
				blnFound = False
				GoTo ExitFunction
			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				blnFound = False
				GoTo ExitFunction
			End Try

			Try
				mstrError = ""
				'get the item based on the item id
				strSQL = " select concat(T.num, concat('-', T.name)) as Category, concat(C.num, concat('-', C.name)) as Class, I.*  "
				strSQL &= " from seltavo.Item I "
				strSQL &= " JOIN seltavo.object O on (O.clsid =2 and O.objid = I.objid) "
				strSQL &= " LEFT JOIN seltavo.category T on (T.objid = I.categoryOid) "
				strSQL &= " LEFT JOIN seltavo.class C on (C.objid = I.classoid) "
				' The id goes in as the digits of Long.ToString, e.g. 1507 gives 'WHERE I.objid =
				' 1507'.
				strSQL &= " WHERE I.objid = " & plngObjID.ToString
				' Fill keeps the values of the last row it reads. When more than one row matches,
				' this ordering decides which row's values remain, even though Fill then reports
				' failure.
				strSQL &= " order by Category, Class, Name "

				cmTemp = New SqlCommand(strSQL, cn)
				rsTemp = cmTemp.ExecuteReader()

			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				blnFound = False
				' Closed here because the jump to ExitFunction bypasses the closing block further
				' down.
				cn.Close()
				GoTo ExitFunction
			End Try

			'Pass the recordset and fill the data structure
			blnFound = Fill(rsTemp)
			rsTemp.Close()

			Try
				cn.Close()
				cn.Dispose()
				cn = Nothing
			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				'NO ERROR CHECK NEEDED
			End Try
		Catch e As Exception
			mstrError = e.Message
			AddToLog(mstrError)
			blnFound = False
		End Try

		'***************************************************************
ExitFunction:
		' Every path ends here, including the jumps from the handlers, so the status always
		' matches the Boolean returned.
		If blnFound Then
			minteLoadStatus = enumLoadStatus.inteFullyLoaded
			Return True
		Else
			minteLoadStatus = enumLoadStatus.intePartialLoad
			Return False
		End If

	End Function
	''' <summary>
	''' Reads every row, although one is expected, overwriting the fields each time and counting
	''' rows. Zero rows or more than one give False with a log line; exactly one gives True.
	''' </summary>
	Private Function Fill(ByVal pdr As SqlDataReader) As Boolean
		'******************************************************************************************************
		'Use the datareader to fill the data structure with the FIRST
		'record in the datareader
		'******************************************************************************************************
		Dim lngCount As Integer

		Try
			lngCount = 0

			If pdr.HasRows Then
				While pdr.Read
					lngCount += 1
					' Values are converted implicitly from the reader's Object. A DBNull in any of
					' these columns throws, and the outer handler turns that into False, with the
					' fields set only up to that column.
					mlngCategoryOID = pdr("CategoryOID")
					mstrCategory = pdr("Category")

					mlngClassOID = pdr("ClassOID")
					mstrClass = pdr("Class")
					mlngObjID = pdr("ObjID")
                    mlngNum = pdr("Num")

                    mstrName = pdr("Name")
					' Only the part number is guarded, so a null in that column becomes an empty
					' string instead of failing the whole fill.
					Try
                        mstrMnfrPartNum = pdr("MnfrPartNum")
                    Catch ex As Exception
						mstrMnfrPartNum = ""
					End Try
					'sell unit and prices
					mintSSU = pdr("StdSellUnit")
					mcurNC = pdr("NetCost")
                    mcurLP = pdr("ListPrice")

				End While
			End If

			' If two rows match, lngCount is 2: the log records the extra record and the fields
			' hold the second row's values.
			Select Case lngCount
				Case 0
					' With zero rows the fields are untouched, so the logged id is whatever
					' mlngObjID already held, such as 0 on a fresh object.
					AddToLog("Item: " & mlngObjID.ToString & " -No data found.")
					Return False
				Case 1
					Return True
				Case Else
					AddToLog("Item: " & mlngObjID.ToString & " Shouldn't have more than one record.")
					Return False
			End Select
		Catch e As Exception
			mstrError = e.Message
			AddToLog(mstrError)
			Return False
		End Try

	End Function

	''' <summary>
	''' Finds the item through the scancode table, with S.* columns returned beside I.* in the same
	''' reader. More than one scancode row with this value gives several rows, so Fill reports
	''' failure.
	''' </summary>
	Public Function FindExactMatchScancode(ByVal pstrScancode As String) As Boolean
		'******************************************************************************************************
		' to find an exact match on the scancode
		'******************************************************************************************************
		Dim rsTemp As SqlDataReader
		Dim cn As SqlConnection
		Dim cmTemp As SqlCommand
		Dim strSQL As String = ""
		Dim blnFound As Boolean = False

		cn = New SqlConnection
		cmTemp = New SqlCommand

		Try
			Try
				cn.ConnectionString = gstrAdminCnn
				cn.Open()
				If Not cn.State = ConnectionState.Open Then
				End If
			Catch ex As OleDb.OleDbException
				AddToLog(ex.Message)
				blnFound = False
				GoTo ExitFunction
			Catch ex As InvalidExpressionException
				AddToLog(ex.Message)
				blnFound = False
				GoTo ExitFunction
			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				blnFound = False
				GoTo ExitFunction
			End Try


			Try
				mstrError = ""
				'get the item based on the scancode
				strSQL = " select concat(T.num, '-', T.name) as Category, concat(C.num, '-', C.name) as Class, I.*, S.*  "
				strSQL &= " from seltavo.Item I "
				strSQL &= " JOIN seltavo.object O on (O.clsid =2 and O.objid = I.objid) "
				strSQL &= " LEFT JOIN seltavo.category T on (T.objid = I.categoryoid) "
				strSQL &= " LEFT JOIN seltavo.class C on (C.objid = I.classoid) "
				strSQL &= " JOIN seltavo.scancode S on (S.ItemOID = I.objid) "
				strSQL &= " WHERE S.scancode = @scancode "
				strSQL &= " order by Category, Class, Name "


				cmTemp = New SqlCommand(strSQL, cn)
				' Nothing is sent as an empty string and so compared with '', rather than passing
				' Nothing as the parameter value.
				cmTemp.Parameters.AddWithValue("@scancode", If(pstrScancode, ""))
				rsTemp = cmTemp.ExecuteReader()

			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				blnFound = False
				cn.Close()
				GoTo ExitFunction
			End Try

			'Pass the recordset and fill the data structure
			blnFound = Fill(rsTemp)
			rsTemp.Close()

			Try
				cn.Close()
				cn.Dispose()
				cn = Nothing
			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				'NO ERROR CHECK NEEDED
			End Try
		Catch e As Exception
			mstrError = e.Message
			AddToLog(mstrError)
			blnFound = False
		End Try

		'*************************************************************** 
ExitFunction:
		If blnFound Then
			minteLoadStatus = enumLoadStatus.inteFullyLoaded
			Return True
		Else
			minteLoadStatus = enumLoadStatus.intePartialLoad
			Return False
		End If

	End Function

	''' <summary>
	''' Same sequence as Load, but matched on the item's num column instead of its object id, so two
	''' items sharing a num make the match fail.
	''' </summary>
	Public Function FindExactMatchItemNum(ByVal plngItemNum As Long) As Boolean
		'******************************************************************************************************
		' to find an exact match on the item number
		'******************************************************************************************************
		Dim rsTemp As SqlDataReader
		Dim cn As SqlConnection
		Dim cmTemp As SqlCommand
		Dim strSQL As String = ""
		Dim blnFound As Boolean = False

		cn = New SqlConnection
		cmTemp = New SqlCommand

		Try
			Try
				cn.ConnectionString = gstrAdminCnn
				cn.Open()
				If Not cn.State = ConnectionState.Open Then
				End If
			Catch ex As OleDb.OleDbException
				AddToLog(ex.Message)
				blnFound = False
				GoTo ExitFunction
			Catch ex As InvalidExpressionException
				AddToLog(ex.Message)
				blnFound = False
				GoTo ExitFunction
			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				blnFound = False
				GoTo ExitFunction
			End Try


			Try
				mstrError = ""
				'get the item based on the item number
				strSQL = " select concat(T.num, '-', T.name) as Category, concat(C.num, '-', C.name) as Class, I.*  "
				strSQL &= " from seltavo.Item I "
				strSQL &= " JOIN seltavo.object O on (O.clsid =2 and O.objid = I.objid) "
				strSQL &= " LEFT JOIN seltavo.category T on (T.objid = I.categoryoid) "
				strSQL &= " LEFT JOIN seltavo.class C on (C.objid = I.classoid) "
				' Example: 42 becomes 'WHERE I.num = 42'; a negative number keeps its minus sign.
				strSQL &= " WHERE I.num = " & plngItemNum.ToString
				strSQL &= " order by Category, Class, Name "

				cmTemp = New SqlCommand(strSQL, cn)
				rsTemp = cmTemp.ExecuteReader()

			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				blnFound = False
				cn.Close()
				GoTo ExitFunction
			End Try

			'Pass the recordset and fill the data structure
			blnFound = Fill(rsTemp)
			rsTemp.Close()

			Try
				cn.Close()
				cn.Dispose()
				cn = Nothing
			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				'NO ERROR CHECK NEEDED
			End Try
		Catch e As Exception
			mstrError = e.Message
			AddToLog(mstrError)
			blnFound = False
		End Try

		'*************************************************************** 
ExitFunction:
		If blnFound Then
			minteLoadStatus = enumLoadStatus.inteFullyLoaded
			Return True
		Else
			minteLoadStatus = enumLoadStatus.intePartialLoad
			Return False
		End If

	End Function

	''' <summary>
	''' Matches the whole name with '=', not a prefix or LIKE pattern.
	''' </summary>
	Public Function FindExactMatchItem(ByVal pstrItem As String) As Boolean
		'******************************************************************************************************
		' to find an exact match on the item name
		'******************************************************************************************************
		Dim rsTemp As SqlDataReader
		Dim cn As SqlConnection
		Dim cmTemp As SqlCommand
		Dim strSQL As String = ""
		Dim blnFound As Boolean = False

		cn = New SqlConnection()
		cmTemp = New SqlCommand()

		Try
			Try
				cn.ConnectionString = gstrAdminCnn
				cn.Open()
				If Not cn.State = ConnectionState.Open Then
				End If
			Catch ex As OleDb.OleDbException
				AddToLog(ex.Message)
				blnFound = False
				GoTo ExitFunction
			Catch ex As InvalidExpressionException
				AddToLog(ex.Message)
				blnFound = False
				GoTo ExitFunction
			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				blnFound = False
				GoTo ExitFunction
			End Try


			Try
				' Doubling each single quote keeps the name inside the SQL string literal: 10'
				' pipe is sent as '10'' pipe', which the server reads back as 10' pipe. A Nothing
				' name throws here and is logged as a failed search.
				pstrItem = pstrItem.Replace("'", "''")
				mstrError = ""
				'get the item based on the item name
				strSQL = " select concat(T.num, '-', T.name) as Category, concat(C.num, '-', C.name) as Class, I.*  "
				strSQL &= " from seltavo.Item I "
				strSQL &= " JOIN seltavo.object O on (O.clsid =2 and O.objid = I.objid) "
				strSQL &= " LEFT JOIN seltavo.category T on (T.objid = I.categoryoid) "
				strSQL &= " LEFT JOIN seltavo.class C on (C.objid = I.classoid) "
				strSQL &= " WHERE I.name = '" & pstrItem & "' "
				strSQL &= " order by Category, Class, Name "

				cmTemp = New SqlCommand(strSQL, cn)
				rsTemp = cmTemp.ExecuteReader()

			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				blnFound = False
				cn.Close()
				GoTo ExitFunction
			End Try

			'Pass the recordset and fill the data structure
			blnFound = Fill(rsTemp)
			rsTemp.Close()

			Try
				cn.Close()
				cn.Dispose()
				cn = Nothing
			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				'NO ERROR CHECK NEEDED
			End Try
		Catch e As Exception
			mstrError = e.Message
			AddToLog(mstrError)
			blnFound = False
		End Try

		'*************************************************************** 
ExitFunction:
		If blnFound Then
			minteLoadStatus = enumLoadStatus.inteFullyLoaded
			Return True
		Else
			minteLoadStatus = enumLoadStatus.intePartialLoad
			Return False
		End If

	End Function
	''' <summary>
	''' Uses a parameter, as the scancode search does. Several items sharing one part number make
	''' Fill report failure rather than pick one.
	''' </summary>
	Public Function FindExactMatchMnfrPartNum(ByVal pstrMnfrPartNum As String) As Boolean
		'******************************************************************************************************
		' to find an exact match on the manufacturer part number
		'******************************************************************************************************
		Dim rsTemp As SqlDataReader
		Dim cn As SqlConnection
		Dim cmTemp As SqlCommand
		Dim strSQL As String = ""
		Dim blnFound As Boolean = False

		cn = New SqlConnection()
		cmTemp = New SqlCommand()

		Try
			Try
				cn.ConnectionString = gstrAdminCnn
				cn.Open()
				If Not cn.State = ConnectionState.Open Then
				End If
			Catch ex As OleDb.OleDbException
				AddToLog(ex.Message)
				blnFound = False
				GoTo ExitFunction
			Catch ex As InvalidExpressionException
				AddToLog(ex.Message)
				blnFound = False
				GoTo ExitFunction
			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				blnFound = False
				GoTo ExitFunction
			End Try


			Try
				mstrError = ""
				'get the item based on the mnfr part num
				strSQL = " select concat(T.num, '-', T.name) as Category, concat(C.num, '-', C.name) as Class, I.*  "
				strSQL &= " from seltavo.Item I "
				strSQL &= " JOIN seltavo.object O on (O.clsid =2 and O.objid = I.objid) "
				strSQL &= " LEFT JOIN seltavo.category T on (T.objid = I.categoryoid) "
				strSQL &= " LEFT JOIN seltavo.class C on (C.objid = I.classoid) "
				strSQL &= " WHERE I.MnfrPartNum = @mnfrpartnum "
				strSQL &= " order by Category, Class, Name "

				cmTemp = New SqlCommand(strSQL, cn)
				' Nothing becomes an empty string, which matches items stored with an empty part
				' number but not those stored with a null one.
				cmTemp.Parameters.AddWithValue("@mnfrpartnum", If(pstrMnfrPartNum, ""))
				rsTemp = cmTemp.ExecuteReader()


			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				blnFound = False
				cn.Close()
				GoTo ExitFunction
			End Try

			'Pass the recordset and fill the data structure
			blnFound = Fill(rsTemp)
			rsTemp.Close()

			Try
				cn.Close()
				cn.Dispose()
				cn = Nothing
			Catch e As Exception
				mstrError = e.Message
				AddToLog(mstrError)
				'NO ERROR CHECK NEEDED
			End Try
		Catch e As Exception
			mstrError = e.Message
			AddToLog(mstrError)
			blnFound = False
		End Try

		'*************************************************************** 
ExitFunction:
		If blnFound Then
			minteLoadStatus = enumLoadStatus.inteFullyLoaded
			Return True
		Else
			minteLoadStatus = enumLoadStatus.intePartialLoad
			Return False
		End If

	End Function
#End Region

	''' <summary>
	''' Private to the class, so outside code sees only the integer from inteLoadStatus. The shown
	''' code assigns inteNotLoaded at construction and intePartialLoad or inteFullyLoaded after each
	''' search.
	''' </summary>
	Private Enum enumLoadStatus As Integer
		inteNotLoaded = 0
		inteSuperficial = 1
		intePartialLoad = 2
		inteFullyLoaded = 3
		inteCount = 4
	End Enum

End Class
