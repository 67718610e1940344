Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Loads the attributes into a DataGrid for display and editing.
''' </summary>
Public Class UC_AttEdit

    Private Sub UC_AttEdit_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Initialisieren von F_AttEdit Formular, dem die Werte übermitteln werden
    ''' </summary>
    ''' <param name="doc">Document to work in.</param>
    ''' <param name="blkID">ObjectId of Blockreference to take the Attributes from.</param>
    ''' <param name="atts">Sorted Dictionary of the attributes.</param>
    Public Shared Sub StartEdit(doc As Document,
                             blkID As ObjectId,
                             atts As SortedDictionary(Of String, TORTERIOAtt))

        Dim f As New F_AttEdit With {
            .acaddoc = doc,
            .blkID = blkID,
            .atts = atts
        }
        f.Show()
    End Sub

    ''' <summary>
    ''' Nach Auswahl eines Attributes die möglichen Werte der Liste anzeigen.
    ''' </summary>
    Private Sub dgv_Atts_CellClick(sender As Object, e As DataGridViewCellEventArgs) _
        Handles dgv_Atts.CellClick

        lst_AttVals.Items.Clear()
        If e.RowIndex < 0 Then Return
        ' Row index -1 is the header row. The bound item is a TORTERIOAtt from the array set in
        ' DispAtts.
        lst_AttVals.Items.AddRange(CType(dgv_Atts.Rows(e.RowIndex).DataBoundItem, TORTERIOAtt).AttVals.ToArray)

    End Sub
    ''' <summary>
    ''' Beim Ändern der Auswahl, Selectionset neu abarbeiten.
    ''' </summary>
    ''' <param name="doc">Dokument der Auswahl.</param>
    ''' <param name="sel">neues Selectionset.</param>
    Public Sub SelectionChanged(doc As Document, sel As SelectionSet)

        ' writeAtts locks and writes to this document.
        CurDoc = doc 'aktualisieren des Dokumentes (kann sich ebenfalls geändert haben)
        If sel IsNot Nothing AndAlso sel.Count > 0 Then
            Dim trans As Transaction = Nothing

            Try
                'open transaction
                trans = doc.TransactionManager.StartTransaction()

                ' Rebuilt on every selection. Entities that are not block references are skipped,
                ' so a selection without blocks clears the grid.
                pSelectedBlks = New List(Of TORTERIOBlk)
                'Collect Objectdata
                For Each SelObjId As ObjectId In sel.GetObjectIds
                    ' GetObject opens through the top transaction started above.
                    Dim SelEnt As Entity = SelObjId.GetObject(OpenMode.ForRead)

                    If TypeOf SelEnt Is BlockReference Then

                        Dim Blk As New TORTERIOBlk(doc, trans, CType(SelEnt, BlockReference))
                        pSelectedBlks.Add(Blk)

                    End If

                Next

                'Dispose the transaction
                trans.Dispose()

            Catch ex As Exception
                ' DispAtts still runs with the blocks collected before the failure, and the error is shown.
                If trans IsNot Nothing Then trans.Dispose()
                Dim MsgID As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Lesen der ausgewählten Blöcke", "DrasaRex.UC_AttEdit.SelectionChanged", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(MsgID, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
            End Try

        Else
            dgv_Atts.DataSource = Nothing
            'Clear the lists of both Objects and the Selection Set
            lst_AttVals.Items.Clear()
            pSelectedBlks = Nothing

        End If

        DispAtts()

    End Sub

    Public Sub DocChanged(doc As Document)
        ' The ObjectIds belong to the previous document's database and must not be reused.
        pSelectedBlks = Nothing
        dgv_Atts.DataSource = Nothing
        lst_AttVals.Items.Clear()

    End Sub

    ''' <summary>
    ''' Disaplay all similar Attributes of all Selected Symbols
    ''' </summary>
    Private Sub DispAtts()

        ' Every tag found on any selected block gets a row, not only tags that all blocks share.
        If pSelectedBlks IsNot Nothing AndAlso pSelectedBlks.Count > 0 Then
            'first: Liste aller Attribute Tags auslesen
            Dim AttsOnlyTags As List(Of TORTERIOAtt) =
                (From blk As TORTERIOBlk In pSelectedBlks
                    From attr As TORTERIOAtt In blk.Atts.Values
                    Select attr.AttTag).Distinct() _
                    .Select(Function(ByVal attname As String) As TORTERIOAtt
                                Return New TORTERIOAtt(attname, "", "")
                            End Function) _
                    .ToList()

            'group by attribute TAG
            Dim Atts = From valpr In (From blk As TORTERIOBlk In pSelectedBlks
                                      From attr As TORTERIOAtt In blk.Atts.Values
                                      Select attname = attr.AttTag, attvalue = attr.AttVal, attvallist = attr.AttVals
                                      Distinct)
                       Group By attname = valpr.attname Into Group


            For Each attgrp In Atts

                For Each attr As TORTERIOAtt In AttsOnlyTags
                    If attr.AttTag = attgrp.attname Then
                        Dim SameVal As Boolean = True
                        ' The group holds distinct (tag, value, list) entries, so values match
                        ' only if all of them are equal. Example: two blocks with values "1" and
                        ' "2" give two entries, and the row shows the marker.
                        Dim Val As String = attgrp.Group(0).attvalue
                        For i As Integer = 0 To attgrp.Group.Count - 1
                            'Die Werte sind nur gleich wenn alle gleich sind
                            If attgrp.Group(i).attvalue <> Val Then
                                SameVal = False
                                Exit For
                            End If
                        Next
                        If SameVal Then
                            attr.AttVal = attgrp.Group(0).attvalue
                        Else
                            attr.AttVal = ValDifferentString
                        End If
                        ' The pick list comes from the first entry only, even when blocks carry
                        ' different lists.
                        attr.AttVals = attgrp.Group(0).attvallist
                    End If
                Next

            Next

            dgv_Atts.DataSource = AttsOnlyTags.ToArray

        Else
            dgv_Atts.DataSource = Nothing


        End If

    End Sub

    Private CurDoc As Document = Nothing
    Private pSelectedBlks As List(Of TORTERIOBlk)
    ''' <summary>
    ''' Shown in the value cell when the selected blocks disagree. Leaving it unedited writes
    ''' nothing, because CellEndEdit sees no change.
    ''' </summary>
    Private ValDifferentString As String = "''Variiert**"
    Private oldVal As String = Nothing

    Private Sub dgv_Atts_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles dgv_Atts.CellBeginEdit

        'Zwischenspeichern des Alten Wertes
        'Problem wenn verscheidene eingabe posisbilitäten mit einer Textbox. und Combobox gearbeitet wird

        oldVal = CType(dgv_Atts.Rows(e.RowIndex).Cells("col_AttValue").Value, String)

    End Sub

    Private Sub dgv_Atts_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgv_Atts.CellEndEdit

        'Schreiben des Wertes
        If oldVal <> dgv_Atts.Rows(e.RowIndex).Cells("col_AttValue").Value.ToString Then

            'Write changes in Points
            writeAtts(e.RowIndex)

        End If

        oldVal = Nothing

    End Sub

    Private Sub writeAtts(rowindex As Integer)
        Dim trans As Transaction = Nothing
        Dim DocLock As DocumentLock = Nothing

        Try
            Dim val As String = dgv_Atts.Rows(rowindex).Cells("col_AttValue").Value
            Dim Attrname As String = dgv_Atts.Rows(rowindex).Cells("col_AttTag").Value
            'LOCK DocumentSpace
            DocLock = CurDoc.LockDocument


            trans = CurDoc.TransactionManager.StartTransaction()
            For Each blk As TORTERIOBlk In pSelectedBlks
                'BlockReference upgrade to write
                Dim blkref As BlockReference = CType(blk.ObjectID.GetObject(OpenMode.ForWrite), BlockReference)
                Dim attcol As AttributeCollection = blkref.AttributeCollection
                Call TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(trans, attcol, Attrname, val, False, False)
            Next

            ' All blocks are committed together. If any block fails, disposing the uncommitted
            ' transaction drops every change, and the error is shown.
            trans.Commit()
            trans.Dispose()

            'unlock the Docspace.
            DocLock.Dispose()
        Catch ex As Exception
            If trans IsNot Nothing Then trans.Dispose()
            If DocLock IsNot Nothing Then DocLock.Dispose()
            Dim MsgID As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Schreiben der Attributwerte", "DrasaRex.UC_AttEdit.writeAtts", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(MsgID, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)

        End Try

    End Sub

    Private Sub lst_AttVals_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lst_AttVals.MouseDoubleClick
        If lst_AttVals.SelectedItem Is Nothing Then Return
        ' Set the value of the current cell to the value selected in the listbox
        dgv_Atts.SelectedRows.Item(0).Cells("col_AttValue").Value = lst_AttVals.SelectedItem
        writeAtts(dgv_Atts.SelectedCells(dgv_Atts.SelectedCells.Count - 1).RowIndex)

    End Sub

    Private Sub lst_AttVals_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lst_AttVals.SelectedIndexChanged


    End Sub

    Private Sub dgv_Atts_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgv_Atts.CellContentClick

    End Sub
End Class
