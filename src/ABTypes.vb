''' <summary>
''' Holds vehicle data as a tree: a vehicle owns nodes keyed by a 16-bit ID, and each node owns byte
''' records keyed by a Block and Group pair. FindNode and FindNodeData look entries up by key and,
''' unless told not to, append a new empty entry, so repeated calls with one key share one object.
''' CompareData pairs each record of one node with the same-keyed record of another node and stores
''' their bytewise XOR in Match. SortAll orders nodes by ID and records by Block, then Group, using
''' fresh instances as comparers.
''' </summary>
Class ABTypes
    Public Class Node_Data
        Implements IComparer(Of Node_Data)
        Public Block As UShort
        Public Group As UShort
        Public Match As New List(Of Byte)
        Public Data As New List(Of Byte)

        ''' <summary>
        ''' Orders by Block first, and Group only breaks ties. Equal keys return 0, so duplicate
        ''' keys end up in no fixed order under List.Sort.
        ''' </summary>
        Public Function Compare(ByVal Item1 As Node_Data, ByVal Item2 As Node_Data) As Integer Implements IComparer(Of Node_Data).Compare
            If Item1.Block < Item2.Block Then Return -1
            If Item1.Block > Item2.Block Then Return 1
            If Item1.Group < Item2.Group Then Return -1
            If Item1.Group > Item2.Group Then Return 1
            Return 0
        End Function

        ''' <summary>
        ''' Match gets one byte per Data byte: zero where both records agree, their XOR where they
        ''' differ, and &amp;HFF past the end of a shorter or missing record. For example, Data
        ''' {1,2,3} against {1,6} gives Match {0,4,&amp;HFF}. Extra bytes in CompareData are
        ''' ignored.
        ''' </summary>
        Public Sub MatchData(ByVal CompareData As Node_Data)
            Match.Clear()
            For I As Integer = 0 To Data.Count - 1
                If CompareData IsNot Nothing AndAlso I < CompareData.Data.Count Then
                    Match.Add(Data(I) Xor CompareData.Data(I))
                Else
                    Match.Add(&HFF)
                End If
            Next
        End Sub
    End Class

    Public Class cNode
        Implements IComparer(Of cNode)
        Public NodeID As UShort
        Public DataList As New List(Of Node_Data)

        Public Function FindNodeData(ByVal Block As UShort, ByVal Group As UShort, Optional ByVal Create As Boolean = True) As Node_Data
            Dim Data As Node_Data = Nothing
            For Each O In DataList
                If O.Block = Block AndAlso O.Group = Group Then
                    Data = O
                    Exit For
                End If
            Next
            ' With Create False, a missing key returns Nothing instead of adding an entry;
            ' CompareData relies on this to pass a null to MatchData.
            If Create = False Then
                Return Data
            End If
            If Data Is Nothing Then
                Data = New Node_Data
                DataList.Add(Data)
                With Data
                    .Block = Block
                    .Group = Group
                End With
            End If
            Return Data
        End Function

        Public Function Compare(ByVal Item1 As cNode, ByVal Item2 As cNode) As Integer Implements IComparer(Of cNode).Compare
            If Item1.NodeID < Item2.NodeID Then Return -1
            If Item1.NodeID > Item2.NodeID Then Return 1
            Return 0
        End Function

        Public Sub CompareData(ByVal CompareNode As cNode)
            If CompareNode Is Nothing Then
                Return
            End If
            Dim D As Node_Data
            For Each OD In DataList
                ' The lookup does not create entries, so CompareNode is left unchanged, and its
                ' records with no counterpart here are never compared.
                D = CompareNode.FindNodeData(OD.Block, OD.Group, False)
                OD.MatchData(D)
            Next
        End Sub
    End Class

    Public Class cVehicle
        Public VIN As String = String.Empty
        Public Data As New List(Of Byte)
        Public Nodes As New List(Of cNode)
        Public Function FindNode(ByVal NodeID As UShort, Optional ByVal Create As Boolean = True) As cNode
            Dim Node As cNode = Nothing
            For Each O In Nodes
                If O.NodeID = NodeID Then
                    Node = O
                    Exit For
                End If
            Next
            If Create = False Then
                Return Node
            End If
            If Node Is Nothing Then
                Node = New cNode
                Nodes.Add(Node)
                Node.NodeID = NodeID
            End If
            Return Node
        End Function
        Public Sub SortAll()
            ' The new cNode serves only as the comparer; its own fields are never read.
            Nodes.Sort(New cNode)
            For Each N In Nodes
                N.DataList.Sort(New Node_Data)
            Next
        End Sub

    End Class
End Class
