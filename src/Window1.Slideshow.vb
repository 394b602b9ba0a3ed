' Runs the full-screen slideshow of property listings, with adverts shown between them, and the
' refresh of its data. ChangeProperty is the central step: it checks whether the data source is
' due for a reload, swaps in freshly loaded data, clears the details panel, and starts either
' _bwLoadAdvert or _bwLoadPictures. Those workers resize the images off the UI thread and return
' them in e.Result. Their completion handlers put the images into CurrentImage, OldImage or
' CurrentVideo and start a shader transition built by GetTransEffect; the animation's Completed
' handler then calls PopulateDetails or NoDetails. _stop blocks every completion step, and
' _propertyCount decides when an advert takes a listing's turn.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Drawing
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.ComponentModel
Imports TransitionEffects
Imports Carousel
Imports System.Data.OleDb
Imports System.Windows.Documents
Imports System.Management
Imports System.Windows.Media.Animation
Imports System.Windows.Threading

Partial Public Class Window1
    Inherits System.Windows.Window

#Region "Backgroundworker code"

    ''' <summary>
    ''' Loads the two full-screen pictures a listing transition needs, both sized to LayoutRoot. The
    ''' Key of the argument is ChangeProperty's increment, and it decides where the outgoing picture
    ''' comes from. PropertyCropImage decides the fourth and fifth resizeanypic arguments: True
    ''' gives (True, False), False gives (False, True).
    ''' </summary>
    Private Sub _bwLoadPictures_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles _bwLoadPictures.DoWork
        ' Run some code. The pictures are this worker's own, returned in e.Result, so a worker that
        ' ChangeProperty replaced while it ran cannot change the next one's.
        Dim imgsrcCurrent As ImageSource = Nothing
        Dim imgsrcOld As ImageSource = Nothing

        Dim MainWidth As Double = LayoutRoot.ActualWidth
        Dim MainHeight As Double = LayoutRoot.ActualHeight
        Dim propImageCrop As Boolean = My.Settings.PropertyCropImage
        ' Built by ChangeProperty as (increment, picture). The Value is used only when moving
        ' forward.
        Dim pair = CType(e.Argument, KeyValuePair(Of Integer, ImageSource))


        ' With no current property both pictures stay Nothing, but the tuple is still returned, so
        ' the completion handler shows empty images.
        If _propertySlideShow.CurrentProperty IsNot Nothing Then
            If pair.Key > 0 Then
                ' Moving forward, the picture already in CurrentImage becomes the outgoing one and
                ' is reused rather than resized again.
                imgsrcCurrent = Me.resizeanypic(Me._propertySlideShow.CurrentProperty.MainPhotoPath, CInt(MainWidth), CInt(MainHeight), propImageCrop, Not propImageCrop, False)
                imgsrcOld = pair.Value

            ElseIf pair.Key < 0 Then
                ' Moving back, the outgoing picture is resized fresh from NextProperty's main
                ' photo instead of being taken from the argument.
                imgsrcCurrent = Me.resizeanypic(Me._propertySlideShow.CurrentProperty.MainPhotoPath, CInt(MainWidth), CInt(MainHeight), propImageCrop, Not propImageCrop, False)
                imgsrcOld = Me.resizeanypic(Me._propertySlideShow.NextProperty.MainPhotoPath, CInt(MainWidth), CInt(MainHeight), propImageCrop, Not propImageCrop, False)
            Else
                ' Key 0 is the restart case, and the outgoing picture is PreviousProperty's main
                ' photo.
                imgsrcCurrent = Me.resizeanypic(Me._propertySlideShow.CurrentProperty.MainPhotoPath, CInt(MainWidth), CInt(MainHeight), propImageCrop, Not propImageCrop, False)
                imgsrcOld = Me.resizeanypic(Me._propertySlideShow.PreviousProperty.MainPhotoPath, CInt(MainWidth), CInt(MainHeight), propImageCrop, Not propImageCrop, False)
            End If

        End If

        ' Return value.
        e.Result = Tuple.Create(pair.Key, imgsrcCurrent, imgsrcOld)

    End Sub
    ''' <summary>
    ''' Shows the pictures from _bwLoadPictures_DoWork unless the show has been stopped, then either
    ''' animates to the new listing or fills in its details at once.
    ''' </summary>
    Private Sub _bwLoadPictures_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _bwLoadPictures.RunWorkerCompleted
        ' Done running, show results.

        If _stop = False Then
            ' Item order matches the Tuple.Create in _bwLoadPictures_DoWork: key, incoming
            ' picture, outgoing picture.
            Dim pictures = CType(e.Result, Tuple(Of Integer, ImageSource, ImageSource))
            Dim imgsrcCurrent As ImageSource = pictures.Item2
            Dim imgsrcOld As ImageSource = pictures.Item3
            If imgsrcCurrent IsNot Nothing AndAlso imgsrcCurrent.CanFreeze Then imgsrcCurrent.Freeze()
            If imgsrcOld IsNot Nothing AndAlso imgsrcOld.CanFreeze Then imgsrcOld.Freeze()

            CurrentImage.Source = imgsrcCurrent
            OldImage.Source = imgsrcOld
            ' The ticker and footer are put back here because _bwLoadAdvert_RunWorkerCompleted
            ' hides them while an advert is on screen.
            If My.Settings.RSSFeedEnabled Then AniTicker.Visibility = System.Windows.Visibility.Visible
            grdFooter.Visibility = System.Windows.Visibility.Visible
            Try
                ' A restart (key 0) skips the transition and shows details straight away. Other
                ' keys get their details from TransitionCompleted once the animation ends.
                If pictures.Item1 = 0 Then
                    PopulateDetails()
                Else
                    ApplyPropertyTransitionEffect()
                End If
            Catch ex As Exception
                ' A failure in either path is logged and the show moves on to the next listing.
                Me.LogMessage("Error at _bwLoadPictures_RunWorkerCompleted: " & ex.Message, 0)
                ChangeProperty(1)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Chooses the next advert from the "^"-separated AdvertJpgs list and prepares it. An image
    ''' advert is resized with AdvertCropImage; any other file is returned as a video path. The
    ''' current listing's photo is returned as the outgoing picture, so CurrentProperty must be set
    ''' when this runs.
    ''' </summary>
    Private Sub _bwLoadAdvert_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles _bwLoadAdvert.DoWork
        ' Run some code. As for a listing, the advert is returned in e.Result.
        Dim imgsrcCurrent As ImageSource = Nothing
        Dim imgsrcOld As ImageSource = Nothing
        Dim advertVideoPath As String = String.Empty

        Dim MainWidth As Double = LayoutRoot.ActualWidth
        Dim MainHeight As Double = LayoutRoot.ActualHeight
        Dim propImageCrop As Boolean = My.Settings.PropertyCropImage
        Dim advImageCrop As Boolean = My.Settings.AdvertCropImage

        ' For example, "a.jpg^b.mp4" gives two entries, and _advertNumber picks one of them.
        Dim arrFiles() As String = Split(My.Settings.AdvertJpgs, "^")
        ' Wraps back to the first advert once the counter passes the last entry. With two entries,
        ' _advertNumber 2 becomes 0.
        If _advertNumber > arrFiles.Length - 1 Then _advertNumber = 0
        Dim abort As Boolean = True
        Dim advpath As String = Me.getAdvertPath(arrFiles(_advertNumber), abort)

        ' The advert is used only when abort is still True after getAdvertPath and the path is
        ' non-empty. Otherwise imgsrcCurrent stays Nothing.
        If abort And advpath <> "" Then
            ' Lower-casing and removing every "e" lets ".JPEG" and ".jpeg" both become ".jpg". Any
            ' extension that does not reduce to ".jpg" is handled as a video.
            If Path.GetExtension(advpath).ToLower.Replace("e", "") = ".jpg" Then
                imgsrcCurrent = Me.resizeanypic(advpath, CInt(MainWidth), CInt(MainHeight), advImageCrop, Not advImageCrop, Not advImageCrop)
                advertVideoPath = String.Empty
            Else
                imgsrcCurrent = Nothing
                advertVideoPath = advpath
            End If
        End If

        ' The listing already on screen becomes the outgoing picture, so the advert transitions in
        ' over it.
        imgsrcOld = Me.resizeanypic(Me._propertySlideShow.CurrentProperty.MainPhotoPath, CInt(MainWidth), CInt(MainHeight), propImageCrop, Not propImageCrop, False)
        e.Result = Tuple.Create(imgsrcCurrent, imgsrcOld, advertVideoPath)

    End Sub
    ''' <summary>
    ''' Puts the advert on screen as a video or an image, moves on to the next advert entry, hides
    ''' the listing footer and starts the advert transition.
    ''' </summary>
    Private Sub _bwLoadAdvert_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _bwLoadAdvert.RunWorkerCompleted
        ' Done running, show results.

        If _stop = False Then
            Dim advert = CType(e.Result, Tuple(Of ImageSource, ImageSource, String))
            Dim imgsrcCurrent As ImageSource = advert.Item1
            Dim imgsrcOld As ImageSource = advert.Item2
            If imgsrcCurrent IsNot Nothing AndAlso imgsrcCurrent.CanFreeze Then imgsrcCurrent.Freeze()
            If imgsrcOld IsNot Nothing AndAlso imgsrcOld.CanFreeze Then imgsrcOld.Freeze()

            ' A video is shown only when a path came back and no image did. CurrentImage is hidden
            ' so that CurrentVideo is the visible element.
            If advert.Item3 <> String.Empty AndAlso imgsrcCurrent Is Nothing Then
                CurrentVideo.Source = New System.Uri(advert.Item3)
                OldImage.Source = imgsrcOld
                CurrentImage.Visibility = System.Windows.Visibility.Hidden
                CurrentVideo.Visibility = System.Windows.Visibility.Visible
            Else
                ' Covers image adverts and the case where no usable advert was found. In that case
                ' CurrentImage.Source becomes Nothing.
                CurrentVideo.Source = Nothing
                CurrentImage.Source = imgsrcCurrent
                OldImage.Source = imgsrcOld
            End If

            ' Advances only after an advert has been shown, so the next advert uses the following
            ' entry.
            _advertNumber += 1

            If My.Settings.RSSFeedEnabled Then AniTicker.Visibility = System.Windows.Visibility.Collapsed
            grdFooter.Visibility = System.Windows.Visibility.Hidden
            ' The transition effect goes on whichever element is visible. TransitionCompleted
            ' clears the video again at the next listing.
            If CurrentVideo.Visibility = System.Windows.Visibility.Visible Then
                Me.ApplyAdvertTransitionEffect(True)
            Else
                Me.ApplyAdvertTransitionEffect(False)

            End If

        End If

    End Sub
    ''' <summary>
    ''' Resizes each photo of the current property twice, as a cropped thumbnail and a full-size
    ''' view. Both go into the shared lists listInternalsSmall and listInternalsLarge, with the
    ''' caption going into listInternalsCaptions; _bwLoadFloorplans_DoWork appends to the same
    ''' lists.
    ''' </summary>
    Private Sub _bwLoadInternals_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles _bwLoadInternals.DoWork
        ' Run some code.

        Dim imgWidth As Double = 200
        ' Gives a 6:4 box: 200 / 6 * 4 = 133.33, which CInt turns into 133.
        Dim imgHeight As Double = imgWidth / 6 * 4

        Dim imgWidthLarge As Double = 1000
        ' 1000 / 6 * 4 = 666.67, which CInt turns into 667.
        Dim imgHeightLarge As Double = imgWidthLarge / 6 * 4

        Dim current = Me._propertySlideShow.CurrentProperty

        For i As Integer = 0 To current.Files.Photos.Count - 1
            Dim photo As rsFile
            photo = current.Files.Photos(i)
            Dim imagePath = photo.URL

            Dim imgsrc As ImageSource
            ' The thumbnail is cropped to fill its box. The large image is not cropped.
            imgsrc = Me.resizeanypic(imagePath, CInt(imgWidth), CInt(imgHeight), True, False, False)
            Dim imgsrcL As ImageSource
            imgsrcL = Me.resizeanypic(imagePath, CInt(imgWidthLarge), CInt(imgHeightLarge), False, False, False)

            ' Once the show has moved on, nothing more of this property is added.
            If CType(sender, BackgroundWorker).CancellationPending Then
                ' The check comes after both resizes, so the photo in hand is dropped rather than
                ' added.
                e.Cancel = True
                Exit For
            End If

            If imgsrc IsNot Nothing AndAlso imgsrc.CanFreeze Then
                imgsrc.Freeze()
                listInternalsSmall.Add(imgsrc)
            End If

            ' A caption is added only together with a large image, so caption indexes follow
            ' listInternalsLarge rather than listInternalsSmall.
            If imgsrcL IsNot Nothing AndAlso imgsrcL.CanFreeze Then
                imgsrcL.Freeze()
                listInternalsLarge.Add(imgsrcL)
                listInternalsCaptions.Add(photo.Caption)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs on the UI thread once every photo has been added.
    ''' </summary>
    Private Sub _bwLoadInternals_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _bwLoadInternals.RunWorkerCompleted
        ' A load that ChangeProperty cancelled belongs to a property no longer on show.
        If e.Cancelled Then Exit Sub
        AddImages(True)
    End Sub
    ''' <summary>
    ''' Works like _bwLoadInternals_DoWork for floorplans, with a 130 by 130 thumbnail box (390 / 3)
    ''' and a 1000 by 1000 large box. Neither size is cropped.
    ''' </summary>
    Private Sub _bwLoadFloorplans_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles _bwLoadFloorplans.DoWork
        ' Run some code.
        Dim imgHeight As Double = 390 / 3
        Dim imgWidth As Double = 390 / 3

        Dim imgHeightLarge As Double = 1000
        Dim imgWidthLarge As Double = 1000

        Dim current = Me._propertySlideShow.CurrentProperty

        For i As Integer = 0 To current.Files.Floorplans.Count - 1
            Dim floorplan As rsFile
            floorplan = current.Files.Floorplans(i)
            Dim imagePath = floorplan.URL



            Dim imgsrc As ImageSource
            imgsrc = Me.resizeanypic(imagePath, CInt(imgWidth), CInt(imgHeight), False, False, False)
            Dim imgsrcL As ImageSource
            imgsrcL = Me.resizeanypic(imagePath, CInt(imgWidthLarge), CInt(imgHeightLarge), False, False, False)

            If CType(sender, BackgroundWorker).CancellationPending Then
                e.Cancel = True
                Exit For
            End If

            ' Unlike the photo loop, this Freeze is not guarded by CanFreeze.
            If imgsrc IsNot Nothing Then
                imgsrc.Freeze()
                listInternalsSmall.Add(imgsrc)
            End If

            If imgsrcL IsNot Nothing Then
                imgsrcL.Freeze()
                listInternalsLarge.Add(imgsrcL)
                listInternalsCaptions.Add(floorplan.Caption)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Runs AddImages with False, where the photo worker passes True, once the floorplans are in
    ''' the shared lists.
    ''' </summary>
    Private Sub _bwLoadFloorplans_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _bwLoadFloorplans.RunWorkerCompleted
        If e.Cancelled Then Exit Sub

        ' Update UI with loaded picture.
        AddImages(False)
    End Sub
#End Region


    ''' <summary>
    ''' Starts a background reload of the XML data file from WorkingDirectory and shows the progress
    ''' bar while it runs.
    ''' </summary>
    Public Sub loadFromXML()
        Dim strFileName = ""

        ' Programs 2, 3 and 4 all read rsdata.xml. Any other value leaves the name empty, so
        ' strFile becomes the working directory itself.
        Select Case My.Settings.GlobalProgram

            Case 2
                strFileName = "rsdata.xml"
            Case 3
                strFileName = "rsdata.xml"
            Case 4
                strFileName = "rsdata.xml"
        End Select


        Dim strFile As String = Path.Combine(My.Settings.WorkingDirectory, strFileName)
        ' Program 4 starts the load even when the file is absent. For other programs a missing
        ' file only produces the message box.
        If File.Exists(strFile) Or My.Settings.GlobalProgram = 4 Then

            Dim fi As New System.IO.FileInfo(strFile)
            ' ChangeProperty compares this write time with the file's current one to decide
            ' whether a reload is due.
            _xmlwritetime = fi.LastWriteTime


            ProgressBar1.Visibility = System.Windows.Visibility.Visible
            ProgressBar1.Value = 0

            ' A new worker is created on each call. The worker object is replaced, not reused.
            _bwLoadFromXML = New System.ComponentModel.BackgroundWorker()
            _bwLoadFromXML.WorkerReportsProgress = True
            _bwLoadFromXML.WorkerSupportsCancellation = True
            _bwLoadFromXML.RunWorkerAsync(strFile)
        Else
            MessageBox.Show(String.Format("File: {0} not found in folder", strFileName) & vbNewLine & My.Settings.WorkingDirectory & vbNewLine & vbNewLine & "Please check folder path in configuration")
        End If
    End Sub

    ''' <summary>
    ''' Serializes the whole slideshow object with XmlSerializer to a fixed path. It does nothing
    ''' while no slideshow exists.
    ''' </summary>
    Public Sub WriteToXML()

        If Me._propertySlideShow IsNot Nothing Then

            Dim writer As New System.Xml.Serialization.XmlSerializer(Me._propertySlideShow.GetType)
            Dim file As New System.IO.StreamWriter("c:\temp.xml")
            writer.Serialize(file, Me._propertySlideShow)
            file.Close()

        End If
    End Sub

    ''' <summary>
    ''' Stops both timers first, so neither fires again while the next item loads. It advances only
    ''' when the show is playing and has not been stopped.
    ''' </summary>
    Private Sub OnTimer(sender As Object, e As EventArgs)
        nextPropTimer.Stop()
        idleResumeTimer.Stop()
        If _stop = False Then
            If _playing Then ChangeProperty(1)
        End If

    End Sub

    ''' <summary>
    ''' Marks the show as playing again and moves forward one item, unless the show has been
    ''' stopped.
    ''' </summary>
    Private Sub OnResume(sender As Object, e As EventArgs)
        nextPropTimer.Stop()
        idleResumeTimer.Stop()
        _playing = True
        If _stop = False Then ChangeProperty(1)
    End Sub
    ''' <summary>
    ''' Any mouse movement shows the arrow and restarts hideCursorTimer, so the cursor hides only
    ''' after a quiet spell.
    ''' </summary>
    Private Sub OnMouseMoveHandler(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Me.Cursor = System.Windows.Input.Cursors.Arrow
        hideCursorTimer.Start() 'restart the timer
    End Sub

    ''' <summary>
    ''' Stopping the timer here makes it hide the cursor once per quiet spell rather than
    ''' repeatedly.
    ''' </summary>
    Private Sub OnMouseHideHandler(ByVal sender As Object, ByVal e As EventArgs)
        hideCursorTimer.Stop()
        Me.Cursor = System.Windows.Input.Cursors.None
    End Sub

    ''' <summary>
    ''' increment 1 moves forward, -1 moves back, and 0 restarts, resetting _stop and the counters.
    ''' Until there is a slideshow to show, or a loaded one to swap in below, it does nothing.
    ''' </summary>
    Private Sub ChangeProperty(increment As Integer)
        ' When _dataLoaded is set, the check looks at the newly loaded slideshow that is about to
        ' be swapped in, not the current one.
        If If(_dataLoaded, Me._tempPropertySlideShow, Me._propertySlideShow) Is Nothing Then Exit Sub
        Dim _dataChanged As Boolean = False
        ' For example, with QueryRefresh 10 and _queryDate at 10:00, a call at 10:10 gives 10 >=
        ' 10 and a refresh check runs.
        If CInt(DateDiff(DateInterval.Minute, _queryDate, Now)) >= My.Settings.QueryRefresh Then
            'assume that queryrefresh <> 0

            If My.Settings.GlobalProgram = 1 Or My.Settings.GlobalProgram = 4 Then
                ' Programs 1 and 4 treat every elapsed interval as a change and reload without
                ' comparing anything.
                _dataChanged = True
            ElseIf My.Settings.GlobalProgram > 1 Then

                Dim strFileName = ""

                Select Case My.Settings.GlobalProgram


                    Case 2
                        strFileName = "rsdata.xml"
                    Case 3
                        strFileName = "rsdata.xml"

                End Select


                Dim strFile As String = Path.Combine(My.Settings.WorkingDirectory, strFileName)
                If File.Exists(strFile) Then
                    Dim fi As New System.IO.FileInfo(strFile)
                    ' An XML file counts as changed only when its write time differs from the one
                    ' loadFromXML recorded.
                    If fi.LastWriteTime <> _xmlwritetime Then

                        _dataChanged = True
                    Else
                        ' An unchanged file restarts the interval, so the next check waits a full
                        ' QueryRefresh. A changed file leaves _queryDate as it is.
                        _queryDate = Now()
                    End If
                End If

            End If
        End If

        ' Freshly loaded data is swapped in, and no new reload is started on this call.
        If _dataLoaded = True Then
            'there is data to show
            nextPropTimer.Stop()
            Me._propertySlideShow = Me._tempPropertySlideShow
            _dataLoaded = False

        Else

            If _dataChanged = True Then

                ' Program 1 reloads from the database: by quick group when one is selected,
                ' otherwise through the saved view id _epvid.
                If My.Settings.GlobalProgram = 1 Then
                    If _selectedQuickGroup > 0 Then
                        LoadQuery(_selectedQuickGroup)

                    Else
                        Dim fetchedEpViewText As String = String.Empty
                        ' Errors from these database calls are swallowed. A failure leaves
                        ' fetchedEpViewText empty or _epvid unchanged, and the show carries on with
                        ' the old query.
                        Try
                            fetchedEpViewText = ep_en_epvid_FETCH(_epvid)
                        Catch ex As Exception
                            'nvm
                        End Try
                        ' When the view text read back differs from the cached text, the cached
                        ' text is saved under a newly made id.
                        If _cachedEpViewText <> fetchedEpViewText Then
                            'there is a change to record
                            Dim newepvid As Integer = 0
                            Try
                                newepvid = ep_u_epvid_makeepvID()
                            Catch ex As Exception
                                'nvm
                            End Try

                            If newepvid > 0 Then
                                ' The new id is taken only once the view is saved under it.
                                Try
                                    ep_en_epvid_SAVE(newepvid, 0, _cachedEpViewText)
                                    _epvid = newepvid
                                Catch ex As Exception
                                    'nvm
                                End Try
                            End If
                        End If
                        ' LoadQuery(0) runs whenever a positive id exists, whether or not a new
                        ' one was just made.
                        If _epvid > 0 Then
                            'there is something to check
                            LoadQuery(0)

                        End If
                    End If
                Else
                    If My.Settings.GlobalProgram > 1 Then
                        ' Programs 2 and above reload through loadFromXML; program 4 always
                        ' arrives here once its interval is up.
                        loadFromXML()
                    End If
                End If
            End If

        End If


        ' Program 4 skips the slide change on a call that has just started a reload. Programs
        ' below 4 change slides every time.
        If Me._propertySlideShow.Properties IsNot Nothing And ((My.Settings.GlobalProgram = 4 And _dataChanged = False) Or My.Settings.GlobalProgram < 4) Then

            nextPropTimer.Stop()

            ' Any background load still running for the outgoing item is asked to stop. The photo
            ' and floorplan workers then drop their results.
            If Me._bwLoadPictures IsNot Nothing AndAlso Me._bwLoadPictures.IsBusy = True Then Me._bwLoadPictures.CancelAsync()
            If Me._bwLoadInternals IsNot Nothing AndAlso Me._bwLoadInternals.IsBusy = True Then Me._bwLoadInternals.CancelAsync()
            If Me._bwLoadFloorplans IsNot Nothing AndAlso Me._bwLoadFloorplans.IsBusy = True Then Me._bwLoadFloorplans.CancelAsync()

            ' The details panel is emptied before anything new loads, so no text from the old
            ' listing is left on screen.
            stkInternals.Children.Clear()
            EndInternalPhotos()
            txbAddress.Text = String.Empty
            txbPrice.Text = String.Empty
            otcBeds.Text = String.Empty
            otcBaths.Text = String.Empty
            otcRecp.Text = String.Empty
            otcEER.Text = String.Empty
            otcEIR.Text = String.Empty
            ucStatusFlash.Visibility = System.Windows.Visibility.Hidden
            ' An advert takes this turn when the listing count reaches AdvertInterval. With an
            ' interval of 3, the counter reaches 3 after three listings, so the fourth call shows
            ' an advert and resets the count to 0. The slideshow position does not move, so the
            ' next call carries on from the listing shown before the advert.
            If (My.Settings.AdvertEnabled = True AndAlso _propertyCount = My.Settings.AdvertInterval) And My.Settings.AdvertJpgs <> "" Then
                vbxBedBathRecp.Visibility = System.Windows.Visibility.Hidden
                _propertyCount = 0


                Me._bwLoadAdvert = New System.ComponentModel.BackgroundWorker()
                Me._bwLoadAdvert.WorkerReportsProgress = True
                Me._bwLoadAdvert.WorkerSupportsCancellation = True
                Me._bwLoadAdvert.RunWorkerAsync()

            Else
                If increment > 0 Then
                    Me._propertySlideShow.MoveNext()

                ElseIf increment < 0 Then
                    Me._propertySlideShow.MovePrevious()
                Else
                    ' Restart: clears _stop and the counters, and stays on the current listing.
                    _stop = False
                    _propertyCount = 0
                    _advertNumber = 0
                    _currentIndex = 0
                End If

                Me._bwLoadPictures = New System.ComponentModel.BackgroundWorker()
                Me._bwLoadPictures.WorkerReportsProgress = True
                Me._bwLoadPictures.WorkerSupportsCancellation = True
                Dim imgsrc As ImageSource = Nothing
                ' Forward passes the picture now on screen as the outgoing one. Back passes
                ' OldImage.Source, which the worker replaces with a freshly loaded picture.
                If increment > 0 Then imgsrc = CurrentImage.Source Else If increment < 0 Then imgsrc = OldImage.Source
                Dim pair As New KeyValuePair(Of Integer, ImageSource)(increment, imgsrc)

                Me._bwLoadPictures.RunWorkerAsync(pair)


                ' Counted before the load finishes. After a restart the count is 1, so the advert
                ' interval is measured from that first listing.
                _propertyCount += 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Animates the effect's progress from 0 to 1 over PropertyTransitionTime seconds. The outgoing
    ''' picture is drawn through a VisualBrush of OldImage, or of CurrentVideo when an advert video
    ''' is leaving. TransitionCompleted fills in the details afterwards.
    ''' </summary>
    Private Sub ApplyPropertyTransitionEffect()

        Dim effect As TransitionEffect = Nothing
        Dim effRect As Rect = New Rect()
        Dim trans As Integer = My.Settings.PropertyTransition
        If My.Settings.PropertyTransitionRandom Then
            ' Picks from 0 to 30 inclusive, because CInt rounds. For example, 0.99 * 30 = 29.7
            ' becomes 30, which GetTransEffect's Case Else turns into the same wave effect as 29.
            trans = CInt(New Random().NextDouble() * 30D)
        End If
        Me.GetTransEffect(trans, effect, effRect)
        ' HoldEnd keeps progress at 1 after the animation, so the new picture stays fully shown
        ' until the effect is removed. The ratios make the first 40% speed up and the last 20%
        ' slow down.
        Dim animation As New DoubleAnimation(0, 1, New Duration(TimeSpan.FromSeconds(My.Settings.PropertyTransitionTime)), FillBehavior.HoldEnd)
        animation.AccelerationRatio = 0.4
        animation.DecelerationRatio = 0.2
        AddHandler animation.Completed, AddressOf TransitionCompleted
        effect.BeginAnimation(TransitionEffect.ProgressProperty, animation)
        Dim visualbrush As VisualBrush
        If CurrentVideo.Visibility = System.Windows.Visibility.Visible Then
            visualbrush = New VisualBrush(CurrentVideo)
            ' The listing comes out from under the video, which the brush still draws, as it
            ' draws the hidden OldImage, so the transition is seen.
            CurrentImage.Visibility = System.Windows.Visibility.Visible
            CurrentVideo.Visibility = System.Windows.Visibility.Hidden
        Else
            visualbrush = New VisualBrush(OldImage)
        End If

        ' The brush shows only the region in effRect, in pixels. Effects that leave effRect unset
        ' get the empty Rect created above.
        visualbrush.Viewbox = effRect
        visualbrush.ViewboxUnits = BrushMappingMode.Absolute
        effect.OldImage = visualbrush
        CurrentImage.Effect = effect
    End Sub


    ''' <summary>
    ''' Works like ApplyPropertyTransitionEffect for an advert. AdvertSameAsProp selects either the
    ''' listing's transition settings (including random choice) or the advert's own. The display
    ''' time is also stored in nextPropTimer for later use.
    ''' </summary>
    Private Sub ApplyAdvertTransitionEffect(video As Boolean)
        Dim effect As TransitionEffect = Nothing
        Dim effRect As Rect = New Rect()
        Dim trans As Integer = 0
        Dim transtime As Integer = 0
        Dim displaytime As Integer = 0
        If My.Settings.AdvertSameAsProp Then
            If My.Settings.PropertyTransitionRandom Then
                trans = CInt(New Random().NextDouble * 30D)
            Else
                trans = My.Settings.PropertyTransition
            End If
            transtime = My.Settings.PropertyTransitionTime
            displaytime = My.Settings.PropertyDisplayTime
        Else
            trans = My.Settings.AdvertTransition
            transtime = My.Settings.AdvertTransitionTime
            displaytime = My.Settings.AdvertDisplayTime
        End If
        Me.GetTransEffect(trans, effect, effRect)
        ' NoDetails starts the timer once an image advert's transition has ended.
        nextPropTimer.Interval = TimeSpan.FromSeconds(displaytime)

        Dim animation As New DoubleAnimation(0, 1, New Duration(TimeSpan.FromSeconds(transtime)), FillBehavior.HoldEnd)
        animation.AccelerationRatio = 0.4
        animation.DecelerationRatio = 0.2
        ' AdvertTransitionCompleted calls NoDetails instead of PopulateDetails, so no listing
        ' details appear over an advert.
        AddHandler animation.Completed, AddressOf AdvertTransitionCompleted
        effect.BeginAnimation(TransitionEffect.ProgressProperty, animation)
        ' The outgoing picture is always OldImage, which holds the listing photo set by
        ' _bwLoadAdvert_RunWorkerCompleted.
        Dim visualbrush As New VisualBrush(OldImage)
        visualbrush.Viewbox = effRect
        visualbrush.ViewboxUnits = BrushMappingMode.Absolute

        effect.OldImage = visualbrush
        ' The effect goes on the element the advert is shown in, the video or the image.
        If video Then
            CurrentVideo.Effect = effect
        Else
            CurrentImage.Effect = effect
        End If

    End Sub

    ''' <summary>
    ''' Maps a transition number to a new effect instance through the ByRef effect argument. Only
    ''' some effects also set effRect to OldImage's current size; the rest leave the caller's
    ''' effRect untouched.
    ''' </summary>
    Sub GetTransEffect(trans As Integer, ByRef effect As TransitionEffect, ByRef effRect As Rect)

        Select Case trans

            Case 0
                effect = New BandedSwirlTransitionEffect()
                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)
            Case 1

                effect = New BlindsTransitionEffect()
            Case 2

                effect = New BloodTransitionEffect()
            Case 3

                effect = New CircleRevealTransitionEffect()

            Case 4

                effect = New CircleStretchTransitionEffect()

            Case 5

                effect = New CircularBlurTransitionEffect()

                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)

            Case 6

                effect = New CloudRevealTransitionEffect()

            Case 7

                effect = New CrumbleTransitionEffect()
            Case 8

                effect = New DisolveTransitionEffect()
            Case 9

                effect = New DropFadeTransitionEffect()

                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)
            Case 10

                effect = New FadeTransitionEffect()
            Case 11

                effect = New LeastBrightTransitionEffect()

                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)

            Case 12

                effect = New LineRevealTransitionEffect()
            Case 13

                effect = New MostBrightTransitionEffect()

                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)

            Case 14

                effect = New PixelateInTransitionEffect()

            Case 15

                effect = New PixelateOutTransitionEffect()

                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)

            Case 16

                effect = New PixelateTransitionEffect()

            Case 17

                effect = New RadialBlurTransitionEffect()

                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)

            Case 18

                effect = New RadialWiggleTransitionEffect()
            Case 19

                effect = New RandomCircleRevealTransitionEffect()
            Case 20

                effect = New RippleTransitionEffect()
            Case 21

                effect = New RotateCrumbleTransitionEffect()
            Case 22

                effect = New SaturateTransitionEffect()

                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)

            Case 23

                effect = New ShrinkTransitionEffect()

                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)

            Case 24

                effect = New SlideInTransitionEffect()

            Case 25

                effect = New SmoothSwirlGridTransitionEffect()

                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)

            Case 26

                effect = New SwirlGridTransitionEffect()

                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)

            Case 27

                effect = New SwirlTransitionEffect()

                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)

            Case 28

                effect = New WaterTransitionEffect()

                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)

            Case 29

                effect = New WaveTransitionEffect()

                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)

            ' Any number outside 0 to 29, including the 30 that random choice can produce, falls
            ' back to the wave effect with a full-size rect.
            Case Else
                effect = New WaveTransitionEffect()
                effRect = New Rect(0, 0, OldImage.ActualWidth, OldImage.ActualHeight)
        End Select

    End Sub


    ''' <summary>
    ''' Restores the plain image layout once a listing transition ends: clears the video and both
    ''' effects, then fills in the listing details.
    ''' </summary>
    Private Sub TransitionCompleted(sender As Object, e As EventArgs)

        If _stop = False Then
            'clean up video handler from startup effect
            CurrentVideo.Source = Nothing
            CurrentVideo.Effect = Nothing

            CurrentImage.Visibility = System.Windows.Visibility.Visible
            CurrentVideo.Visibility = System.Windows.Visibility.Hidden

            CurrentImage.Effect = Nothing
            PopulateDetails()
        End If

    End Sub
    ''' <summary>
    ''' Removes the image effect once an advert transition ends and switches the panel to its
    ''' no-details state. Any effect on CurrentVideo stays until TransitionCompleted clears it.
    ''' </summary>
    Private Sub AdvertTransitionCompleted(sender As Object, e As EventArgs)
        If _stop = False Then
            CurrentImage.Effect = Nothing
            NoDetails()
        End If


    End Sub

End Class
