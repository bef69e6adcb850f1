Imports System.Drawing

''' <summary>
''' Categories and editing a category.
''' </summary>
Module CategoryTests
    ''' <summary>
    ''' Clears the messages first, so gcolMessages(0) is the first message this validation raised.
    ''' </summary>
    Private Sub CheckValidated(ByVal txt As TextBox, ByVal strText As String, ByVal strMessage As String)
        txt.Text = strText
        gcolMessages.Clear()
        Raise(txt, "Validated", EventArgs.Empty)
        Check(gcolMessages.Count > 0 AndAlso gcolMessages(0).Contains(strMessage), strMessage)
    End Sub

    Public Sub TestCategoriesListClassesAndItems()
        Dim frm As frmSLmain = NewMainForm()
        Check(Column(frm.dgCats, "Name") = "Beverages,Candy,Cigarettes,Snacks", "non-deleted categories by name")
        ' Row 2 is Cigarettes in the name order checked above, and only it is expected to be
        ' green.
        Check(frm.dgCats.Rows(2).DefaultCellStyle.BackColor = Color.Green AndAlso frm.dgCats.Rows(0).DefaultCellStyle.BackColor <> Color.Green, "only the MSA category green")
        CellClick(frm.dgCats, 0)
        Check(Column(frm.dgClasses, "Name") = "Soda 12oz Cans,Soda 2 Liter", "the category's non-deleted classes")
        CellClick(frm.dgClasses, 0)
        Check(frm.txtClsName.Text = "Soda 12oz Cans" AndAlso frm.txtU2UM.Text = "CS" AndAlso frm.txtU2QM.Text = "24" AndAlso frm.txtPSize.Text = "12", "class units and size")
        ' Val always reads a period as the decimal point, so "8.4" compares as a number whatever
        ' the culture.
        Check(Val(frm.txtNC.Text) = 8.4 AndAlso Val(frm.txtLP.Text) = 10.99 AndAlso CLng(frm.cboMnfr.SelectedValue) = 301, "class cost, price and manufacturer")
        Check(Column(frm.dgItems, "Name") = "Fizz Cola 12oz,Fizz Lemon 12oz", "the class's non-deleted items")
        ' A class that fails to load, then one that loads: the items group is enabled again.
        Query("delete from seltavo.Object where ObjID = 202")
        CellClick(frm.dgClasses, 1)
        CellClick(frm.dgClasses, 0)
        Check(frm.grpItems.Enabled AndAlso frm.grpItems.Text = "Items in Class: Soda 12oz Cans", "the items group enabled for the class that loads")
    End Sub

    Public Sub TestEditCategory()
        Dim frm As frmSLmain = NewMainForm()
        ' Index 1 is Candy, ID 102, in the by-name category order.
        frm.cboMnfrCat.SelectedIndex = 1
        Pump()
        Check(frm.lblCatID.Text = "Category ID: 102" AndAlso frm.txtCatNum.Text = "20" AndAlso frm.txtCatName.Text = "Candy", "the picked category's ID, number and name")
        Check(frm.dgMnfrs.Rows.Count = 1 AndAlso CStr(frm.dgMnfrs.Rows(0).Cells("Mnfr").Value) = "Sweetland Foods", "manufacturers of the category")
        frm.txtCatNum.Text = "25"
        frm.txtCatName.Text = "Sweets"
        Click(frm.btnCatSave)
        Dim objCat As New clsSLCategory
        ' A separate clsSLCategory loaded from the database shows that the save reached storage.
        ' No messages means no error was shown.
        Check(objCat.Load(102) AndAlso objCat.lngNum = 25 AndAlso objCat.strName = "Sweets" AndAlso gcolMessages.Count = 0, "the new number and name saved")
        CheckValidated(frm.txtCatName, New String("x"c, 36), "Category Name: Invalid length, needs to be 35 or less.")
        CheckValidated(frm.txtCatNum, "0", "Category Number: Invalid digits, needs to be > 0.")
        ' 1234567 has seven digits, one more than the six allowed.
        CheckValidated(frm.txtCatNum, "1234567", "Category Number: Invalid length, needs to be 6 or less.")
    End Sub
End Module
