Imports System.Data.SqlClient
Imports System.IO

'   for FTP
Imports System.Net

''' <summary>
''' Module for defining SELTAVO Standard System Variables
''' </summary>
Module modSLGlobal

    ''' <summary>
    ''' SELTAVO Defined Class IDs
    ''' </summary>
    ''' <remarks> Used for determining the classID property of the object that is in charge.</remarks>
#Region "Enumeration of SELTAVO Base ClassIDs"
    ''' <summary>
    ''' Each member has an explicit number, so adding or reordering members never shifts existing
    ''' IDs. Numbers 95 to 99 are unassigned. inteSELTAVOLastClass sits one above the highest real
    ''' ID, so a new class needs a number below it, or the placeholder must move up.
    ''' </summary>
    Public Enum enumSELTAVOClassID
        inteSELTAVONoClass = 0
        inteSELTAVOObjectClass = 1
        inteSELTAVOItemClass = 2
        inteSELTAVOCategoryClass = 3
        inteSELTAVOClassClass = 4
        inteSELTAVOManufacturerClass = 5
        inteSELTAVOTaxClassClass = 6
        inteSELTAVOTaxTypeClass = 7
        inteSELTAVOStateClass = 8
        inteSELTAVOPaymentTermClass = 9
        inteSELTAVOScanCodeClass = 10
        inteSELTAVOTaxJurisdictionClass = 11
        inteSELTAVOTaxAuthorityClass = 12
        inteSELTAVOTaxStampClass = 13
        inteSELTAVOSalesTaxClass = 14
        inteSELTAVOCustomerClass = 15
        inteSELTAVOSalesRepClass = 16
        inteSELTAVOSellingContractClass = 17
        inteSELTAVOSellingAllowanceClass = 18
        inteSELTAVOPricingGroupClass = 19
        inteSELTAVOTaxRateClass = 20
        inteSELTAVOTaxCollectedClass = 21
        inteSELTAVOSalesOrderClass = 22
        inteSELTAVOSalesOrderDetailClass = 23
        inteSELTAVOSalesOrderDetailTaxClass = 24
        inteSELTAVOInvTranReasonClass = 25
        inteSELTAVODailyMovementItemClass = 26
        inteSELTAVOInvItemClass = 27
        inteSELTAVOInvTranItemClass = 28
        inteSELTAVOContactClass = 29
        inteSELTAVOMenuFunctionClass = 30
        inteSELTAVOMenuOptionClass = 31
        inteSELTAVOSystemUserClass = 32
        inteSELTAVOTaxJurisdictionTypeClass = 33
        inteSELTAVOVendorClass = 34
        inteCDRUDAClass = 35
        inteCDRUDAObjectValueClass = 36
        inteCDRUDAValueClass = 37
        inteSELTAVOInvValueItemClass = 38
        inteSELTAVOInvBatchClass = 39
        inteSELTAVOInvBatchDetailClass = 40
        inteSELTAVOCompanyClass = 41
        inteSELTAVOCreditReasonClass = 42
        inteSELTAVODeliveryRouteClass = 43
        inteSELTAVODeliveryRouteStopClass = 44
        inteSELTAVOWeeklySalesClass = 45
        inteSELTAVOWeeklyCustomerSalesClass = 46
        inteSELTAVOWeeklyCategorySalesClass = 47
        inteSELTAVOWeeklyClassSalesClass = 48
        inteSELTAVOWeeklyItemSalesClass = 49
        inteSELTAVOWeeklySalesRepSalesClass = 50
        inteSELTAVOMonthlySalesClass = 51
        inteSELTAVOMonthlyCategorySalesClass = 52
        inteSELTAVOMonthlyClassSalesClass = 53
        inteSELTAVOMonthlyCustomerSalesClass = 54
        inteSELTAVOMonthlyItemSalesClass = 55
        inteSELTAVOMonthlySalesRepSalesClass = 56
        inteSELTAVOBrandClass = 57
        inteSELTAVOComboItemComponentClass = 58
        inteSELTAVOShiftClass = 59
        inteSELTAVOSystemOptionsClass = 60
        inteSELTAVOItemInventoryTransClass = 61
        inteSELTAVOReportClass = 62
        inteSELTAVOManufacturerReportingClass = 63
        inteSELTAVOWeeklyMnfrSalesClass = 64
        inteSELTAVOWeeklyBrandSalesClass = 65
        inteSELTAVOItemInventoryClass = 66
        inteSELTAVOArAdjustmentReasonClass = 67
        inteSELTAVOCustomerARClass = 68
        inteSELTAVOItemInventoryLocationClass = 69
        inteSELTAVOItemCostingClass = 70
        inteCDRRWReportClass = 71
        inteCDRRWSectionClass = 72
        inteCDRRWSectionGroupingClass = 73
        inteCDRRWSectionSelectionClass = 74
        inteCDRRWSectionOrderingClass = 75
        inteCDRRWSectionSummaryClass = 76
        inteCDRRWUserPromptClass = 77
        inteSELTAVOSystemNotificationClass = 78
        inteSELTAVOVendorPaymentTermClass = 79
        inteCDRPOAdjustmentReasonClass = 80
        inteSELTAVOBuyingAllowanceClass = 81
        inteCDRSLDatabaseClass = 82
        inteSELTAVOPurchaseOrderClass = 83
        inteSELTAVOMonthlyMnfrSalesClass = 84
        inteSELTAVOMonthlyBrandSalesClass = 85
        inteCDRARTransaction = 86
        inteCDRARTransAppliedTo = 87
        inteSELTAVOItemInventoryOnHand = 88
        inteSELTAVOItemInventorySold = 89
        inteSELTAVOItemInventoryPurchased = 90
        inteCDRPOSPayments = 91
        inteSELTAVOUpdateCustomerInfo = 92
        inteCDRSLDatabase = 93
        inteSELTAVOReportFormatClass = 94

        inteSELTAVOUnitSurchargeClass = 100
        inteSELTAVOCustomerItemPricingClass = 101
        inteSELTAVOTaxStampDenomClass = 102
        inteCDRPOExpenseClass = 103
        inteCDRSOExpenseClass = 104

        inteSELTAVOLastClass = 105              'Place Holder for the last
    End Enum
#End Region

    ''' <summary>
    ''' Log levels passed to WriteToLogFile.
    ''' </summary>
    Public Enum enumLogItem
        inteError = 2
    End Enum

    ''' <summary>
    ''' One connection and one command are shared by every caller through cnn() and cmd(). Nothing
    ''' in this module closes or disposes them.
    ''' </summary>
    Private gcnn As SqlConnection
    Private gcmd As SqlCommand

    ''' <summary>
    ''' This reads objSettings during module initialization, so the settings object is created and
    ''' loaded the first time any member of this module is touched.
    ''' </summary>
    Public gstrPathFile As String = objSettings.strImportPathFile

    ''' <summary>
    ''' These sentinel values stand in for database nulls in typed fields. Compare against them
    ''' rather than Nothing.
    ''' </summary>
    Public lngcSELTAVONull As Long = -999999                'Small number to represent <<Null>> long integer
    Public intcSELTAVONull As Integer = -999                'Small number to represent <<Null>> integer
    Public curcSELTAVONull As Double = -999.99              'Small number to represent <<Null>> currency
    Public datecSELTAVONull As Date = #1/1/1900#            'Small date to represent <<Null>> datetime
    Public strcSELTAVONull As String = "::NULL::"           'SmallString to represent <<Null>> string
    Public intcSELTAVOTrue As Short = 1                     'Number to represent True value
    Public intcSELTAVOFalse As Short = 0                    'Number to represent False value
    ''' <summary>
    ''' gstrAdminCnn and gstrCnn set this to False whenever gstrDBUser is non-blank, and they never
    ''' set it back to True.
    ''' </summary>
    Public gblnCnnTrusted As Boolean = True             'Perform db logon as User if false
    Public gstrDBUser As String = ""
    Public gstrDBPass As String = ""
    Public gstrError As String = ""

    Public gclsSLSettings As clsSLSettings
    Public gdateExpiration As Date = CDate("5/31/2050")             'Hard Coded Expiry Date for the Software
    ''' <summary>
    ''' This is a different sentinel from datecSELTAVONull, so a date set with one does not match a
    ''' test against the other.
    ''' </summary>
    Public gdateNull As Date = CDate("1/1/2000")                    'Hard Coded Value of a <NULL> date for this 
    ''' <summary>
    ''' This differs from strcSELTAVONull in the same way.
    ''' </summary>
    Public gstrnull As String = "__NULL__"                             'String placeholder for a <null> value
    Public gstrAdminUsername As String = ""                         'Password for Admin Maintenance and function
    Public gstrAdminPassword As String = ""
    Public gblnAdminLoggedIn As Boolean = False

    ''' <summary>
    ''' Ensures pstrPath exists, creating it if needed. The file check has no effect, so the result
    ''' depends only on the folder: True if it exists or could be created, False with pstrError set
    ''' if creation throws. pstrError is left unchanged on success.
    ''' </summary>
    Public Function PerformPathFileValidation(ByVal pstrPath As String, ByVal pstrPathFile As String, ByRef pstrError As String) As Boolean

        Try
            '   if path does not exist, create it
            If System.IO.Directory.Exists(pstrPath) Then
                '   no action required
            Else
                System.IO.Directory.CreateDirectory(pstrPath)
            End If

            If System.IO.File.Exists(pstrPathFile) Then
                '   no action required
            Else
            End If

            Return True

        Catch ex As Exception
            pstrError = "PerformPathFileValidation: " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Represents the <c>Connection String</c> (conn) component for setting up 
    ''' connection Objects.
    ''' </summary>
    Public ReadOnly Property gstrMasterCnn() As String
        Get
            ' This is always a SQL login to the master database, as the user in gstrDBUser,
            ' regardless of gblnCnnTrusted.
            gstrMasterCnn = "Data Source=" & gclsSLSettings.strDBServerName & _
                            ";Database=Master;User ID=" & gstrDBUser & "; password=" & gstrDBPass & ";"
        End Get
    End Property
    ''' <summary>
    ''' Represents the <c>Connection String</c> (conn) component for setting up 
    ''' connection Objects.
    ''' </summary>
    Public ReadOnly Property gstrAdminCnn() As String
        Get
            ' Reading this property has a side effect: a non-blank gstrDBUser switches the shared
            ' flag off for every later connection string.
            If gstrDBUser.Trim <> "" Then gblnCnnTrusted = False
            If gblnCnnTrusted Then
                gstrAdminCnn = gstrCnnTrusted
            Else
                ' The user in gstrDBUser logs on; with none set, the built-in login does.
                gstrAdminCnn = "Data Source=" & gclsSLSettings.strDBServerName & _
                               ";Database=" & gclsSLSettings.strDatabaseName & _
                               ";User ID=" & If(gstrDBUser.Trim <> "", gstrDBUser & "; password=" & gstrDBPass, "sa; password=YOUR_SA_PASSWORD") & ";"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Represents the <c>Connection String</c> (conn) component for setting up 
    ''' connection Objects.
    ''' </summary>
    ''' <remarks>Always uses Integrated Security to connect to the database. 
    ''' </remarks>
    Public ReadOnly Property gstrCnnTrusted() As String
        Get
            ' This uses Windows authentication. The server and database names must be loaded in
            ' the settings before first use.
            gstrCnnTrusted = "Data Source=" & gclsSLSettings.strDBServerName & _
                             ";Database=" & gclsSLSettings.strDatabaseName & _
                             ";Trusted_Connection=True;"
        End Get
    End Property
    ''' <summary>
    ''' Represents the <c>Connection String</c> (conn) component for setting up 
    ''' connection Objects.
    ''' </summary>
    Public ReadOnly Property gstrCnn() As String
        Get
            ' This has the same side effect on gblnCnnTrusted as gstrAdminCnn.
            If gstrDBUser.Trim <> "" Then gblnCnnTrusted = False
            If gblnCnnTrusted Then
                gstrCnn = gstrCnnTrusted
            Else
                gstrCnn = "Data Source=" & gclsSLSettings.strDBServerName & _
                          ";Database=" & gclsSLSettings.strDatabaseName & _
                          ";User ID=" & If(gstrDBUser.Trim <> "", gstrDBUser & "; password=" & gstrDBPass, "seltavo; password=YOUR_PASSWORD") & ";"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Manages the opening and closing of the Global Connection to the specific database
    ''' </summary>
    ''' <remarks>
    ''' Useful for connecting to the sqlclient class of the specific server used by this
    ''' application.  If the cnl fails to open or other error is encounterd, the method
    ''' returns an instance of a Connection object (unopened).
    ''' </remarks>
    Public Function cnn() As SqlConnection
        ' Any failure, including a failed Open, returns a new unopened connection instead of
        ' throwing, so callers must check State before use. On success the same shared instance is
        ' returned every time.
        Try
            If gcnn Is Nothing Then gcnn = New SqlConnection
            If gcnn.State <> ConnectionState.Open Then
                gcnn.ConnectionString = gstrCnn
                gcnn.Open()
            End If
            Return gcnn
        Catch ex As Exception
            Return New SqlConnection
        End Try

    End Function
    ''' <summary>
    ''' Global Declaration of command Object.
    ''' </summary>
    Public Property cmd() As SqlCommand
        Get
            ' The command is created on first read. Assigning Nothing makes the next read create a
            ' fresh command.
            If gcmd Is Nothing Then gcmd = New SqlCommand
            cmd = gcmd
        End Get
        Set(value As System.Data.SqlClient.SqlCommand)
            gcmd = value
        End Set
    End Property
    ''' <summary>
    ''' Converts a six or seven character date string to a Date. Six characters are read as year,
    ''' month, day, so "240315" becomes "03/15/24". Seven characters skip the first one, so
    ''' "1240315" also becomes "03/15/24". Characters past the seventh are ignored.
    ''' </summary>
    Public Function FormatDACDateToDate(ByVal pstrDate As String) As Date

        'mmddyy|ccyymmdd
        Dim datDefault As Date = gdateNull
        Dim strDate As String = ""

        Try

            ' Shorter input, including empty text, gives gdateNull. Nothing throws here and also
            ' ends in gdateNull through the catch.
            If pstrDate.Length < 6 Then
                Return gdateNull
            End If

            If pstrDate.Length < 7 Then

                strDate = Mid(pstrDate, 3, 2)
                strDate &= "/" & Mid(pstrDate, 5, 2)
                '   low century, due to unpredictability of value of MPDATE data type
                strDate &= "/" & Mid(pstrDate, 1, 2)

                ' CDate applies the current culture's date order and two-digit year rules, so the
                ' same text can parse differently on another machine.
                datDefault = CDate(strDate)

                Return datDefault

            Else    '   high century

                strDate = Mid(pstrDate, 4, 2)
                strDate &= "/" & Mid(pstrDate, 6, 2)
                '   high century, due to unpredictability of value of MPDATE data type
                strDate &= "/" & Mid(pstrDate, 2, 2)

                datDefault = CDate(strDate)

                Return datDefault

            End If

        Catch ex As Exception
            ' datDefault is still gdateNull here, because a failed CDate never assigns it.
            Return datDefault
        End Try

    End Function

    ''' <summary>
    ''' Creates and loads the settings only when none exist yet. A failed load records the reason in
    ''' gstrError but still returns the object.
    ''' </summary>
    Public ReadOnly Property objSettings() As clsSLSettings
        Get
            If gclsSLSettings Is Nothing Then
                gclsSLSettings = New clsSLSettings
                If Not gclsSLSettings.LoadSettings Then
                    gstrError = gclsSLSettings.strError
                End If
            End If
            objSettings = gclsSLSettings
        End Get
    End Property

    ''' <summary>
    ''' These log helpers never throw. On an exception they append the message to the text built so
    ''' far and return it.
    ''' </summary>
    Private Function WriteFTPWebRequestToLogFile(ByVal pftp As System.Net.FtpWebRequest) As String

        Dim strLogFile As String = "FTP Method=System.Net.FTPWebRequest" & vbCrLf

        Try

            strLogFile &= "...Use Passive=" & pftp.UsePassive & vbCrLf
            strLogFile &= "...Use Binary=" & pftp.UseBinary & vbCrLf
            strLogFile &= "...Keep Alive=" & pftp.KeepAlive & vbCrLf
            strLogFile &= "...Enable SSL=" & pftp.EnableSsl & vbCrLf

            Return strLogFile

        Catch ex As Exception
            strLogFile &= ex.Message
            Return strLogFile
        End Try

    End Function
    Private Function WriteByteToLogFile(ByVal pByte() As Byte) As String

        Dim strLogFile As String = vbCrLf

        Try

            ' The Rank of a Byte() is always 1; only Length varies.
            strLogFile &= "...Rank=" & pByte.Rank & vbCrLf
            strLogFile &= "...Length=" & pByte.Length & vbCrLf

            Return strLogFile

        Catch ex As Exception
            strLogFile &= ex.Message
            Return strLogFile
        End Try

    End Function
    Private Function WriteStreamToLogFile(ByVal pstream As System.IO.Stream) As String

        Dim strLogFile As String = "Type:System.IO.Stream" & vbCrLf

        Try

            strLogFile &= "...CanRead=" & pstream.CanRead & vbCrLf
            strLogFile &= "...CanWrite=" & pstream.CanWrite & vbCrLf

            Return strLogFile

        Catch ex As Exception
            strLogFile &= ex.Message
            Return strLogFile
        End Try

    End Function

    Private Function WriteFileInfoToLogFile(ByVal pfi As System.IO.FileInfo) As String

        Dim strLogFile As String = ""

        Try

            strLogFile &= "Download File: " & vbTab & pfi.Name & vbCrLf
            strLogFile &= "      Created: " & vbTab & pfi.CreationTime & vbCrLf
            strLogFile &= "  Last Access: " & vbTab & pfi.LastAccessTime & vbCrLf
            strLogFile &= "   Last Write: " & vbTab & pfi.LastWriteTime & vbCrLf
            strLogFile &= "         Size: " & vbTab & pfi.Length & vbCrLf

            Return strLogFile

        Catch ex As Exception
            strLogFile &= ex.Message
            Return strLogFile
        End Try

    End Function

    ''' <summary>
    ''' Deletes matching files in pstrDirectory only; subfolders are not searched. The default "*"
    ''' deletes "*.gif", and "logo" matches "logo.gif". A value containing a dot, such as "*.txt",
    ''' is used as the whole pattern.
    ''' </summary>
    Public Function RecursiveDelete(ByVal pstrDirectory As String, Optional ByVal pstrBegins As String = "*") As Boolean

        RecursiveDelete = False

        Dim str1 As String
        Dim strFiles() As String
        Try

            If Not Directory.Exists(pstrDirectory) Then
                RecursiveDelete = False
                ' The catch below turns this into a False result with the message in gstrError.
                Throw New DirectoryNotFoundException(pstrDirectory & " cannot be found! Please retry your request")
            End If

            '   initialize strFiles array to begins with
            strFiles = Directory.GetFiles(pstrDirectory, pstrBegins & ".gif")

            '   check whether begins value was character (*) or filename (*.gif, etc)
            If pstrBegins.IndexOf(".") >= 0 Then
                '   filename was indicated by the begins value
                strFiles = Directory.GetFiles(pstrDirectory, pstrBegins)
            End If

            For Each str1 In strFiles
                ' A file that cannot be deleted is skipped silently, so a True result and the
                ' success message do not mean every file is gone.
                Try
                    File.Delete(str1)
                Catch ex1 As Exception
                End Try

            Next

            RecursiveDelete = True
            gstrError = "All files deleted successfully!"

        Catch ex As Exception
            RecursiveDelete = False
            gstrError = ex.Message
        End Try

    End Function

End Module
