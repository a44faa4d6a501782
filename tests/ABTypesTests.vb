Imports FordAsBuiltTool

''' <summary>
''' The comparison rules that the marking of differing digits rests on.
''' </summary>
Public Class ABTypesTests

    <Fact>
    Public Sub BytesWithoutCounterpartAreFullyDifferentAndTheOtherModuleGainsNoBlocks()
        Dim Mine As New ABTypes.cNode
        Mine.FindNodeData(1, 1).Data.AddRange({&H3A, &H12})
        Mine.FindNodeData(2, 1).Data.Add(&H55)
        Dim Other As New ABTypes.cNode
        Other.FindNodeData(1, 1).Data.Add(&H38)

        Mine.CompareData(Other)

        Assert.Equal(New Byte() {&H2, &HFF}, Mine.DataList(0).Match)
        Assert.Equal(New Byte() {&HFF}, Mine.DataList(1).Match)
        Assert.Single(Other.DataList)
    End Sub

End Class
