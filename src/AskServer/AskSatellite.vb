''' <summary>
''' Configures Ask for satellite tiles: image type .JPG, maximum zoom 6, and four base URLs that
''' DownloadTile spreads requests over.
''' </summary>
Public Class AskSatellite
    Inherits Ask

    Public Sub New()
        MyBase.BaseImageType = ".JPG"
        MyBase.BaseMaximumZoom = 6
        MyBase.BaseServerName = "AskSatellite"
        MyBase.BaseURL0 = "http://mapstatic1.ask.com/sat/"
        MyBase.BaseURL1 = "http://mapstatic2.ask.com/sat/"
        MyBase.BaseURL2 = "http://mapstatic3.ask.com/sat/"
        MyBase.BaseURL3 = "http://mapstatic4.ask.com/sat/"
    End Sub

End Class
