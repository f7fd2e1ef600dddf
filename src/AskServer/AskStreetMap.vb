''' <summary>
''' Configures Ask for street map tiles: image type .PNG, maximum zoom 9, and four base URLs that
''' DownloadTile spreads requests over.
''' </summary>
Public Class AskStreetMap
    Inherits Ask

    Public Sub New()
        MyBase.BaseImageType = ".PNG"
        MyBase.BaseMaximumZoom = 9
        MyBase.BaseServerName = "AskStreetMap"
        MyBase.BaseURL0 = "http://mapstatic1.ask.com/map/"
        MyBase.BaseURL1 = "http://mapstatic2.ask.com/map/"
        MyBase.BaseURL2 = "http://mapstatic3.ask.com/map/"
        MyBase.BaseURL3 = "http://mapstatic4.ask.com/map/"
    End Sub

End Class
