' Reads one block reference's attributes into a tag-keyed dictionary and collects, for each tag,
' the distinct values that same tag carries across the block references found by name. TORTERIOBlk
' gathers the data in its constructor, using the caller's open transaction. TORTERIOAtt keeps the
' current value, the list of seen values, and a description, which this code leaves empty. The
' dictionary is what F_AttEdit binds and writes back.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Public Class TORTERIOBlk
    Private pHandle As String
    ''' <summary>
    ''' Keyed by attribute tag and kept in the dictionary's default string order, which is the row
    ''' order in the edit grid.
    ''' </summary>
    Private pAtts As SortedDictionary(Of String, TORTERIOAtt)
    Private pobjectid As ObjectId

    Public Property Handle As String
        Get
            Return pHandle
        End Get
        Set(value As String)
            pHandle = value
        End Set
    End Property
    Public Property Atts As SortedDictionary(Of String, TORTERIOAtt)
        Get
            Return pAtts
        End Get
        Set(value As SortedDictionary(Of String, TORTERIOAtt))
            pAtts = value
        End Set
    End Property
    Public Property ObjectID As ObjectId
        Get
            Return pobjectid
        End Get
        Set(value As ObjectId)
            pobjectid = value
        End Set
    End Property
    Public Sub New(ByVal doc As Document, ByVal ta As Transaction, ByVal blk As BlockReference)
        pHandle = blk.Handle.Value.ToString
        pobjectid = blk.ObjectId
        ' Is Nothing when the lookup throws, so callers must check it before binding.
        pAtts = GetAttValsByBlock(doc, ta, blk)
    End Sub
    Private Shared Function GetAttValsByBlock(ByVal doc As Document, ByVal ta As Transaction, ByVal blk As BlockReference) As SortedDictionary(Of String, TORTERIOAtt)
        Try


            'get all blockreferences of this type
            Dim ed As Editor = doc.Editor
            ' The selection is built from blk.Name. Every object later opened through ta is read
            ' while ta is still active, so the caller must keep that transaction open until the
            ' constructor returns.
            Dim ss As SelectionSet = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(ed, blk.Name, "*", False, False, "")
            Dim lst_blk As DBObjectCollection = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.SelectionSet_to_DBObjectCollection(ss, ta, OpenMode.ForRead)


            'initialize the dictionary by the attributes of the given blk
            'this procedere will define the structure of attributes
            Dim returnDict As New SortedDictionary(Of String, TORTERIOAtt)
            For Each obj As ObjectId In blk.AttributeCollection
                Dim objRef As AttributeReference = ta.GetObject(obj, OpenMode.ForRead)
                ' On a repeated tag, the first reference's text becomes AttVal and later ones are
                ' skipped.
                If Not returnDict.ContainsKey(objRef.Tag) Then
                    returnDict.Add(objRef.Tag, New TORTERIOAtt(objRef.Tag, "", objRef.TextString))
                Else
                    Continue For
                End If
            Next

            'then proof the value of each attribute within all found blockreferences
            For Each b As BlockReference In lst_blk
                ' Only tags that already exist on blk are gathered; extra tags on other references
                ' are ignored.
                For Each obj As ObjectId In b.AttributeCollection
                    Dim objRef As AttributeReference = ta.GetObject(obj, OpenMode.ForRead)
                    If returnDict.ContainsKey(objRef.Tag) Then
                        ' References with values "A", "B", "A" for one tag yield the AttVals list
                        ' {"A", "B"}, in the order first seen.
                        returnDict.Item(objRef.Tag).AddAttVal(objRef.TextString)
                    End If
                Next
            Next
            Return returnDict
        Catch ex As Exception
            ' Any failure discards the partial results rather than returning them.
            Return Nothing

        End Try
    End Function
End Class

Public Class TORTERIOAtt
    Private pAttTag As String
    Private pAttDesc As String
    Private pAttVal As String
    Private pAttVals As List(Of String)

    Public Property AttTag As String
        Get
            Return pAttTag
        End Get
        Set(value As String)
            pAttTag = value
        End Set
    End Property
    Public Property AttDesc As String
        Get
            Return pAttDesc
        End Get
        Set(value As String)
            pAttDesc = value
        End Set
    End Property
    Public Property AttVal As String
        Get
            Return pAttVal
        End Get
        Set(value As String)
            pAttVal = value
        End Set
    End Property
    Public Property AttVals As List(Of String)
        Get
            Return pAttVals
        End Get
        Set(value As List(Of String))
            pAttVals = value
        End Set
    End Property

    Public Sub New(ByVal tattTag As String, ByVal tAttDesc As String, ByVal tAttVal As String, ByVal tAttVals As List(Of String))
        pAttTag = tattTag
        pAttDesc = tAttDesc
        pAttVal = tAttVal
        pAttVals = tAttVals
    End Sub
    ''' <summary>
    ''' Starts with an empty list, so AddAttVal can append to it straight away.
    ''' </summary>
    Public Sub New(ByVal tattTag As String, ByVal tAttDesc As String, ByVal tAttVal As String)
        pAttTag = tattTag
        pAttDesc = tAttDesc
        pAttVal = tAttVal
        pAttVals = New List(Of String)
    End Sub

    Public Sub AddAttVal(ByVal val As String)
        ' The comparison is case-sensitive, so "a" and "A" are both kept.
        If Not pAttVals.Contains(val) Then
            pAttVals.Add(val)
        End If
    End Sub

End Class
