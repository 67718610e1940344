Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Public Class AttSyncTests
    Private ReadOnly doc As Document = NewDrawing()
    Private ReadOnly defA As AttributeDefinition
    Private ReadOnly block As ObjectId

    ''' <summary>Block B: A with every property set, and C with only a default text.</summary>
    Public Sub New()
        ' The ids from AddStyle also fill the layer and linetype slots, since these are only
        ' compared for equality.
        defA = New AttributeDefinition With {.Tag = "A", .TextString = "a-default", .Height = 2.5, .Invisible = True, .Thickness = 0.5, .ColorIndex = 1,
            .TextStyleId = AddStyle(doc, "style"), .LayerId = AddStyle(doc, "layer"), .LinetypeId = AddStyle(doc, "linetype")}
        ' C sets only a tag and a default text, so its other properties keep their defaults.
        block = AddBlock(doc, "B", defA, New AttributeDefinition With {.Tag = "C", .TextString = "c-default"})
    End Sub

    <Fact>
    Public Sub AttWidthEndsAtTheLicenceCheck()
        Dim att As AttributeReference = AttributesOf(doc, AddReference(doc, block, 1, "A=v"))("A")
        ' The first typed line, "3", is still unread afterwards and the width stays 1, so the
        ' command stops before its first prompt.
        Answer("3", Pick(att))
        AttSync.TORTERIO_AttWidth()
        Assert.Equal(1.0, att.WidthFactor)
        Assert.Equal("3", Console.In.ReadLine())
    End Sub

    <Fact>
    Public Sub DrasaRexAllGivesExistingAttributesTheDefinitionsProperties()
        ' Scale 2 makes the expected height 2.5 × 2 = 5; X has no definition in B.
        Dim ref As BlockReference = AddReference(doc, block, 2, "A=kept", "X=old")
        Answer(Pick(ref))
        ' With False, kept attributes also take the definition's properties; X is erased, and C is
        ' added with its default text.
        AttSync.drasarex(False)

        Assert.Equal("A=kept C=c-default", TextsOf(doc, ref))
        Dim a As AttributeReference = AttributesOf(doc, ref)("A")
        Assert.Equal({5.0, 0.5, 1}, {a.Height, a.Thickness, a.ColorIndex})
        Assert.True(a.Invisible)
        Assert.Equal({defA.TextStyleId, defA.LayerId, defA.LinetypeId}, {a.TextStyleId, a.LayerId, a.LinetypeId})
        Assert.Equal(5.0, AttributesOf(doc, ref)("C").Height)
    End Sub

    <Fact>
    Public Sub DrasaRexNewOnlyAddsMissingAttributesAndErasesObsoleteOnes()
        Dim ref As BlockReference = AddReference(doc, block, 2, "A=kept", "X=old")
        Answer(Pick(ref))
        AttSync.drasarex(True)

        Assert.Equal("A=kept C=c-default", TextsOf(doc, ref))
        Dim a As AttributeReference = AttributesOf(doc, ref)("A")
        ' With True, A keeps the properties it was created with: not the scaled 5, thickness 0,
        ' colour 256 (ByLayer), visible and no layer.
        Assert.Equal({2.5, 0, 256}, {a.Height, a.Thickness, a.ColorIndex})
        Assert.False(a.Invisible)
        Assert.Equal(New ObjectId, a.LayerId)
        ' The added C gets height 5, as in the full sync.
        Assert.Equal(5.0, AttributesOf(doc, ref)("C").Height)
    End Sub

    <Fact>
    Public Sub WithoutAPickTheTypedNameOrAlleChoosesTheBlocks()
        ' The second reference of B has no attributes at all.
        Dim refsB As BlockReference() = {AddReference(doc, block, 1, "A=1"), AddReference(doc, block, 1)}
        ' E defines T while its reference holds only X; F defines nothing and its reference holds
        ' Y.
        Dim refsE As BlockReference() = {AddReference(doc, AddBlock(doc, "E", New AttributeDefinition With {.Tag = "T", .TextString = "t"}), 1, "X=x"),
                                         AddReference(doc, AddBlock(doc, "F"), 1, "Y=y")}

        ' An empty line gives no pick, and "unknown" names no block, so nothing changes.
        Answer("", "unknown")
        AttSync.drasarex(True)
        Assert.Equal({"A=1", "", "X=x", "Y=y"}, refsB.Concat(refsE).Select(Function(ref) TextsOf(doc, ref)))

        ' Lowercase "b" still picks block B, so name matching ignores case; the empty reference
        ' gets A's default text.
        Answer("", "b")
        AttSync.drasarex(True)
        Assert.Equal({"A=1 C=c-default", "A=a-default C=c-default", "X=x", "Y=y"}, refsB.Concat(refsE).Select(Function(ref) TextsOf(doc, ref)))

        ' "alle" syncs every block: E loses X and gains T, while F loses Y because it defines
        ' nothing.
        Answer("", "alle")
        AttSync.drasarex(True)
        Assert.Equal({"T=t", ""}, refsE.Select(Function(ref) TextsOf(doc, ref)))
    End Sub

    <Fact>
    Public Sub ADynamicBlockSyncsEveryReferenceOfItsDefinition()
        ' The anonymous block defines no attributes; both references point their dynamic record at
        ' B below.
        Dim anonymous As ObjectId = AddBlock(doc, "*U1")
        Dim changed As BlockReference = AddReference(doc, anonymous, 1, "A=changed")
        Dim plain As BlockReference = AddReference(doc, block, 1)
        Using ta As Transaction = doc.TransactionManager.StartTransaction()
            changed.DynamicBlockTableRecord = block
            plain.DynamicBlockTableRecord = block
            ta.Commit()
        End Using

        Answer(Pick(changed))
        ' Picking only the reference of the anonymous block syncs both references that share B as
        ' dynamic record, using B's definitions.
        AttSync.drasarex(True)
        Assert.Equal("A=changed C=c-default", TextsOf(doc, changed))
        Assert.Equal("A=a-default C=c-default", TextsOf(doc, plain))
    End Sub
End Class
