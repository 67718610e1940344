Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Public Class AttEditTests
    Implements IDisposable
    Private ReadOnly doc As Document = NewDrawing()
    Private ReadOnly r1, r2 As BlockReference
    Private ReadOnly form As New Form
    Private ReadOnly palette As New UC_AttEdit

    ''' <summary>Two references of block P that differ in A, and one of block Q; the palette on a form.</summary>
    Public Sub New()
        r1 = AddReference(doc, AddBlock(doc, "P"), 1, "A=1", "B=same")
        r2 = AddReference(doc, r1.BlockTableRecord, 1, "A=2", "B=same", "Z=extra")
        AddReference(doc, AddBlock(doc, "Q"), 1, "A=3")
        form.Controls.Add(palette)
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    Private ReadOnly Property Grid As DataGridView
        Get
            Return Find(Of DataGridView)(palette, "dgv_Atts")
        End Get
    End Property

    Private Sub SelectBlocks(ParamArray refs As DBObject())
        palette.SelectionChanged(doc, SelectionSet.FromObjectIds(refs.Select(Function(ref) ref.ObjectId).ToArray()))
    End Sub

    ''' <summary>Types the value into the tag's row, as the user edits the cell.</summary>
    Private Sub TypeValue(tag As String, value As String)
        Grid.CurrentCell = RowOf(Grid, tag).Cells(2)
        Grid.BeginEdit(True)
        Grid.EditingControl.Text = value
        Grid.EndEdit()
    End Sub

    ''' <summary>Picks the value in the list of the tag's row and double-clicks it.</summary>
    Private Sub DoubleClickValue(owner As Control, tag As String, value As String)
        ' The palette and the F_AttEdit dialog use the same control names, so one helper drives
        ' both, searching the owner's nested controls.
        Dim dgv As DataGridView = Find(Of DataGridView)(owner, "dgv_Atts")
        Dim list As ListBox = Find(Of ListBox)(owner, "lst_AttVals")
        dgv.CurrentCell = RowOf(dgv, tag).Cells(2)
        ' The cell click is raised through the protected handler so that the value list is filled
        ' for that row before a value in it is picked and double-clicked.
        Raise(dgv, "OnCellClick", New DataGridViewCellEventArgs(2, RowOf(dgv, tag).Index))
        list.SelectedItem = value
        Raise(list, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
    End Sub

    <Fact>
    Public Sub PaletteMarksDifferingValuesAndWritesAnEditToEverySelectedBlock()
        SelectBlocks(r1, r2)
        ' A is 1 in r1 and 2 in r2, so the row shows this marker instead of a value.
        Assert.Equal("''Variiert**", RowOf(Grid, "A").Cells(2).Value)

        TypeValue("A", "new")
        ' One edit reaches both references; Z exists only on r2 and stays as it was.
        Assert.Equal({"A=new B=same", "A=new B=same Z=extra"}, {TextsOf(doc, r1), TextsOf(doc, r2)})

        ' A block on a locked layer fails the write, which then changes no block and is shown.
        PutOnLockedLayer(doc, r2)
        Assert.Contains("eOnLockedLayer", Shown(Sub() TypeValue("A", "other")))
        Assert.Equal({"A=new B=same", "A=new B=same Z=extra"}, {TextsOf(doc, r1), TextsOf(doc, r2)})
    End Sub

    <Fact>
    Public Sub PaletteShowsEqualValuesWritesAPickedValueAndClearsWithoutBlocks()
        SelectBlocks(r1, r2)
        ' B is "same" in both references, so the value itself is shown.
        Assert.Equal("same", RowOf(Grid, "B").Cells(2).Value)

        ' A double-click on the list with no value picked writes nothing.
        Raise(Find(Of ListBox)(palette, "lst_AttVals"), "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
        Assert.Equal({"A=1 B=same", "A=2 B=same Z=extra"}, {TextsOf(doc, r1), TextsOf(doc, r2)})
        DoubleClickValue(palette, "A", "2")
        ' Picking "2" for A changes r1; r2 already held 2.
        Assert.Equal({"A=2 B=same", "A=2 B=same Z=extra"}, {TextsOf(doc, r1), TextsOf(doc, r2)})

        ' A selection holding only an attribute reference, and no block reference, leaves the grid
        ' empty.
        SelectBlocks(AttributesOf(doc, r1)("A"))
        Assert.Equal(0, Grid.Rows.Count)
        SelectBlocks(r1)
        ' A missing selection set clears the rows that r1 had filled.
        palette.SelectionChanged(doc, Nothing)
        Assert.Equal(0, Grid.Rows.Count)
    End Sub

    <Fact>
    Public Sub BlkTakesTagsFromItsReferenceAndEachValueOnceFromEveryReferenceOfItsName()
        ' A third reference of P with A=2 means the value 2 occurs twice among P's references,
        ' while Q's A=3 belongs to another block name.
        AddReference(doc, r1.BlockTableRecord, 1, "A=2")
        Using ta As Transaction = doc.TransactionManager.StartTransaction()
            Dim blk As New TORTERIOBlk(doc, ta, r1)
            ' Only r1's own tags are listed, so r2's Z is absent.
            Assert.Equal({"A", "B"}, blk.Atts.Keys)
            Assert.Equal("1", blk.Atts("A").AttVal)
            ' Each value appears once, even though 2 occurs on two references, and Q's 3 is left
            ' out.
            Assert.Equal({"1", "2"}, blk.Atts("A").AttVals)
        End Using
    End Sub

    <Fact>
    Public Sub StartEditShowsTheDialogAndSpeichernWritesAPickedValue()
        Dim blk As TORTERIOBlk
        Using ta As Transaction = doc.TransactionManager.StartTransaction()
            ' The transaction ends without a commit; blk and its Atts are used after it closes.
            blk = New TORTERIOBlk(doc, ta, r1)
        End Using
        F_AttEdit.StartEdit(doc, r1.ObjectId, blk.Atts)
        ' Single also checks that StartEdit opened exactly one dialog.
        Dim dialog As F_AttEdit = Application.OpenForms.OfType(Of F_AttEdit)().Single()
        Assert.True(dialog.Visible)
        Assert.Equal(2, Find(Of DataGridView)(dialog, "dgv_Atts").Rows.Count)

        DoubleClickValue(dialog, "A", "2")
        Assert.Equal("2", RowOf(Find(Of DataGridView)(dialog, "dgv_Atts"), "A").Cells(2).Value)
        ' A pick in the dialog only changes its grid; the drawing is written when Speichern is
        ' clicked.
        Assert.Equal("A=1 B=same", TextsOf(doc, r1))

        ' On a locked layer Speichern writes nothing, shows why and leaves the dialog open.
        Dim layer As LayerTableRecord = PutOnLockedLayer(doc, r1)
        Assert.Contains("eOnLockedLayer", Shown(Sub() Find(Of Button)(dialog, "cmd_Save").PerformClick()))
        Assert.Equal("A=1 B=same", TextsOf(doc, r1))
        ' Unlocking the layer lets the next Speichern succeed.
        layer.IsLocked = False

        Find(Of Button)(dialog, "cmd_Save").PerformClick()
        Assert.Equal("A=2 B=same", TextsOf(doc, r1))
        ' A successful save closes and disposes the dialog.
        Assert.True(dialog.IsDisposed)
    End Sub
End Class
