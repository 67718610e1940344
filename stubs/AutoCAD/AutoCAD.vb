' Stand-in for AutoCAD's managed API, the host program that loads the plug-in. It is not AutoCAD
' and draws nothing: a plain in-memory drawing with handles and transactions, and a command-line
' editor that writes each prompt to standard output and reads the answer from standard input, so
' that the plug-in's code runs. Only the members that the plug-in, the start and the tests call.
Imports System.Globalization
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.Runtime
    ''' <summary>Names the class that holds an assembly's commands.</summary>
    <AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=True)>
    Public NotInheritable Class CommandClassAttribute
        Inherits Attribute
        Public ReadOnly Property Type As Type
        Public Sub New(type As Type)
            Me.Type = type
        End Sub
    End Class

    ''' <summary>Marks a shared method as the command typed under GlobalName.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Structure

    Public Structure Scale3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Structure

    ''' <summary>A block's transform, reduced to the scale that attribute geometry needs.</summary>
    Public Structure Matrix3d
        Friend Scale As Scale3d
    End Structure
End Namespace

Namespace Autodesk.AutoCAD.Colors
    ''' <summary>A colour by its index (256 is ByLayer).</summary>
    Public NotInheritable Class Color
        Public ReadOnly Property ColorIndex As Short
        Friend Sub New(colorIndex As Short)
            Me.ColorIndex = colorIndex
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    Public Structure Handle
        Public ReadOnly Property Value As Long
        Friend Sub New(value As Long)
            Me.Value = value
        End Sub
    End Structure

    ''' <summary>Points at one object of a drawing; the default value points at none.</summary>
    Public Structure ObjectId
        Friend ReadOnly Obj As DBObject
        Friend Sub New(obj As DBObject)
            Me.Obj = obj
        End Sub
        ''' <summary>Opens the object through the drawing's innermost open transaction.</summary>
        Public Function GetObject(mode As OpenMode) As DBObject
            Dim ta As Transaction = Obj.Database.TransactionManager.TopTransaction
            ' With no transaction open this throws InvalidOperationException, and the checks in
            ' Transaction.GetObject throw InvalidOperationException or ArgumentException. AutoCAD
            ' throws its own Autodesk.AutoCAD.Runtime.Exception in these cases, so a Catch written
            ' for that type will not catch these.
            If ta Is Nothing Then Throw New InvalidOperationException("eNoActiveTransactions")
            Return ta.GetObject(Me, mode)
        End Function
    End Structure

    ''' <summary>One drawing: its objects by handle, a block table, a text style table and a layer table.</summary>
    Public NotInheritable Class Database
        Friend ReadOnly Objects As New Dictionary(Of Long, DBObject)
        Private pLastHandle As Long = 0
        Public ReadOnly Property TransactionManager As New TransactionManager
        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property TextStyleTableId As ObjectId
        Public ReadOnly Property LayerTableId As ObjectId

        Public Sub New()
            _BlockTableId = Add(New BlockTable, Nothing)
            _TextStyleTableId = Add(New TextStyleTable, Nothing)
            ' The layer table starts empty, with no layer "0", though every AutoCAD drawing has
            ' one. Entities here keep a null LayerId until one is set.
            _LayerTableId = Add(New LayerTable, Nothing)
            Add(New BlockTableRecord With {.Name = "*Model_Space"}, BlockTableId.Obj)
            Add(New BlockTableRecord With {.Name = "*Paper_Space"}, BlockTableId.Obj)
            Add(New TextStyleTableRecord With {.Name = "Standard"}, TextStyleTableId.Obj)
        End Sub

        ''' <summary>Gives the object a handle and puts it into the drawing, held by owner.</summary>
        Friend Function Add(obj As DBObject, owner As DBObject) As ObjectId
            pLastHandle += 1
            obj.Database = Me
            obj.HandleValue = pLastHandle
            Objects.Add(pLastHandle, obj)
            If owner IsNot Nothing Then owner.Items.Add(obj.ObjectId)
            obj.OwnerId = If(owner Is Nothing, Nothing, owner.ObjectId)
            Return obj.ObjectId
        End Function
    End Class

    Public MustInherit Class DBObject
        Friend Database As Database
        Friend OwnerId As ObjectId
        ''' <summary>What this object holds: table records, entities or attributes.</summary>
        Friend Items As New List(Of ObjectId)
        Friend HandleValue As Long
        Public ReadOnly Property IsErased As Boolean

        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(HandleValue)
            End Get
        End Property

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Database Is Nothing, Nothing, New ObjectId(Me))
            End Get
        End Property

        Public Sub [Erase]()
            ' Nothing checks that the object was opened for write, where AutoCAD throws
            ' eNotOpenForWrite. An erase after a ForWrite open is still undone on abort, because
            ' Snapshot copies the IsErased backing field.
            _IsErased = True
        End Sub

        ''' <summary>The held items that are not erased.</summary>
        Friend Function LiveItems() As IEnumerator(Of ObjectId)
            Return Items.Where(Function(id) Not id.Obj.IsErased).GetEnumerator()
        End Function

        ''' <summary>A copy of the object's state, which Restore puts back.</summary>
        Friend Function Snapshot() As DBObject
            Dim saved As DBObject = DirectCast(MemberwiseClone(), DBObject)
            saved.Items = New List(Of ObjectId)(Items)
            Return saved
        End Function

        Friend Sub Restore(saved As DBObject)
            Dim t As Type = Me.GetType()
            Do While t IsNot Nothing
                For Each field As FieldInfo In t.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                    field.SetValue(Me, field.GetValue(saved))
                Next
                t = t.BaseType
            Loop
        End Sub
    End Class

    Public NotInheritable Class TransactionManager
        Private ReadOnly pOpen As New List(Of Transaction)

        Public ReadOnly Property TopTransaction As Transaction
            Get
                Return pOpen.LastOrDefault()
            End Get
        End Property

        Public Function StartTransaction() As Transaction
            Dim ta As New Transaction(Me)
            pOpen.Add(ta)
            Return ta
        End Function

        Friend Sub Ended(ta As Transaction)
            pOpen.Remove(ta)
        End Sub
    End Class

    ''' <summary>
    ''' Keeps the state of each object opened for write and each object added through it; Dispose
    ''' without Commit puts that state back and takes the added objects out of the drawing.
    ''' </summary>
    Public NotInheritable Class Transaction
        Implements IDisposable
        Private ReadOnly pManager As TransactionManager
        Private ReadOnly pSaved As New Dictionary(Of DBObject, DBObject)
        Private ReadOnly pCreated As New List(Of DBObject)
        Private pEnded As Boolean = False

        Friend Sub New(manager As TransactionManager)
            pManager = manager
        End Sub

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return GetObject(id, mode, False, False)
        End Function

        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean, forceOnLockedLayers As Boolean) As DBObject
            If id.Obj Is Nothing Then Throw New ArgumentException("eNullObjectId")
            If id.Obj.IsErased AndAlso Not openErased Then Throw New InvalidOperationException("eWasErased")
            Dim layer As LayerTableRecord = If(TypeOf id.Obj Is Entity, TryCast(DirectCast(id.Obj, Entity).LayerId.Obj, LayerTableRecord), Nothing)
            If mode = OpenMode.ForWrite AndAlso layer IsNot Nothing AndAlso layer.IsLocked AndAlso Not forceOnLockedLayers Then Throw New InvalidOperationException("eOnLockedLayer")
            ' Read and write opens hand back the very same object, and write mode is never
            ' enforced afterwards. AutoCAD throws eNotOpenForWrite when an object opened for read
            ' is changed, or when a table opened for read is added to; here both just work.
            If mode = OpenMode.ForWrite AndAlso Not pSaved.ContainsKey(id.Obj) Then pSaved.Add(id.Obj, id.Obj.Snapshot())
            Return id.Obj
        End Function

        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            If add Then pCreated.Add(obj)
        End Sub

        ''' <summary>
        ''' A nested transaction hands what it changed to the one around it, so aborting that one
        ''' undoes these changes too.
        ''' </summary>
        Public Sub Commit()
            pEnded = True
            pManager.Ended(Me)
            Dim outer As Transaction = pManager.TopTransaction
            If outer Is Nothing Then Return
            For Each saved As KeyValuePair(Of DBObject, DBObject) In pSaved
                If Not outer.pSaved.ContainsKey(saved.Key) Then outer.pSaved.Add(saved.Key, saved.Value)
            Next
            outer.pCreated.AddRange(pCreated)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If pEnded Then Return
            For Each saved As KeyValuePair(Of DBObject, DBObject) In pSaved
                saved.Key.Restore(saved.Value)
            Next
            For Each obj As DBObject In pCreated
                obj.Database.Objects.Remove(obj.Handle.Value)
            Next
            pEnded = True
            pManager.Ended(Me)
        End Sub
    End Class

    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)

        Public Function Add(record As SymbolTableRecord) As ObjectId
            Return Database.Add(record, Me)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return LiveItems()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return LiveItems()
        End Function
    End Class

    Public NotInheritable Class BlockTable
        Inherits SymbolTable
    End Class

    Public NotInheritable Class TextStyleTable
        Inherits SymbolTable
    End Class

    Public NotInheritable Class LayerTable
        Inherits SymbolTable
    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject
        Public Property Name As String
    End Class

    Public NotInheritable Class TextStyleTableRecord
        Inherits SymbolTableRecord
    End Class

    ''' <summary>A layer; entities on a locked one open for write only when forced.</summary>
    Public NotInheritable Class LayerTableRecord
        Inherits SymbolTableRecord
        Public Property IsLocked As Boolean
    End Class

    ''' <summary>A block definition, or model or paper space: enumerates its entities.</summary>
    Public NotInheritable Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable(Of ObjectId)

        Public Function AppendEntity(entity As Entity) As ObjectId
            Return Database.Add(entity, Me)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return LiveItems()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return LiveItems()
        End Function
    End Class

    Public MustInherit Class Entity
        Inherits DBObject
        Public Property LayerId As ObjectId
        Public Property LinetypeId As ObjectId
        Public Property Color As New Color(256)

        Public Property ColorIndex As Integer
            Get
                Return Color.ColorIndex
            End Get
            Set(value As Integer)
                Color = New Color(CShort(value))
            End Set
        End Property
    End Class

    Public MustInherit Class DBText
        Inherits Entity
        Public Property TextString As String = ""
        Public Property TextStyleId As ObjectId
        Public Property Height As Double = 2.5
        Public Property WidthFactor As Double = 1
        Public Property Thickness As Double
    End Class

    Public NotInheritable Class AttributeDefinition
        Inherits DBText
        Public Property Tag As String = ""
        Public Property Invisible As Boolean
    End Class

    Public NotInheritable Class AttributeReference
        Inherits DBText
        Public Property Tag As String = ""
        Public Property Invisible As Boolean

        ''' <summary>Takes the definition's geometry through the block's transform.</summary>
        Public Sub SetAttributeFromBlock(definition As AttributeDefinition, blockTransform As Matrix3d)
            ' Only Height is taken, scaled by the block's Y scale: a definition of 2.5 under Y
            ' scale 2 gives 5. Unlike AutoCAD, the definition's tag, text, style, layer and
            ' visibility are not copied, so the caller's code must set them itself.
            Height = definition.Height * blockTransform.Scale.Y
        End Sub
    End Class

    Public NotInheritable Class BlockReference
        Inherits Entity
        Private pDynamicBlockTableRecord As ObjectId
        Public ReadOnly Property BlockTableRecord As ObjectId
        Public Property ScaleFactors As New Scale3d(1, 1, 1)

        ''' <summary>The stand-in keeps no geometry, so the position is not kept.</summary>
        Public Sub New(position As Point3d, blockTableRecord As ObjectId)
            Me.BlockTableRecord = blockTableRecord
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return DirectCast(BlockTableRecord.Obj, BlockTableRecord).Name
            End Get
        End Property

        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Me)
            End Get
        End Property

        ''' <summary>Set on a reference of a dynamic block, whose own record may be anonymous.</summary>
        Public Property DynamicBlockTableRecord As ObjectId
            Get
                Return If(IsDynamicBlock, pDynamicBlockTableRecord, BlockTableRecord)
            End Get
            Set(value As ObjectId)
                pDynamicBlockTableRecord = value
            End Set
        End Property

        Public ReadOnly Property IsDynamicBlock As Boolean
            Get
                Return pDynamicBlockTableRecord.Obj IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Return New Matrix3d With {.Scale = ScaleFactors}
            End Get
        End Property
    End Class

    ''' <summary>The attributes of one block reference.</summary>
    Public NotInheritable Class AttributeCollection
        Implements IEnumerable(Of ObjectId)
        Private ReadOnly pReference As BlockReference

        Friend Sub New(reference As BlockReference)
            pReference = reference
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Enumerable.Count(Me)
            End Get
        End Property

        Public Function AppendAttribute(attribute As AttributeReference) As ObjectId
            Return pReference.Database.Add(attribute, pReference)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return pReference.LiveItems()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return pReference.LiveItems()
        End Function
    End Class

    Public NotInheritable Class DBObjectCollection
        Inherits ObjectModel.Collection(Of DBObject)
    End Class

    Public NotInheritable Class ObjectIdCollection
        Inherits ObjectModel.Collection(Of ObjectId)
    End Class
End Namespace

Namespace Autodesk.AutoCAD.EditorInput
    Public Enum PromptStatus
        OK
        None
        Cancel
    End Enum

    Public Class PromptResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property StringResult As String
        Friend Sub New(status As PromptStatus, stringResult As String)
            Me.Status = status
            Me.StringResult = stringResult
        End Sub
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Public ReadOnly Property ObjectId As ObjectId
        Friend Sub New(status As PromptStatus, objectId As ObjectId)
            MyBase.New(status, Nothing)
            Me.ObjectId = objectId
        End Sub
    End Class

    Public NotInheritable Class PromptNestedEntityResult
        Inherits PromptEntityResult
        Friend Sub New(status As PromptStatus, objectId As ObjectId)
            MyBase.New(status, objectId)
        End Sub
    End Class

    Public NotInheritable Class PromptSelectionResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As SelectionSet
        Friend Sub New(status As PromptStatus, value As SelectionSet)
            Me.Status = status
            Me.Value = value
        End Sub
    End Class

    Public NotInheritable Class SelectionSet
        Private ReadOnly pIds As ObjectId()
        Private Sub New(ids As ObjectId())
            pIds = ids
        End Sub

        Public Shared Function FromObjectIds(ids As ObjectId()) As SelectionSet
            Return New SelectionSet(ids)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return pIds.Length
            End Get
        End Property

        Public Function GetObjectIds() As ObjectId()
            Return pIds
        End Function
    End Class

    Public NotInheritable Class SelectionAddedEventArgs
        Inherits EventArgs
    End Class

    Public NotInheritable Class SelectionRemovedEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>The command line of one drawing, and its pickfirst selection.</summary>
    Public NotInheritable Class Editor
        Private pImplied As ObjectId() = {}
        Public ReadOnly Property Document As ApplicationServices.Document
        Public Event SelectionAdded(sender As Object, e As SelectionAddedEventArgs)
        Public Event SelectionRemoved(sender As Object, e As SelectionRemovedEventArgs)
        Public Event EnteringQuiescentState(sender As Object, e As EventArgs)

        Friend Sub New(document As ApplicationServices.Document)
            Me.Document = document
        End Sub

        ''' <summary>Writes the prompt and reads the next line; Nothing at the end of input.</summary>
        Private Shared Function Ask(prompt As String) As String
            Console.Write(prompt)
            Return Console.In.ReadLine()
        End Function

        Public Function GetString(prompt As String) As PromptResult
            ' The whole line is the answer, spaces included, where AutoCAD's default string prompt
            ' ends input at a space. The end of input gives Cancel.
            Dim answer As String = Ask(prompt)
            Return New PromptResult(If(answer Is Nothing, PromptStatus.Cancel, PromptStatus.OK), answer)
        End Function

        ''' <summary>Picks the entity whose handle (hex) is typed, even inside a block.</summary>
        Public Function GetNestedEntity(prompt As String) As PromptNestedEntityResult
            Dim answer As String = Ask(prompt)
            Dim handle As Long
            Dim picked As DBObject = Nothing
            If answer Is Nothing Then Return New PromptNestedEntityResult(PromptStatus.Cancel, Nothing)
            ' Instead of a pick on screen, the answer is read as a hexadecimal handle, so "1A"
            ' finds handle 26. An unparsable, unknown, erased or non-entity handle gives None.
            If Long.TryParse(answer, NumberStyles.HexNumber, CultureInfo.InvariantCulture, handle) AndAlso
               Document.Database.Objects.TryGetValue(handle, picked) AndAlso
               TypeOf picked Is Entity AndAlso Not picked.IsErased Then
                Return New PromptNestedEntityResult(PromptStatus.OK, picked.ObjectId)
            End If
            Return New PromptNestedEntityResult(PromptStatus.None, Nothing)
        End Function

        ''' <summary>Picks as GetNestedEntity, but an attribute picks the block that holds it.</summary>
        Public Function GetEntity(prompt As String) As PromptEntityResult
            Dim res As PromptEntityResult = GetNestedEntity(prompt)
            ' Only an attribute is lifted to the reference that owns it. Any other entity inside a
            ' block definition comes back as itself, whereas AutoCAD's GetEntity gives the
            ' top-level block reference.
            If TypeOf res.ObjectId.Obj Is AttributeReference Then Return New PromptEntityResult(PromptStatus.OK, res.ObjectId.Obj.OwnerId)
            Return res
        End Function

        Public Function SelectImplied() As PromptSelectionResult
            If pImplied.Length = 0 Then Return New PromptSelectionResult(PromptStatus.None, Nothing)
            Return New PromptSelectionResult(PromptStatus.OK, SelectionSet.FromObjectIds(pImplied))
        End Function

        ''' <summary>Sets the pickfirst set; then the editor goes idle, as the host's does.</summary>
        Public Sub SetImpliedSelection(selectedObjects As ObjectId())
            Dim added As Boolean = selectedObjects.Except(pImplied).Any()
            pImplied = selectedObjects
            If added Then
                RaiseEvent SelectionAdded(Me, New SelectionAddedEventArgs)
            Else
                RaiseEvent SelectionRemoved(Me, New SelectionRemovedEventArgs)
            End If
            RaiseEvent EnteringQuiescentState(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Public NotInheritable Class Document
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property Editor As EditorInput.Editor

        Friend Sub New()
            Editor = New EditorInput.Editor(Me)
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property

        Public Function LockDocument() As DocumentLock
            ' The lock locks nothing, and its Dispose does nothing. AutoCAD needs this lock before
            ' a drawing is changed from outside a command, such as from a palette.
            Return New DocumentLock
        End Function
    End Class

    Public NotInheritable Class DocumentLock
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class DocumentCollectionEventArgs
        Inherits EventArgs
        Public ReadOnly Property Document As Document
        Friend Sub New(document As Document)
            Me.Document = document
        End Sub
    End Class

    Public NotInheritable Class DocumentCollection
        Private pActive As Document
        Public Event DocumentActivated(sender As Object, e As DocumentCollectionEventArgs)

        Public Property MdiActiveDocument As Document
            Get
                Return pActive
            End Get
            Set(value As Document)
                pActive = value
                RaiseEvent DocumentActivated(Me, New DocumentCollectionEventArgs(value))
            End Set
        End Property

        ''' <summary>Opens a new drawing and makes it the active one.</summary>
        Public Function Add(templateFileName As String) As Document
            ' The template name is ignored. The drawing starts with only the tables and records
            ' built by the Database constructor.
            Dim doc As New Document
            MdiActiveDocument = doc
            Return doc
        End Function
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core
    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Windows
    ''' <summary>Shows its palettes as the tabs of a plain Windows Forms window.</summary>
    Public Class PaletteSet
        Private ReadOnly pWindow As New Form
        Private ReadOnly pTabs As New TabControl With {.Dock = DockStyle.Fill}

        ''' <summary>
        ''' The tool id is ignored. AutoCAD uses it to keep the palette set's size and place between
        ''' sessions.
        ''' </summary>
        Public Sub New(name As String, toolId As Guid)
            pWindow.Text = name
            pWindow.Controls.Add(pTabs)
        End Sub

        Public Property MinimumSize As System.Drawing.Size
            Get
                Return pWindow.MinimumSize
            End Get
            Set(value As System.Drawing.Size)
                pWindow.MinimumSize = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return pWindow.Visible
            End Get
            Set(value As Boolean)
                pWindow.Visible = value
            End Set
        End Property

        Public Sub Add(name As String, control As Control)
            Dim page As New TabPage(name)
            control.Dock = DockStyle.Fill
            page.Controls.Add(control)
            pTabs.TabPages.Add(page)
        End Sub

        Public Sub Activate(index As Integer)
            pTabs.SelectedIndex = index
        End Sub
    End Class
End Namespace
