Imports System.IO
Imports System.Net
Imports AskServer
Imports GoogleServer
Imports TileServer
Imports TileStandIn
Imports Xunit
Imports YahooServer

Public Class TileServersTests
    ' The stand-in tile server, reached through the default web proxy.
    Private Shared ReadOnly Proxy As TileProxy = StartProxy()

    Private Shared Function StartProxy() As TileProxy
        Dim StandIn As New TileProxy(0, Path.Combine(Path.GetTempPath(), "tile-standin-ca-vb.pem"))
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", StandIn.Port)
        Return StandIn
    End Function

    ' Downloads one tile, checks the result and the file, and returns the URL the stand-in was asked.
    Private Shared Function Download(Server As IServer, X As Integer, Y As Integer, Zoom As Integer, Expected As Boolean) As String
        Dim Filename As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & Server.ImageType)
        Assert.Equal(Expected, Server.DownloadTile(X, Y, Zoom, Filename))
        If Expected Then
            Using Img As Drawing.Image = Drawing.Image.FromFile(Filename)
                Assert.Equal(256, Img.Width)
            End Using
        Else
            Assert.False(File.Exists(Filename))
        End If
        SyncLock Proxy.Urls
            Return Proxy.Urls(Proxy.Urls.Count - 1)
        End SyncLock
    End Function

    <Fact>
    Public Sub YahooAsksFlippedYAndZoomCountedDownFrom17()
        Assert.Equal("http://us.maps3.yimg.com/aerial.maps.yimg.com/img?v=1.5&t=a&x=5&y=12&z=13", Download(New YahooSatellite(), 5, 3, 4, True))
    End Sub

    <Fact>
    Public Sub AskAsksOffsetTileOnTheMirrorOfXPlusYMod4()
        Assert.Equal("http://mapstatic2.ask.com/map/14/4/5", Download(New AskStreetMap(), 20, 21, 4, True))
    End Sub

    <Fact>
    Public Sub GoogleSatelliteAsksTheQuadtreeName()
        ' One letter per level from zoom 4 down to 0 after the leading t; (5 + 3) Mod 4 picks khm0.
        Assert.Equal("http://khm0.google.com/kh?v=3&t=tqqrts", Download(New GoogleSatellite(), 5, 3, 4, True))
    End Sub

    <Fact>
    Public Sub GoogleStreetMapAsksXYAndZoomCountedDownFrom16()
        Assert.Equal("http://mt3.google.com/vt?x=5&y=2&zoom=12", Download(New GoogleStreetMap(), 5, 2, 4, True))
    End Sub

    <Fact>
    Public Sub CoordinatesWrapAtTwiceTheTilesOfTheZoom()
        ' Zoom 4 wraps at 32: X 37 is asked as 5, Y 35 as 3.
        Assert.EndsWith("x=5&y=12&z=13", Download(New YahooStreetMap(), 37, 35, 4, True))
        Assert.EndsWith("t=tqqrts", Download(New GoogleSatellite(), 37, 35, 4, True))
    End Sub

    <Fact>
    Public Sub AskNegativeOffsetIsRefusedGivingFalseAndNoFile()
        ' Below 2^Zoom the offset tile is negative, and the stand-in answers 404 text/plain.
        Assert.Equal("http://mapstatic1.ask.com/sat/14/-11/-13", Download(New AskSatellite(), 5, 3, 4, False))
    End Sub
End Class
