' Sets up a modal search dialog: the criteria type, operator and text are shown in the filter
' combo, radio buttons and text box, and the grid is bound to the similar items mobjBrand loads
' for the criteria text.
Imports System.Data.SqlClient

Public Class frmSLSimilarItems

    ''' <summary>
    ''' Must be assigned before LoadSearchScreen runs, since that method reads its LoadSimItems
    ''' result and dtSimItems table.
    ''' </summary>
    Public mobjBrand As clsSLBrand

    Public Sub LoadSearchScreen(pstrCriteriaType As String, pstrCriteriaOp As String, pstrCriteria As String)

        Try

            Select Case pstrCriteriaType
                Case "Brand"
                    cboFilter.Items.Add("Brand")
                Case Else
                    cboFilter.Items.Add(pstrCriteriaType)
            End Select

            cboFilter.SelectedIndex = 0

            Select Case pstrCriteriaOp
                Case "Like"
                    rdoLike.Select()
                Case Else
                    rdoEqual.Select()
            End Select
            txtCriteria.Text = pstrCriteria

            If mobjBrand.LoadSimItems(pstrCriteria) Then
                dgItems.DataSource = mobjBrand.dtSimItems
            Else
                dgItems.DataSource = New DataTable
            End If

            Me.ShowDialog()

        Catch ex As Exception

        End Try
    End Sub

End Class
