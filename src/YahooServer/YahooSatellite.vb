Public Class YahooSatellite
    Inherits Yahoo

    'initialated the server properties
    Public Sub New()
        'image is a jpg
        BaseImageType = ".JPG"

        'maximum zoom level is 17
        BaseMaximumZoom = 17

        'set the server name
        BaseServerName = "YahooSatellite"

        ' The tile query from Tilename is appended directly, so this must end with "x=".
        BaseURL = "http://us.maps3.yimg.com/aerial.maps.yimg.com/img?v=1.5&t=a&x="
    End Sub
End Class
