Imports System.Windows
Imports System.Windows.Controls

Partial Public Class Window1
    Inherits Window

    ''' <summary>
    ''' These four are properties, not WithEvents fields, so a Handles clause cannot name them; any
    ''' of their events must be wired with AddHandler.
    ''' </summary>
    Private Property win1 As Window1
    Private Property LayoutRoot As Grid
    Private Property mnuLoadData As MenuItem
    Private Property mnuConfiguration As MenuItem

    Private WithEvents mnuMainLogo As MenuItem
    Private WithEvents mnuChangeIcons As MenuItem
    Private WithEvents mnuClose As MenuItem
    Private WithEvents OldImage As Image
    Private WithEvents CurrentImage As Image
    Private WithEvents CurrentVideo As MediaElement
    Private WithEvents imgBeds As Image
    Private WithEvents imgBaths As Image
    Private WithEvents imgRecp As Image
    Private WithEvents DockPanel1 As DockPanel
    Private WithEvents stkInternals As StackPanel
    Private WithEvents ucIntPhoto As InternalPhoto

End Class
