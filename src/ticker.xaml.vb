' Reads an RSS document from a URL into a list of feed items and shows them as a horizontally
' scrolling row of bold titles with small dates inside the stkTicker panel. Setting the feed URL
' reads the feed at once. Each read rebuilds the row, restarts the refresh timer and starts the
' slide. When the timer ticks it stops itself and fades the panel out, and the end of the fade
' triggers the next read, so reading, timing and fading form a repeating cycle. That cycle relies
' on the Loaded handler having attached OnTimer to the timer.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Xml

Public Class ticker
    ''' <summary>
    ''' Cleared and refilled in place by readFeed. Index 0 holds the channel title entry whenever
    ''' the feed has one.
    ''' </summary>
    Private _tickerList As List(Of FeedItem) = New List(Of FeedItem)
    Private _refreshMinutes As Integer = 60
    Private _feedURL As String = String.Empty
    ''' <summary>
    ''' Seconds. Used both as the fade-out length and as the on-screen time each entry adds to one
    ''' slide pass.
    ''' </summary>
    Private _transitionTime As Integer = 5
    Private _tickerFontSize As Integer = 20
    Private _primaryColour As Color
    Private _secondaryColour As Color
    Private _tickerFontFamily As FontFamily
    Dim refreshTimer As DispatcherTimer = New DispatcherTimer

    Public Property feedURL() As String
        Get
            Return _feedURL
        End Get
        Set(ByVal value As String)
            _feedURL = value
            ' The read runs synchronously on the calling thread, even before the control has
            ' loaded.
            readFeed()
        End Set
    End Property

    Public Property tickerList() As List(Of FeedItem)
        Get
            Return _tickerList
        End Get
        Set(ByVal value As List(Of FeedItem))
            _tickerList = value
        End Set
    End Property

    Public Property refreshMinutes() As Integer
        Get
            Return _refreshMinutes
        End Get
        Set(ByVal value As Integer)
            ' Zero or negative values fall back to the default rather than being rejected; the
            ' next two setters do the same.
            If (value > 0) Then
                _refreshMinutes = value
            Else
                _refreshMinutes = 60
            End If
        End Set
    End Property

    Public Property transitionTime() As Integer
        Get
            Return _transitionTime
        End Get
        Set(ByVal value As Integer)
            If (value > 0) Then
                _transitionTime = value
            Else
                _transitionTime = 5
            End If
        End Set
    End Property

    Public Property tickerFontSize() As Integer
        Get
            Return _tickerFontSize
        End Get
        Set(ByVal value As Integer)
            If (value > 0) Then
                _tickerFontSize = value
            Else
                _tickerFontSize = 20
            End If
        End Set
    End Property

    Public Property primaryColour() As Color
        Get
            Return _primaryColour
        End Get
        Set(ByVal value As Color)
            _primaryColour = value
        End Set
    End Property

    Public Property secondaryColour() As Color
        Get
            Return _secondaryColour
        End Get
        Set(ByVal value As Color)
            _secondaryColour = value
        End Set
    End Property

    Public Property tickerFontFamily() As FontFamily
        Get
            Return _tickerFontFamily
        End Get
        Set(ByVal value As FontFamily)
            _tickerFontFamily = value
        End Set
    End Property

    Private Sub ticker_Loaded(ByVal sender As System.Object,
              ByVal e As System.Windows.RoutedEventArgs) _
              Handles Me.Loaded
        AddHandler refreshTimer.Tick, AddressOf OnTimer
    End Sub

    Private Sub OnTimer(sender As Object, e As EventArgs)
        ' Stopping here prevents a second tick during the fade and read; readFeed starts the timer
        ' again.
        refreshTimer.Stop()
        fadeout()
    End Sub

    Public Sub fadeout()

        Dim _fadeOut As DoubleAnimation = New DoubleAnimation()
        _fadeOut.AutoReverse = False
        _fadeOut.RepeatBehavior = New RepeatBehavior(1)
        _fadeOut.Duration = New Duration(TimeSpan.FromSeconds(transitionTime))
        ' With Stop, opacity returns to its base value when the fade ends, so the rebuilt row
        ' appears fully visible.
        _fadeOut.FillBehavior = FillBehavior.Stop
        _fadeOut.From = 1
        _fadeOut.[To] = 0
        ' A new animation and handler are created per fade, so each fade triggers one read.
        AddHandler _fadeOut.Completed, AddressOf OnFadeOutComplete
        Me.stkTicker.BeginAnimation(UIElement.OpacityProperty, _fadeOut)

    End Sub

    Private Sub OnFadeOutComplete(sender As Object, e As EventArgs)
        readFeed()
    End Sub

    Public Sub readFeed()
        ' Any exception below is swallowed, leaving whatever items were parsed before it. The
        ' timer is still restarted, so the next cycle retries.
        tickerList.Clear()

        Try
            Dim _rssDoc As XmlDocument = New XmlDocument()
            Using _xmlText As XmlTextReader = New XmlTextReader(Me.feedURL)
                _xmlText.DtdProcessing = DtdProcessing.Ignore
                ' Moves the reader onto the first node before Load consumes the rest of the
                ' document.
                _xmlText.Read()
                _rssDoc.Load(_xmlText)
            End Using
            Dim FeedTitle As String = ""
            ' The paths start at an rss root element, so documents with any other layout produce
            ' no entries.
            Dim t As XmlNode = _rssDoc.SelectSingleNode("rss/channel/title")
            If (t IsNot Nothing) Then
                FeedTitle = cleanText(t.InnerText)
            End If

            If FeedTitle <> "" Then
                ' The channel title becomes an ordinary entry with no date. It takes the primary
                ' colour and a full transition slot in the slide duration.
                Dim thisTickerItem As FeedItem = New FeedItem
                thisTickerItem.title = FeedTitle
                tickerList.Add(thisTickerItem)
            End If

            Dim itemNodes As XmlNodeList = _rssDoc.SelectNodes("rss/channel/item")
            Dim thisDate As System.DateTime = Nothing
            Dim thisTitle As String = ""
            Dim thisLink As String = ""
            Dim thisDesc As String = ""

            For i As Integer = 0 To itemNodes.Count - 1
                t = itemNodes.Item(i).SelectSingleNode("pubDate")
                If (t IsNot Nothing) Then
                    ' Implicit String-to-Date conversion. Text it cannot parse throws into the
                    ' Catch, which ends the loop with the items read so far.
                    thisDate = t.InnerText
                Else
                    ' Nothing for a Date is its minimum value, which the 1900 check in
                    ' addTickerList treats as "no date".
                    thisDate = Nothing
                End If

                t = itemNodes.Item(i).SelectSingleNode("title")
                If (t IsNot Nothing) Then
                    thisTitle = cleanText(t.InnerText)
                Else
                    thisTitle = ""
                End If

                t = itemNodes.Item(i).SelectSingleNode("link")
                If (t IsNot Nothing) Then
                    thisLink = t.InnerText
                Else
                    thisLink = ""
                End If

                t = itemNodes.Item(i).SelectSingleNode("description")
                If (t IsNot Nothing) Then
                    thisDesc = cleanText(t.InnerText)
                Else
                    thisDesc = ""
                End If

                Dim thisTickerItem As FeedItem = New FeedItem
                thisTickerItem.description = thisDesc
                thisTickerItem.title = thisTitle
                thisTickerItem.link = thisLink
                thisTickerItem.pubDate = thisDate
                tickerList.Add(thisTickerItem)
            Next
        Catch ex As Exception

        End Try

        ' The interval is set again on every read, so a changed refreshMinutes takes effect at the
        ' next cycle.
        refreshTimer.Interval = TimeSpan.FromMinutes(refreshMinutes)
        refreshTimer.Start()
        addTickerList()
    End Sub

    Public Sub addTickerList()
        Me.stkTicker.Children.Clear()
        Dim thisHPanel As StackPanel = New StackPanel
        thisHPanel.Orientation = Orientation.Horizontal
        Dim position As Integer = 0

        For Each item In tickerList
            Dim thisSPanel As StackPanel = New StackPanel
            thisSPanel.Margin = New Thickness(0, 0, 30, 10)
            thisSPanel.Orientation = Orientation.Vertical
            thisSPanel.VerticalAlignment = Windows.VerticalAlignment.Bottom
            Dim titleText As TextBlock = New TextBlock
            titleText.FontFamily = Me.tickerFontFamily
            titleText.FontSize = Me.tickerFontSize
            titleText.FontWeight = FontWeights.Bold
            titleText.HorizontalAlignment = Windows.HorizontalAlignment.Left
            titleText.Text = item.title
            ' Colours alternate by display position. With a channel title at position 0, the first
            ' article gets the secondary colour.
            If (position Mod 2 = 0) Then
                titleText.Foreground = New SolidColorBrush(Me.primaryColour)
            Else
                titleText.Foreground = New SolidColorBrush(Me.secondaryColour)
            End If

            Dim dateText As TextBlock = New TextBlock
            dateText.FontSize = 7
            dateText.HorizontalAlignment = Windows.HorizontalAlignment.Right
            ' Dates on or before 1 January 1900, including the unset minimum, leave the date line
            ' blank.
            If item.pubDate > CDate("01/01/1900") Then
                dateText.Text = item.pubDate.ToString("dd/MM/yy HH:mm")
            End If

            position += 1
            thisSPanel.Children.Add(titleText)
            thisSPanel.Children.Add(dateText)
            thisHPanel.Children.Add(thisSPanel)
        Next

        Me.stkTicker.Children.Add(thisHPanel)
        ' Forces a layout pass so the row's ActualWidth is known before it is used as the slide's
        ' end point.
        Me.stkTicker.UpdateLayout()

        Dim _slideAnimation As DoubleAnimation = New DoubleAnimation()
        _slideAnimation.AutoReverse = False
        _slideAnimation.RepeatBehavior = RepeatBehavior.Forever
        ' For example, 11 entries at 5 seconds each give a 55-second pass. An empty list gives a
        ' zero-length duration.
        _slideAnimation.Duration = New Duration(TimeSpan.FromSeconds(tickerList.Count * transitionTime))

        Dim translateTransform As TranslateTransform = New TranslateTransform()
        thisHPanel.RenderTransform = translateTransform

        ' The row starts just beyond the control's right edge and ends one row-width left of zero,
        ' so the last entry fully leaves view before the loop restarts.
        _slideAnimation.From = Me.ActualWidth
        _slideAnimation.[To] = -thisHPanel.ActualWidth
        translateTransform.BeginAnimation(TranslateTransform.XProperty, _slideAnimation)

    End Sub

    Public Function cleanText(ByVal input As String) As String
        ' Only these five entity forms are replaced, in this order. Any other entity text is left
        ' as it is.
        Return input.Replace("&#39;", "'").Replace("&amp;", "&").Replace("&quot;", """").Replace("&lt;", "<").Replace("&gt;", ">")
    End Function
End Class
