Imports System.Xml.Serialization

''' <summary>
''' The listings that the display steps through, and its place among them. Each load replaces
''' Properties whole. XmlSerializer writes and reads this class as rsdata.xml: only Properties is
''' written, never the order or the place in the show.
''' </summary>
Public Class PropertySlideShow
    Private _properties As List(Of PropertyRecord)
    Private _random As Boolean
    Private ReadOnly _shuffler As New System.Random()

    ''' <summary>
    ''' Indexes into Properties in the order they are shown; _position is the current one. The
    ''' order is built again whenever its length no longer matches the list, since loaders fill the
    ''' list after assigning it.
    ''' </summary>
    Private ReadOnly _order As New List(Of Integer)
    Private _position As Integer

    Public Property Properties As List(Of PropertyRecord)
        Get
            Return _properties
        End Get
        Set(value As List(Of PropertyRecord))
            _properties = value
            _order.Clear()
            _position = 0
        End Set
    End Property

    ''' <summary>
    ''' True shuffles the order so that each property comes once a round. Switching it while the
    ''' show plays keeps the current property where it is and reorders the rest.
    ''' </summary>
    <XmlIgnore>
    Public Property Random As Boolean
        Get
            Return _random
        End Get
        Set(value As Boolean)
            If value <> _random Then
                Dim current As PropertyRecord = CurrentProperty
                _random = value
                Reorder(current)
            End If
        End Set
    End Property

    Public ReadOnly Property CurrentProperty As PropertyRecord
        Get
            Return PropertyAt(0)
        End Get
    End Property

    ''' <summary>
    ''' The property that MoveNext would reach.
    ''' </summary>
    Public ReadOnly Property NextProperty As PropertyRecord
        Get
            Return PropertyAt(1)
        End Get
    End Property

    ''' <summary>
    ''' The property that MovePrevious would reach.
    ''' </summary>
    Public ReadOnly Property PreviousProperty As PropertyRecord
        Get
            Return PropertyAt(-1)
        End Get
    End Property

    Public Sub MoveFirst()
        Order()
        _position = 0
    End Sub

    ''' <summary>
    ''' After the last property the show comes back to the first.
    ''' </summary>
    Public Sub MoveNext()
        _position = Wrap(1)
    End Sub

    ''' <summary>
    ''' Before the first property the show goes to the last.
    ''' </summary>
    Public Sub MovePrevious()
        _position = Wrap(-1)
    End Sub

    ''' <summary>
    ''' Nothing when there are no properties.
    ''' </summary>
    Private Function PropertyAt(offset As Integer) As PropertyRecord
        If Order().Count = 0 Then Return Nothing
        Return _properties(_order(Wrap(offset)))
    End Function

    Private Function Wrap(offset As Integer) As Integer
        Dim count As Integer = Order().Count
        If count = 0 Then Return 0
        Return ((_position + offset) Mod count + count) Mod count
    End Function

    Private Function Order() As List(Of Integer)
        Dim count As Integer = If(_properties Is Nothing, 0, _properties.Count)
        If _order.Count <> count Then Reorder(Nothing)
        Return _order
    End Function

    ''' <summary>
    ''' Builds the order from the start of the list, or shuffled when Random is on. keep, when it
    ''' is in the list, stays the current property: first in a shuffled order, at its own index
    ''' otherwise.
    ''' </summary>
    Private Sub Reorder(keep As PropertyRecord)
        _order.Clear()
        _position = 0
        If _properties Is Nothing Then Exit Sub
        For i As Integer = 0 To _properties.Count - 1
            _order.Add(i)
        Next
        Dim kept As Integer = If(keep Is Nothing, -1, _properties.IndexOf(keep))
        If _random Then
            For i As Integer = _order.Count - 1 To 1 Step -1
                Dim j As Integer = _shuffler.Next(i + 1)
                Dim swap As Integer = _order(i)
                _order(i) = _order(j)
                _order(j) = swap
            Next
            If kept >= 0 Then
                _order.Remove(kept)
                _order.Insert(0, kept)
            End If
        ElseIf kept >= 0 Then
            _position = kept
        End If
    End Sub
End Class
