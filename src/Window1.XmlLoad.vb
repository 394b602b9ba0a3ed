' Builds the property slideshow on a background worker and hands it to the window. When
' GlobalProgram is 4, it downloads the property feed, keeps only properties flagged for the
' carousel and the chosen department, caches their images and floorplans in the working directory,
' and serializes the result to the path passed as the worker argument. In every mode, DoWork then
' reads that same file back, adjusts or prunes files for the active mode, and stores the result in
' _propertySlideShow. ProgressChanged mirrors progress into ProgressBar1, and RunWorkerCompleted
' starts playback from the stored slideshow, so the field must be set before completion.
Imports System
Imports System.CodeDom
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Management
Imports System.Net
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports System.Xml.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports Carousel
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Windows.Interop

Partial Public Class Window1
    Inherits System.Windows.Window



#Region "XML Method"

    ''' <summary>
    ''' Both the XML and the Alto workers share these three handlers, so each worker follows the
    ''' same download, save, reload and display sequence.
    ''' </summary>
    Private Sub _bwLoadFromXML_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _bwLoadFromXML.DoWork, _bwLoadFromAlto.DoWork

        ' Gathers every local image or floorplan path confirmed on disk during this run. The
        ' cleanup near the end deletes cached IMG_/MED_ files that are not in this list. The list
        ' is only filled in mode 4.
        Dim existingFiles As New List(Of String)

        ' Any other GlobalProgram value skips the download and goes straight to loading the
        ' previously saved file below.
        If My.Settings.GlobalProgram = 4 Then

            Dim feedSlideShow As New PropertySlideShow
            feedSlideShow.Properties = New List(Of PropertyRecord)
            ' Both credentials must be non-empty before the feed is requested. Otherwise only a
            ' message is shown, and the saved file is still loaded below.
            If My.Settings.JupixClientID <> String.Empty And My.Settings.JupixPassphrase <> String.Empty Then

                If Not System.IO.Directory.Exists(My.Settings.WorkingDirectory) Then
                    Try
                        System.IO.Directory.CreateDirectory(My.Settings.WorkingDirectory)
                    Catch ex As Exception
                        ' A failure here is only reported. Later downloads into the missing folder
                        ' fail silently, and their images are skipped.
                        MessageBox.Show("Cannot create directory " + My.Settings.WorkingDirectory)
                    End Try
                End If

                ' Progress 1 marks the start of the download and 2 marks a received response.
                ' Per-property percentages follow, so the bar moves before parsing begins.
                _bwLoadFromXML.ReportProgress(1)

                Dim url As String = String.Format("https://services.jupix.co.uk/api/get_properties.php?clientID={0}&passphrase={1}&version=2.0", My.Settings.JupixClientID, My.Settings.JupixPassphrase)
                Dim client As New WebClient()
                Dim xmlSource = String.Empty
                Try
                    ' A failed request leaves xmlSource empty. Parsing and saving are then
                    ' skipped, and the load below shows whatever file an earlier run saved at the
                    ' same path.
                    xmlSource = client.DownloadString(url)
                Catch ex As Exception

                End Try

                If xmlSource <> String.Empty Then
                    _bwLoadFromXML.ReportProgress(2)
                    ' Parse throws on a malformed response. That exception is outside any Try, so
                    ' DoWork ends before the save and reload below run.
                    Dim propertyList = XDocument.Parse(xmlSource).Descendants("property").ToList()
                    Dim propertycount As Integer = propertyList.Count
                    Dim xmlCount As Integer = 0
                    'we have a list of properties, now parse them and turn into slideshow
                    For Each _property As XElement In propertyList
                        Dim onDisplay = False
                        ' A property is shown only if at least one of its flag elements has
                        ' exactly the carousel flag text. The flags element itself is read without
                        ' a null check.
                        Dim flagList = _property.Element("flags").Descendants("flag").ToList()
                        For Each flag In flagList
                            If flag.Value = "Jupix Carousel" Then
                                onDisplay = True
                            End If
                        Next

                        ' Sales is the default when the department element is absent, so such
                        ' properties take the sales price and availability branches.
                        Dim dept As String = "Sales"

                        If _property.Element("department") IsNot Nothing Then
                            dept = _property.Element("department").Value
                        End If

                        If onDisplay Then

                            ' With VB precedence this reads as (setting non-empty AndAlso equal to
                            ' dept) Or setting empty. An empty setting accepts every department. A
                            ' setting of "Lettings" skips a property whose dept is "Sales".
                            If My.Settings.JupixDepartment <> String.Empty AndAlso My.Settings.JupixDepartment = dept Or My.Settings.JupixDepartment = String.Empty Then
                                Dim pr As New PropertyRecord
                                ' These address elements are read without null checks, so every
                                ' carousel property in the feed is expected to carry each of them.
                                pr.PropertyId = _property.Element("propertyID").Value
                                pr.Address = New Address
                                pr.Address.Address1 = _property.Element("addressName").Value
                                pr.Address.Address2 = _property.Element("addressNumber").Value
                                pr.Address.Address3 = _property.Element("addressStreet").Value
                                pr.Address.Address4 = _property.Element("address2").Value
                                pr.Address.Town = _property.Element("address3").Value
                                pr.Address.County = _property.Element("address4").Value
                                pr.Address.Postcode = _property.Element("addressPostcode").Value
                                pr.Address.Country = _property.Element("country").Value
                                pr.Address.Formatted = _property.Element("displayAddress").Value
                                If _property.Element("displayPropertyType") IsNot Nothing Then
                                    pr.PropertyType = _property.Element("displayPropertyType").Value
                                End If
                                If _property.Element("propertyBedrooms") IsNot Nothing Then
                                    ' CInt needs numeric text. A non-numeric bedroom, bathroom or
                                    ' reception value throws and ends the whole run.
                                    pr.Beds = CInt(_property.Element("propertyBedrooms").Value)
                                End If
                                If _property.Element("propertyBathrooms") IsNot Nothing Then
                                    pr.Baths = CInt(_property.Element("propertyBathrooms").Value)
                                End If
                                If _property.Element("propertyReceptionRooms") IsNot Nothing Then
                                    pr.Receptions = CInt(_property.Element("propertyReceptionRooms").Value)
                                End If
                                If _property.Element("mainSummary") IsNot Nothing Then
                                    pr.Description = _property.Element("mainSummary").Value
                                End If

                                pr.Price = New Price

                                ' The POA flags are set only by the exact text "1". The sale flag
                                ' also governs commercial and agricultural sale prices, and the
                                ' let flag governs rents.
                                Dim priceOfApplication As Boolean = False
                                If _property.Element("forSalePOA") IsNot Nothing Then
                                    If _property.Element("forSalePOA").Value = "1" Then
                                        priceOfApplication = True
                                    End If
                                End If

                                Dim leasePriceOfApplication As Boolean = False
                                If _property.Element("toLetPOA") IsNot Nothing Then
                                    If _property.Element("toLetPOA").Value = "1" Then
                                        leasePriceOfApplication = True
                                    End If
                                End If

                                If _property.Element("priceQualifier") IsNot Nothing Then
                                    Dim qualifier As Integer = 0
                                    ' An unparsable or unmapped code leaves the qualifier at 0. No
                                    ' Case matches, so an empty qualifier is still assigned to the
                                    ' price.
                                    Integer.TryParse(_property.Element("priceQualifier").Value, qualifier)
                                    Dim priceQualifier As String = String.Empty

                                    Select Case qualifier
                                        Case 1
                                            priceQualifier = "Asking Price Of"
                                        Case 2
                                            priceQualifier = "Fixed Price"
                                        Case 3
                                            priceQualifier = "From"
                                        Case 4
                                            priceQualifier = "Guide Price"
                                        Case 5
                                            priceQualifier = "Offers In Region Of"
                                        Case 6
                                            priceQualifier = "Offers Over"
                                        Case 7
                                            priceQualifier = "Auction Guide Price"
                                        Case 8
                                            priceQualifier = "Sale By Tender"
                                        Case 9
                                            priceQualifier = "Shared Ownership"
                                        Case 10
                                            priceQualifier = "Offers In Excess Of"
                                        Case 11
                                            priceQualifier = "Offers Invited"
                                        Case 12
                                            priceQualifier = "Starting Bid"
                                    End Select

                                    pr.Price.Qualifier = priceQualifier

                                End If

                                ' Department names are compared exactly. A department other than
                                ' these four gets a Price with no value or formatted text.
                                If dept = "Sales" Then

                                    If _property.Element("price") IsNot Nothing Then
                                        Dim amount As Decimal
                                        ' A missing or unparsable price leaves amount at 0, so the
                                        ' formatted text still shows a zero amount.
                                        Decimal.TryParse(_property.Element("price").Value, amount)
                                        pr.Price.Value = amount
                                    End If

                                    If Not priceOfApplication Then
                                        ' The qualifier comes first for sales. Code 4 with price
                                        ' 250000 gives "Guide Price " followed by
                                        ' formatAmount(250000). An empty qualifier leaves a
                                        ' leading space.
                                        pr.Price.Formatted = String.Format("{0} {1}", pr.Price.Qualifier, formatAmount(pr.Price.Value))
                                    Else
                                        pr.Price.Formatted = "Price on Application"
                                    End If


                                ElseIf dept = "Lettings" Then
                                    If _property.Element("rent") IsNot Nothing Then
                                        Dim amount As Decimal
                                        Decimal.TryParse(_property.Element("rent").Value, amount)
                                        pr.Price.Value = amount

                                    End If
                                    If _property.Element("rentFrequency") IsNot Nothing Then
                                        Dim qualifier As Integer = 0
                                        ' Unlike the commercial branch below, the code is parsed
                                        ' as an integer here, so "01" also maps to PCM.
                                        Integer.TryParse(_property.Element("rentFrequency").Value, qualifier)
                                        Dim lettingQualifier As String = String.Empty

                                        Select Case qualifier
                                            Case 1
                                                lettingQualifier = "PCM"
                                            Case 2
                                                lettingQualifier = "PW"
                                            Case 3
                                                lettingQualifier = "PA"
                                        End Select

                                        pr.Price.Qualifier = lettingQualifier
                                    End If

                                    If Not leasePriceOfApplication Then
                                        ' For lettings the amount comes first and the frequency
                                        ' last. Rent 950 with code 1 gives formatAmount(950)
                                        ' followed by " PCM".
                                        pr.Price.Formatted = String.Format("{0} {1}", formatAmount(pr.Price.Value), pr.Price.Qualifier)
                                    Else
                                        pr.Price.Formatted = "Price on Application"
                                    End If

                                ElseIf dept = "Commercial" Or dept = "Agricultural" Then
                                    Dim forSale As Boolean = False
                                    Dim toLet As Boolean = False
                                    ' A missing element, or any text other than "1", leaves the
                                    ' flag False.
                                    If _property.Element("forSale") IsNot Nothing AndAlso _property.Element("forSale").Value = "1" Then
                                        forSale = True
                                    End If
                                    If _property.Element("toLet") IsNot Nothing AndAlso _property.Element("toLet").Value = "1" Then
                                        toLet = True
                                    End If

                                    Dim rentFrequency As String = String.Empty

                                    ' Each bound stays 0 when its element is missing or
                                    ' unparsable. A 0 lower bound falls back to the upper bound in
                                    ' the formatting below.
                                    Dim priceto As Decimal
                                    Dim pricefrom As Decimal
                                    Dim rentfrom As Decimal
                                    Dim rentto As Decimal

                                    If _property.Element("priceTo") IsNot Nothing Then
                                        Decimal.TryParse(_property.Element("priceTo").Value, priceto)
                                    End If

                                    If _property.Element("priceFrom") IsNot Nothing Then
                                        Decimal.TryParse(_property.Element("priceFrom").Value, pricefrom)
                                    End If

                                    If _property.Element("rentTo") IsNot Nothing Then
                                        Decimal.TryParse(_property.Element("rentTo").Value, rentto)
                                    End If

                                    If _property.Element("rentFrom") IsNot Nothing Then
                                        Decimal.TryParse(_property.Element("rentFrom").Value, rentfrom)
                                    End If

                                    ' The frequency code reads as in a residential letting.
                                    If _property.Element("rentFrequency") IsNot Nothing Then
                                        Select Case _property.Element("rentFrequency").Value
                                            Case "1"
                                                rentFrequency = "PCM"
                                            Case "2"
                                                rentFrequency = "PW"
                                            Case "3"
                                                rentFrequency = "PA"
                                        End Select
                                    End If

                                    ' When both forSale and toLet are set, only the sale price is
                                    ' used. If neither is set, the price keeps just its qualifier.
                                    If forSale Then
                                        If Not priceOfApplication Then
                                            ' A positive lower bound gives a range, such as
                                            ' priceFrom 100000 and priceTo 150000 formatted as
                                            ' "<qualifier> 100000 to 150000" via formatAmount.
                                            ' Only priceTo gives a single figure. If both are 0,
                                            ' nothing is formatted.
                                            If pricefrom > 0 Then
                                                pr.Price.Value = pricefrom
                                                pr.Price.PriceUpTo = priceto
                                                pr.Price.Formatted = String.Format("{0} {1} to {2}", pr.Price.Qualifier, formatAmount(pricefrom), formatAmount(priceto))
                                            ElseIf priceto > 0 Then
                                                pr.Price.Value = priceto
                                                pr.Price.Formatted = String.Format("{0} {1}", pr.Price.Qualifier, formatAmount(priceto))
                                            End If

                                        Else
                                            pr.Price.Formatted = "Price on Application"
                                        End If
                                    ElseIf toLet Then
                                        ' lease related price
                                        If Not leasePriceOfApplication Then
                                            ' Rents follow the same lower-bound-first rule as sale
                                            ' prices, with the frequency placed after the amounts.
                                            ' PriceUpTo is set only when a range is shown.
                                            If rentfrom > 0 Then
                                                pr.Price.Value = rentfrom
                                                pr.Price.PriceUpTo = rentto
                                                pr.Price.Formatted = String.Format("{0} to {1} {2}", formatAmount(rentfrom), formatAmount(rentto), rentFrequency)
                                            ElseIf rentto > 0 Then
                                                pr.Price.Value = rentto
                                                pr.Price.Formatted = String.Format("{0} {1}", formatAmount(rentto), rentFrequency)
                                            End If
                                        Else
                                            pr.Price.Formatted = "Price on Application"
                                        End If
                                    End If
                                End If

                                If _property.Element("availability") IsNot Nothing Then
                                    Dim avail As Integer = 0
                                    ' The same availability number means different things per
                                    ' department. For example, 3 is Under Offer for Sales but
                                    ' References Pending for Lettings. Codes with no Case give an
                                    ' empty StatusFlash.
                                    Integer.TryParse(_property.Element("availability").Value, avail)
                                    Dim availability As String = String.Empty

                                    ' Sales and Agricultural use the same table. Code 6 is
                                    ' unmapped in both.
                                    If dept = "Sales" Then

                                        Select Case avail
                                            Case 1
                                                availability = "On Hold"
                                            Case 2
                                                availability = "For Sale"
                                            Case 3
                                                availability = "Under Offer"
                                            Case 4
                                                availability = "Sold STC"
                                            Case 5
                                                availability = "Sold"
                                            Case 7
                                                availability = "Withdrawn"
                                        End Select

                                    ElseIf dept = "Lettings" Then

                                        Select Case avail
                                            Case 1
                                                availability = "On Hold"
                                            Case 2
                                                availability = "To Let"
                                            Case 3
                                                availability = "References Pending"
                                            Case 4
                                                availability = "Let Agreed"
                                            Case 5
                                                availability = "Let"
                                            Case 6
                                                availability = "Withdrawn"
                                        End Select

                                    ElseIf dept = "Commercial" Then

                                        Select Case avail
                                            Case 1
                                                availability = "On Hold"
                                            Case 2
                                                availability = "For Sale"
                                            Case 3
                                                availability = "To Let"
                                            Case 4
                                                availability = "For Sale / To Let"
                                            Case 5
                                                availability = "Under Offer"
                                            Case 6
                                                availability = "Sold STC"
                                            Case 7
                                                availability = "Exchanged"
                                            Case 8
                                                availability = "Completed"
                                            Case 9
                                                availability = "Let Agreed"
                                            Case 10
                                                availability = "Let"
                                            Case 11
                                                availability = "Withdrawn"
                                        End Select

                                    ElseIf dept = "Agricultural" Then

                                        ' Seems to have other flags
                                        Select Case avail
                                            Case 1
                                                availability = "On Hold"
                                            Case 2
                                                availability = "For Sale"
                                            Case 3
                                                availability = "Under Offer"
                                            Case 4
                                                availability = "Sold STC"
                                            Case 5
                                                availability = "Sold"
                                            Case 7
                                                availability = "Withdrawn"
                                        End Select
                                    End If

                                    pr.StatusFlash = availability

                                End If

                                Dim xmlImages As XElement
                                Dim fileCount As Integer
                                pr.Files = New Files
                                ' The images element is used without a null check, so every
                                ' carousel property must have one, even if it is empty.
                                xmlImages = _property.Element("images")

                                Dim imageList As List(Of XElement) = xmlImages.Descendants("image").ToList()

                                fileCount = 0
                                For Each image In imageList
                                    ' The cap counts only images that ended up on disk. A failed
                                    ' download does not take a slot, so up to eight local images
                                    ' are kept for each property.
                                    If fileCount < 8 Then
                                        Dim dateTimeModified As DateTime
                                        ' A missing or unparsable modified attribute leaves
                                        ' DateTime.MinValue. An existing local copy then never
                                        ' counts as outdated and is kept.
                                        Date.TryParse(CStr(image.Attribute("modified")), dateTimeModified)
                                        ' The local name is the last segment of the image URL. Two
                                        ' URLs with the same file name therefore share one cached
                                        ' file.
                                        Dim fileName As String = IO.Path.GetFileName(image.Value)
                                        Dim fullLocalFilePath As String = IO.Path.Combine(My.Settings.WorkingDirectory, fileName)
                                        Dim downloadFile As Boolean = False

                                        If IO.File.Exists(fullLocalFilePath) Then
                                            Dim fileInfo As New IO.FileInfo(fullLocalFilePath)
                                            ' A file is re-downloaded only when the feed's
                                            ' modified time is later than the file's last write. A
                                            ' 10:00 stamp against a file written at 09:00 triggers
                                            ' a download.
                                            If dateTimeModified > fileInfo.LastWriteTime Then downloadFile = True
                                        Else
                                            downloadFile = True
                                        End If
                                        If downloadFile Then
                                            Dim web As New WebClient()
                                            Try
                                                ' A failed download is ignored. The existence check
                                                ' below then decides whether an older cached copy is
                                                ' still used.
                                                web.DownloadFile(image.Value, fullLocalFilePath)
                                            Catch ex As Exception

                                            End Try
                                        End If
                                        If IO.File.Exists(fullLocalFilePath) Then
                                            existingFiles.Add(fullLocalFilePath)
                                            ' The first image on disk becomes the main photo and
                                            ' is not added to Photos. Later images are added to
                                            ' Photos with indexes 1 to 7 in feed order. If the
                                            ' first image is missing, the second one becomes the
                                            ' main photo.
                                            If fileCount = 0 Then
                                                pr.MainPhotoPath = fullLocalFilePath
                                            Else
                                                pr.Files.addPhoto(New rsFile(fileCount, fullLocalFilePath, String.Empty))
                                            End If
                                            fileCount += 1
                                        End If
                                    End If
                                Next

                                Dim xmlFloorplan As XElement
                                xmlFloorplan = _property.Element("floorplans")

                                ' Floorplans are optional, unlike images. They follow the same
                                ' caching rules but are capped at four and numbered from 1.
                                If xmlFloorplan IsNot Nothing Then

                                    Dim floorplanList As List(Of XElement) = xmlFloorplan.Descendants("floorplan").ToList()

                                    Dim fpCount As Integer = 0
                                    For Each image In floorplanList
                                        If fpCount < 4 Then
                                            Dim dateTimeModified As DateTime
                                            Date.TryParse(CStr(image.Attribute("modified")), dateTimeModified)
                                            Dim fileName As String = IO.Path.GetFileName(image.Value)
                                            Dim fullLocalFilePath As String = IO.Path.Combine(My.Settings.WorkingDirectory, fileName)
                                            Dim downloadFile As Boolean = False

                                            If IO.File.Exists(fullLocalFilePath) Then
                                                Dim fileInfo As New IO.FileInfo(fullLocalFilePath)
                                                If dateTimeModified > fileInfo.LastWriteTime Then downloadFile = True
                                            Else
                                                downloadFile = True
                                            End If
                                            If downloadFile Then
                                                Dim web As New WebClient()
                                                Try
                                                    web.DownloadFile(image.Value, fullLocalFilePath)
                                                Catch ex As Exception

                                                End Try
                                            End If
                                            If IO.File.Exists(fullLocalFilePath) Then
                                                existingFiles.Add(fullLocalFilePath)
                                                ' Floorplan paths also go into existingFiles, so
                                                ' cached floorplans matching the IMG_/MED_ patterns
                                                ' survive the cleanup.
                                                pr.Files.addFloorplan(New rsFile(fpCount + 1, fullLocalFilePath, String.Empty))
                                                fpCount += 1
                                            End If
                                        End If
                                    Next
                                End If


                                ' Only ratings that parse to a positive integer are stored. A
                                ' value of 0 or unparsable text leaves that rating unset on the
                                ' EPC object.
                                If _property.Element("epc") IsNot Nothing Then
                                    pr.EPC = New EPC
                                    Dim epc As XElement = _property.Element("epc")
                                    If epc.Element("eerCurrentValue") IsNot Nothing Then
                                        Dim el As XElement = epc.Element("eerCurrentValue")
                                        Dim eer As Integer = 0
                                        Integer.TryParse(el.Value, eer)
                                        If eer > 0 Then pr.EPC.CurrentEER = eer
                                    End If
                                    If epc.Element("eirCurrentValue") IsNot Nothing Then
                                        Dim el As XElement = epc.Element("eirCurrentValue")
                                        Dim eir As Integer = 0
                                        Integer.TryParse(el.Value, eir)
                                        If eir > 0 Then pr.EPC.CurrentEIR = eir
                                    End If
                                End If

                                ' Properties are added in feed order. Filtered-out properties are
                                ' never added, but they still count toward progress.
                                feedSlideShow.Properties.Add(pr)
                            End If
                        End If
                        xmlCount += 1
                        ' Every feed property advances the bar, shown or not. The third of twelve
                        ' reports 25. propertycount is at least 1 inside this loop, so the
                        ' division is defined.
                        _bwLoadFromXML.ReportProgress(CInt((xmlCount / propertycount) * 100))
                    Next

                    Dim serializer As New XmlSerializer(GetType(PropertySlideShow))
                    ' The worker argument is the single file path used both for this save and for
                    ' the reload below.
                    Dim _savePath As String = e.Argument.ToString

                    Try
                        ' Passing False overwrites the file instead of appending. A failed write
                        ' is reported, and the reload then reads any earlier file, if one exists.
                        Dim writer As TextWriter = New StreamWriter(_savePath, False, System.Text.Encoding.UTF8)
                        serializer.Serialize(writer, feedSlideShow)
                        writer.Close()
                    Catch ex As Exception
                        MessageBox.Show("Cannot write xml data " + _savePath)
                    End Try


                End If

            Else
                MessageBox.Show("Jupix credentials not set")
            End If
        End If

        ' In all instances load from saved file

        Dim _propertiesPath As String = e.Argument.ToString

        ' A fresh instance is the fallback when the file is missing or cannot be deserialized.
        ' RunWorkerCompleted reports a Properties value of Nothing as an XML error.
        Dim loadedSlideShow As New PropertySlideShow
        If IO.File.Exists(_propertiesPath) Then
            Dim reader As New StreamReader(_propertiesPath)
            Dim xmlSerialiser As New XmlSerializer(GetType(PropertySlideShow))
            Try
                ' Deserialization errors are swallowed. The reader is still closed on the next
                ' line because the Catch does not rethrow.
                loadedSlideShow = DirectCast(xmlSerialiser.Deserialize(reader), PropertySlideShow)
            Catch ex As Exception
            End Try
            reader.Close()
        End If

        ' In mode 3 the saved paths are treated as relative to the working directory and joined to
        ' it here. In mode 4 the saved paths were already built as full paths during the download.
        If My.Settings.GlobalProgram = 3 Then
            If loadedSlideShow.Properties IsNot Nothing Then
                For Each prop As PropertyRecord In loadedSlideShow.Properties
                    prop.MainPhotoPath = IO.Path.Combine(My.Settings.WorkingDirectory, prop.MainPhotoPath)
                    ' Each property's Files is dereferenced without a check, so the saved data
                    ' must include Files for every property.
                    For Each photo As rsFile In prop.Files.Photos
                        photo.URL = IO.Path.Combine(My.Settings.WorkingDirectory, photo.URL)
                    Next
                    For Each fp As rsFile In prop.Files.Floorplans
                        fp.URL = IO.Path.Combine(My.Settings.WorkingDirectory, fp.URL)
                    Next
                Next
            End If

        ElseIf My.Settings.GlobalProgram = 4 Then

            If loadedSlideShow.Properties IsNot Nothing Then
                ' Cleanup runs only if this run confirmed at least one file. A failed download or
                ' empty feed therefore never empties the cache.
                If existingFiles.Count > 0 Then
                    ' delete unused img and med
                    Dim imgs() As String = IO.Directory.GetFiles(My.Settings.WorkingDirectory, "IMG_*.jpg")
                    For cnt = 0 To imgs.Length - 1
                        ' Matching is by exact string. Both lists are built from the same
                        ' WorkingDirectory value, so a kept file's path matches the one returned
                        ' here.
                        If Not existingFiles.Contains(imgs(cnt)) Then
                            Try
                                System.IO.File.Delete(imgs(cnt))
                            Catch ex As Exception

                            End Try
                        End If
                    Next

                    Dim meds() As String = IO.Directory.GetFiles(My.Settings.WorkingDirectory, "MED_*.jpg")
                    For cnt = 0 To meds.Length - 1
                        If Not existingFiles.Contains(meds(cnt)) Then
                            Try
                                System.IO.File.Delete(meds(cnt))
                            Catch ex As Exception

                            End Try
                        End If
                    Next

                End If
            End If
        End If
        ' RunWorkerCompleted shows what the field holds.
        Me._propertySlideShow = loadedSlideShow

    End Sub

    Private Sub _bwLoadFromXML_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles _bwLoadFromXML.ProgressChanged, _bwLoadFromAlto.ProgressChanged
        ' BackgroundWorker raises ProgressChanged on the thread that started it, which makes
        ' setting the bar here safe. Values are 1, 2, then 0 to 100 per property.
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub _bwLoadFromXML_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _bwLoadFromXML.RunWorkerCompleted, _bwLoadFromAlto.RunWorkerCompleted

        ' This runs after DoWork has set the field. The order follows RandomSequence, as for a
        ' database load, and MoveFirst resets the slideshow position before the first property is
        ' shown.
        _propertySlideShow.Random = My.Settings.RandomSequence
        _propertySlideShow.MoveFirst()

        ' A null list means the file was missing or unreadable. An empty list means it loaded but
        ' held no properties, such as when the carousel or department filter removed every feed
        ' entry.
        If _propertySlideShow.Properties IsNot Nothing Then
            If _propertySlideShow.Properties.Count > 0 Then
                ' The load time is recorded, and playing is switched on before the first property
                ' is displayed.
                _queryDate = Now
                _playing = True
                ChangeProperty(0)
            Else
                MessageBox.Show("No properties found")
            End If
        Else
            MsgBox("XML file error - no properties loaded")
        End If

        ' The bar is hidden in every outcome, including errors, so it never stays visible after
        ' the worker completes.
        ProgressBar1.Visibility = System.Windows.Visibility.Hidden


    End Sub

#End Region

    
End Class
