Imports TileServer

''' <summary>
''' Shared tile download for Yahoo servers. Each subclass supplies the base URL, image type, name
''' and maximum zoom through the protected setters in its constructor.
''' </summary>
Public MustInherit Class Yahoo
    Implements IServer

#Region "Private variables"
    Protected ImageTypeValue As String
    Protected MaximumZoomValue As Integer
    Protected ServerNameValue As String
    'base of the URL used to fetch the tile
    Protected URL As String
#End Region

    'method to generate the tile name
    'yahoo tiles are named standard xyz
    Protected Function Tilename(ByVal X As Integer, _
                                ByVal Y As Integer, _
                                ByVal Zoom As Integer) As String
        Dim Name As String
        Dim Count As Integer

        Name = X.ToString & "&y="
        ' Y is counted from the other edge, and z runs downward from 17. For example, X=5, Y=1,
        ' Zoom=3 gives "5&y=6&z=14".
        Count = 2 ^ Zoom
        Y = Count - 1 - Y

        Name = Name & Y.ToString
        Name = Name & "&z=" & (17 - Zoom).ToString

        Return Name
    End Function

    'method to download a tile
    Public Function DownloadTile(ByVal X As Integer, _
                                 ByVal Y As Integer, _
                                 ByVal Zoom As Integer, _
                                 ByVal Filename As String) As Boolean Implements IServer.DownloadTile


        ' This local shadows the URL field, so the field is read as Me.URL below.
        Dim URL As String
        Dim Img As System.Drawing.Image = Nothing
        Dim Response As System.Net.HttpWebResponse = Nothing
        Dim Request As System.Net.HttpWebRequest
        Dim ImageIndex As Integer
        Dim TileCount As Integer
        Dim Name As String

        'get the number of tiles for the zoom level requested
        'yahoo seemed to be off by one on the zoom full image levels
        TileCount = 2 ^ (Zoom + 1)
        ' Wraps X into 0 to 2^(Zoom+1)-1. For example, Zoom=2 with X=9 gives 1. A negative X stays
        ' negative under Mod.
        X = X Mod TileCount
        Y = Y Mod TileCount

        'get the tile name
        Name = Tilename(X, Y, Zoom)

        'build the URL
        URL = Me.URL & Name

        'try to get the tile
        Try
            'create the HTTP request
            Request = System.Net.WebRequest.Create(URL)

            'do the request
            Response = Request.GetResponse
            ' A value of -1 means the reply is not an image and nothing is saved.
            ImageIndex = Response.ContentType.IndexOf("image")
            If ImageIndex > -1 Then
                'yahoo is sending a 0 length file when it shouldn't so no size check now

                'create an image from the data stream
                Img = System.Drawing.Image.FromStream(Response.GetResponseStream)

                'save it
                Img.Save(Filename)
                ' True only after the file has been written. Decode or save errors land in the
                ' Catch and give False.
                DownloadTile = True
            Else
                DownloadTile = False
            End If
        Catch ex As Exception
            'any download exceptions are ignored
            DownloadTile = False
        Finally
            'free the image and close the response, also when decoding or saving failed
            If Img IsNot Nothing Then Img.Dispose()
            If Response IsNot Nothing Then Response.Close()
        End Try
    End Function

#Region "General Server Properties"
    Public ReadOnly Property ImageType() As String Implements IServer.ImageType
        Get
            Return ImageTypeValue
        End Get
    End Property
    Public ReadOnly Property MaximumZoom() As Integer Implements IServer.MaximumZoom
        Get
            Return MaximumZoomValue
        End Get
    End Property
    Public ReadOnly Property ServerName() As String Implements IServer.ServerName
        Get
            Return ServerNameValue
        End Get
    End Property
#End Region

#Region "Protected general Server properties"
    Protected Property BaseURL() As String
        Get
            Return URL
        End Get
        Set(ByVal Value As String)
            URL = Value
        End Set
    End Property
    Protected Property BaseImageType() As String
        Get
            Return ImageTypeValue
        End Get
        Set(ByVal Value As String)
            ImageTypeValue = Value
        End Set
    End Property
    Protected Property BaseServerName() As String
        Get
            Return ServerNameValue
        End Get
        Set(ByVal Value As String)
            ServerNameValue = Value
        End Set
    End Property
    Protected Property BaseMaximumZoom() As Integer
        Get
            Return MaximumZoomValue
        End Get
        Set(ByVal Value As Integer)
            MaximumZoomValue = Value
        End Set
    End Property
#End Region

End Class
