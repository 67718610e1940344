' Defines AutoCAD commands that change attribute references in block references, plus a palette
' that follows the pick-first selection. Three commands read a value at the command line and
' remember it in My.Settings. They then apply a width factor, height or text style to model-space
' attributes whose tag matches a picked attribute, compared without regard to case. DrasaRexNew
' and DrasaRexAll resolve a block name from a picked reference or typed input, and DoAttSync loads
' that definition's attribute definitions and hands each reference to SyncBlk, which adds missing
' attributes, erases undefined ones and, in the full mode, copies style, layer and color. The
' editor part keeps shared editor and palette fields and reads the implied selection once the
' editor goes quiescent after selection changes.
Imports TORTERIO
Imports TORTERIO.TORTERIOAcadConn

Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows

Imports TORTERIO.TORTERIOTools
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

Imports System.IO.Directory
Imports System.IO.Path

Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Controls
Imports System.ComponentModel

<Assembly: CommandClass(GetType(DrasaRex.AttSync))> 

''' <summary>
''' All members are Shared, so the palette, the editor handlers and the last block name exist once
''' per loaded assembly, across all open documents.
''' </summary>
Public Class AttSync
    ''' <summary>
    ''' Palette content control that receives DocChanged and SelectionChanged from the event
    ''' handlers below; AttEditLoad creates it before any of those handlers is attached.
    ''' </summary>
    Private Shared pUCAttEdit As UC_AttEdit
    ''' <summary>
    ''' Palette that hosts pUCAttEdit; a new instance is created each time TORTERIOAttEdit runs.
    ''' </summary>
    Private Shared pAttEditPalette As PaletteSet

    ''' <summary>
    ''' Sets the width factor of every model-space attribute whose tag equals that of a picked
    ''' attribute.
    ''' </summary>
    <CommandMethod("TORTERIO_AttWidth")>
    Public Shared Sub TORTERIO_AttWidth()
        Dim AccJarFile As New FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' The command ends here without changes when the registration check returns False; the
        ' assembly file's write date, formatted as yyyyMMdd, is one of its arguments.
        If TORTERIO.RegUpdate.Registration.TORTERIO_isregistered("DrasaRex", "43", "1", AccJarFile.LastWriteTime.ToString("yyyyMMdd"), False, True, "", False) = False Then
            Exit Sub
        End If

        Dim ta As Transaction = Nothing
        Dim doc As Document
        Dim dLOCK As DocumentLock = Nothing
        Try
            doc = Core.Application.DocumentManager.MdiActiveDocument
            ' The lock is held for the whole command and released on both the normal and the error
            ' path.
            dLOCK = doc.LockDocument

            ' The prompt shows the last width in angle brackets; pressing Enter gives an empty
            ' string with OK status, which keeps that stored value.
            Dim propStrOpt As PromptResult = doc.Editor.GetString("Attributbreite angeben<" & My.Settings.as_LastAttWidth & ">: ")
            Dim AttWidth As Double
            If propStrOpt.Status = PromptStatus.OK Then
                AttWidth = My.Settings.as_LastAttWidth
                If propStrOpt.StringResult <> String.Empty Then
                    ' Non-numeric input is ignored and the stored width is used instead: with 0.8
                    ' stored, typing "abc" gives 0.8 and nothing is saved. IsNumeric and CDbl
                    ' follow the current culture.
                    If IsNumeric(propStrOpt.StringResult) Then
                        AttWidth = CDbl(propStrOpt.StringResult)
                        My.Settings.as_LastAttWidth = AttWidth
                        My.Settings.Save()
                    End If
                End If

                ' The transaction starts only once a value is known, so a cancelled width prompt
                ' never opens one.
                ta = doc.TransactionManager.StartTransaction

                ' GetNestedEntity lets the user pick an attribute inside a block reference, where
                ' a plain entity pick would return the block reference itself.
                Dim getEnt_res As PromptEntityResult = doc.Editor.GetNestedEntity("Attribut auswählen:")
                If getEnt_res.Status = PromptStatus.OK Then
                    Dim attEnt As Entity = ta.GetObject(getEnt_res.ObjectId, OpenMode.ForRead)

                    ' Any other picked entity falls through to the commit with nothing changed.
                    If TypeOf attEnt Is AttributeReference Then
                        Dim attag As String = DirectCast(attEnt, AttributeReference).Tag

                        ' Only model space is scanned, so block references in paper space layouts
                        ' keep their attributes as they were.
                        Dim ms As BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(ta, doc.Database, OpenMode.ForWrite)
                        For Each objID As ObjectId In ms
                            ' Opened with openErased False and forceOpenOnLockedLayer True, so
                            ' references and attributes on locked layers are changed as well.
                            Dim ent As Entity = ta.GetObject(objID, OpenMode.ForWrite, False, True)
                            If TypeOf ent Is BlockReference Then
                                Dim BlkRef As BlockReference = DirectCast(ent, BlockReference)
                                If Not BlkRef.AttributeCollection Is Nothing Then
                                    If BlkRef.AttributeCollection.Count > 0 Then
                                        For Each attid As ObjectId In BlkRef.AttributeCollection
                                            Dim att As AttributeReference = ta.GetObject(attid, OpenMode.ForWrite, False, True)
                                            ' Tags are compared in lower case, so a picked tag
                                            ' "NAME" also matches "name".
                                            If att.Tag.ToLower = attag.ToLower Then
                                                att.WidthFactor = AttWidth
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ' The commit also runs when the pick was cancelled or was not an attribute; the
                ' transaction then holds no changes.
                ta.Commit()
                ta.Dispose()
            End If

            dLOCK.Dispose()
        Catch ex As System.Exception
            If ta IsNot Nothing Then ta.Dispose()
            dLOCK.Dispose()
            MsgBox("Es ist folgender Fehler aufgetreten:" & vbNewLine & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as TORTERIO_AttWidth, but it sets the text height and remembers its own value in
    ''' as_LastAttHeight.
    ''' </summary>
    <CommandMethod("TORTERIO_AttHeight")>
    Public Shared Sub TORTERIO_AttHeight()
        Dim AccJarFile As New FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        If TORTERIO.RegUpdate.Registration.TORTERIO_isregistered("DrasaRex", "43", "1", AccJarFile.LastWriteTime.ToString("yyyyMMdd"), False, True, "", False) = False Then
            Exit Sub
        End If

        Dim ta As Transaction = Nothing
        Dim doc As Document
        Dim dLOCK As DocumentLock = Nothing
        Try
            doc = Core.Application.DocumentManager.MdiActiveDocument
            dLOCK = doc.LockDocument

            Dim propStrOpt As PromptResult = doc.Editor.GetString("Attributhöhe angeben<" & My.Settings.as_LastAttHeight & ">: ")
            Dim AttHeight As Double
            If propStrOpt.Status = PromptStatus.OK Then
                AttHeight = My.Settings.as_LastAttHeight
                If propStrOpt.StringResult <> String.Empty Then
                    If IsNumeric(propStrOpt.StringResult) Then
                        AttHeight = CDbl(propStrOpt.StringResult)
                        My.Settings.as_LastAttHeight = AttHeight
                        My.Settings.Save()
                    End If
                End If

                ta = doc.TransactionManager.StartTransaction
                Dim getEnt_res As PromptEntityResult = doc.Editor.GetNestedEntity("Attribut auswählen:")
                If getEnt_res.Status = PromptStatus.OK Then
                    Dim attEnt As Entity = ta.GetObject(getEnt_res.ObjectId, OpenMode.ForRead)
                    If TypeOf attEnt Is AttributeReference Then
                        Dim attag As String = DirectCast(attEnt, AttributeReference).Tag

                        Dim ms As BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(ta, doc.Database, OpenMode.ForWrite)
                        For Each objID As ObjectId In ms
                            Dim ent As Entity = ta.GetObject(objID, OpenMode.ForWrite, False, True)
                            If TypeOf ent Is BlockReference Then
                                Dim BlkRef As BlockReference = DirectCast(ent, BlockReference)
                                If Not BlkRef.AttributeCollection Is Nothing Then
                                    If BlkRef.AttributeCollection.Count > 0 Then
                                        For Each attid As ObjectId In BlkRef.AttributeCollection
                                            Dim att As AttributeReference = ta.GetObject(attid, OpenMode.ForWrite, False, True)
                                            If att.Tag.ToLower = attag.ToLower Then
                                                ' The height is set exactly as entered, in drawing
                                                ' units, regardless of the block reference's scale.
                                                att.Height = AttHeight
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ta.Commit()
                ta.Dispose()
            End If
            dLOCK.Dispose()
        Catch ex As System.Exception
            If ta IsNot Nothing Then ta.Dispose()
            dLOCK.Dispose()
            MsgBox("Es ist folgender Fehler aufgetreten:" & vbNewLine & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Assigns a text style to model-space attributes, either those sharing a picked tag or all of
    ''' them.
    ''' </summary>
    <CommandMethod("TORTERIO_AttStyle")>
    Public Shared Sub TORTERIO_AttStyle()
        Dim AccJarFile As New FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        If TORTERIO.RegUpdate.Registration.TORTERIO_isregistered("DrasaRex", "43", "1", AccJarFile.LastWriteTime.ToString("yyyyMMdd"), False, True, "", False) = False Then
            Exit Sub
        End If

        Dim ta As Transaction = Nothing
        Dim doc As Document
        Dim dLOCK As DocumentLock = Nothing
        Try
            doc = Core.Application.DocumentManager.MdiActiveDocument
            dLOCK = doc.LockDocument

            ' Unlike the numeric commands, any non-empty input is taken as the style name and
            ' saved.
            Dim propStrOpt As PromptResult = doc.Editor.GetString("Attributstil angeben<" & My.Settings.as_LastAttStyle & ">: ")
            Dim AttStyle As String
            If propStrOpt.Status = PromptStatus.OK Then
                AttStyle = My.Settings.as_LastAttStyle
                If propStrOpt.StringResult <> String.Empty Then
                    AttStyle = propStrOpt.StringResult
                    My.Settings.as_LastAttStyle = AttStyle
                    My.Settings.Save()
                End If

                ta = doc.TransactionManager.StartTransaction
                Dim justSelAtts As Boolean = False
                ' The style is looked up through the saved setting, which at this point equals
                ' AttStyle because a non-empty input was stored above.
                Dim StyleTr As TextStyleTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getTextStyleDef(ta, doc.Database, My.Settings.as_LastAttStyle, OpenMode.ForRead)
                Dim selectAttName As String = ""
                ' Only the answer "w", in any case, leads to picking an attribute; every other
                ' answer, including an empty one, leaves selectAttName empty.
                Dim selatt_opt As PromptResult = doc.Editor.GetString("Attribut wählen(w) oder Alle(a):")
                If selatt_opt.Status = PromptStatus.OK Then
                    If selatt_opt.StringResult.ToLower = "w" Then
                        Dim getEnt_res As PromptEntityResult = doc.Editor.GetNestedEntity("Attribut auswählen:")
                        If getEnt_res.Status = PromptStatus.OK Then
                            Dim attEnt As Entity = ta.GetObject(getEnt_res.ObjectId, OpenMode.ForRead)
                            If TypeOf attEnt Is AttributeReference Then
                                ' The picked attribute's tag restricts the loop below to
                                ' attributes with that tag.
                                selectAttName = DirectCast(attEnt, AttributeReference).Tag
                            Else
                                justSelAtts = True
                            End If
                        Else
                            ' A cancelled pick, like a pick that is not an attribute, skips the
                            ' loop below, so no attribute is restyled.
                            justSelAtts = True
                        End If
                    Else
                        selectAttName = ""
                    End If
                    Dim ms As BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(ta, doc.Database, OpenMode.ForWrite)
                    If justSelAtts = False Then
                        For Each objID As ObjectId In ms
                            ' The last argument opens entities on locked layers for write, and
                            ' their attributes below likewise, so those are restyled too.
                            Dim ent As Entity = ta.GetObject(objID, OpenMode.ForWrite, False, True)
                            If TypeOf ent Is BlockReference Then
                                Dim BlkRef As BlockReference = DirectCast(ent, BlockReference)
                                If Not BlkRef.AttributeCollection Is Nothing Then
                                    If BlkRef.AttributeCollection.Count > 0 Then
                                        For Each attid As ObjectId In BlkRef.AttributeCollection
                                            Dim att As AttributeReference = ta.GetObject(attid, OpenMode.ForWrite, False, True)
                                            ' An empty selectAttName matches every attribute. For
                                            ' example, answer "a" restyles all attributes, while
                                            ' answer "w" with a picked tag "NR" restyles only tags
                                            ' equal to "nr", ignoring case.
                                            If att.Tag.ToLower = selectAttName.ToLower OrElse selectAttName = "" Then
                                                att.TextStyleId = StyleTr.ObjectId
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ta.Commit()
                ta.Dispose()
            End If
            dLOCK.Dispose()
        Catch ex As System.Exception
            If ta IsNot Nothing Then ta.Dispose()
            dLOCK.Dispose()
            MsgBox("Es ist folgender Fehler aufgetreten:" & vbNewLine & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Syncs only the attribute set of the chosen block: missing attributes are added and undefined
    ''' ones erased, while existing ones keep their properties.
    ''' </summary>
    <CommandMethod("DrasaRexNew")>
    Public Shared Sub drasarexNew()
        Dim AccJarFile As New FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        If TORTERIO.RegUpdate.Registration.TORTERIO_isregistered("DrasaRex", "43", "1", AccJarFile.LastWriteTime.ToString("yyyyMMdd"), False, True, "", False) Then
            drasarex(True)
        Else
            MsgBox("Zur verlängerung Ihrer Lizenz wenden Sie sich bitte an hotline@vendor.example")
        End If
    End Sub
    ''' <summary>
    ''' Full sync: besides adding and removing attributes, existing ones take style, layer,
    ''' linetype, thickness, color, visibility and scaled height from the definition.
    ''' </summary>
    <CommandMethod("DrasaRexAll")>
    Public Shared Sub drasarexAll()
        Dim AccJarFile As New FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        If TORTERIO.RegUpdate.Registration.TORTERIO_isregistered("DrasaRex", "43", "1", AccJarFile.LastWriteTime.ToString("yyyyMMdd"), False, True, "", False) Then
            drasarex(False)
        Else
            MsgBox("Zur verlängerung Ihrer Lizenz wenden Sie sich bitte an hotline@vendor.example")
        End If
    End Sub

    ''' <summary>
    ''' Gets the block name to sync, either from a selected block reference or from typed input, and
    ''' hands it to DoAttSync with JustNewAtts passed through unchanged.
    ''' </summary>
    Public Shared Sub drasarex(JustNewAtts As Boolean)
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        ' Any status other than OK, including Enter with no pick, leads to the typed-name branch
        ' below.
        Dim SelEnt As PromptEntityResult = doc.Editor.GetEntity("Block zum syncronisieren auswählen")
        If SelEnt.Status = PromptStatus.OK Then
            Dim ta As Transaction = Nothing
            Try
                Dim BlkName As String = ""
                ta = doc.TransactionManager.StartTransaction()
                Dim BlkRef As BlockReference = ta.GetObject(SelEnt.ObjectId, OpenMode.ForRead)
                Dim isdynBlk As Boolean = False
                ' A dynamic block reference can carry the name of an anonymous block, so the
                ' dynamic definition's name is used instead and the flag makes DoAttSync search by
                ' dynamic block name.
                If BlkRef.IsDynamicBlock = False Then
                    BlkName = BlkRef.Name
                Else
                    Dim BlkDefTr As BlockTableRecord = DirectCast(ta.GetObject(BlkRef.DynamicBlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                    BlkName = BlkDefTr.Name
                    isdynBlk = True
                End If
                ' This transaction only reads the name and is closed before DoAttSync, which opens
                ' its own transaction and lock.
                ta.Dispose()
                DoAttSync(doc, BlkName, JustNewAtts, isdynBlk)
            Catch ex As System.Exception
                ' Errors while reading the pick, such as a picked entity that is not a block
                ' reference failing the assignment, end the command without a message from this
                ' method.
                If ta IsNot Nothing Then ta.Dispose()
            End Try
        Else
            ' The prompt shows the last typed name, but an empty answer is stored and passed on as
            ' it is, not replaced by the remembered name.
            Dim enterBlkdef_res As PromptResult = doc.Editor.GetString("Blockname zum synchronisieren angeben<" & LastBlockname & ">")
            If enterBlkdef_res.Status = PromptStatus.OK Then
                LastBlockname = enterBlkdef_res.StringResult
                ' Typing "alle" in any case passes every block table record's name, layout records
                ' included, to DoAttSync as a non-dynamic block.
                If enterBlkdef_res.StringResult.ToLower = "alle" Then
                    Dim ta As Transaction = Nothing
                    Try
                        ta = doc.TransactionManager.StartTransaction()
                        Dim bt As BlockTable = ta.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)
                        For Each btrid As ObjectId In bt
                            Dim btr As BlockTableRecord = ta.GetObject(btrid, OpenMode.ForRead)
                            ' Each call opens its own transaction inside this outer one, which
                            ' is committed, as disposing it uncommitted would undo every sync.
                            DoAttSync(doc, btr.Name, JustNewAtts, False)
                        Next
                        ta.Commit()
                        ta.Dispose()
                    Catch ex As System.Exception
                        ta.Dispose()
                    End Try
                Else
                    ' A single typed name is always treated as non-dynamic, so DoAttSync searches
                    ' with getSelectionSet_ByBlockNames rather than the dynamic variant.
                    DoAttSync(doc, enterBlkdef_res.StringResult, JustNewAtts, False)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Works on one block name inside its own transaction and document lock, so in the "alle" loop
    ''' each name is locked and committed separately within the caller's outer transaction.
    ''' </summary>
    Public Shared Sub DoAttSync(doc As Document, Blockname As String, justnewAtts As Boolean, isdynamicBlock As Boolean)
        ' Records the message log position before the sync; it is passed to MessagesErrOccured and
        ' MessagesShow afterwards.
        Dim MsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        Dim ta As Transaction = Nothing
        Dim dLOCK As DocumentLock = Nothing
        Try
            ta = doc.TransactionManager.StartTransaction()
            dLOCK = doc.LockDocument
            ' The name lookup ignores case; an unknown name goes straight to the commit with
            ' nothing changed.
            Dim currBlkDef As BlockTableRecord = GetBlocktabRecByName(doc, ta, Blockname)
            If currBlkDef IsNot Nothing Then
                ' Only the AttributeDefinition entities of the definition are kept, in the order
                ' they appear in it.
                Dim DefinedAtts As New List(Of AttributeDefinition)
                For Each attID As ObjectId In currBlkDef
                    Dim definedAtt As Entity = ta.GetObject(attID, OpenMode.ForRead)
                    If TypeOf definedAtt Is AttributeDefinition Then
                        DefinedAtts.Add(definedAtt)
                    End If
                Next

                Dim BlkSel As SelectionSet = Nothing
                Dim BlkRefs As DBObjectCollection = Nothing
                ' Non-dynamic references come from a selection filtered by block name and are
                ' opened for write through the shared helper.
                If isdynamicBlock = False Then
                    BlkSel = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(doc.Editor, Blockname, "*", False, False, "")
                    BlkRefs = TORTERIOAcadConn.TORTERIOAcTools.SelectionSet_to_DBObjectCollection(BlkSel, ta, OpenMode.ForWrite)
                Else
                    ' Dynamic references come as an id collection from a helper that searches by
                    ' dynamic block name, and each one is opened for write here.
                    Dim BlkSub_selset As ObjectIdCollection = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByDynamicBlockNames(doc.Editor, ta, Blockname, "*", False, False, "")
                    BlkRefs = New DBObjectCollection
                    For Each objID As ObjectId In BlkSub_selset
                        BlkRefs.Add(ta.GetObject(objID, OpenMode.ForWrite))
                    Next
                End If

                If BlkRefs IsNot Nothing Then
                    If BlkRefs.Count > 0 Then
                        For Each blkObj As DBObject In BlkRefs
                            Dim BlkRef As BlockReference = DirectCast(blkObj, BlockReference)
                            SyncBlk(ta, BlkRef, DefinedAtts, justnewAtts)
                        Next
                    End If
                End If
            End If
            ta.Commit()
            ta.Dispose()
            dLOCK.Dispose()
            ' Messages are shown only when an error was logged relative to MsgID, so a sync
            ' without errors shows nothing.
            If TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(MsgID) = True Then
                TORTERIOTools.TORTERIOMessaging.MessagesShow(MsgID, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
            End If

        Catch ex As System.Exception
            ' Disposing the uncommitted transaction rolls back the whole sync for this block
            ' name, and the error is shown.
            If ta IsNot Nothing Then ta.Dispose()
            If dLOCK IsNot Nothing Then dLOCK.Dispose()
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Synchronisieren von " & Blockname, "DrasaRex.AttSync.DoAttSync", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
            TORTERIOTools.TORTERIOMessaging.MessagesShow(MsgID, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Brings one block reference in line with the definition's attribute list: each definition is
    ''' first matched or created by tag, then any reference attribute whose tag is not defined is
    ''' erased.
    ''' </summary>
    Private Shared Sub SyncBlk(ta As Transaction, blk As BlockReference, atts As List(Of AttributeDefinition), justnewAtts As Boolean)
        For Each attdef As AttributeDefinition In atts
            ' Looks up the reference's attribute with this definition's tag; Nothing means the
            ' definition is new for this reference.
            Dim syncAtt As AttributeReference = TORTERIOAcadConn.TORTERIOAcTools.BlockRefGetAttRef(ta, blk.AttributeCollection, attdef.Tag, OpenMode.ForWrite)
            If syncAtt IsNot Nothing Then
                ' In DrasaRexNew mode, existing attributes keep their values and properties.
                If justnewAtts = False Then
                    syncAtt.TextStyleId = attdef.TextStyleId
                    ' The height follows the reference's Y scale: definition height 2.5 on a
                    ' reference scaled 2 in Y gives 5. The text value itself is left unchanged.
                    syncAtt.Height = attdef.Height * blk.ScaleFactors.Y
                    syncAtt.LayerId = attdef.LayerId
                    syncAtt.Invisible = attdef.Invisible
                    syncAtt.LinetypeId = attdef.LinetypeId
                    syncAtt.Thickness = attdef.Thickness
                    syncAtt.ColorIndex = attdef.ColorIndex
                    syncAtt.Color = attdef.Color
                End If
            Else
                ' A missing attribute gets the definition's default text string.
                Dim newatt As New AttributeReference
                newatt.Tag = attdef.Tag
                newatt.TextString = attdef.TextString
                newatt.TextStyleId = attdef.TextStyleId
                newatt.Height = attdef.Height
                newatt.LayerId = attdef.LayerId
                newatt.Invisible = attdef.Invisible
                newatt.LinetypeId = attdef.LinetypeId
                newatt.Thickness = attdef.Thickness
                newatt.ColorIndex = attdef.ColorIndex
                newatt.Color = attdef.Color
                ' SetAttributeFromBlock takes the definition's properties and places the attribute
                ' through the reference's transform, so position, rotation and scale follow the
                ' block reference.
                newatt.SetAttributeFromBlock(attdef, blk.BlockTransform)
                blk.AttributeCollection.AppendAttribute(newatt)
                ' The new attribute is appended to the reference before it is registered with the
                ' transaction, so the reference owns it and it is committed together with the
                ' reference.
                ta.AddNewlyCreatedDBObject(newatt, True)
            End If
        Next

        ' Runs after the add loop, so newly appended attributes are checked as well; their tags
        ' are always defined, so they stay.
        For Each attid As ObjectId In blk.AttributeCollection
            Dim currAtt As AttributeReference = DirectCast(ta.GetObject(attid, OpenMode.ForWrite), AttributeReference)
            Dim defined As Boolean = False
            ' With an empty definition list, defined stays False for every attribute, so a
            ' definition without attributes strips all attributes from its references.
            For Each defAtt In atts
                If currAtt.Tag.ToLower = defAtt.Tag.ToLower Then
                    defined = True
                    Exit For
                End If
            Next
            ' Attributes whose tag is not in the definition are erased with their values. This
            ' runs in both modes, so DrasaRexNew also removes obsolete attributes.
            If defined = False Then currAtt.Erase()
        Next

    End Sub
    ''' <summary>
    ''' Scans the block table linearly, comparing names without regard to case, and returns the
    ''' first match or Nothing.
    ''' </summary>
    Private Shared Function GetBlocktabRecByName(doc As Document, ta As Transaction, blockname As String) As BlockTableRecord
        Dim bt As BlockTable = ta.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)
        For Each bit As ObjectId In bt
            Dim btr As BlockTableRecord = ta.GetObject(bit, OpenMode.ForRead)
            If btr.Name.ToLower = blockname.ToLower Then
                Return btr
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Remembered name shown as the default in the block name prompt, shared across documents for
    ''' the session.
    ''' </summary>
    Private Shared LastBlockname As String = ""

#Region "Attribute Editor"
    ''' <summary>
    ''' Declared WithEvents so pAcadDocMan_DocumentActivated is attached as soon as AttEditLoad
    ''' assigns the document collection.
    ''' </summary>
    Private Shared WithEvents pAcadDocMan As Autodesk.AutoCAD.ApplicationServices.DocumentCollection
    ''' <summary>
    ''' Editor of the document whose selection events are handled; it is switched whenever another
    ''' document is activated.
    ''' </summary>
    Private Shared WithEvents pAcadDocEd As Editor
    ''' <summary>
    ''' True while the EnteringQuiescentState handler is attached, so a series of selection events
    ''' attaches it only once.
    ''' </summary>
    Private Shared pAcadDocED_WaitingForQuiescent As Boolean = False


    ''' <summary>
    ''' Opens the attribute palette and starts following the selection of the active document.
    ''' </summary>
    <CommandMethod("TORTERIOAttEdit")>
    Public Shared Sub AttEditLoad()
        Dim AccJarFile As New FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        If TORTERIO.RegUpdate.Registration.TORTERIO_isregistered("DrasaRex", "43", "1", AccJarFile.LastWriteTime.ToString("yyyyMMdd"), False, True, "", False) = False Then
            Exit Sub
        End If

        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Try
            ' The fixed GUID lets AutoCAD keep the palette's size and position between sessions.
            pAttEditPalette = New PaletteSet("TorteRioAttEdit", New Guid("332E4695-23DD-4A71-9A15-79630D9E14AA"))
            pAttEditPalette.MinimumSize = New System.Drawing.Size(250, 400)
            pUCAttEdit = New UC_AttEdit
            pAttEditPalette.Add("Attributbearbeitung", pUCAttEdit)
            pAttEditPalette.Activate(0)
            pAttEditPalette.Visible = True
            '------------------ Dokumentevents
            pAcadDocMan = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
            pAcadDocEd = pAcadDocMan.MdiActiveDocument.Editor

            ' Removing first stops a repeated TORTERIOAttEdit from attaching the handlers twice to
            ' the same editor; removing a handler that was never added has no effect.
            RemoveHandler pAcadDocEd.SelectionAdded, AddressOf AcadDocED_SelSetObjectAdded
            RemoveHandler pAcadDocEd.SelectionRemoved, AddressOf AcadDocED_SelSetObjectRemoved

            AddHandler pAcadDocEd.SelectionAdded, AddressOf AcadDocED_SelSetObjectAdded
            AddHandler pAcadDocEd.SelectionRemoved, AddressOf AcadDocED_SelSetObjectRemoved
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Moves the selection handlers from the previous document's editor to the newly activated one
    ''' and tells the palette about the document change.
    ''' </summary>
    Private Shared Sub pAcadDocMan_DocumentActivated(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs) Handles pAcadDocMan.DocumentActivated
        RemoveHandler pAcadDocEd.SelectionAdded, AddressOf AcadDocED_SelSetObjectAdded
        RemoveHandler pAcadDocEd.SelectionRemoved, AddressOf AcadDocED_SelSetObjectRemoved

        pAcadDocEd = e.Document.Editor
        AddHandler pAcadDocEd.SelectionAdded, AddressOf AcadDocED_SelSetObjectAdded
        AddHandler pAcadDocEd.SelectionRemoved, AddressOf AcadDocED_SelSetObjectRemoved
        ' pUCAttEdit is set in AttEditLoad before pAcadDocMan, so it exists whenever this handler
        ' can fire.
        pUCAttEdit.DocChanged(e.Document)
    End Sub
    ''' <summary>
    ''' The selection is not read here; the handler only arranges for EnteringQuiescentState to read
    ''' it with SelectImplied once the editor is idle.
    ''' </summary>
    Private Shared Sub AcadDocED_SelSetObjectAdded(ByVal sender As Object, ByVal e As SelectionAddedEventArgs)
        If pAcadDocED_WaitingForQuiescent = False Then
            AddHandler pAcadDocEd.EnteringQuiescentState, AddressOf AcadDocED_EnteringQuiescentState
        End If
        pAcadDocED_WaitingForQuiescent = True
    End Sub
    ''' <summary>
    ''' Same deferral as for added objects, so removals also refresh the palette.
    ''' </summary>
    Private Shared Sub AcadDocED_SelSetObjectRemoved(ByVal sender As Object, ByVal e As SelectionRemovedEventArgs)
        If pAcadDocED_WaitingForQuiescent = False Then
            AddHandler pAcadDocEd.EnteringQuiescentState, AddressOf AcadDocED_EnteringQuiescentState
        End If
        pAcadDocED_WaitingForQuiescent = True
    End Sub
    ''' <summary>
    ''' Runs once per series of selection changes: it detaches itself and clears the flag, so the
    ''' next selection change attaches it again.
    ''' </summary>
    Private Shared Sub AcadDocED_EnteringQuiescentState(ByVal sender As Object, ByVal e As System.EventArgs)
        pAcadDocED_WaitingForQuiescent = False
        RemoveHandler pAcadDocEd.EnteringQuiescentState, AddressOf AcadDocED_EnteringQuiescentState
        Try
            Dim scanSelSetRes As PromptSelectionResult = pAcadDocEd.SelectImplied

            ' An OK result with zero objects calls nothing, so the palette keeps its last content.
            If scanSelSetRes IsNot Nothing AndAlso scanSelSetRes.Status = PromptStatus.OK Then
                Dim PickFirstSelSet As SelectionSet = scanSelSetRes.Value
                If PickFirstSelSet IsNot Nothing AndAlso PickFirstSelSet.Count > 0 Then
                    pUCAttEdit.SelectionChanged(pAcadDocEd.Document, PickFirstSelSet)
                End If
            Else
                ' Any status other than OK, such as no implied selection, clears the palette by
                ' passing Nothing.
                pUCAttEdit.SelectionChanged(pAcadDocEd.Document, Nothing)
            End If
        Catch ex As System.Exception
            ' Errors here are only added to the message log; nothing in this handler shows them.
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Auswertung von PickFirstSelSet", "TORTERIO.OOC.OOCAcadDocEvents.AcadDocED_EnteringQuiescentState", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
        End Try
    End Sub
#End Region

End Class
