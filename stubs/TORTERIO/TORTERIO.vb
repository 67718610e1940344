' Stand-in for the vendor's library TORTERIO, which can't be had here: a small replacement written
' from the plug-in's calls, doing that work on the AutoCAD stand-in. Its licence check always
' refuses. Only the members that the plug-in calls; the flags whose meaning its calls don't show
' are taken and not used.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace TORTERIO.TORTERIOAcadConn
    Public Module TORTERIOAcTools
        Public Function getModelSpace(ta As Transaction, db As Database, mode As OpenMode) As BlockTableRecord
            Return GetRecord(ta, db.BlockTableId, "*Model_Space", mode)
        End Function

        ''' <summary>The text style of that name, or Nothing.</summary>
        Public Function getTextStyleDef(ta As Transaction, db As Database, styleName As String, mode As OpenMode) As TextStyleTableRecord
            Return GetRecord(ta, db.TextStyleTableId, styleName, mode)
        End Function

        Private Function GetRecord(ta As Transaction, tableId As ObjectId, recordName As String, mode As OpenMode) As SymbolTableRecord
            For Each id As ObjectId In DirectCast(ta.GetObject(tableId, OpenMode.ForRead), SymbolTable)
                If String.Equals(DirectCast(ta.GetObject(id, OpenMode.ForRead), SymbolTableRecord).Name, recordName, StringComparison.OrdinalIgnoreCase) Then
                    Return ta.GetObject(id, mode)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The block references in model and paper space that match, as a selection of the whole
        ''' drawing by a filter would find them.
        ''' </summary>
        Private Function FindBlockRefs(ta As Transaction, db As Database, matches As Func(Of BlockReference, Boolean)) As List(Of ObjectId)
            Dim found As New List(Of ObjectId)
            For Each btrId As ObjectId In DirectCast(ta.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim btr As BlockTableRecord = ta.GetObject(btrId, OpenMode.ForRead)
                If btr.Name.StartsWith("*Model_Space", StringComparison.OrdinalIgnoreCase) OrElse btr.Name.StartsWith("*Paper_Space", StringComparison.OrdinalIgnoreCase) Then
                    For Each id As ObjectId In btr
                        Dim ref As BlockReference = TryCast(ta.GetObject(id, OpenMode.ForRead), BlockReference)
                        If ref IsNot Nothing AndAlso matches(ref) Then found.Add(id)
                    Next
                End If
            Next
            Return found
        End Function

        ''' <summary>
        ''' The references of the editor's drawing whose block name matches, ignoring case, or
        ''' Nothing when there are none. Layers "*" means all layers, the only value called.
        ''' </summary>
        Public Function getSelectionSet_ByBlockNames(ed As Editor, blockNames As String, layers As String, flag1 As Boolean, flag2 As Boolean, text As String) As SelectionSet
            Dim db As Database = ed.Document.Database
            Using ta As Transaction = db.TransactionManager.StartTransaction()
                Dim found As List(Of ObjectId) = FindBlockRefs(ta, db, Function(ref) String.Equals(ref.Name, blockNames, StringComparison.OrdinalIgnoreCase))
                Return If(found.Count = 0, Nothing, SelectionSet.FromObjectIds(found.ToArray()))
            End Using
        End Function

        ''' <summary>The references whose dynamic block definition has that name, ignoring case.</summary>
        Public Function getSelectionSet_ByDynamicBlockNames(ed As Editor, ta As Transaction, blockNames As String, layers As String, flag1 As Boolean, flag2 As Boolean, text As String) As ObjectIdCollection
            Dim found As New ObjectIdCollection
            For Each id As ObjectId In FindBlockRefs(ta, ed.Document.Database, Function(ref) String.Equals(DirectCast(ta.GetObject(ref.DynamicBlockTableRecord, OpenMode.ForRead), BlockTableRecord).Name, blockNames, StringComparison.OrdinalIgnoreCase))
                found.Add(id)
            Next
            Return found
        End Function

        Public Function SelectionSet_to_DBObjectCollection(ss As SelectionSet, ta As Transaction, mode As OpenMode) As DBObjectCollection
            If ss Is Nothing Then Return Nothing
            Dim objs As New DBObjectCollection
            For Each id As ObjectId In ss.GetObjectIds()
                objs.Add(ta.GetObject(id, mode))
            Next
            Return objs
        End Function

        ''' <summary>The attribute with that tag, ignoring case, or Nothing.</summary>
        Public Function BlockRefGetAttRef(ta As Transaction, attcol As AttributeCollection, tag As String, mode As OpenMode) As AttributeReference
            For Each id As ObjectId In attcol
                If String.Equals(DirectCast(ta.GetObject(id, OpenMode.ForRead), AttributeReference).Tag, tag, StringComparison.OrdinalIgnoreCase) Then
                    Return ta.GetObject(id, mode)
                End If
            Next
            Return Nothing
        End Function

        Public Sub BlockRefSetAttValue(ta As Transaction, attcol As AttributeCollection, tag As String, value As String, flag1 As Boolean, flag2 As Boolean)
            Dim att As AttributeReference = BlockRefGetAttRef(ta, attcol, tag, OpenMode.ForWrite)
            If att IsNot Nothing Then att.TextString = value
        End Sub
    End Module
End Namespace

Namespace TORTERIO.TORTERIOTools
    ''' <summary>An in-memory message log; the ids of its messages count from 1.</summary>
    Public Module TORTERIOMessaging
        Public Enum MsgTypes
            All
            [Error]
        End Enum

        Private ReadOnly pMessages As New List(Of KeyValuePair(Of MsgTypes, String))

        Public Sub MessageAdd(text As String, source As String, ex As Exception, type As MsgTypes, flag As Boolean, owner As Object)
            pMessages.Add(New KeyValuePair(Of MsgTypes, String)(type, text & " (" & source & ")" & If(ex Is Nothing, "", ": " & ex.Message)))
        End Sub

        ''' <summary>The id of the last message of that type, 0 when there is none.</summary>
        Public Function MessagesLastID(type As MsgTypes) As Long
            Return pMessages.FindLastIndex(Function(m) type = MsgTypes.All OrElse m.Key = type) + 1
        End Function

        Public Function MessagesErrOccured(fromId As Long) As Boolean
            Return pMessages.Skip(CInt(fromId)).Any(Function(m) m.Key = MsgTypes.Error)
        End Function

        ''' <summary>Writes the messages after fromId to the command line.</summary>
        Public Sub MessagesShow(fromId As Long, type As MsgTypes, owner As Object, flag1 As Boolean, flag2 As Boolean, flag3 As Boolean)
            For Each m As KeyValuePair(Of MsgTypes, String) In pMessages.Skip(CInt(fromId))
                If type = MsgTypes.All OrElse m.Key = type Then Console.WriteLine(m.Value)
            Next
        End Sub
    End Module
End Namespace

Namespace TORTERIO.RegUpdate
    Public NotInheritable Class Registration
        ''' <summary>The licence check. This stand-in always refuses.</summary>
        Public Shared Function TORTERIO_isregistered(product As String, productId As String, version As String, buildDate As String, flag1 As Boolean, flag2 As Boolean, text As String, flag3 As Boolean) As Boolean
            Return False
        End Function
    End Class
End Namespace
