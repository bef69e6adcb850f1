' Holds application settings: the logging threshold and its in-memory log text, import and report
' paths built from the install folder, and connection, license and timer values kept in the
' registry. LoadGlobalRegistrySettings reads each key through LoadRegistryValueWithEncryption,
' falls back to a fixed default when that call returns False, and mirrors the trusted-connection
' flag into gblnCnnTrusted; SaveGlobalRegistrySettings writes the same keys back. The field
' initialisers supply values until a load runs. Errors are caught and stored in strError behind a
' Boolean result rather than thrown.
Option Explicit On

Public Class clsSLSettings

    Private mstrError As String = ""
    Private mstrMessage As String = ""
    Private mblnCancel As Boolean = False
    ''' <summary>
    ''' The declaration order gives 0, 1 and 2, used both as indexes into mstrLogLevel and as
    ''' thresholds in WriteToLogFile.
    ''' </summary>
    Private Enum enumLogLevel
        inteAll
        inteWarningsOnly
        inteErrorsOnly
        inteCount
    End Enum
    ''' <summary>
    ''' The captions must stay in the enum's order; Split yields three entries, indexed 0 to 2.
    ''' </summary>
    Private mstrLogLevels As String = "Show All Messages,Show Warnings and Errors Only,Show Errors Only"
    Private mstrLogLevel() As String = mstrLogLevels.Split(",")
    ''' <summary>
    ''' Defaults to 2, so only messages of level 2 or higher are kept until the level is changed.
    ''' </summary>
    Private mintSelectedLevel As Integer = enumLogLevel.inteErrorsOnly

    Public Sub New()

    End Sub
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
    Public Property blnCancel() As Boolean
        Get
            Return mblnCancel
        End Get
        Set(ByVal Value As Boolean)
            mblnCancel = Value
        End Set
    End Property
    Public Property intSelectedLevel() As Integer
        Get
            Return mintSelectedLevel
        End Get
        Set(ByVal Value As Integer)
            mintSelectedLevel = Value
        End Set
    End Property
    ''' <summary>
    ''' Adds the three captions (indexes 0 to inteErrorsOnly) and then selects the current level; a
    ''' level outside 0..2 makes SelectedIndex throw, which is caught into mstrError after the items
    ''' are already in the list.
    ''' </summary>
    Public Sub LoadErrorLevelCBO(ByRef pcbo As ComboBox)
        Dim i As Integer
        Try
            pcbo.Items.Clear()
            For i = 0 To enumLogLevel.inteErrorsOnly
                pcbo.Items.Add(mstrLogLevel(i))
            Next
            pcbo.SelectedIndex = mintSelectedLevel
        Catch excpt As Exception
            mstrError = excpt.Message
        End Try

    End Sub
    Private mstrLogFile As String = ""
    Public ReadOnly Property strLogFile() As String
        Get
            Return mstrLogFile
        End Get
    End Property
    Public Function ClearLogFile() As Boolean
        Try
            mstrLogFile = ""
            Return True
        Catch excpt As Exception
            mstrError = excpt.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Appends to text held in memory, when pintLevel is at or above the selected level; no file is
    ''' written here.
    ''' </summary>
    Public Function WriteToLogFile(ByVal pintLevel As Integer, ByVal pstrText As String) As Boolean
        Try
            ' Example: with the selected level at 1, a level 0 message is dropped, while a level 1
            ' or 2 message is appended with a newline.
            If pintLevel >= mintSelectedLevel Then mstrLogFile = mstrLogFile & pstrText & vbNewLine
            Return True
        Catch excpt As Exception
            mstrError = excpt.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Defaults to the folder the application domain loaded from; the import and report paths are
    ''' rebuilt from it on every read, so changing strInstallPath moves both.
    ''' </summary>
    Private mstrInstallPath As String = System.AppDomain.CurrentDomain.BaseDirectory
    Public Property strInstallPath() As String
        Get
            Return mstrInstallPath
        End Get
        Set(ByVal Value As String)
            mstrInstallPath = Value
        End Set
    End Property
    Public ReadOnly Property strImportPath() As String
        Get
            strImportPath = mstrInstallPath & "\Import"
        End Get
    End Property
    Private mstrImportFile As String = "ImportData.xls"
    Public Property strImportFile() As String
        Get
            Return mstrImportFile
        End Get
        Set(ByVal Value As String)
            mstrImportFile = Value
        End Set
    End Property
    Public ReadOnly Property strImportPathFile() As String
        Get
            ' Example: install path P with the default file gives P\Import\ImportData.xls.
            strImportPathFile = strImportPath & "\" & strImportFile
        End Get
    End Property
    Public ReadOnly Property strReportsPath() As String
        Get
            strReportsPath = mstrInstallPath & "\Reports"
        End Get
    End Property
    Private mstrReportsFile As String = "Report.xls"
    Public Property strReportsFile() As String
        Get
            Return mstrReportsFile
        End Get
        Set(ByVal Value As String)
            mstrReportsFile = Value
        End Set
    End Property
    Public ReadOnly Property strReportsPathFile() As String
        Get
            strReportsPathFile = strReportsPath & "\" & strReportsFile
        End Get
    End Property
    ''' <summary>
    ''' The version text is captured once, when the settings object is constructed.
    ''' </summary>
    Private mstrAppVersion As String = "Version: " & Application.ProductVersion
    ReadOnly Property strAppVersion() As String
        Get
            strAppVersion = mstrAppVersion
        End Get
    End Property
    Private mblnAdminMode As Boolean = False
    Public Property blnAdminMode() As Boolean
        Get
            Return mblnAdminMode
        End Get
        Set(ByVal Value As Boolean)
            mblnAdminMode = Value
        End Set
    End Property

    Private mblnTrustedCNN As Boolean = True
    Public Property blnTrustedCnn() As Boolean
        Get
            Return mblnTrustedCNN
        End Get
        Set(ByVal Value As Boolean)
            mblnTrustedCNN = Value
            ' The global flag is updated here as well, so other code that reads gblnCnnTrusted
            ' sees the change without a reload.
            gblnCnnTrusted = Value
        End Set
    End Property
    Public Property strLicenseKey() As String
        Get
            Return mstrLicenseKey
        End Get
        Set(ByVal Value As String)
            mstrLicenseKey = Value
        End Set
    End Property
    Public Property strLockManagerName() As String
        Get
            Return mstrLockManagerName
        End Get
        Set(ByVal Value As String)
            mstrLockManagerName = Value
        End Set
    End Property
    Public Property strDBServerName() As String
        Get
            Return mstrDBServerName
        End Get
        Set(ByVal Value As String)
            mstrDBServerName = Value
        End Set
    End Property
    Public Property strDatabaseName() As String
        Get
            Return mstrDatabaseName
        End Get
        Set(ByVal Value As String)
            mstrDatabaseName = Value
        End Set
    End Property
    Public Property intTMInventoryPostSeconds() As Integer
        Get
            Return mintTMInventoryPostSeconds
        End Get
        Set(ByVal Value As Integer)
            mintTMInventoryPostSeconds = Value
        End Set
    End Property
    Public Property intTMDailyPostMinutes() As Integer
        Get
            Return mintTMDailyPostMinutes
        End Get
        Set(ByVal Value As Integer)
            mintTMDailyPostMinutes = Value
        End Set
    End Property
    ''' <summary>
    ''' For each key, if the helper returns True, the text in stgTemp replaces the field (trimmed
    ''' for strings, converted for numbers and the flag); otherwise a fixed default is used, which
    ''' may differ from the field's initialiser, as with 14 against 13 seconds.
    ''' </summary>
    Public Function LoadGlobalRegistrySettings() As Boolean
        Try
            Dim stgTemp As String = ""
            If LoadRegistryValueWithEncryption("LockManagerName", stgTemp, mstrLockManagerName, mstrError) Then
                mstrLockManagerName = stgTemp.Trim
            Else
                mstrLockManagerName = "[ServerName]"
            End If
            ' stgTemp is reset before each key so text from the previous key cannot carry into the
            ' next.
            stgTemp = ""
            If LoadRegistryValueWithEncryption("LicenseKey", stgTemp, mstrLicenseKey, mstrError) Then
                mstrLicenseKey = stgTemp.Trim
            Else
                mstrLicenseKey = "99999-99999-99999"
            End If
            stgTemp = ""
            If LoadRegistryValueWithEncryption("DBServerName", stgTemp, mstrDBServerName, mstrError) Then
                mstrDBServerName = stgTemp.Trim
            Else
                mstrDBServerName = "[ServerName]\SQLExpress"
            End If
            stgTemp = ""
            If LoadRegistryValueWithEncryption("DatabaseName", stgTemp, mstrDatabaseName, mstrError) Then
                mstrDatabaseName = stgTemp.Trim
            Else
                mstrDatabaseName = "[DatabaseName]"
            End If

            stgTemp = ""
            If LoadRegistryValueWithEncryption("TMInventoryPostSeconds", stgTemp, mintTMInventoryPostSeconds, mstrError) Then
                ' Val takes the leading numeric part: "20" gives 20, and text with no leading
                ' digits gives 0.
                mintTMInventoryPostSeconds = Val(stgTemp)
            Else
                mintTMInventoryPostSeconds = 14
            End If
            stgTemp = ""
            If LoadRegistryValueWithEncryption("TMDailyPostMinutes", stgTemp, mintTMDailyPostMinutes, mstrError) Then
                mintTMDailyPostMinutes = Val(stgTemp)
            Else
                mintTMDailyPostMinutes = 34
            End If

            stgTemp = ""
            If LoadRegistryValueWithEncryption("TrustedCnn", stgTemp, mblnTrustedCNN, mstrError) Then
                ' Implicit String-to-Boolean conversion: "True" or "False" convert, while other
                ' text throws, landing in the outer handler, which returns False before
                ' gblnCnnTrusted is assigned.
                mblnTrustedCNN = stgTemp
            Else
                mblnTrustedCNN = True
            End If
            ' The global flag is synchronised whether the registry value or the default was used.
            gblnCnnTrusted = mblnTrustedCNN

            Return True
        Catch excpt As Exception
            mstrError = excpt.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' The helper's results are not checked, so this returns True unless a call throws; TrustedCnn
    ''' is written from gblnCnnTrusted, which the blnTrustedCnn setter and the load keep equal to
    ''' the field.
    ''' </summary>
    Public Function SaveGlobalRegistrySettings() As Boolean
        Try
            SetRegistryValueWithEncryption("LockManagerName", mstrLockManagerName, mstrError)
            SetRegistryValueWithEncryption("LicenseKey", mstrLicenseKey, mstrError)
            SetRegistryValueWithEncryption("DBServerName", mstrDBServerName, mstrError)
            SetRegistryValueWithEncryption("DatabaseName", mstrDatabaseName, mstrError)
            SetRegistryValueWithEncryption("TMInventoryPostSeconds", mintTMInventoryPostSeconds, mstrError)
            SetRegistryValueWithEncryption("TMDailyPostMinutes", mintTMDailyPostMinutes, mstrError)
            SetRegistryValueWithEncryption("TrustedCnn", gblnCnnTrusted, mstrError)
            Return True
        Catch excpt As Exception
            mstrError = excpt.Message
            Return False
        End Try
    End Function

    Private gstrHKEY As Object = "HKEY_CURRENT_USER\SOFTWARE\SELTAVO\SUPPLYLOGIC\"

    ''' <summary>
    ''' These initial values apply until LoadGlobalRegistrySettings runs, and they differ from that
    ''' method's fallback defaults.
    ''' </summary>
    Private mstrLockManagerName As String = "WIN10"
    Private mstrDBServerName As String = "WIN10\SL16"
    Private mstrLicenseKey As String = "99999-99999-99999"
    Private mstrDatabaseName As String = "Carolina"

    Private mintTMInventoryPostSeconds As Integer = 13
    Private mintTMDailyPostMinutes As Integer = 33

    ''' <summary>
    ''' Only sets the status message and returns True; no settings are read here.
    ''' </summary>
    Public Function LoadSettings() As Boolean
        ' used for config file valuse as opposed to registry

        Try

            mstrMessage = ""
            mstrMessage = "Settings loaded."

            Return True

        Catch excpt As Exception
            mstrError = excpt.Message()
            Return False
        End Try

    End Function

End Class
