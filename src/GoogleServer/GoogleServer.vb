Imports TileServer

''' <summary>
''' Beschreibung für Google.
''' </summary>
''' <example>Beispiel zum Registrieren der Google Server:  
''' <code>
''' Dim test As New TileServer.TileServer(New Size(800, 400))
''' test.AddServer(New GoogleServer.GoogleSatellite)	'Google Server werden von Anzeige-Gruppen unterstützt
''' test.AddServer(New GoogleServer.GoogleStreetMap)	'Google Server werden von Anzeige-Gruppen unterstützt
''' test.Load(New VECTOR(10.0, 50.0))
''' </code>
''' </example>
Public MustInherit Class Google
    Implements IServer
    Protected ImageTypeValue As String
    Protected MaximumZoomValue As Int32
    Protected ServerNameValue As String

    ''' <summary>
    ''' Server Adressen
    ''' </summary>
    ''' <remarks>
    ''' Wird im Konstructor gesetzt, dazu die BaseURL0..3-Eigenschaften nutzen.
    ''' </remarks>
    Protected URL(3) As String

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Determining volume location. This is done by mixing up the character combinations
    ''' "q", "r", "t" and "s" based on x and y coordinates and zoom level.
    ''' </summary>
    Protected Function Tilename(ByVal X As Int32, ByVal Y As Int32, ByVal Zoom As Int32) As String
        Dim helperInt, helperZoom As Int32
        Dim Result As String = "t"

        ' Walks from the coarsest level down to level 0, adding one quadrant letter per level.
        ' That gives Zoom+1 letters after the leading "t", which matches the 2^(Zoom+1) tiles
        ' per axis that DownloadTile wraps to.
        For helperZoom = Zoom To 0 Step -1
            helperInt = System.Math.Pow(2, helperZoom)
            If X < helperInt Then
                ' Left half gives q for the upper quadrant and t for the lower one. Only the
                ' lower branch takes helperInt off Y, because a single-line Else owns every
                ' statement after it.
                If Y < helperInt Then Result = Result & "q" Else Result = Result & "t" : Y -= helperInt
            Else
                ' Right half gives r for upper and s for lower. For example, at Zoom 1 with
                ' X=2 and Y=3, the first level gives s and leaves X=0 and Y=1, and the second
                ' gives t, so the name is "tst".
                If Y < helperInt Then Result = Result & "r" Else Result = Result & "s" : Y -= helperInt
                ' X is reduced in both right-half cases, so it stays below helperInt for the
                ' next, smaller level.
                X -= helperInt
            End If
        Next helperZoom
        Return Result
    End Function

    '-------------------------------------------------------------------------------------------------

    Public Overridable Function DownloadTile(ByVal X As Int32, ByVal Y As Int32, ByVal Zoom As Int32, ByVal Filename As String) As Boolean Implements TileServer.IServer.DownloadTile
        Dim URLString, TilePart As String
        Dim M As System.Drawing.Image = Nothing
        Dim ImageIndex, ServerNumber, Groesse As Int32

        ' Tiles per axis at this zoom are 2^(Zoom+1), and X and Y wrap into that range. At
        ' Zoom 2 there are 8 tiles, so an X of 9 becomes 1.
        Groesse = 2 ^ (Zoom + 1)
        X = X Mod Groesse
        Y = Y Mod Groesse
        TilePart = Tilename(X, Y, Zoom)

        ' Spreads neighbouring tiles over the four mirrors, while a given tile always goes to
        ' the same one. For example, X=5 and Y=2 pick URL(3). All four URL slots must be set,
        ' because an empty slot leaves only the tile part, which cannot form a request and
        ' ends in False.
        ServerNumber = (X + Y) Mod 4
        URLString = URL(ServerNumber) & TilePart

        Dim MyResponse As Net.HttpWebResponse = Nothing
        Try
            Dim MyRequest As Net.HttpWebRequest
            MyRequest = Net.HttpWebRequest.Create(URLString)
            MyRequest.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0;Windows NT 5.1"

            MyResponse = CType(MyRequest.GetResponse, Net.HttpWebResponse)
            'Only Save JPG's if Returned content type is an image
            ImageIndex = MyResponse.ContentType.IndexOf("image")
            ' A non-image reply writes no file and returns False. Image data that fails to
            ' decode throws and is caught below, so it also returns False.
            If ImageIndex > -1 Then
                M = System.Drawing.Image.FromStream(MyResponse.GetResponseStream)
                M.Save(Filename)
                DownloadTile = True
            Else
                DownloadTile = False
            End If
        Catch ex As Exception
            DownloadTile = False
        Finally
            ' The image is freed and the response closed, also when decoding or saving failed.
            If M IsNot Nothing Then M.Dispose()
            If MyResponse IsNot Nothing Then MyResponse.Close()
        End Try
    End Function

    '-------------------------------------------------------------------------------------------------

    Public ReadOnly Property ImageType() As String Implements TileServer.IServer.ImageType
        Get
            Return ImageTypeValue
        End Get
    End Property

    '-------------------------------------------------------------------------------------------------

    Public ReadOnly Property MaximumZoom() As Integer Implements TileServer.IServer.MaximumZoom
        Get
            Return MaximumZoomValue
        End Get
    End Property

    '-------------------------------------------------------------------------------------------------

    Public ReadOnly Property ServerName() As String Implements TileServer.IServer.ServerName
        Get
            Return ServerNameValue
        End Get
    End Property

    '-------------------------------------------------------------------------------------------------

    Protected Property BaseURL0() As String
        Get
            Return URL(0)
        End Get
        Set(ByVal Value As String)
            URL(0) = Value
        End Set
    End Property

    Protected Property BaseURL1() As String
        Get
            Return URL(1)
        End Get
        Set(ByVal Value As String)
            URL(1) = Value
        End Set
    End Property

    Protected Property BaseURL2() As String
        Get
            Return URL(2)
        End Get
        Set(ByVal Value As String)
            URL(2) = Value
        End Set
    End Property

    Protected Property BaseURL3() As String
        Get
            Return URL(3)
        End Get
        Set(ByVal Value As String)
            URL(3) = Value
        End Set
    End Property

    '-------------------------------------------------------------------------------------------------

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

End Class

''' <summary>
''' Stellt den Google Satellite Server bereit.
''' </summary>
''' <example>Beispiel zum Registrieren des Google Satellite Servers:  
''' <code>
''' Dim test As New TileServer.TileServer(New Size(800, 400))
''' test.AddServer(New GoogleServer.GoogleSatellite)	'Google Server werden von Anzeige-Gruppen unterstützt
''' test.Load(New VECTOR(10.0, 50.0))
''' </code>
''' </example>
Public Class GoogleSatellite
    Inherits Google

    ''' <summary>
    ''' Beschreibung für GoogleSatellite.
    ''' </summary>
    Public Sub New()
        BaseImageType = ".JPG"
        BaseMaximumZoom = 18
        BaseServerName = "GoogleSatellite"
        BaseURL0 = "http://khm0.google.com/kh?v=3&t="
        BaseURL1 = "http://khm1.google.com/kh?v=3&t="
        BaseURL2 = "http://khm2.google.com/kh?v=3&t="
        BaseURL3 = "http://khm3.google.com/kh?v=3&t="
    End Sub
End Class

''' <summary>
''' Stellt den Google Street Map Server bereit
''' </summary>
''' <example>Beispiel zum Registrieren des Google Street Maps Servers:  
''' <code>
''' Dim test As New TileServer.TileServer(New Size(800, 400))
''' test.AddServer(New GoogleServer.GoogleStreetMap)	'Google Server werden von Anzeige-Gruppen unterstützt
''' test.Load(New VECTOR(10.0, 50.0))
''' </code>
''' </example>
Public Class GoogleStreetMap
    Inherits Google

    ''' <summary>
    ''' Beschreibung für GoogleStreetMap.
    ''' </summary>
    Public Sub New()
        BaseImageType = ".PNG"
        ' Must stay at 16 to match the 16 - Zoom in DownloadTile, otherwise a higher zoom
        ' would send a negative zoom parameter.
        BaseMaximumZoom = 16
        BaseServerName = "GoogleStreetMap"
        BaseURL0 = "http://mt0.google.com/vt?x="
        BaseURL1 = "http://mt1.google.com/vt?x="
        BaseURL2 = "http://mt2.google.com/vt?x="
        BaseURL3 = "http://mt3.google.com/vt?x="

    End Sub

    ''' <summary>
    ''' DownloadTile
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Overrides Function DownloadTile(ByVal X As Int32, ByVal Y As Int32, ByVal Zoom As Int32, ByVal Filename As String) As Boolean
        Dim URLString, TilePart As String
        Dim M As System.Drawing.Image = Nothing
        Dim ImageIndex, ServerNumber, Groesse As Int32

        ' Wraps the same way as the base class, but the tile is addressed by plain X and Y.
        ' The zoom parameter is 16 - Zoom, counting down from the maximum, so Zoom 5 is sent
        ' as zoom=11.
        Groesse = 2 ^ (Zoom + 1)
        X = X Mod Groesse
        Y = Y Mod Groesse

        'URL Syntax
        'http://mt1.google.com/vt?x=290390&y=199160&zoom=11
        TilePart = CStr(X) & "&y=" & CStr(Y) & "&zoom=" & CStr(16 - Zoom)

        ServerNumber = (X + Y) Mod 4
        URLString = URL(ServerNumber) & TilePart

        Dim MyResponse As Net.HttpWebResponse = Nothing
        Try
            Dim MyRequest As Net.HttpWebRequest
            MyRequest = CType(Net.WebRequest.Create(URLString), Net.HttpWebRequest)
            MyRequest.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0;Windows NT 5.1"

            MyResponse = CType(MyRequest.GetResponse, Net.HttpWebResponse)
            'Only Save JPG's if Returned content type is an image
            ImageIndex = MyResponse.ContentType.IndexOf("image")
            If ImageIndex > -1 Then
                M = System.Drawing.Image.FromStream(MyResponse.GetResponseStream)
                M.Save(Filename)
                DownloadTile = True
            Else
                DownloadTile = False
            End If
        Catch ex As Exception
            DownloadTile = False
        Finally
            ' The image is freed and the response closed, also when decoding or saving failed.
            If M IsNot Nothing Then M.Dispose()
            If MyResponse IsNot Nothing Then MyResponse.Close()
        End Try

    End Function
End Class
