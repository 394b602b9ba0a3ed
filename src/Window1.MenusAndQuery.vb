' Applies saved user settings to the footer, ticker, status flash and window, handles the menu
' commands, and loads a property slideshow from a database query on a background worker. LoadQuery
' sets _epvid from createPropertyListDynamic and starts _bwLoadFromDataBase. Its DoWork handler
' builds PropertyRecord objects into _tempPropertySlideShow off the UI thread and reports progress
' to ProgressBar1. RunWorkerCompleted then resets the shared counters and either starts the show
' through ChangeProperty(0), restarts the idle timer after an error, or asks for another query.
' The sliders and splitter drags write sizes into My.Settings, which are saved when adjust mode is
' switched off.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.IO
Imports System.Threading
Imports System.Data


Partial Public Class Window1
    Inherits System.Windows.Window


#Region "Subs"
    ''' <summary>
    ''' Copies the current My.Settings values onto the controls and timers, and can be run again at
    ''' any time. LoadConfig calls it after the configuration dialog is accepted. Each call builds
    ''' new brushes and effects rather than editing the existing ones.
    ''' </summary>
    Public Sub ApplySettings()

        grdFooter.Background = New SolidColorBrush(My.Settings.FooterBackground)
        bdrBedBathRecp.Background = New SolidColorBrush(My.Settings.FooterBackground)
        txbAddress.Foreground = New SolidColorBrush(My.Settings.FooterForeground)
        txbPrice.Foreground = New SolidColorBrush(My.Settings.FooterForeground)
        win1.Background = New SolidColorBrush(My.Settings.WindowBackgroundColour)

        ucStatusFlash.flashBackColor = New SolidColorBrush(My.Settings.FlashBackground)
        txbAddress.FontFamily = My.Settings.FooterFont
        txbPrice.FontFamily = My.Settings.FooterFont

        If Not My.Settings.FooterDropShadow Then
            txbAddress.Effect = Nothing
            txbPrice.Effect = Nothing
        Else
            ' One DropShadowEffect instance is shared by both text blocks. A blur radius of 0 with
            ' a depth of 1 gives a hard shadow offset by one pixel.
            Dim shadow As New DropShadowEffect()
            shadow.BlurRadius = 0
            shadow.ShadowDepth = 1
            txbAddress.Effect = shadow
            txbPrice.Effect = shadow
        End If

        If My.Settings.BedsShow = True Then
            vbxBedBathRecp.Visibility = Windows.Visibility.Visible
        Else
            vbxBedBathRecp.Visibility = Windows.Visibility.Collapsed
        End If

        If My.Settings.StatusFlashShow = True Then
            vbxStatusFlash.Visibility = Windows.Visibility.Visible
        Else
            vbxStatusFlash.Visibility = Windows.Visibility.Collapsed
        End If

        If My.Settings.ShowAddress = True Then
            txbAddress.Visibility = Windows.Visibility.Visible
        Else
            txbAddress.Visibility = Windows.Visibility.Collapsed
        End If
        If My.Settings.ShowPrice = True Then
            txbPrice.Visibility = Windows.Visibility.Visible
        Else
            txbPrice.Visibility = Windows.Visibility.Collapsed
        End If

        ' Keeping the slider at the same value means adjust mode opens at the saved size. If
        ' _loading is False, the slider's ValueChanged handler also runs and writes the same value
        ' back to the viewbox and to BedsSize.
        vbxBedBathRecp.Height = My.Settings.BedsSize
        sldBedBathRec.Value = My.Settings.BedsSize

        vbxStatusFlash.Height = My.Settings.StatusFlashSize
        vbxStatusFlash.Width = My.Settings.StatusFlashSize

        ' PropertyDisplayTime is in seconds, so a setting of 8 shows each property for eight
        ' seconds.
        nextPropTimer.Interval = TimeSpan.FromSeconds(My.Settings.PropertyDisplayTime)

        If My.Settings.RSSFeedEnabled = True Then
            AniTicker.tickerFontFamily = My.Settings.RSSFont
            AniTicker.Visibility = Windows.Visibility.Visible
            DockPanel.SetDock(Me.AniTicker, My.Settings.RSSFeedDock)
            AniTicker.primaryColour = My.Settings.RSSPrimary
            AniTicker.secondaryColour = My.Settings.RSSSecondary
            AniTicker.Background = New SolidColorBrush(My.Settings.RSSBackgroundColour)
            AniTicker.tickerFontSize = My.Settings.RSSFontSize
            ' CInt rounds the refresh setting to whole minutes before it reaches the ticker.
            AniTicker.refreshMinutes = CInt(My.Settings.RSSRefreshTime)
            AniTicker.transitionTime = My.Settings.RSSFeedSpeed
            AniTicker.feedURL = My.Settings.RSSFeedURL
        Else
            AniTicker.feedURL = ""
            AniTicker.Visibility = Windows.Visibility.Collapsed
        End If

        If My.Settings.IncludeEPC = True Then
            grdEPC.Visibility = Windows.Visibility.Visible
        Else
            grdEPC.Visibility = Windows.Visibility.Collapsed
        End If

        ' Whenever adverts are enabled, _propertyCount goes back to zero; when they are disabled
        ' the count is left as it is.
        If My.Settings.AdvertEnabled Then
            _propertyCount = 0
        End If

        ' The slideshow only exists after the first LoadQuery, so before that the flag is skipped.
        ' The temporary show built in DoWork reads RandomSequence itself when it is created.
        If Not _propertySlideShow Is Nothing Then
            _propertySlideShow.Random = My.Settings.RandomSequence
        End If


    End Sub
Private Sub Window1_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

    End Sub

    ''' <summary>
    ''' DragMove may only be called while the left button is down, so the check keeps other buttons
    ''' from raising an InvalidOperationException.
    ''' </summary>
    Private Sub Window1_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
        If (e.LeftButton = System.Windows.Input.MouseButtonState.Pressed) Then
            Me.DragMove()
        End If
    End Sub


    ''' <summary>
    ''' A quickGroup above zero looks up a new view id. Zero or a negative value skips the lookup
    ''' and reloads the current _epvid, so LoadQuery(0) refreshes the query that is already
    ''' selected.
    ''' </summary>
    Public Sub LoadQuery(quickGroup As Integer)
        If quickGroup > 0 Then
            ' The slideshow is created lazily on the first real query, so later code such as
            ' ApplySettings can find it.
            If _propertySlideShow Is Nothing Then _propertySlideShow = New Carousel.PropertySlideShow

            ' If the lookup throws, the assignment never happens and _epvid keeps its previous
            ' value. A previous nonzero id therefore passes the check below and is loaded again.
            Try
                _epvid = createPropertyListDynamic(quickGroup)
            Catch ex As Exception
                LogMessage("Error at LoadQuery: " & ex.Message)
            End Try

            ' A failed or zero result loads nothing. The idle timer tries again later, through
            ' ChangeProperty's refresh, and the window stays free meanwhile.
            If _epvid = 0 Then
                idleResumeTimer.Start()
                Exit Sub
            End If
        End If

        ProgressBar1.Visibility = Windows.Visibility.Visible
        ProgressBar1.Value = 0

        ' Records when this load started.
        _queryDate = Now()

        ' A new worker is built on every load. Because the field carries the Handles-wired events,
        ' assigning it hooks DoWork, ProgressChanged and RunWorkerCompleted to the new instance.
        _bwLoadFromDataBase = New System.ComponentModel.BackgroundWorker
        _bwLoadFromDataBase.WorkerReportsProgress = True
        _bwLoadFromDataBase.WorkerSupportsCancellation = True
        _bwLoadFromDataBase.RunWorkerAsync()

    End Sub
#End Region

#Region "MenuClicks"
    ''' <summary>
    ''' Maximized together with WindowStyle None fills the screen without a border. Unchecking
    ''' restores a normal bordered window.
    ''' </summary>
    Private Sub mnuFullscreen_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles mnuFullscreen.Click
        If mnuFullscreen.IsChecked = True Then
            win1.WindowState = Windows.WindowState.Maximized
            win1.WindowStyle = Windows.WindowStyle.None
        Else
            win1.WindowState = Windows.WindowState.Normal
            win1.WindowStyle = Windows.WindowStyle.ThreeDBorderWindow
        End If
    End Sub

    ''' <summary>
    ''' Restarts the show from the first property and the first advert. Settings with GlobalProgram
    ''' above 1 read from XML, and all others open the database query selection.
    ''' </summary>
    Private Sub mnuLoadData_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        _propertyCount = 0
        _advertNumber = 0
        _currentIndex = 0

        If My.Settings.GlobalProgram > 1 Then
            loadFromXML()
        Else
            selectQuery()
        End If
        ' The show stops only while a load runs; its ChangeProperty(0) clears _stop. A cancelled
        ' query or a missing file starts none, and the show carries on.
        _stop = (_bwLoadFromXML IsNot Nothing AndAlso _bwLoadFromXML.IsBusy) OrElse (_bwLoadFromDataBase IsNot Nothing AndAlso _bwLoadFromDataBase.IsBusy)

    End Sub

    ''' <summary>
    ''' Checking the item shows the splitters, sliders and a sample status flash for resizing.
    ''' Hidden is used rather than Collapsed, so the layout does not shift when they disappear.
    ''' </summary>
    Private Sub mnuAdjust_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles mnuAdjust.Click
        If mnuAdjust.IsChecked = True Then
            gsCol1.Visibility = Windows.Visibility.Visible
            gsCol2.Visibility = Windows.Visibility.Visible
            gsRows.Visibility = Windows.Visibility.Visible
            sldBedBathRec.Visibility = Windows.Visibility.Visible
            sldStatusFlash.Visibility = Windows.Visibility.Visible
            ' Gives the status flash visible text to size against while adjusting.
            ucStatusFlash.statusText = "Sample Text"
            ucStatusFlash.Visibility = Windows.Visibility.Visible
        Else
            gsCol1.Visibility = Windows.Visibility.Hidden
            gsCol2.Visibility = Windows.Visibility.Hidden
            gsRows.Visibility = Windows.Visibility.Hidden
            sldBedBathRec.Visibility = Windows.Visibility.Hidden
            sldStatusFlash.Visibility = Windows.Visibility.Hidden
            ucStatusFlash.Visibility = Windows.Visibility.Hidden
            ' Saving here persists the sizes that the slider and splitter handlers wrote into
            ' My.Settings during the adjust session.
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' Copies the chosen PNG to a file named rslogo.png and reloads the displayed logo. Where the
    ''' copy goes depends on GlobalProgram and on the answers to the questions below; an empty
    ''' destinationPath at the end means nothing is copied.
    ''' </summary>
    Private Sub mnuMainLogo_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles mnuMainLogo.Click
        Dim logoFile As New Microsoft.Win32.OpenFileDialog
        logoFile.FileName = ""
        logoFile.Filter = "Png Files (*.png)|*.png"
        logoFile.Multiselect = False

        If logoFile.ShowDialog() = True Then
            If logoFile.FileName <> "" Then
                Dim LogoDestination As String = "rslogo.png"
                Dim destinationPath As String = ""

                ' With GlobalProgram above 1 the only target is WorkingDirectory. If that setting
                ' is empty, no copy is made.
                If My.Settings.GlobalProgram > 1 Then
                    If My.Settings.WorkingDirectory <> "" Then
                        destinationPath = Path.Combine(My.Settings.WorkingDirectory, LogoDestination)
                    End If
                Else
                    ' Otherwise the choice is between a per-machine folder under the install
                    ' directory and a shared custom-images folder under the LAN path.
                    Dim CustomDir As String = Path.Combine(RollConn._InstallDir, "local")
                    Dim GlobalDir As String = Path.Combine(Path.Combine(RollConn._lanPath, RollConn._ProgDir), "data\images\custom\")
                    Dim localLogoPng As String = Path.Combine(RollConn._InstallDir, "local\rslogo.png")
                    Dim localLogoJpg As String = Path.Combine(RollConn._InstallDir, "local\rslogo.jpg")

                    Dim res As MessageBoxResult = MessageBoxResult.None

                    ' An existing local logo, PNG or JPG, is handled first. Yes replaces it. No
                    ' offers to delete it and then falls through to the shared-or-local question,
                    ' because destinationPath is still empty.
                    If File.Exists(localLogoPng) OrElse File.Exists(localLogoJpg) Then
                        res =
                            MessageBox.Show(
                                "You currently have a local logo" & vbCrLf & _
                                "This takes priority over any logo on the server" & vbCrLf & vbCrLf & _
                                "Do you wish to replace that image with this?",
                                "Change Logo?", MessageBoxButton.YesNo, MessageBoxImage.Question)

                        If res = MessageBoxResult.Yes Then

                            destinationPath = Path.Combine(CustomDir, LogoDestination)
                        ElseIf res = MessageBoxResult.No Then
                            res =
                                MessageBox.Show("Do you wish to delete the local logo?", "Change Logo?",
                                                MessageBoxButton.YesNo, MessageBoxImage.Question)

                            If res = MessageBoxResult.Yes Then
                                Try
                                    If File.Exists(localLogoPng) Then File.Delete(localLogoPng)
                                    If File.Exists(localLogoJpg) Then File.Delete(localLogoJpg)
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    End If

                    ' Reached when no local logo existed or the user declined to replace it. Yes
                    ' targets the shared folder and No targets the local one.
                    If destinationPath = "" Then
                        res =
                            MessageBox.Show("Do you wish to use this logo for all instances of Rolling Screens?",
                                            "Change Logo?", MessageBoxButton.YesNo, MessageBoxImage.Question)


                        If res <> MessageBoxResult.Cancel Then
                            If res = MessageBoxResult.Yes Then
                                destinationPath = Path.Combine(GlobalDir, LogoDestination)
                            ElseIf res = MessageBoxResult.No Then
                                MessageBox.Show("Logo will be set for this computer only", "Local Logo",
                                                MessageBoxButton.OK, MessageBoxImage.Information)
                                destinationPath = Path.Combine(CustomDir, LogoDestination)

                            End If
                        End If
                    End If

                End If


                If destinationPath <> "" Then
                    ' The displayed image is cleared before its file is replaced, and
                    ' setCustomLogo loads it again afterwards.
                    imgLogo.Source = Nothing
                    Dim counter = 0
                    Dim maxCounter = 5

                    If File.Exists(destinationPath) Then
                        ' Tries the delete up to five times, 500 ms apart, so it waits at most
                        ' about 2.5 seconds. After the fifth failure the loop ends and the copy
                        ' below is attempted anyway.
                        While counter < maxCounter
                            Try
                                File.Delete(destinationPath)
                            Catch ex As Exception
                                System.Threading.Thread.Sleep(500)
                                counter += 1
                                Continue While
                            End Try
                            Exit While
                        End While
                    End If

                    Try
                        ' Overwrite is True, so the copy still succeeds when the delete loop did
                        ' not remove the old file.
                        File.Copy(logoFile.FileName, destinationPath, True)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                    ' Runs whether or not the copy succeeded, so the display always reflects
                    ' whatever file is now on disk.
                    setCustomLogo()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' OnLoad reads the whole file during EndInit, so the file is not held open and can be replaced
    ''' later. IgnoreImageCache forces a fresh read even when the same path was loaded before, so a
    ''' replaced rslogo.png shows its new content. The Uri constructor needs an absolute path and
    ''' throws on a relative one.
    ''' </summary>
    Public Sub SetMainLogo(filename As String)

        Dim image1 As BitmapImage = New BitmapImage
        image1.BeginInit()
        image1.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
        image1.CreateOptions = System.Windows.Media.Imaging.BitmapCreateOptions.IgnoreImageCache
        image1.UriSource = New Uri(filename)
        image1.EndInit()
        imgLogo.Source = image1

    End Sub

    Private Sub mnuClose_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles mnuClose.Click
        Me.Close()
    End Sub

    Private Sub mnuConfiguration_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Takes a snapshot of the three client settings before the dialog so they can be compared
        ' afterwards.
        Dim clientId As String = My.Settings.JupixClientID
        Dim passphrase As String = My.Settings.JupixPassphrase
        Dim department As String = My.Settings.JupixDepartment

        LoadConfig()

        ' With GlobalProgram 4, the XML is reloaded only if any of the three values changed. For
        ' example, changing just the department triggers a reload.
        If My.Settings.GlobalProgram = 4 Then
            If clientId <> My.Settings.JupixClientID Or passphrase <> My.Settings.JupixPassphrase Or department <> My.Settings.JupixDepartment Then
                loadFromXML()
            End If
        End If
    End Sub

    ''' <summary>
    ''' ShowDialog returns a nullable Boolean. GetValueOrDefault turns Nothing into False, so
    ''' settings are applied only on an explicit True.
    ''' </summary>
    Private Sub LoadConfig()
        Dim config As New ConfigWindow
        Dim res As Boolean = config.ShowDialog().GetValueOrDefault()

        If res = True Then
            ApplySettings()
        End If
    End Sub

    Private Sub sldStatusFlash_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldStatusFlash.ValueChanged
        ' Changes that arrive while _loading is True are ignored, so setting the slider during
        ' startup does not write back. CInt rounds the stored size, so 47.6 is saved as 48.
        If _loading = False Then

            vbxStatusFlash.Height = e.NewValue
            vbxStatusFlash.Width = e.NewValue
            My.Settings.StatusFlashSize = CInt(e.NewValue)
        End If
    End Sub

    Private Sub sldBedBathRec_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldBedBathRec.ValueChanged
        If _loading = False Then

            vbxBedBathRecp.Height = e.NewValue
            My.Settings.BedsSize = CInt(e.NewValue)
        End If
    End Sub
    
    Private Sub gsCol1_DragCompleted(sender As Object, e As System.Windows.Controls.Primitives.DragCompletedEventArgs) Handles gsCol1.DragCompleted
        ' Stores the left footer column as a whole percentage of the footer width. For example, a
        ' width value of 300 in a footer 1200 wide gives 300 / 1200 * 100 = 25.
        My.Settings.FooterSplitLeft = CInt(grdFooter.ColumnDefinitions(0).Width.Value / grdFooter.ActualWidth * 100)
    End Sub

    Private Sub gsCol2_DragCompleted(sender As Object, e As System.Windows.Controls.Primitives.DragCompletedEventArgs) Handles gsCol2.DragCompleted
        ' Stores the right footer column, column 2, the same way as a percentage of the footer
        ' width.
        My.Settings.FooterSplitRight = CInt(grdFooter.ColumnDefinitions(2).Width.Value / grdFooter.ActualWidth * 100)
    End Sub
    
    Private Sub gsRows_DragCompleted(sender As Object, e As System.Windows.Controls.Primitives.DragCompletedEventArgs) Handles gsRows.DragCompleted
        ' Unlike the columns, the footer row is stored as its raw height value, not as a
        ' percentage.
        My.Settings.FooterHeight = CInt(gridResize.RowDefinitions(1).Height.Value)
    End Sub

#End Region

#Region "Subs"

    ''' <summary>
    ''' Runs on the worker thread. It fetches the rows for _epvid and turns each row that has a main
    ''' photo into a PropertyRecord with its price, status, EPC, photos and floorplans. Any
    ''' exception in the outer block sets e.Result to True, which RunWorkerCompleted treats as a
    ''' failed load.
    ''' </summary>
    Private Sub _bwLoadFromDataBase_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _
        _bwLoadFromDataBase.DoWork

        Dim pathFlag As Boolean
        Dim err As Boolean = False
        Try
            Dim dt As New DataTable()
            Dim rentalPoaText As String = ep_u_setting_FETCH("property", "rentalpoa")
            ' A blank setting falls back to the text POA for rentals marked price-on-application.
            If rentalPoaText = String.Empty Then rentalPoaText = "POA"
            dt = ep_u_property_fetch_list_byepview_extended(_epvid)
            Dim i As Integer = 0

            ' The temporary show is created once and then reused for later loads, so
            ' RandomSequence is read only when it is first built.
            If _tempPropertySlideShow Is Nothing Then
                _tempPropertySlideShow = New Carousel.PropertySlideShow
                _tempPropertySlideShow.Random = My.Settings.RandomSequence
            End If

            Dim lst As List(Of Carousel.PropertyRecord) = New List(Of Carousel.PropertyRecord)
            If Not dt Is Nothing Then

                For i = 0 To (dt.Rows.Count - 1)

                    Dim rowPropertyId As Integer = CInt(dt.Rows(i)("propertyid"))

                    ' Photo index 1 is the main image. Rows with no main photo are skipped
                    ' entirely but are still counted in the progress report.
                    Dim mainImagePath As String = Me.getPhotoPath(rowPropertyId, 1, 1, pathFlag)
                    If Not String.IsNullOrEmpty(mainImagePath) Then
                        Dim row As DataRow = dt.Rows(i)

                        Dim p As Carousel.PropertyRecord = New Carousel.PropertyRecord
                        p.PropertyId = CStr(getDBInt(row("propertyid")))
                        p.Beds = getDBInt(row("beds"))
                        p.Baths = getDBInt(row("bathrooms"))
                        p.Receptions = getDBInt(row("receptions"))

                        p.PropertyStatus = getDBInt(row("sys_status"))

                        p.StatusDescription = getDBString(row("description"))
                        ' Only positive status codes listed here set StatusFlash, and any other
                        ' code leaves it unset. ShowSoldoverSSTC replaces both sale-agreed texts
                        ' with SOLD.
                        If p.PropertyStatus <> 0 Then
                            If p.PropertyStatus > 0 Then
                                Select Case p.PropertyStatus

                                    Case 109 ' sstc
                                        If My.Settings.ShowSoldoverSSTC Then
                                            p.StatusFlash = "SOLD"
                                        Else
                                            p.StatusFlash = "S.S.T.C."
                                        End If
                                    Case 110 ' sstc still view
                                        If My.Settings.ShowSoldoverSSTC Then
                                            p.StatusFlash = "SOLD"
                                        Else
                                            p.StatusFlash = "S.S.T.C. Still View"
                                        End If
                                    Case 113
                                        p.StatusFlash = "SOLD"
                                    Case 114
                                        p.StatusFlash = "Let"
                                    Case 115
                                        p.StatusFlash = "Let"
                                    Case 116
                                        p.StatusFlash = "Let"
                                End Select
                            End If
                        End If

                        p.Description = getDBString(row("propdescription"))

                        p.MainPhotoPath = mainImagePath

                        Dim housename As String = getDBString(row("housename"))
                        Dim housenumber As String = getDBString(row("housenumber"))
                        Dim street As String = getDBString(row("street"))
                        Dim locality As String = getDBString(row("locality"))
                        Dim area As String = getDBString(row("area"))
                        Dim town As String = getDBString(row("town"))
                        Dim county As String = getDBString(row("county"))
                        Dim postcode As String = getDBString(row("postcode"))
                        Dim country As String = getDBString(row("country"))
                        ' Each address part is passed to formatPropertyAddress only when its
                        ' Address setting is on, and as an empty string otherwise. The
                        ' Carousel.Address below receives the unfiltered parts, without the house
                        ' number.
                        Dim address As String = formatPropertyAddress(If(My.Settings.AddressHousename, housename, ""), If(My.Settings.AddressHousenumber, housenumber, ""), If(My.Settings.AddressLocality, locality, ""), If(My.Settings.AddressArea, area, ""), If(My.Settings.AddressStreet, street, ""), If(My.Settings.AddressTown, town, ""), If(My.Settings.AddressCounty, county, ""), If(My.Settings.AddressPostcode, postcode, ""))

                        p.Address = New Carousel.Address(address, housename, street, locality, area, town, county, postcode, country)

                        Dim recordType As Integer = getDBInt(row("recordtype"))


                        Dim price As Decimal = getDBDecimal(row("price"))
                        Dim rentalPrice As Decimal = getDBDecimal(row("rentalprice"))
                        Dim auctionLow As Decimal = getDBDecimal(row("auctionlow"))
                        Dim auctionHigh As Decimal = getDBDecimal(row("auctionhigh"))

                        Dim pQualifier As String = getDBString(row("pqualifier"))
                        Dim rpqQualifier As String = getDBString(row("rpqualifier"))
                        Dim rentalPOA As Boolean = CBool(getDBBoolean(row("rentalPOA")))

                        Dim pr As Carousel.Price = New Carousel.Price
                        pr.Currency = _currPrefix
                        ' The price text depends on the record type. With a prefix of £ and commas
                        ' on, a rental of 850 with qualifier pcm gives £850 pcm. An auction of
                        ' 200000 to 250000 gives Auction £200,000 to £250,000. A sale of 250000
                        ' with qualifier Offers over gives Offers over £250,000.
                        Select Case recordType
                            Case 24 'rental
                                If rentalPOA Then
                                    pr.Formatted = rentalPoaText
                                Else
                                    pr.Formatted = Trim(formatAmount(rentalPrice) & " " & rpqQualifier)
                                End If
                                pr.Value = rentalPrice
                                pr.Qualifier = rpqQualifier
                            Case 26 'auction
                                pr.Formatted = "Auction " & formatAmount(auctionLow) & " to " & formatAmount(auctionHigh)
                                pr.Value = auctionLow
                                pr.PriceUpTo = auctionHigh
                            Case 301
                                pr.Formatted = "Plots " & formatAmount(auctionLow) & " to " & formatAmount(auctionHigh)
                                pr.Value = auctionLow
                                pr.PriceUpTo = auctionHigh
                            Case Else
                                ' The comparison is trimmed and ignores case, so a qualifier such
                                ' as " POA " shows just the qualifier text, with no amount.
                                If Trim(pQualifier).ToLower() = "poa" Or Trim(pQualifier).ToLower() = "price on application" Then  'if poa
                                    pr.Formatted = Trim(pQualifier)
                                    pr.Value = price
                                    pr.Qualifier = pQualifier
                                Else
                                    pr.Formatted = Trim(pQualifier & " " & formatAmount(price))
                                    pr.Value = price
                                    pr.Qualifier = pQualifier

                                End If
                        End Select
                        p.Price = pr

                        Dim epc As Carousel.EPC = New Carousel.EPC
                        epc.CurrentEER = getDBInt(row("eerc"))
                        epc.PotentialEER = getDBInt(row("eerp"))
                        epc.CurrentEIR = getDBInt(row("eirc"))
                        epc.PotentialEIR = getDBInt(row("eirp"))
                        p.EPC = epc

                        Dim roomphotos As New DataTable
                        ' A failed room-photo fetch is ignored, leaving an empty table, so the
                        ' photos below are added without room names.
                        Try
                            roomphotos = ep_u_roomphoto_junc_FETCH_group(rowPropertyId)
                        Catch ex As Exception

                        End Try
                        Dim f As Carousel.Files = New Carousel.Files
                        Dim x As Integer = 1
                        Dim desc As String
                        Dim r As DataRow
                        ' Slots 1 to 4 take photo indexes 2 to 5, because index 1 is the main
                        ' photo. The room name comes from the roomphoto row whose photoid equals
                        ' the slot, and the last matching row wins.
                        Do While x <= 4

                            desc = ""
                            mainImagePath = Me.getPhotoPath(rowPropertyId, x + 1, 1, pathFlag)

                            For Each r In roomphotos.Rows
                                If getDBInt(r("photoid")) = x Then
                                    desc = getDBString(r("roomname"))
                                End If
                            Next
                            If mainImagePath <> "" Then f.addPhoto(New Carousel.rsFile(x, mainImagePath, desc))

                            x += 1
                        Loop

                        Dim y As Integer = 1
                        ' Floorplans use indexes 1 to 4 directly. Missing ones return an empty
                        ' path and are skipped.
                        Do While y <= 4
                            mainImagePath = Me.getFloorplanPath(rowPropertyId, y, 1, pathFlag)

                            If mainImagePath <> "" Then f.addFloorplan(New Carousel.rsFile(y, mainImagePath, ""))


                            y += 1
                        Loop

                        p.Files = f

                        lst.Add(p)
                    End If

                    ' Progress is i / Count * 100, rounded by CInt. With 200 rows, row 49 gives
                    ' 24.5, which rounds to 24, and the last row, 199, gives 99.5, which rounds to
                    ' 100.
                    _bwLoadFromDataBase.ReportProgress(CInt(i / dt.Rows.Count * 100))
                Next
            End If

            ' Replaces the whole property list with this load's records and moves to the first
            ' one.
            If Not _tempPropertySlideShow Is Nothing Then
                _tempPropertySlideShow.Properties = lst
                _tempPropertySlideShow.MoveFirst()
            End If


        Catch ex As Exception
            err = True
        End Try
        ' True only when an exception was caught. An empty or all-skipped result still returns
        ' False.
        e.Result = err

    End Sub

    ''' <summary>
    ''' Returns Nothing for DBNull, and an empty string for blank or zero values. Otherwise the
    ''' value is formatted with the currency prefix and a whole-number mask: with commas on, 1250000
    ''' becomes prefix plus 1,250,000, and without them it becomes prefix plus 1250000. Fractions
    ''' are rounded away, so 99.6 shows as 100.
    ''' </summary>
    Public Function formatAmount(ByVal vprice As Object) As String
        Dim returnValue As String
        Dim strCurrencyPrefix As String = Me._currPrefix
        Dim suffix As String = ""

        If Not vprice Is DBNull.Value Then
            If Trim("" & vprice) <> "" Then

                If vprice = 0 Then
                    returnValue = ""
                Else

                    If My.Settings.PriceCommas = True Then
                        returnValue = Format(vprice, strCurrencyPrefix + "#,###,###,###" + suffix)
                    Else
                        returnValue = Format(vprice, strCurrencyPrefix + "#" + suffix)
                    End If
                End If
            Else
                returnValue = ""
            End If
        Else
            returnValue = Nothing
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Raised on the UI thread, so the progress bar can be updated directly.
    ''' </summary>
    Private Sub _bwLoadFromDataBase_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles _bwLoadFromDataBase.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage

    End Sub

    ''' <summary>
    ''' Runs on the UI thread after DoWork. Any non-empty property list counts as success, and only
    ''' an empty one is judged by e.Result.
    ''' </summary>
    Private Sub _bwLoadFromDataBase_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _bwLoadFromDataBase.RunWorkerCompleted

        _propertyCount = 0
        _advertNumber = 0
        _currentIndex = 0

        ProgressBar1.Visibility = Windows.Visibility.Hidden
        _dataLoaded = True

        If Not _tempPropertySlideShow Is Nothing AndAlso
        Not _tempPropertySlideShow.Properties Is Nothing AndAlso
        _tempPropertySlideShow.Properties.Count > 0 Then

            ' Records the office and quick group that produced this non-empty list.
            My.Settings.LiveOffice = _selectedOffice
            My.Settings.LiveQuery = _selectedQuickGroup
            My.Settings.Save()

            ChangeProperty(0)
            _playing = True
        Else

            ' After an exception the idle timer retries later. An empty but error-free result
            ' clears the view id and cached view text and reopens query selection.
            If CBool(e.Result) Then
                Me.idleResumeTimer.Start()
            Else
                MessageBox.Show("No properties found" & vbCrLf & "Please select another query", "No Properties", MessageBoxButton.OK, MessageBoxImage.Information)
                _epvid = 0
                _cachedEpViewText = ""
                selectQuery()
            End If
        End If

    End Sub

#End Region

End Class
