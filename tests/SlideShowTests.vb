Imports Carousel
Imports Xunit

''' <summary>
''' Stepping through a PropertySlideShow as Window1.ChangeProperty does.
''' </summary>
Public Class SlideShowTests
    ''' <summary>
    ''' Builds count records with ids "0" to count-1 in list order, then calls MoveFirst so the
    ''' current property is the start of whichever order Random selects.
    ''' </summary>
    Private Shared Function Show(count As Integer, random As Boolean) As PropertySlideShow
        Dim s As New PropertySlideShow
        ' Window1 sets Random on a new slideshow before the load assigns its list.
        s.Random = random
        Dim lst As New List(Of PropertyRecord)
        For i As Integer = 0 To count - 1
            lst.Add(New PropertyRecord With {.PropertyId = CStr(i)})
        Next
        s.Properties = lst
        s.MoveFirst()
        Return s
    End Function

    ''' <summary>
    ''' Takes one step each way from the current property, checking that the neighbours name
    ''' where the moves go; returns the property it stepped forward to.
    ''' </summary>
    Private Shared Function StepChecked(s As PropertySlideShow) As PropertyRecord
        ' Assert.Same checks identity, so every neighbour must be the very record that the
        ' matching move lands on, not merely an equal one.
        Dim here As PropertyRecord = s.CurrentProperty
        Dim before As PropertyRecord = s.PreviousProperty
        s.MovePrevious()
        Assert.Same(before, s.CurrentProperty)
        Assert.Same(here, s.NextProperty)
        s.MoveNext()
        Assert.Same(here, s.CurrentProperty)
        Dim ahead As PropertyRecord = s.NextProperty
        s.MoveNext()
        Assert.Same(ahead, s.CurrentProperty)
        Assert.Same(here, s.PreviousProperty)
        Return ahead
    End Function

    <Fact>
    Public Sub SteppingWrapsBothWays()
        ' With three records, PreviousProperty of "0" is "2", and four forward steps give 1, 2, 0,
        ' 1, wrapping past the end.
        Dim s As PropertySlideShow = Show(3, False)
        Assert.Equal("0", s.CurrentProperty.PropertyId)
        Assert.Equal("2", s.PreviousProperty.PropertyId)
        Assert.Equal({"1", "2", "0", "1"}, Enumerable.Range(0, 4).Select(Function(i) StepChecked(s).PropertyId))
        s.MoveFirst()
        ' Moving back from the first record wraps to the last, "2".
        s.MovePrevious()
        Assert.Equal("2", s.CurrentProperty.PropertyId)
    End Sub

    <Fact>
    Public Sub NoPropertiesMeansNoCurrentProperty()
        ' A new slideshow with no list assigned must take every move without throwing and still
        ' have no current property.
        Dim s As New PropertySlideShow
        Assert.Null(s.CurrentProperty)
        s.MoveFirst()
        s.MoveNext()
        s.MovePrevious()
        Assert.Null(s.CurrentProperty)
        ' An empty list in random mode likewise has no next property.
        Assert.Null(Show(0, True).NextProperty)
    End Sub

    <Fact>
    Public Sub RandomRoundShowsEachPropertyOnce()
        Dim s As PropertySlideShow = Show(12, True)
        Dim first As PropertyRecord = s.CurrentProperty
        Dim round As New List(Of String) From {first.PropertyId}
        ' Twelve checked steps collect thirteen ids: the starting record plus each one stepped to.
        For i As Integer = 1 To 12
            round.Add(StepChecked(s).PropertyId)
        Next
        ' Twelve steps come back to where the round began, having shown all twelve once.
        Assert.Same(first, s.CurrentProperty)
        Assert.Equal(12, round.Take(12).Distinct().Count())
        ' This fails only if the random order happened to come out as 0 to 11.
        Assert.NotEqual(Enumerable.Range(0, 12).Select(Function(i) CStr(i)), round.Take(12))
    End Sub

    <Fact>
    Public Sub SwitchingRandomKeepsTheCurrentProperty()
        ' Two forward steps in list order make "2" the current record.
        Dim s As PropertySlideShow = Show(8, False)
        s.MoveNext()
        s.MoveNext()
        Dim current As PropertyRecord = s.CurrentProperty
        s.Random = True
        Assert.Same(current, s.CurrentProperty)
        Dim seen As New HashSet(Of PropertyRecord) From {current}
        ' The current record plus seven steps must cover all eight records.
        For i As Integer = 1 To 7
            seen.Add(StepChecked(s))
        Next
        Assert.Equal(8, seen.Count)

        current = s.CurrentProperty
        s.Random = False
        Assert.Same(current, s.CurrentProperty)
        ' With Random off, the next record follows list order: id n leads to (n + 1) Mod 8, so 7
        ' leads to 0.
        Assert.Equal(CStr((CInt(current.PropertyId) + 1) Mod 8), s.NextProperty.PropertyId)
    End Sub
End Class
