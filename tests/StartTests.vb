''' <summary>
''' Start and settings.
''' </summary>
Module StartTests
    Public Sub TestStartOpensAllTabsAndLoadsCategories()
        Dim frm As frmSLmain = NewMainForm()
        ' Tab texts and their order must match exactly.
        Check(String.Join(",", frm.TabControl1.TabPages.Cast(Of TabPage).Select(Function(t) t.Text)) = "Manufacturers,Categories,Snapshot,Import QOH,Log", "the five tabs")
        Check(frm.dgCats.Rows.Count > 0, "categories listed after Load")
    End Sub

    Public Sub TestSettingsSaveWritesEncodedValuesThatReload()
        Dim frm As frmSLmain = NewMainForm()
        Check(frm.txtDBServerName.Text = gstrServer AndAlso frm.txtDatabaseName.Text = gstrDatabase, "the boxes show the registry's settings")
        frm.txtDBServerName.Text = "127.0.0.1,1"
        frm.txtDatabaseName.Text = "Saved"
        Click(frm.btnSave)
        Dim objSettings As New clsSLSettings
        ' A fresh settings object reads back what Save wrote, rather than what the form still
        ' holds.
        objSettings.LoadGlobalRegistrySettings()
        Check(objSettings.strDBServerName = "127.0.0.1,1" AndAlso objSettings.strDatabaseName = "Saved" AndAlso Not objSettings.blnTrustedCnn, "the saved settings read back")
        ' No value is stored under the plain name DatabaseName, so value names are written
        ' encoded.
        Check(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\SELTAVO\SUPPLYLOGIC\", "DatabaseName", Nothing) Is Nothing, "names stored encoded")
        ' DeleteSubKeyTree throws if the key is missing, so this also confirms Save created it.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\SELTAVO\SUPPLYLOGIC")
        objSettings = New clsSLSettings
        ' With nothing stored, the load still returns True and the database name falls back to
        ' "Carolina".
        Check(objSettings.LoadGlobalRegistrySettings() AndAlso objSettings.strDatabaseName = "Carolina", "a value not stored yet reads as its default")
    End Sub
End Module
