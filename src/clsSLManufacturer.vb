' Holds one manufacturer record read from SQL Server, with counts of its live brands and items,
' and lazily supplies a table of that manufacturer's brands, optionally narrowed to one category.
' Load opens a connection from gstrAdminCnn, runs a parameterised query by object id and hands the
' reader to Fill, which copies the columns into the private fields. LoadBrands filters on
' mlngObjID, which only Fill sets, so Load must succeed before dtBrands is read. Failures are not
' thrown to the caller: messages go to the log text (and usually mstrError), and the Boolean
' result plus inteLoadStatus report the outcome. Changing lngSelCatOID drops the cached brand
' table so that the next dtBrands read queries again.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OleDb

Public Class clsSLManufacturer

    Private mstrError As String = ""
    Private mstrMessage As String = ""
    Private mstrLog As String = ""
    ''' <summary>
    ''' The declaration order gives the integers exposed by inteLoadStatus, 0 for not loaded up to 3
    ''' for fully loaded; Load and LoadBrands only ever set 2 on failure or 3 on success.
    ''' </summary>
    Private Enum enumLoadStatus
        inteNotLoaded
        inteSuperficial
        intePartialLoad
        inteFullyLoaded
        inteCount
    End Enum
    Private minteLoadStatus As enumLoadStatus = enumLoadStatus.inteNotLoaded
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
    ''' <summary>
    ''' The message is trimmed and a newline is appended, so the log grows by one line per call
    ''' until ClearLog; for example "  x " then "y" leaves "x" and "y" on two lines.
    ''' </summary>
    Public Sub AddToLog(ByVal pstrMessage As String)
        mstrLog = mstrLog & pstrMessage.Trim & vbNewLine
    End Sub
    Public Sub ClearLog()
        mstrLog = ""
    End Sub
    ReadOnly Property inteLoadStatus() As Integer
        Get
            inteLoadStatus = CInt(minteLoadStatus)
        End Get
    End Property
    ''' <summary>
    ''' Starting with category 0 means LoadBrands applies no category filter until lngSelCatOID is
    ''' set to a positive id.
    ''' </summary>
    Public Sub New()
        mlngSelCatOID = 0
    End Sub

    ''' <summary>
    ''' These fields are assigned only by Fill, so they keep their defaults (0, empty, False) until
    ''' a load returns a row, and they keep earlier values when a later load fails.
    ''' </summary>
    Private mlngObjID As Long = 0
    Private mstrCode As String = ""
    Private mstrMnfr As String = ""
    Private mstrLegalName As String = ""
    Private mstrFeinNum As String = ""
    Private mstrManType As String = ""
    Private mstrAddr1 As String = ""
    Private mstrAddr2 As String = ""
    Private mstrCity As String = ""
    Private mstrState As String = ""
    Private mstrZipcode As String = ""
    Private mblnForeignMnfr As Boolean = False
    Private mstrCountry As String = ""
    Private mintBrands As Integer = 0
    Private mintItems As Integer = 0

    ReadOnly Property lngObjID() As Long
        Get
            lngObjID = mlngObjID
        End Get
    End Property
    Public Property strCode() As String
        Get
            Return mstrCode
        End Get
        Set(ByVal Value As String)
            mstrCode = Value
        End Set
    End Property
    Public Property strMnfr() As String
        Get
            Return mstrMnfr
        End Get
        Set(ByVal Value As String)
            mstrMnfr = Value
        End Set
    End Property
    Public Property strLegalName() As String
        Get
            Return mstrLegalName
        End Get
        Set(ByVal Value As String)
            mstrLegalName = Value
        End Set
    End Property
    Public Property strFeinNum() As String
        Get
            Return mstrFeinNum
        End Get
        Set(ByVal Value As String)
            mstrFeinNum = Value
        End Set
    End Property
    Public Property strManType() As String
        Get
            Return mstrManType
        End Get
        Set(ByVal Value As String)
            mstrManType = Value
        End Set
    End Property
    Public Property strAddr1() As String
        Get
            Return mstrAddr1
        End Get
        Set(ByVal Value As String)
            mstrAddr1 = Value
        End Set
    End Property
    Public Property strAddr2() As String
        Get
            Return mstrAddr2
        End Get
        Set(ByVal Value As String)
            mstrAddr2 = Value
        End Set
    End Property
    Public Property strCity() As String
        Get
            Return mstrCity
        End Get
        Set(ByVal Value As String)
            mstrCity = Value
        End Set
    End Property
    Public Property strState() As String
        Get
            Return mstrState
        End Get
        Set(ByVal Value As String)
            mstrState = Value
        End Set
    End Property
    Public Property strZipcode() As String
        Get
            Return mstrZipcode
        End Get
        Set(ByVal Value As String)
            mstrZipcode = Value
        End Set
    End Property
    Public Property blnForeignMnfr() As Boolean
        Get
            Return mblnForeignMnfr
        End Get
        Set(ByVal Value As Boolean)
            mblnForeignMnfr = Value
        End Set
    End Property
    Public Property strCountry() As String
        Get
            Return mstrCountry
        End Get
        Set(ByVal Value As String)
            mstrCountry = Value
        End Set
    End Property
    ''' <summary>
    ''' Declared Long but backed by an Integer field, so the value is widened on read.
    ''' </summary>
    ReadOnly Property intBrands() As Long
        Get
            intBrands = mintBrands
        End Get
    End Property
    ReadOnly Property intItems() As Long
        Get
            intItems = mintItems
        End Get
    End Property
    ''' <summary>
    ''' Returns True only when the query yields exactly one row; any failure while opening, querying
    ''' or reading returns False and sets the load status to partial.
    ''' </summary>
    Friend Function Load(ByVal plngObjID As Long) As Boolean
        Dim cmd As SqlCommand
        Dim cnn As SqlConnection
        Dim blnFound As Boolean = False
        Dim dr As SqlDataReader
        Dim strSQL As String = ""

        cnn = New SqlConnection
        cmd = New SqlCommand
        Try
            Try
                cnn.ConnectionString = gstrAdminCnn
                cnn.Open()

                If cnn.State <> ConnectionState.Open Then
                End If
            Catch excpt1 As OleDbException
                ' The OleDbException and InvalidExpressionException branches only log the message
                ' and leave mstrError unchanged; only the general branch also sets mstrError.
                AddToLog(excpt1.Message())
                blnFound = False
                ' Jumping to MyExit skips the query entirely, so blnFound stays False and the
                ' status becomes partial.
                GoTo MyExit
            Catch excpt2 As InvalidExpressionException
                AddToLog(excpt2.Message)
                blnFound = False
                GoTo MyExit
            Catch excpt3 As Exception
                mstrError = excpt3.Message
                AddToLog(mstrError)
                blnFound = False
                GoTo MyExit
            End Try

            Try
                mstrError = ""
                strSQL = " select M.objid as MnfrOID, M.code as MnfrCd, M.name as Mnfr"
                ' isnull turns missing optional columns into empty strings, so Fill's string
                ' assignments never receive DBNull for these columns.
                strSQL = strSQL & " , isnull(M.LegalName,'') as LegalName, isnull(M.FeinNum,'') as FeinNum, isnull(M.ManType,'') as ManType, isnull(M.Addr1,'') as Addr1, isnull(M.Addr2,'') as Addr2"
                strSQL = strSQL & " , isnull(M.City,'') as City, isnull(M.St,'') as St, isnull(M.Zipcode,'') as Zipcode, isnull(M.ForMan,'') as ForMan, isnull(M.Country,'') as Country"
                ' Each subquery counts only rows whose object record has the given class id and
                ' ObjDeleted=0; the main join does the same for the manufacturer, so a
                ' manufacturer flagged deleted returns no row and Fill reports no data found.
                strSQL = strSQL & " , (select count(B.objid) from seltavo.brand B join seltavo.object O2 on (O2.clsid = 57 and O2.objid = B.objid and O2.ObjDeleted=0) where B.ManufacturerOID = M.objid) as Brands"
                strSQL = strSQL & " , (select count(I.objid) from seltavo.item I join seltavo.object O3 on (O3.clsid = 2 and O3.objid = I.objid and O3.ObjDeleted=0) where I.MnfrOID = M.objid) as Items"
                strSQL = strSQL & " from seltavo.Manufacturer M"
                strSQL = strSQL & " join seltavo.object O on (O.clsid = 5 and O.objid = M.objid and O.ObjDeleted=0)"

                strSQL = strSQL & " WHERE M.objid = @ObjID"
                strSQL = strSQL & " order by Mnfr"

                cmd = New SqlCommand(strSQL, cnn)
                ' The id travels as a parameter rather than being concatenated into the SQL text.
                cmd.Parameters.AddWithValue("@ObjID", plngObjID)
                dr = cmd.ExecuteReader()
            Catch excpt3 As Exception
                mstrError = excpt3.Message
                AddToLog(mstrError)
                blnFound = False
                ' The connection is closed here because this jump bypasses the close-and-dispose
                ' block further down.
                cnn.Close()
                GoTo MyExit
            End Try

            ' Close failures after Fill are only logged; they do not change blnFound, so a
            ' successful read still returns True.
            blnFound = Fill(dr)
            dr.Close()
            Try
                cnn.Close()
                cnn.Dispose()
                cnn = Nothing
            Catch excpt3 As Exception
                mstrError = excpt3.Message
                AddToLog(mstrError)
            End Try
        Catch excpt As Exception
            mstrError = excpt.Message
            AddToLog(mstrError)
            blnFound = False
        End Try
MyExit:
        ' Every path, including the jumps from the error handlers, ends here, so the load status
        ' always reflects the last attempt.
        If blnFound Then
            minteLoadStatus = enumLoadStatus.inteFullyLoaded
            Return True
        Else
            minteLoadStatus = enumLoadStatus.intePartialLoad
            Return False
        End If
    End Function
    ''' <summary>
    ''' Reads every row and overwrites the fields on each pass, so with two rows the fields hold the
    ''' second row's values and the result is False.
    ''' </summary>
    Private Function Fill(ByVal pdr As SqlDataReader) As Boolean
        Dim intRecs As Integer = 0
        Try
            If pdr.HasRows Then
                While pdr.Read
                    intRecs += 1
                    mlngObjID = pdr.Item("MnfrOID")
                    mstrCode = pdr.Item("MnfrCd")
                    mstrMnfr = pdr.Item("Mnfr")
                    mstrLegalName = pdr.Item("LegalName")
                    mstrFeinNum = pdr.Item("FeinNum")
                    mstrManType = pdr.Item("ManType")
                    mstrAddr1 = pdr.Item("Addr1")
                    mstrAddr2 = pdr.Item("Addr2")
                    mstrCity = pdr.Item("City")
                    mstrState = pdr.Item("St")
                    mstrZipcode = pdr.Item("Zipcode")
                    ' ForMan is read as text: "1" or "Y" gives True, anything else, including the
                    ' empty string isnull supplies, gives False.
                    If pdr.Item("ForMan") = "1" Or pdr.Item("ForMan") = "Y" Then
                        mblnForeignMnfr = True
                    Else
                        mblnForeignMnfr = False
                    End If
                    mstrCountry = pdr.Item("Country")
                    mintBrands = pdr.Item("Brands")
                    mintItems = pdr.Item("Items")
                End While
            End If
            Select Case intRecs
                Case 0
                    ' With no rows mlngObjID was not reassigned, so the logged id is the one held
                    ' before this load (0 on a new object), not the id requested.
                    AddToLog("Mnfr: " & mlngObjID.ToString & " -No data found.")
                    Return False
                Case 1
                    Return True
                Case Else
                    AddToLog("Mnfr: " & mlngObjID.ToString & " Shouldn't have more than one record.")
                    Return False
            End Select
        Catch excpt3 As Exception
            mstrError = excpt3.Message
            AddToLog(mstrError)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Only a value above 0 adds the category filter in LoadBrands.
    ''' </summary>
    Private mlngSelCatOID As Long
    Public Property lngSelCatOID() As Long
        Get
            Return mlngSelCatOID
        End Get
        Set(ByVal Value As Long)
            ' Only a real change clears the cached table; setting the same id again keeps it, so
            ' no new query runs.
            If mlngSelCatOID <> Value Then
                mdtBrands = Nothing
                mlngSelCatOID = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Creates an empty table on first use so the count is 0 rather than failing on Nothing; it
    ''' never queries the database itself.
    ''' </summary>
    ReadOnly Property intBrandCount() As Integer
        Get
            If mdtBrands Is Nothing Then
                mdtBrands = New DataTable
            End If
            intBrandCount = mdtBrands.Rows.Count
        End Get
    End Property
    Private mdtBrands As DataTable
    ReadOnly Property dtBrands() As DataTable
        Get
            ' The query runs whenever the cached table has no rows, so a manufacturer with no
            ' brands is queried again on every read.
            If intBrandCount = 0 Then LoadBrands()
            dtBrands = mdtBrands
        End Get
    End Property
    ''' <summary>
    ''' Builds one row per non-deleted brand of the current manufacturer, with its manufacturer code
    ''' and a count of live items, and overwrites the load status that Load set.
    ''' </summary>
    Private Function LoadBrands() As Boolean
        Dim cmd As SqlCommand
        Dim cnn As SqlConnection
        Dim blnFound As Boolean = False
        Dim dr As SqlDataReader
        Dim strSQL As String = ""

        cnn = New SqlConnection
        cmd = New SqlCommand
        Try
            cnn.ConnectionString = gstrAdminCnn
            cnn.Open()

            If cnn.State <> ConnectionState.Open Then
            End If
        Catch excpt1 As OleDbException
            AddToLog(excpt1.Message())
            blnFound = False
            GoTo MyExit
        Catch excpt2 As InvalidExpressionException
            AddToLog(excpt2.Message)
            blnFound = False
            GoTo MyExit
        Catch excpt3 As Exception
            mstrError = excpt3.Message
            AddToLog(mstrError)
            blnFound = False
            GoTo MyExit
        End Try

        Try
            mstrError = ""
            strSQL = " select B.objid as BrandOID, B.Name as Brand, B.ManufacturerOID as MnfrOID, M.code as MnfrCd  " _
                   & " , (select count(I.objid) from seltavo.item I join seltavo.object O3 on (O3.clsid = 2 and O3.objid = I.objid and O3.ObjDeleted=0) where I.BrandOID = B.objid) as Items " _
                   & " from seltavo.Brand B " _
                   & " join seltavo.object O on (O.clsid =57 and O.objid =B.objid) " _
                   & " left join seltavo.manufacturer M on (M.objid = B.ManufacturerOID) "
            strSQL = strSQL + " where O.objdeleted = 0 and B.ManufacturerOID = @MnfrOID"
            ' Keeps only brands with at least one item of this manufacturer in the selected
            ' category. This item subquery does not join seltavo.object, so items flagged deleted
            ' still qualify a brand.
            If mlngSelCatOID > 0 Then strSQL = strSQL & " and B.objid in (select distinct I.brandoid from seltavo.item I where I.MnfrOID =B.ManufacturerOID and I.CategoryOID =@CatOID) "
            strSQL = strSQL + " order by Brand "

            cmd = New SqlCommand(strSQL, cnn)
            cmd.Parameters.AddWithValue("@MnfrOID", mlngObjID)
            ' @CatOID is added under the same condition that adds its placeholder, so the
            ' parameters always match the SQL text.
            If mlngSelCatOID > 0 Then cmd.Parameters.AddWithValue("@CatOID", mlngSelCatOID)
            dr = cmd.ExecuteReader()
        Catch excpt3 As Exception
            mstrError = excpt3.Message
            AddToLog(mstrError)
            blnFound = False
            GoTo MyExit
        End Try

        Try
            ' A fresh table is built on each call, so rows from a previous load do not accumulate.
            If Not mdtBrands Is Nothing Then mdtBrands = Nothing
            mdtBrands = New DataTable
            mdtBrands.Load(dr)
            dr.Close()
            blnFound = True
        Catch excpt3 As Exception
            mstrError = excpt3.Message
            AddToLog(mstrError)
            blnFound = False
        End Try
MyExit:
        ' Reached on every path, so the connection is closed and disposed even when opening it
        ' failed.
        Try
            cnn.Close()
            cnn.Dispose()
            cnn = Nothing
        Catch excpt3 As Exception
            mstrError = excpt3.Message
            AddToLog(mstrError)
        End Try
        If blnFound Then
            minteLoadStatus = enumLoadStatus.inteFullyLoaded
            Return True
        Else
            minteLoadStatus = enumLoadStatus.intePartialLoad
            Return False
        End If
    End Function

End Class
