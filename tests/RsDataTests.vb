Imports System.IO
Imports System.Xml.Serialization
Imports Carousel
Imports Xunit

''' <summary>
''' rsdata.xml through XmlSerializer, written and read the way Window1._bwLoadFromXML does it.
''' </summary>
Public Class RsDataTests
    ''' <summary>
    ''' Opens the file, deserialises one PropertySlideShow from it and closes the reader before
    ''' returning, so the caller can delete the file straight away.
    ''' </summary>
    Private Shared Function Load(path As String) As PropertySlideShow
        Dim reader As New StreamReader(path)
        Dim xmlSerialiser As New XmlSerializer(GetType(PropertySlideShow))
        Dim show As PropertySlideShow = DirectCast(xmlSerialiser.Deserialize(reader), PropertySlideShow)
        reader.Close()
        Return show
    End Function

    <Fact>
    Public Sub HandWrittenFileForProgram3Loads()
        ' GetTempFileName creates an empty, uniquely named file, and WriteAllText replaces its
        ' contents. Record A17 fills every section, while B2 has only an id, a main photo, a
        ' formatted address and a formatted price, with no Beds, EPC or Files elements.
        Dim path As String = IO.Path.GetTempFileName()
        File.WriteAllText(path,
"<?xml version=""1.0"" encoding=""utf-8""?>
<PropertySlideShow>
  <Properties>
    <PropertyRecord>
      <PropertyId>A17</PropertyId>
      <Beds>3</Beds>
      <Baths>2</Baths>
      <Receptions>1</Receptions>
      <StatusFlash>Under Offer</StatusFlash>
      <MainPhotoPath>photos\a17.jpg</MainPhotoPath>
      <Address>
        <Address1>Mill House</Address1>
        <Address3>Station Road</Address3>
        <Town>Anytown</Town>
        <Postcode>AB1 2CD</Postcode>
        <Formatted>Mill House, Station Road, Anytown, AB1 2CD</Formatted>
      </Address>
      <Price>
        <Currency>£</Currency>
        <Formatted>Guide Price £250,000</Formatted>
        <Qualifier>Guide Price</Qualifier>
        <Value>250000</Value>
      </Price>
      <EPC>
        <CurrentEER>72</CurrentEER>
        <PotentialEER>85</PotentialEER>
        <CurrentEIR>65</CurrentEIR>
      </EPC>
      <Files>
        <Photos>
          <rsFile><URL>photos\a17_1.jpg</URL><Caption>Kitchen</Caption></rsFile>
          <rsFile><URL>photos\a17_2.jpg</URL><Caption>Lounge</Caption></rsFile>
        </Photos>
        <Floorplans>
          <rsFile><URL>plans\a17.jpg</URL></rsFile>
        </Floorplans>
      </Files>
    </PropertyRecord>
    <PropertyRecord>
      <PropertyId>B2</PropertyId>
      <MainPhotoPath>b2.jpg</MainPhotoPath>
      <Address><Formatted>2 Low Lane, Anytown</Formatted></Address>
      <Price><Formatted>POA</Formatted></Price>
    </PropertyRecord>
  </Properties>
</PropertySlideShow>")

        ' The file is deleted before any assertion runs, so a failing assertion does not leave a
        ' temp file behind.
        Dim show As PropertySlideShow = Load(path)
        File.Delete(path)

        Assert.Equal(2, show.Properties.Count)
        Dim a As PropertyRecord = show.Properties(0)
        Assert.Equal("A17", a.PropertyId)
        ' Beds, Baths and Receptions are compared as one array, so 3, 2 and 1 must land in those
        ' three fields in that order.
        Assert.Equal({3, 2, 1}, {a.Beds, a.Baths, a.Receptions})
        Assert.Equal("Under Offer", a.StatusFlash)
        Assert.Equal("photos\a17.jpg", a.MainPhotoPath)
        Assert.Equal("Mill House", a.Address.Address1)
        Assert.Equal("Station Road", a.Address.Address3)
        Assert.Equal("Anytown", a.Address.Town)
        Assert.Equal("Mill House, Station Road, Anytown, AB1 2CD", a.Address.Formatted)
        Assert.Equal("Guide Price £250,000", a.Price.Formatted)
        Assert.Equal("Guide Price", a.Price.Qualifier)
        ' The D suffix makes the expected value a Decimal. The Value element's text 250000 must
        ' read as that number, while the Formatted string, with its pound sign and comma, is kept
        ' as written.
        Assert.Equal(250000D, a.Price.Value)
        ' A17's EPC has no PotentialEIR element, so that field is expected to keep its default of
        ' 0.
        Assert.Equal({72, 85, 65, 0}, {a.EPC.CurrentEER, a.EPC.PotentialEER, a.EPC.CurrentEIR, a.EPC.PotentialEIR})
        ' Photos must come back in document order, a17_1 then a17_2, and the captions are checked
        ' in the same order.
        Assert.Equal({"photos\a17_1.jpg", "photos\a17_2.jpg"}, a.Files.Photos.Select(Function(p) p.URL))
        Assert.Equal({"Kitchen", "Lounge"}, a.Files.Photos.Select(Function(p) p.Caption))
        ' Assert.Single fails unless there is exactly one floorplan, then returns it so its URL
        ' can be checked.
        Assert.Equal("plans\a17.jpg", Assert.Single(a.Files.Floorplans).URL)

        ' The program-3 branch walks both lists of every record, Files element or not.
        Dim b As PropertyRecord = show.Properties(1)
        Assert.Equal("2 Low Lane, Anytown", b.Address.Formatted)
        Assert.Equal("POA", b.Price.Formatted)
        ' These assertions throw if b.Files or either list is Nothing, so a record with no Files
        ' element must still end up with an empty Files holding two empty lists.
        Assert.Empty(b.Files.Photos)
        Assert.Empty(b.Files.Floorplans)
    End Sub

    <Fact>
    Public Sub Program4FileReadsBackTheSame()
        ' Builds two records, 101 and 102, alike except for the strings that include the id, so a
        ' swapped or repeated record would show up in the comparison.
        Dim temp As New PropertySlideShow
        temp.Properties = New List(Of PropertyRecord)
        For Each id As String In {"101", "102"}
            Dim pr As New PropertyRecord
            pr.PropertyId = id
            pr.Beds = 4
            pr.StatusFlash = "To Let"
            pr.PropertyType = "Detached"
            pr.Address = New Address
            pr.Address.Address2 = "12"
            pr.Address.Address3 = "High Street"
            pr.Address.Formatted = "12 High Street, Anytown " & id
            pr.Price = New Price
            pr.Price.Qualifier = "PCM"
            ' 950.5 has a fractional part, so the round trip must keep decimals; PriceUpTo carries
            ' a second amount, 1200.
            pr.Price.Value = 950.5D
            pr.Price.PriceUpTo = 1200D
            pr.Price.Formatted = "£951 PCM"
            pr.MainPhotoPath = "/data/IMG_" & id & "_0.jpg"
            pr.Files = New Files
            ' Each record gets exactly one photo and one floorplan, which the Assert.Single checks
            ' below rely on.
            pr.Files.addPhoto(New rsFile(1, "/data/IMG_" & id & "_1.jpg", String.Empty))
            pr.Files.addFloorplan(New rsFile(1, "/data/FLP_" & id & ".jpg", String.Empty))
            pr.EPC = New EPC
            pr.EPC.CurrentEER = 81
            pr.EPC.CurrentEIR = 20
            temp.Properties.Add(pr)
        Next
        ' Moves temp off its first record before saving; the last assertion shows this position is
        ' not carried into the file.
        temp.MoveNext()

        Dim path As String = IO.Path.GetTempFileName()
        ' False overwrites the empty temp file instead of appending to it.
        Dim writer As TextWriter = New StreamWriter(path, False, System.Text.Encoding.UTF8)
        Dim aXS As New XmlSerializer(GetType(PropertySlideShow))
        aXS.Serialize(writer, temp)
        ' Closing flushes the writer, so Load reads the complete XML.
        writer.Close()
        Dim show As PropertySlideShow = Load(path)
        File.Delete(path)

        Assert.Equal(2, show.Properties.Count)
        ' The records read back are new objects, so fields are compared one by one rather than by
        ' reference.
        For i As Integer = 0 To 1
            Dim want As PropertyRecord = temp.Properties(i)
            Dim got As PropertyRecord = show.Properties(i)
            Assert.Equal(want.PropertyId, got.PropertyId)
            Assert.Equal(want.Beds, got.Beds)
            Assert.Equal(want.StatusFlash, got.StatusFlash)
            Assert.Equal(want.PropertyType, got.PropertyType)
            Assert.Equal(want.MainPhotoPath, got.MainPhotoPath)
            Assert.Equal(want.Address.Address2, got.Address.Address2)
            Assert.Equal(want.Address.Address3, got.Address.Address3)
            Assert.Equal(want.Address.Formatted, got.Address.Formatted)
            Assert.Equal(want.Price.Qualifier, got.Price.Qualifier)
            Assert.Equal(want.Price.Value, got.Price.Value)
            Assert.Equal(want.Price.PriceUpTo, got.Price.PriceUpTo)
            Assert.Equal(want.Price.Formatted, got.Price.Formatted)
            ' Only the URLs of the single photo and floorplan are compared.
            Assert.Equal(want.Files.Photos(0).URL, Assert.Single(got.Files.Photos).URL)
            Assert.Equal(want.Files.Floorplans(0).URL, Assert.Single(got.Files.Floorplans).URL)
            Assert.Equal(want.EPC.CurrentEER, got.EPC.CurrentEER)
            Assert.Equal(want.EPC.CurrentEIR, got.EPC.CurrentEIR)
        Next
        ' The place in the show is not written: a file read back starts at its first record.
        Assert.Equal("101", show.CurrentProperty.PropertyId)
    End Sub
End Class
