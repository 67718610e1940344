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
    ''' Sets the fields that Load reads, then shows the form.
    ''' </summary>
    Public Shared Sub StartEdit(ByVal doc As Document, ByVal blkID As ObjectId, ByVal atts As SortedDictionary(Of String, TORTERIOAtt))
        Dim frm As New F_AttEdit
        frm.acaddoc = doc
        frm.blkID = blkID
        frm.atts = atts
        frm.Show()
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
        If lst_AttVals.SelectedItem Is Nothing Then Exit Sub
        ' Only the bound entry in atts changes; Speichern writes it to the drawing.
        dgv_Atts.CurrentRow.Cells("col_AttValue").Value = lst_AttVals.SelectedItem
    End Sub
    Private Sub lst_AttVals_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lst_AttVals.SelectedIndexChanged

    End Sub
    ''' <summary>
    ''' Writes each attribute's value to that tag of the block reference blkID, then closes. On an
    ''' error nothing is written, the error is shown and the form stays open.
    ''' </summary>
    Private Sub cmd_Save_Click(sender As Object, e As EventArgs) Handles cmd_Save.Click
        Dim trans As Transaction = Nothing
        Dim DocLock As DocumentLock = Nothing

        Try
            DocLock = acaddoc.LockDocument
            trans = acaddoc.TransactionManager.StartTransaction()
            Dim blkref As BlockReference = CType(trans.GetObject(blkID, OpenMode.ForWrite), BlockReference)
            For Each att As TORTERIOAtt In atts.Values
                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(trans, blkref.AttributeCollection, att.AttTag, att.AttVal, False, False)
            Next
            trans.Commit()
            trans.Dispose()
            DocLock.Dispose()
            Close()
        Catch ex As Exception
            If trans IsNot Nothing Then trans.Dispose()
            If DocLock IsNot Nothing Then DocLock.Dispose()
            Dim MsgID As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Schreiben der Attributwerte", "DrasaRex.F_AttEdit.cmd_Save_Click", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(MsgID, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
        End Try
    End Sub
End Class
