''' <summary>
''' One listing as the show and rsdata.xml hold it. Its parts start empty rather than Nothing, so
''' a record read from a file that leaves one out still has it.
''' </summary>
Public Class PropertyRecord
    Public Property PropertyId As String
    Public Property Beds As Integer
    Public Property Baths As Integer
    Public Property Receptions As Integer
    Public Property PropertyStatus As Integer
    Public Property StatusDescription As String
    Public Property StatusFlash As String
    Public Property Description As String
    Public Property MainPhotoPath As String
    Public Property PropertyType As String
    Public Property Address As New Address
    Public Property Price As New Price
    Public Property EPC As New EPC
    Public Property Files As New Files
End Class

''' <summary>
''' Formatted is the line the display shows; the parts are kept as the source gave them.
''' </summary>
Public Class Address
    Public Property Address1 As String
    Public Property Address2 As String
    Public Property Address3 As String
    Public Property Address4 As String
    Public Property Town As String
    Public Property County As String
    Public Property Postcode As String
    Public Property Country As String
    Public Property Formatted As String

    Public Sub New()
    End Sub

    Public Sub New(formatted As String, address1 As String, address2 As String, address3 As String, address4 As String, town As String, county As String, postcode As String, country As String)
        Me.Formatted = formatted
        Me.Address1 = address1
        Me.Address2 = address2
        Me.Address3 = address3
        Me.Address4 = address4
        Me.Town = town
        Me.County = county
        Me.Postcode = postcode
        Me.Country = country
    End Sub
End Class

''' <summary>
''' Formatted is the whole price text, qualifier included; Value and PriceUpTo hold the amounts.
''' </summary>
Public Class Price
    Public Property Currency As String
    Public Property Formatted As String
    Public Property Qualifier As String
    Public Property Value As Decimal
    Public Property PriceUpTo As Decimal
End Class

''' <summary>
''' Energy ratings from 1 to 100; 0 means none was given.
''' </summary>
Public Class EPC
    Public Property CurrentEER As Integer
    Public Property PotentialEER As Integer
    Public Property CurrentEIR As Integer
    Public Property PotentialEIR As Integer
End Class

''' <summary>
''' The internal photos and floorplans of a listing, in the order they are shown.
''' </summary>
Public Class Files
    Public Property Photos As New List(Of rsFile)
    Public Property Floorplans As New List(Of rsFile)

    Public Sub addPhoto(photo As rsFile)
        Photos.Add(photo)
    End Sub

    Public Sub addFloorplan(floorplan As rsFile)
        Floorplans.Add(floorplan)
    End Sub
End Class

''' <summary>
''' One picture file: its path and the caption shown under it.
''' </summary>
Public Class rsFile
    Public Property URL As String
    Public Property Caption As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' number is the picture's slot in its source; its place in Photos or Floorplans keeps the
    ''' order, so it is not stored.
    ''' </summary>
    Public Sub New(number As Integer, url As String, caption As String)
        Me.URL = url
        Me.Caption = caption
    End Sub
End Class
