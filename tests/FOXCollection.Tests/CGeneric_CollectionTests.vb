Imports FOXCollection

Public Class CGeneric_CollectionTests

    ' The subclasses' ToList casts this array to their own element type.
    Private Class CNames
        Inherits CGeneric_Collection
        Public Function ToList() As List(Of String)
            Return CType(BaseGetAllValues(GetType(String)), String()).ToList
        End Function
    End Class

    <Fact>
    Public Sub KeyedItemsAreFoundByKeyAnyCaseAndByOneBasedPosition()
        Dim colItems As New CGeneric_Collection
        colItems.Add("first", "A")
        colItems.Add("second")
        colItems.Add("third", "C")

        Assert.Equal(3, colItems.Count)
        Assert.Equal("first", colItems.ItemByIndex(1))
        Assert.Equal("third", colItems.ItemByKey("c"))
        Assert.True(colItems.ItemExists("a"))
        Assert.False(colItems.ItemExists(4))
        Assert.Null(colItems.ItemByIndex(0))
        Assert.Null(colItems.ItemByKey("B"))
        Assert.Equal({"first", "second", "third"}, colItems.Cast(Of String))
    End Sub

    <Fact>
    Public Sub TakenKeyIsRefusedUntilRemoved()
        Dim colItems As New CGeneric_Collection
        colItems.Add("old", "A")

        Assert.Throws(Of ArgumentException)(Sub() colItems.Add("new", "a"))
        colItems.Remove("A")
        colItems.Add("new", "A")
        Assert.Equal("new", colItems.ItemByKey("A"))
        Assert.Throws(Of ArgumentException)(Sub() colItems.Remove("B"))
    End Sub

    <Fact>
    Public Sub RemoveAtShiftsLaterItemsAndDropsTheirKey()
        Dim colItems As New CGeneric_Collection
        colItems.Add("one", "1")
        colItems.Add("two", "2")
        colItems.Add("three", "3")

        colItems.RemoveAt(2)

        Assert.Equal("three", colItems.ItemByIndex(2))
        Assert.False(colItems.ItemExists("2"))
        Assert.Equal("three", colItems.ItemByKey("3"))
    End Sub

    <Fact>
    Public Sub AddAlphaKeepsKeysInOrder()
        Dim colItems As New CNames
        colItems.AddAlpha("m", "M")
        colItems.AddAlpha("b", "b")
        colItems.AddAlpha("z", "Z")
        colItems.AddAlpha("c", "C")

        Assert.Equal({"b", "c", "m", "z"}, colItems.ToList())
    End Sub

    Private Class CLetterItem
        Public Property Letter As String
    End Class

    ' Records each SetChanged call's publishing flag.
    Private Class CLetterItems
        Inherits CLetterConnections(Of CLetterItem)
        Public ReadOnly Changes As New List(Of Boolean)
        Public Sub New()
            MyBase.New(Function(o) o.Letter, Sub(o, s) o.Letter = s)
        End Sub
        Public Function AddItem(ByVal strLetter As String) As Boolean
            Return AddConnection(New CLetterItem With {.Letter = strLetter})
        End Function
        Public Function Move(ByVal strOld As String, ByVal strNew As String) As Boolean
            Return UpdateConnection(strOld, strNew, Sub(o) Exit Sub, False)
        End Function
        Protected Overrides Sub SetChanged(ByVal blnRequiresPublishing As Boolean)
            Changes.Add(blnRequiresPublishing)
        End Sub
    End Class

    <Fact>
    Public Sub ConnectionsTakeOneFreeLetterAToZAndANewLetterRequiresPublishing()
        Dim colItems As New CLetterItems
        Assert.True(colItems.AddItem(" a "))
        Assert.True(colItems.AddItem("B"))
        Assert.False(colItems.AddItem("b"))
        Assert.False(colItems.AddItem("AB"))
        Dim strLetter As String = ""
        Assert.True(colItems.GetNextAvailableLetter(strLetter, "c"))
        Assert.Equal("D", strLetter)

        Assert.False(colItems.Move("A", "B"))
        Assert.True(colItems.Move("a", " c"))
        Assert.Equal("C", CType(colItems.ItemByKey("C"), CLetterItem).Letter)
        Assert.False(colItems.Move("C", "C"))
        Assert.Equal({True, True, True, False}, colItems.Changes)
    End Sub

    <Fact>
    Public Sub ObservableDictionaryWritesThroughAndReportsAddOrReplace()
        Dim dicRecord As New Dictionary(Of String, Object) From {{"Name", "x"}}
        Dim objRecord As New ObservableDictionary(Of String, Object)(dicRecord)
        Dim lstActions As New List(Of String)
        AddHandler objRecord.CollectionChanged, Sub(s, e) lstActions.Add(e.Action.ToString)

        objRecord("Name") = "y"
        objRecord("City") = "z"

        Assert.Same(dicRecord, objRecord.Dictionary)
        Assert.Equal("y", dicRecord("Name"))
        Assert.True(objRecord.ContainsKey("City"))
        Assert.Equal({"Replace", "Add"}, lstActions)
    End Sub

End Class
