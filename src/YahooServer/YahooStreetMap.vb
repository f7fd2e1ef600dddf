Public Class YahooStreetMap
    Inherits Yahoo

    'initialated the server properties
    Public Sub New()
        'image is a png
        BaseImageType = ".PNG"

        'maximum zoom level is 17
        BaseMaximumZoom = 17

        'set the server name
        BaseServerName = "YahooStreetMap"

        ' The tile query from Tilename is appended directly, so this must end with "x=".
        BaseURL = "http://us.maps2.yimg.com/us.png.maps.yimg.com/png?v=1.5&t=m&x="
    End Sub
End Class
