Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Public Class F_AttEdit
    Public acaddoc As Document
    Public blkID As ObjectId
    Public atts As SortedDictionary(Of String, TORTERIOAtt)
    Private Sub F_AttEdit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The array holds the same TORTERIOAtt objects, so edits in the Wert column set AttVal on
        ' the entries in atts.
        dgv_Atts.DataSource = (From att As TORTERIOAtt In atts.Values Select att).ToArray
    End Sub
    ''' <summary>
    ''' Only sets the fields that Load reads; atts must be set before the form loads.
    ''' </summary>
    Public Shared Sub StartEdit(ByVal doc As Document, ByVal blkID As ObjectId, ByVal atts As SortedDictionary(Of String, TORTERIOAtt))
        Dim frm As New F_AttEdit
        frm.acaddoc = doc
        frm.blkID = blkID
        frm.atts = atts
    End Sub
    ''' <summary>
    ''' fills the lst_Attvals with the Values of the single attribute
    ''' </summary>
    Private Sub dgv_Atts_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgv_Atts.CellClick
        lst_AttVals.Items.Clear()
        ' Header clicks give row -1; clearing first leaves the list empty for them.
        If e.RowIndex < 0 Then Exit Sub
        lst_AttVals.Items.AddRange(CType(dgv_Atts.Rows(e.RowIndex).DataBoundItem, TORTERIOAtt).AttVals.ToArray)

    End Sub
    Private Sub dgv_Atts_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgv_Atts.CellContentClick

    End Sub
    ''' <summary>
    ''' let the user edit the Value
    ''' </summary>
    Private Sub lst_AttVals_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lst_AttVals.MouseDoubleClick

    End Sub
    Private Sub lst_AttVals_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lst_AttVals.SelectedIndexChanged

    End Sub
End Class
