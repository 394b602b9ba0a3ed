Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports Carousel

Partial Public Class Window1
    Inherits Window

#Region "Declarations"

    ''' <summary>
    ''' Steps the enlarged internal photos in ucIntPhoto; _intPhotoIndex is the one on show.
    ''' </summary>
    Private WithEvents intPhotoTimer As New System.Windows.Threading.DispatcherTimer
    Private _intPhotoIndex As Integer = -1

#End Region

#Region "Details"

    ''' <summary>
    ''' Once the current property's photo is on screen, starts the timer that moves the show on,
    ''' fills in what ChangeProperty cleared and starts the internal photos and floorplans.
    ''' </summary>
    Private Sub PopulateDetails()
        Dim p As PropertyRecord = _propertySlideShow.CurrentProperty
        nextPropTimer.Interval = TimeSpan.FromSeconds(My.Settings.PropertyDisplayTime)
        nextPropTimer.Start()
        ' After an empty reload there is nothing to fill in; the timer goes on checking for new
        ' data.
        If p Is Nothing Then Exit Sub
        ' On a restart no transition has made the photo visible yet.
        CurrentImage.Visibility = Visibility.Visible

        txbAddress.Text = p.Address.Formatted
        ' Without PriceQualifier the qualifier's words are left out, unless they are the whole
        ' text, as with POA.
        Dim price As String = p.Price.Formatted
        If Not My.Settings.PriceQualifier AndAlso p.Price.Qualifier <> "" AndAlso Trim(price) <> Trim(p.Price.Qualifier) Then
            price = Trim(Replace(price, p.Price.Qualifier, ""))
        End If
        txbPrice.Text = price

        otcBeds.Text = CStr(p.Beds)
        otcBaths.Text = CStr(p.Baths)
        otcRecp.Text = CStr(p.Receptions)
        If My.Settings.BedsShow Then vbxBedBathRecp.Visibility = Visibility.Visible
        otcEER.Text = EPCText(p.EPC.CurrentEER)
        otcEIR.Text = EPCText(p.EPC.CurrentEIR)

        ucStatusFlash.statusText = p.StatusFlash
        If p.StatusFlash <> "" Then ucStatusFlash.Visibility = Visibility.Visible

        listInternalsSmall.Clear()
        listInternalsLarge.Clear()
        listInternalsCaptions.Clear()
        If My.Settings.InternalPhotoShow AndAlso p.Files.Photos.Count > 0 Then
            Me._bwLoadInternals = New System.ComponentModel.BackgroundWorker()
            Me._bwLoadInternals.WorkerReportsProgress = True
            Me._bwLoadInternals.WorkerSupportsCancellation = True
            Me._bwLoadInternals.RunWorkerAsync()
        Else
            ' With no internal photos to load first, the floorplans start at once.
            LoadFloorplans()
        End If
    End Sub

    ''' <summary>
    ''' An energy rating as EPCoption asks: 0 the grade letter, 1 the number, 2 both. A rating of 0
    ''' shows nothing. For example 72 gives "C", "72" or "C72".
    ''' </summary>
    Private Function EPCText(rating As Integer) As String
        If rating <= 0 Then Return String.Empty
        Dim grade As String
        Select Case rating
            Case Is >= 92
                grade = "A"
            Case Is >= 81
                grade = "B"
            Case Is >= 69
                grade = "C"
            Case Is >= 55
                grade = "D"
            Case Is >= 39
                grade = "E"
            Case Is >= 21
                grade = "F"
            Case Else
                grade = "G"
        End Select
        Select Case My.Settings.EPCoption
            Case 1
                Return CStr(rating)
            Case 2
                Return grade & rating
            Case Else
                Return grade
        End Select
    End Function

    ''' <summary>
    ''' Adds a thumbnail to stkInternals for each loaded image not yet shown. internals is True when
    ''' the internal photos have loaded, and the floorplans load after them; False for floorplans.
    ''' </summary>
    Private Sub AddImages(internals As Boolean)
        For i As Integer = stkInternals.Children.Count To listInternalsSmall.Count - 1
            Dim thumb As New InternalPhoto
            ' At its image's width the thumbnail keeps the size its worker made it; the column
            ' would otherwise stretch it to the window's width.
            thumb.Width = listInternalsSmall(i).Width
            thumb.imageSource = listInternalsSmall(i)
            thumb.imageCaption = listInternalsCaptions(i)
            stkInternals.Children.Add(thumb)
        Next

        If internals Then
            If My.Settings.InternalPhotoGrow AndAlso listInternalsLarge.Count > 0 Then
                _intPhotoIndex = -1
                ShowNextInternalPhoto()
                intPhotoTimer.Interval = TimeSpan.FromSeconds(My.Settings.InternalPhotoTransTime + My.Settings.InternalPhotoDisplayTime)
                intPhotoTimer.Start()
            End If
            LoadFloorplans()
        End If
    End Sub

    ''' <summary>
    ''' Starts loading the current property's floorplans, when FloorplanShow is on and it has any.
    ''' </summary>
    Private Sub LoadFloorplans()
        If My.Settings.FloorplanShow AndAlso _propertySlideShow.CurrentProperty.Files.Floorplans.Count > 0 Then
            Me._bwLoadFloorplans = New System.ComponentModel.BackgroundWorker()
            Me._bwLoadFloorplans.WorkerReportsProgress = True
            Me._bwLoadFloorplans.WorkerSupportsCancellation = True
            Me._bwLoadFloorplans.RunWorkerAsync()
        End If
    End Sub

    Private Sub intPhotoTimer_Tick(sender As Object, e As EventArgs) Handles intPhotoTimer.Tick
        ShowNextInternalPhoto()
    End Sub

    ''' <summary>
    ''' Enlarges the next loaded photo in turn, fading it in over InternalPhotoTransTime seconds;
    ''' with FadeMain the main photo dims behind it.
    ''' </summary>
    Private Sub ShowNextInternalPhoto()
        _intPhotoIndex = (_intPhotoIndex + 1) Mod listInternalsLarge.Count
        ucIntPhoto.imageSource = listInternalsLarge(_intPhotoIndex)
        ucIntPhoto.imageCaption = listInternalsCaptions(_intPhotoIndex)
        ucIntPhoto.Visibility = Visibility.Visible
        ucIntPhoto.BeginAnimation(OpacityProperty, New DoubleAnimation(0, 1, New Duration(TimeSpan.FromSeconds(My.Settings.InternalPhotoTransTime))))
        If My.Settings.FadeMain Then CurrentImage.Opacity = 0.4
    End Sub

    ''' <summary>
    ''' The enlarged view ends with its property: hidden, and the main photo back at full opacity.
    ''' </summary>
    Private Sub EndInternalPhotos()
        intPhotoTimer.Stop()
        ucIntPhoto.Visibility = Visibility.Hidden
        CurrentImage.Opacity = 1
    End Sub

#End Region

#Region "Adverts"

    ''' <summary>
    ''' An advert's transition has ended. An image advert stays for the display time that
    ''' ApplyAdvertTransitionEffect set on nextPropTimer; a video runs to its end instead.
    ''' </summary>
    Private Sub NoDetails()
        If CurrentVideo.Visibility <> Visibility.Visible Then nextPropTimer.Start()
    End Sub

    Private Sub CurrentVideo_MediaOpened(sender As Object, e As RoutedEventArgs)
        nextPropTimer.Stop()
    End Sub

    Private Sub MediaEnded(sender As Object, e As RoutedEventArgs)
        If _stop = False Then ChangeProperty(1)
    End Sub

#End Region

#Region "Icons"

    ''' <summary>
    ''' Shows the custom bed, bath and reception icons that ChangeIcons keeps; where a file is
    ''' missing the default icon shows.
    ''' </summary>
    Public Sub SetCustomIcons()
        If Not ChangeIcons.SetCustomIcon(imgBeds, "rsBeds.png") Then imgBeds.Source = New BitmapImage(New Uri("resources/bed.png", UriKind.Relative))
        If Not ChangeIcons.SetCustomIcon(imgBaths, "rsBaths.png") Then imgBaths.Source = New BitmapImage(New Uri("resources/bath.png", UriKind.Relative))
        If Not ChangeIcons.SetCustomIcon(imgRecp, "rsRecps.png") Then imgRecp.Source = New BitmapImage(New Uri("resources/chair.png", UriKind.Relative))
    End Sub

    Private Sub mnuChangeIcons_Click(sender As Object, e As RoutedEventArgs) Handles mnuChangeIcons.Click
        Dim form As New ChangeIcons
        form.Owner = Me
        form.ShowDialog()
        SetCustomIcons()
    End Sub

#End Region

End Class
