' Dialog that copies the application's saved settings into its controls, lets the user edit them,
' and writes them back. On Loaded it fills both transition combo boxes, then SetConfigValues reads
' every setting, including the advert file list, into the controls. OK runs SetMySettings, which
' reads the controls back into My.Settings, replaces invalid numbers with fixed defaults, and
' saves; Cancel closes without writing. Several settings are stored as combo-box indexes, so the
' item order built in Loaded and the index mappings in SetConfigValues and SetMySettings must stay
' in step.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Colour settings are held between load and save as SolidColorBrush backgrounds on bdr* borders,
''' and the swatch buttons edit those borders.
''' </summary>
Public Class ConfigWindow
    '----Appearance
    Public Sub setColour(ByVal bdr As Border)
        ' Requires bdr.Background to be a SolidColorBrush, which SetConfigValues sets for every
        ' colour border; any other brush makes DirectCast throw.
        Dim diag As New WPFColorPickerLib.ColorDialog
        diag.SelectedColor = DirectCast(bdr.Background, SolidColorBrush).Color
        diag.Owner = Me
        ' The border keeps its old brush if the dialog is cancelled, and SetMySettings later reads
        ' the colour back from that brush.
        If diag.ShowDialog Then
            bdr.Background = Nothing
            bdr.Background = New SolidColorBrush(diag.SelectedColor)
        End If
    End Sub
    Private Sub btnColour1_Click(sender As Object, e As RoutedEventArgs) Handles btnColour1.Click
        setColour(bdrColour1)
    End Sub
    Private Sub btnColour2_Click(sender As Object, e As RoutedEventArgs) Handles btnColour2.Click
        setColour(bdrColour2)
    End Sub
    Private Sub btnColourText_Click(sender As Object, e As RoutedEventArgs) Handles btnColourText.Click
        setColour(bdrColourText)
    End Sub
    Private Sub btnFooterBackColour_Click(sender As Object, e As RoutedEventArgs) Handles btnFooterBackColour.Click
        setColour(bdrFooterBackColour)
    End Sub
    Private Sub btnFooterTextColour_Click(sender As Object, e As RoutedEventArgs) Handles btnFooterTextColour.Click
        setColour(bdrFooterTextColour)
    End Sub
    Private Sub btnWindowBackgroundColour_Click(sender As Object, e As RoutedEventArgs) Handles btnWindowBackgroundColour.Click
        setColour(bdrWindowBackgroundColour)
    End Sub
    Private Sub btnFlashBackgroundColour_Click(sender As Object, e As RoutedEventArgs) Handles btnFlashBackgroundColour.Click
        setColour(bdrFlashBackgroundColour)
    End Sub
    Private Sub buttonAdd_Click(sender As Object, e As RoutedEventArgs) Handles buttonAdd.Click
        ' Copies each selected file name into the in-use list, skipping names already there, so a
        ' name appears in listAdsUse at most once.
        For Each sel As String In listAdsAvail.SelectedItems
            If listAdsUse.Items.IndexOf(sel) = -1 Then
                listAdsUse.Items.Add(sel)
            End If
        Next
    End Sub
    Private Sub buttonSub_Click(sender As Object, e As RoutedEventArgs) Handles buttonSub.Click
        ' Removes only the single SelectedItem, even when several items are selected.
        listAdsUse.Items.Remove(listAdsUse.SelectedItem)
    End Sub
    Private Sub chkAdvertSameAsPhoto_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles chkAdvertSameAsPhoto.Click
        ShowHideAdvertTrans()
    End Sub
    Public Sub ShowHideAdvertTrans()
        ' IsChecked is a nullable Boolean; an indeterminate (Nothing) state counts as False here
        ' and enables the controls.
        If chkAdvertSameAsPhoto.IsChecked Then
            sldAdvertDisplay.IsEnabled = False
            sldAdvertSpeed.IsEnabled = False
            cmbAdvertTransition.IsEnabled = False
        Else
            sldAdvertDisplay.IsEnabled = True
            sldAdvertSpeed.IsEnabled = True
            cmbAdvertTransition.IsEnabled = True
        End If
    End Sub
    '----Setup form
    Private Sub ConfigWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.lblVersion.Content = "v" & My.Application.Info.Version.ToString
        Me.WindowState = WindowState.Normal
        Me.Activate()

        'Transitions
        cmbTransition.Items.Add("Banded Swirl")
        ' Settings store the transition as a SelectedIndex into this list, so inserting, removing
        ' or reordering entries changes which transition every saved index selects.
        cmbTransition.Items.Add("Blinds")
        cmbTransition.Items.Add("Blood")
        cmbTransition.Items.Add("Circle Reveal")
        cmbTransition.Items.Add("Circle Stretch")
        cmbTransition.Items.Add("Circular Blur")
        cmbTransition.Items.Add("Cloud Reveal")
        cmbTransition.Items.Add("Crumble")
        cmbTransition.Items.Add("Disolve")
        cmbTransition.Items.Add("Drop Fade")
        cmbTransition.Items.Add("Fade")
        cmbTransition.Items.Add("Least Bright")
        cmbTransition.Items.Add("Line Reveal")
        cmbTransition.Items.Add("Most Bright")
        cmbTransition.Items.Add("Pixelate In")
        cmbTransition.Items.Add("Pixelate Out")
        cmbTransition.Items.Add("Pixelate")
        cmbTransition.Items.Add("Radial Blur")
        cmbTransition.Items.Add("Radial Wiggle")
        cmbTransition.Items.Add("Random Circle Reveal")
        cmbTransition.Items.Add("Ripple")
        cmbTransition.Items.Add("Rotate Crumble")
        cmbTransition.Items.Add("Saturate")
        cmbTransition.Items.Add("Shrink")
        cmbTransition.Items.Add("Slide In")
        cmbTransition.Items.Add("Smooth Swirl Grid")
        cmbTransition.Items.Add("Swirl Grid")
        cmbTransition.Items.Add("Swirl")
        cmbTransition.Items.Add("Water")
        cmbTransition.Items.Add("Wave")
        ' The advert combo gets the same items in the same order, so AdvertTransition and
        ' PropertyTransition indexes mean the same transition.
        For Each trans In cmbTransition.Items
            cmbAdvertTransition.Items.Add(trans)
        Next

        ' Must run after both combo boxes are filled, so that the stored SelectedIndex values
        ' refer to existing items.
        SetConfigValues()
    End Sub

    '----Appearance---End---------
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        ' Settings are written before DialogResult is set, because setting DialogResult closes a
        ' window shown with ShowDialog.
        SetMySettings()
        Me.DialogResult = True
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub


    '----Appearance
    Public Sub SetConfigValues()
        ' Each colour border gets a SolidColorBrush here, which setColour and SetMySettings depend
        ' on when they cast Background.
        bdrFooterBackColour.Background = New SolidColorBrush(My.Settings.FooterBackground)
        bdrFooterTextColour.Background = New SolidColorBrush(My.Settings.FooterForeground)
        bdrWindowBackgroundColour.Background = New SolidColorBrush(My.Settings.WindowBackgroundColour)
        bdrFlashBackgroundColour.Background = New SolidColorBrush(My.Settings.FlashBackground)
        lblFooterHeight.Content = My.Settings.FooterHeight
        lblFooterLeftCol.Content = My.Settings.FooterSplitLeft.ToString & " %"

        lblFooterRightCol.Content = My.Settings.FooterSplitRight.ToString & " %"

        chkBedsDisplay.IsChecked = My.Settings.BedsShow
        chkStatusDisplay.IsChecked = My.Settings.StatusFlashShow
        sldBedsSize.Value = My.Settings.BedsSize
        sldStatusSize.Value = My.Settings.StatusFlashSize
        chkPriceQualifier.IsChecked = My.Settings.PriceQualifier

        chkHousename.IsChecked = My.Settings.AddressHousename
        chkHousenumber.IsChecked = My.Settings.AddressHousenumber
        chkStreet.IsChecked = My.Settings.AddressStreet
        chkLocality.IsChecked = My.Settings.AddressLocality
        chkArea.IsChecked = My.Settings.AddressArea
        chkTown.IsChecked = My.Settings.AddressTown
        chkCounty.IsChecked = My.Settings.AddressCounty
        chkPostcode.IsChecked = My.Settings.AddressPostcode
        cmbFooterFont.SelectedValue = My.Settings.FooterFont
        chkDropShadow.IsChecked = My.Settings.FooterDropShadow
        chkShowAddress.IsChecked = My.Settings.ShowAddress
        chkShowPrice.IsChecked = My.Settings.ShowPrice
        chkFormatPrice.IsChecked = My.Settings.PriceCommas
        '----Transitions
        radTransRandom.IsChecked = My.Settings.PropertyTransitionRandom
        ' The two radio buttons are set as opposites so exactly one is checked; SetSameRandom then
        ' enables the combo only for the fixed-transition choice.
        radTransSame.IsChecked = Not My.Settings.PropertyTransitionRandom
        cmbTransition.SelectedIndex = My.Settings.PropertyTransition
        SetSameRandom()
        sldImageDisplay.Value = My.Settings.PropertyDisplayTime
        sldTransSpeed.Value = My.Settings.PropertyTransitionTime


        chkShowInternalPhotos.IsChecked = My.Settings.InternalPhotoShow
        chkShowFloorplans.IsChecked = My.Settings.FloorplanShow
        chkEnlargeInternals.IsChecked = My.Settings.InternalPhotoGrow
        sldInternalSpeed.Value = My.Settings.InternalPhotoTransTime
        sldInternalDisplay.Value = My.Settings.InternalPhotoDisplayTime
        radUniformToFill.IsChecked = My.Settings.PropertyCropImage
        radUniform.IsChecked = Not My.Settings.PropertyCropImage
        chkRandomOrder.IsChecked = My.Settings.RandomSequence
        chkFadeMain.IsChecked = My.Settings.FadeMain

        '----Transitions
        chkUseAds.IsChecked = My.Settings.AdvertEnabled
        ' My.Settings.AdvertInterval is converted to text here; SetMySettings parses it back and
        ' falls back to 4 when the text is not a positive integer.
        txtAdvertInterval.Text = My.Settings.AdvertInterval
        chkAdvertSameAsPhoto.IsChecked = My.Settings.AdvertSameAsProp
        cmbAdvertTransition.SelectedIndex = My.Settings.AdvertTransition
        sldAdvertSpeed.Value = My.Settings.AdvertTransitionTime
        sldAdvertDisplay.Value = My.Settings.AdvertDisplayTime
        ' Called after the checkbox is set, so the advert timing controls start disabled whenever
        ' adverts follow the property settings.
        ShowHideAdvertTrans()


        'get adverts
        Dim sLan As String = ""
        ' The advert folder comes from the shared path plus data\images\adverts\ when
        ' GlobalProgram is 1, and from WorkingDirectory for every other value.
        If My.Settings.GlobalProgram = 1 Then       'LAN
            sLan = System.IO.Path.Combine(RollConn._lanPath, RollConn._ProgDir)
            sLan = System.IO.Path.Combine(sLan, "data\images\adverts\")
        Else       'other
            sLan = My.Settings.WorkingDirectory
        End If
        ' Both lists are cleared first because Reset calls this method again on an already loaded
        ' form.
        listAdsAvail.Items.Clear()
        listAdsUse.Items.Clear()
        If System.IO.Directory.Exists(sLan) Then
            Dim folds As New System.IO.DirectoryInfo(sLan)
            Dim fils As System.IO.FileInfo() = folds.GetFiles
            For Each fil As System.IO.FileInfo In fils
                ' Lower-cases the extension and removes every "e", so ".JPEG" becomes ".jpg" and
                ' ".jpg" stays ".jpg"; ".png" does not match and is skipped.
                If System.IO.Path.GetExtension(fil.Name).ToLower.Replace("e", "") = ".jpg" Then
                    listAdsAvail.Items.Add(fil.Name)
                End If
            Next
            ' Tag keeps the folder path for the double-click handler; when the folder is missing,
            ' the label and Tag keep whatever they held before.
            lblLan.Content = "Advert jpgs found in " & sLan
            lblLan.Tag = sLan
        End If
        'advert jpgs
        Dim jpgs As String = My.Settings.AdvertJpgs
        ' AdvertJpgs uses the format SetMySettings writes, names joined by "^"; for example
        ' "a.jpg^b.jpg" splits into two names.
        Dim Pic As String() = Strings.Split(jpgs, "^")    '^ separator
        For i As Integer = 0 To Pic.Length - 1
            If Pic(i) <> "" Then        'maybe blank last line (no ^)
                ' A saved name is restored only if that file is in the folder listing. A file that
                ' is gone drops out, and the next save leaves it out for good. A name repeated in
                ' the stored string is added once for each copy.
                If listAdsAvail.Items.IndexOf(Pic(i)) <> -1 Then
                    listAdsUse.Items.Add(Pic(i))
                End If
            End If
        Next
        radAdvertUniformToFill.IsChecked = My.Settings.AdvertCropImage
        radAdvertUniform.IsChecked = Not My.Settings.AdvertCropImage

        '----RssFeed
        chkEnableRSS.IsChecked = My.Settings.RSSFeedEnabled
        ' Only Dock.Top maps to index 0; any other stored dock shows index 1 and is saved back as
        ' Dock.Bottom.
        If My.Settings.RSSFeedDock = Dock.Top Then
            cmbRSSDock.SelectedIndex = 0
        Else
            cmbRSSDock.SelectedIndex = 1
        End If
        txtRSSURL.Text = My.Settings.RSSFeedURL

        txtFontSize.Text = My.Settings.RSSFontSize
        txtRssSpeed.Text = My.Settings.RSSFeedSpeed
        txtRefreshTime.Text = My.Settings.RSSRefreshTime
        cmbRSSFont.SelectedValue = My.Settings.RSSFont
        bdrColour1.Background = New SolidColorBrush(My.Settings.RSSPrimary)
        bdrColour2.Background = New SolidColorBrush(My.Settings.RSSSecondary)
        bdrColourText.Background = New SolidColorBrush(My.Settings.RSSBackgroundColour)
        txtDataRefresh.Text = My.Settings.QueryRefresh

        '----SSTC
        If My.Settings.GlobalProgram > 1 Then
            ' When GlobalProgram is above 1, the working-directory group replaces the SSTC and
            ' address groups; chkSSTCSOLD is loaded from settings only when GlobalProgram is 1 or
            ' less.
            grpSSTC.Visibility = Visibility.Hidden
            grpWorkingDir.Visibility = Visibility.Visible
            txtWorkingDir.Text = My.Settings.WorkingDirectory
            grpAddress.Visibility = Visibility.Hidden
        Else
            grpSSTC.Visibility = Visibility.Visible
            grpWorkingDir.Visibility = Visibility.Hidden
            grpAddress.Visibility = Visibility.Visible
            chkSSTCSOLD.IsChecked = My.Settings.ShowSoldoverSSTC
        End If
        '-----Jupix
        If My.Settings.GlobalProgram = 4 Then
            grpJupix.Visibility = Visibility.Visible
            pwdJupixClientId.Password = My.Settings.JupixClientID
            pwdJupixPassphrase.Password = My.Settings.JupixPassphrase
            ' The index-to-text mapping here must match the Select Case in SetMySettings. A stored
            ' value not listed leaves the combo box's current selection unchanged.
            Select Case My.Settings.JupixDepartment
                Case String.Empty
                    cmbJupixDepartment.SelectedIndex = 0
                Case "Sales"
                    cmbJupixDepartment.SelectedIndex = 1
                Case "Lettings"
                    cmbJupixDepartment.SelectedIndex = 2
                Case "Commercial"
                    cmbJupixDepartment.SelectedIndex = 3
                Case "Agricultural"
                    cmbJupixDepartment.SelectedIndex = 4
            End Select
        Else
            grpJupix.Visibility = Visibility.Collapsed
        End If

        'EPC
        chkEPC.IsChecked = My.Settings.IncludeEPC
        ' EPCoption 0, 1 and 2 select the grade, value and both radio buttons; any other value
        ' leaves the radio buttons as they are.
        Select Case My.Settings.EPCoption
            Case 0
                radEPCGrade.IsChecked = True
            Case 1
                radEPCValue.IsChecked = True
            Case 2
                radEPCBoth.IsChecked = True
        End Select

    End Sub
    Public Sub SetMySettings()
        My.Settings.FooterBackground = DirectCast(bdrFooterBackColour.Background, SolidColorBrush).Color
        My.Settings.FooterForeground = DirectCast(bdrFooterTextColour.Background, SolidColorBrush).Color
        My.Settings.WindowBackgroundColour = DirectCast(bdrWindowBackgroundColour.Background, SolidColorBrush).Color
        My.Settings.FlashBackground = DirectCast(bdrFlashBackgroundColour.Background, SolidColorBrush).Color
        My.Settings.BedsShow = chkBedsDisplay.IsChecked
        My.Settings.StatusFlashShow = chkStatusDisplay.IsChecked
        My.Settings.BedsSize = sldBedsSize.Value
        My.Settings.StatusFlashSize = sldStatusSize.Value
        My.Settings.PriceQualifier = chkPriceQualifier.IsChecked
        My.Settings.AddressHousename = chkHousename.IsChecked
        My.Settings.AddressHousenumber = chkHousenumber.IsChecked
        My.Settings.AddressStreet = chkStreet.IsChecked
        My.Settings.AddressLocality = chkLocality.IsChecked
        My.Settings.AddressArea = chkArea.IsChecked
        My.Settings.AddressTown = chkTown.IsChecked
        My.Settings.AddressCounty = chkCounty.IsChecked
        My.Settings.AddressPostcode = chkPostcode.IsChecked
        My.Settings.FooterFont = cmbFooterFont.SelectedValue
        My.Settings.FooterDropShadow = chkDropShadow.IsChecked
        My.Settings.ShowAddress = chkShowAddress.IsChecked
        My.Settings.ShowPrice = chkShowPrice.IsChecked
        My.Settings.PriceCommas = chkFormatPrice.IsChecked

        '----Transitions
        My.Settings.PropertyTransitionRandom = radTransRandom.IsChecked
        ' Stored as an index into the list built in Loaded; -1 is stored if nothing is selected.
        My.Settings.PropertyTransition = cmbTransition.SelectedIndex
        My.Settings.PropertyDisplayTime = sldImageDisplay.Value
        My.Settings.PropertyTransitionTime = sldTransSpeed.Value


        My.Settings.InternalPhotoShow = chkShowInternalPhotos.IsChecked
        My.Settings.FloorplanShow = chkShowFloorplans.IsChecked
        My.Settings.InternalPhotoGrow = chkEnlargeInternals.IsChecked
        My.Settings.InternalPhotoTransTime = sldInternalSpeed.Value
        My.Settings.InternalPhotoDisplayTime = sldInternalDisplay.Value
        My.Settings.PropertyCropImage = radUniformToFill.IsChecked
        My.Settings.RandomSequence = chkRandomOrder.IsChecked
        My.Settings.FadeMain = chkFadeMain.IsChecked

        '----Transitions
        My.Settings.AdvertEnabled = chkUseAds.IsChecked
        Dim interval As Integer = 0
        ' TryParse leaves interval at 0 on failure, so text such as "abc", "0" or "-3" falls to
        ' the default of 4.
        Integer.TryParse(txtAdvertInterval.Text, interval)
        If interval > 0 Then
            My.Settings.AdvertInterval = interval
        Else
            My.Settings.AdvertInterval = 4
        End If

        My.Settings.AdvertSameAsProp = chkAdvertSameAsPhoto.IsChecked
        ' Only resyncs which advert controls are enabled; it changes none of the values saved
        ' here.
        ShowHideAdvertTrans()
        My.Settings.AdvertTransition = cmbAdvertTransition.SelectedIndex
        My.Settings.AdvertTransitionTime = sldAdvertSpeed.Value
        My.Settings.AdvertDisplayTime = sldAdvertDisplay.Value
        Dim sAdverts As String = ""
        ' Joins the names with a trailing "^" and then trims the last character. For example,
        ' "a.jpg" and "b.jpg" give "a.jpg^b.jpg^", which is trimmed to "a.jpg^b.jpg". An empty
        ' list stores "".
        For Each sAd As String In listAdsUse.Items
            sAdverts &= sAd & "^"        '^ separator
        Next
        If sAdverts <> "" Then
            sAdverts = Strings.Left(sAdverts, sAdverts.Length - 1)
            My.Settings.AdvertJpgs = sAdverts
        Else
            My.Settings.AdvertJpgs = ""
        End If

        '----Transitions
        My.Settings.AdvertCropImage = radAdvertUniformToFill.IsChecked

        '----RssFeed
        My.Settings.RSSFeedEnabled = chkEnableRSS.IsChecked
        ' Only two docks are offered: index 0 stores Top, and anything else, including no
        ' selection, stores Bottom.
        If cmbRSSDock.SelectedIndex = 0 Then
            My.Settings.RSSFeedDock = Dock.Top
        Else
            My.Settings.RSSFeedDock = Dock.Bottom
        End If
        'address
        Dim sURL As String = txtRSSURL.Text
        If sURL <> "" Then
            If LCase(Strings.Left(sURL, 7)) <> "http://" And LCase(Strings.Left(sURL, 8)) <> "https://" Then
                sURL = "http://" & sURL
            End If
        End If
        My.Settings.RSSFeedURL = sURL
        'fontsize
        Dim fntsize As Integer = 0
        ' Same rule as the advert interval: text that is not a positive integer stores 25.
        Integer.TryParse(txtFontSize.Text, fntsize)
        If fntsize > 0 Then
            My.Settings.RSSFontSize = fntsize
        Else
            My.Settings.RSSFontSize = 25
        End If
        My.Settings.RSSFont = cmbRSSFont.SelectedValue

        'feedspeed
        Dim speed As Integer = 0
        ' Text that is not a positive integer stores 5.
        Integer.TryParse(txtRssSpeed.Text, speed)
        If speed > 0 Then
            My.Settings.RSSFeedSpeed = speed
        Else
            My.Settings.RSSFeedSpeed = 5
        End If
        'refresh time
        Dim refreshtime As Integer = 0
        ' Text that is not a positive integer stores 60.
        Integer.TryParse(txtRefreshTime.Text, refreshtime)
        If refreshtime > 0 Then
            My.Settings.RSSRefreshTime = refreshtime
        Else
            My.Settings.RSSRefreshTime = 60
        End If
        My.Settings.RSSPrimary = DirectCast(bdrColour1.Background, SolidColorBrush).Color
        My.Settings.RSSSecondary = DirectCast(bdrColour2.Background, SolidColorBrush).Color
        My.Settings.RSSBackgroundColour = DirectCast(bdrColourText.Background, SolidColorBrush).Color

        Dim refresh As Integer = 0
        Integer.TryParse(txtDataRefresh.Text, refresh)
        ' Text that is not a positive integer stores 60.
        If refresh > 0 Then
            My.Settings.QueryRefresh = refresh
        Else
            My.Settings.QueryRefresh = 60
        End If

        '----SSTC
        If My.Settings.GlobalProgram > 1 Then
            ' The working directory is taken from the text box only when its group was shown, that
            ' is when GlobalProgram is above 1.
            My.Settings.WorkingDirectory = txtWorkingDir.Text
        End If

        My.Settings.ShowSoldoverSSTC = chkSSTCSOLD.IsChecked
        If My.Settings.GlobalProgram = 4 Then
            My.Settings.JupixClientID = pwdJupixClientId.Password
            My.Settings.JupixPassphrase = pwdJupixPassphrase.Password
            ' Mirrors the mapping in SetConfigValues. If no index from 0 to 4 is selected, the
            ' stored department is left unchanged.
            Select Case cmbJupixDepartment.SelectedIndex
                Case 0
                    My.Settings.JupixDepartment = String.Empty
                Case 1
                    My.Settings.JupixDepartment = "Sales"
                Case 2
                    My.Settings.JupixDepartment = "Lettings"
                Case 3
                    My.Settings.JupixDepartment = "Commercial"
                Case 4
                    My.Settings.JupixDepartment = "Agricultural"
            End Select
        End If
        'EPC
        My.Settings.IncludeEPC = chkEPC.IsChecked
        ' The checks run in order, so the last checked radio button wins; if none is checked,
        ' EPCoption keeps its previous value.
        If radEPCGrade.IsChecked Then
            My.Settings.EPCoption = 0
        End If
        If radEPCValue.IsChecked Then
            My.Settings.EPCoption = 1
        End If
        If radEPCBoth.IsChecked Then
            My.Settings.EPCoption = 2
        End If

        ' Persists every assignment above; until this call the changes exist only in memory.
        My.Settings.Save()
    End Sub
#Region "RSS web page code"
    Private Sub btnTestURL_Click(sender As Object, e As RoutedEventArgs) Handles btnTestURL.Click
        OpenURL(txtRSSURL.Text)
    End Sub
    Function OpenURL(ByVal URL As String) As Boolean
        OpenURL = True
        Select Case URL
            Case ""
                OpenURL = False
            Case Else
                If LCase(Strings.Left(URL, 7)) <> "http://" And LCase(Strings.Left(URL, 8)) <> "https://" Then
                    URL = "http://" & URL
                End If
                Try
                    Process.Start(URL)
                Catch
                    OpenURL = False
                End Try
        End Select
    End Function
#End Region
#Region "Properties"
    Private Sub radTransSame_Click(sender As Object, e As RoutedEventArgs) Handles radTransSame.Click
        SetSameRandom()
    End Sub
    Private Sub radTransRandom_Click(sender As Object, e As RoutedEventArgs) Handles radTransRandom.Click
        SetSameRandom()
    End Sub

    Public Sub SetSameRandom()
        ' The combo box is enabled only while the fixed-transition radio button is checked.
        cmbTransition.IsEnabled = radTransSame.IsChecked
    End Sub
#End Region
#Region "SSTC config"
    Private Sub btnWorkingDir_Click(sender As Object, e As RoutedEventArgs) Handles btnWorkingDir.Click
        ' FolderWindow gets the current text through workingDir and returns the chosen folder in
        ' the same property; the text box changes only when the dialog returns True.
        Dim fldrWindow As New FolderWindow
        fldrWindow.workingDir = txtWorkingDir.Text
        fldrWindow.Owner = Me
        If fldrWindow.ShowDialog Then
            txtWorkingDir.Text = fldrWindow.workingDir
        End If
    End Sub

    Private Sub btnOpenWorkingDir_Click(sender As Object, e As RoutedEventArgs) Handles btnOpenWorkingDir.Click
        Try
            ' Any exception, such as an empty or missing path, is caught and ignored, so the user
            ' sees nothing.
            Process.Start(txtWorkingDir.Text)
        Catch

        End Try
    End Sub
#End Region
    Private Sub btnReset_Click(sender As Object, e As RoutedEventArgs) Handles btnReset.Click
        Dim result As MessageBoxResult = MessageBox.Show("Reset all settings to default?", "Reset?", MessageBoxButton.YesNo, MessageBoxImage.Question)
        If result = Windows.MessageBoxResult.Yes Then
            'reset appearance etc values back to default (but not working directory or global program)
            Dim prog As Integer = My.Settings.GlobalProgram
            ' GlobalProgram and WorkingDirectory are read before Reset and restored afterwards,
            ' because Reset returns every setting, including these two, to its default.
            Dim workdir As String = My.Settings.WorkingDirectory
            My.Settings.Reset()
            My.Settings.GlobalProgram = prog
            My.Settings.WorkingDirectory = workdir

            ' Reloads every control, including the advert lists, from the restored values. They
            ' are written and saved only when OK runs SetMySettings.
            SetConfigValues()
        End If
    End Sub

    'launch adverts
    Private Sub lblLan_MouseDoubleClick(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles lblLan.MouseDoubleClick
        ' Tag holds a path only after SetConfigValues has found the advert folder, so the
        ' double-click does nothing before then.
        If lblLan.Tag IsNot Nothing Then
            Process.Start(lblLan.Tag)
        End If
    End Sub
End Class
