Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

' Standard input and the stand-in's document manager are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Builds drawings in the AutoCAD stand-in and types the answers to its prompts.</summary>
Module Drawing
    ''' <summary>A new drawing, which becomes the active one.</summary>
    Function NewDrawing() As Document
        Return Core.Application.DocumentManager.Add("")
    End Function

    ''' <summary>The lines that the command line reads next.</summary>
    Sub Answer(ParamArray lines As String())
        Console.SetIn(New StringReader(String.Join(vbLf, lines) & vbLf))
    End Sub

    ''' <summary>The handle as a pick is typed.</summary>
    Function Pick(obj As DBObject) As String
        Return obj.Handle.Value.ToString("X")
    End Function

    ''' <summary>A text style; the stand-in has no linetypes, so the tests also use its id where a layer or linetype id is only compared.</summary>
    Function AddStyle(doc As Document, name As String) As ObjectId
        Using ta As Transaction = doc.TransactionManager.StartTransaction()
            Dim id As ObjectId = CType(ta.GetObject(doc.Database.TextStyleTableId, OpenMode.ForWrite), TextStyleTable).Add(New TextStyleTableRecord With {.Name = name})
            ta.Commit()
            Return id
        End Using
    End Function

    Function AddBlock(doc As Document, name As String, ParamArray defs As AttributeDefinition()) As ObjectId
        Using ta As Transaction = doc.TransactionManager.StartTransaction()
            Dim btr As New BlockTableRecord With {.Name = name}
            Dim id As ObjectId = CType(ta.GetObject(doc.Database.BlockTableId, OpenMode.ForWrite), BlockTable).Add(btr)
            ta.AddNewlyCreatedDBObject(btr, True)
            For Each def As AttributeDefinition In defs
                btr.AppendEntity(def)
                ta.AddNewlyCreatedDBObject(def, True)
            Next
            ta.Commit()
            Return id
        End Using
    End Function

    ''' <summary>A reference in model space with its attributes given as "TAG=value".</summary>
    Function AddReference(doc As Document, blockId As ObjectId, scale As Double, ParamArray atts As String()) As BlockReference
        Using ta As Transaction = doc.TransactionManager.StartTransaction()
            Dim ref As New BlockReference(New Point3d(0, 0, 0), blockId) With {.ScaleFactors = New Scale3d(scale, scale, scale)}
            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(ta, doc.Database, OpenMode.ForWrite).AppendEntity(ref)
            ta.AddNewlyCreatedDBObject(ref, True)
            For Each att As String In atts
                Dim attref As New AttributeReference With {.Tag = att.Split("="c)(0), .TextString = att.Split("="c)(1)}
                ref.AttributeCollection.AppendAttribute(attref)
                ta.AddNewlyCreatedDBObject(attref, True)
            Next
            ta.Commit()
            Return ref
        End Using
    End Function

    ''' <summary>Puts the reference on a new, locked layer, which it returns.</summary>
    Function PutOnLockedLayer(doc As Document, ref As BlockReference) As LayerTableRecord
        Using ta As Transaction = doc.TransactionManager.StartTransaction()
            Dim layer As New LayerTableRecord With {.Name = "locked", .IsLocked = True}
            ref.LayerId = CType(ta.GetObject(doc.Database.LayerTableId, OpenMode.ForWrite), LayerTable).Add(layer)
            ta.Commit()
            Return layer
        End Using
    End Function

    ''' <summary>What the action writes to the command line, where the stand-ins show messages.</summary>
    Function Shown(action As Action) As String
        Dim saved As TextWriter = Console.Out
        Dim written As New StringWriter
        Console.SetOut(written)
        Try
            action()
        Finally
            Console.SetOut(saved)
        End Try
        Return written.ToString()
    End Function

    Function AttributesOf(doc As Document, ref As BlockReference) As Dictionary(Of String, AttributeReference)
        Using ta As Transaction = doc.TransactionManager.StartTransaction()
            Return ref.AttributeCollection.Select(Function(id) CType(ta.GetObject(id, OpenMode.ForRead), AttributeReference)).ToDictionary(Function(att) att.Tag)
        End Using
    End Function

    ''' <summary>The attribute texts of the reference, as "TAG=value" in tag order.</summary>
    Function TextsOf(doc As Document, ref As BlockReference) As String
        Return String.Join(" ", AttributesOf(doc, ref).Values.OrderBy(Function(att) att.Tag).Select(Function(att) att.Tag & "=" & att.TextString))
    End Function

    ''' <summary>Raises a control's event as a click of the user's would, through its protected On... method.</summary>
    Sub Raise(control As Control, onEvent As String, e As EventArgs)
        control.GetType().GetMethod(onEvent, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {e})
    End Sub

    Function Find(Of T As Control)(parent As Control, name As String) As T
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    Function RowOf(grid As DataGridView, tag As String) As DataGridViewRow
        Return grid.Rows.Cast(Of DataGridViewRow)().Single(Function(row) CStr(row.Cells(0).Value) = tag)
    End Function
End Module
