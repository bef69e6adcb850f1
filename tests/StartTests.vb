''' <summary>
''' Job 1 (start) and job 2 (settings).
''' </summary>
Module StartTests
    Public Sub TestStartOpensAllTabsAndLoadsCategories()
        Dim frm As frmSLmain = NewMainForm()
        Check(String.Join(",", frm.TabControl1.TabPages.Cast(Of TabPage).Select(Function(t) t.Text)) = "Manufacturers,Categories,Snapshot,Import QOH,Log", "the five tabs")
        Check(frm.dgCats.Rows.Count > 0, "categories listed after Load")
    End Sub
End Module
