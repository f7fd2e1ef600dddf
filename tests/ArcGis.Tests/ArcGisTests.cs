using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Net;
using TileStandIn;
using Xunit;

public class ArcGisTests
{
    // The stand-in tile server, reached through the default web proxy; its CA is trusted through Mono's store.
    static readonly TileProxy Proxy = StartProxy();

    static TileProxy StartProxy()
    {
        string ca = Path.Combine(Path.GetTempPath(), "tile-standin-ca.pem");
        var proxy = new TileProxy(0, ca);
        Process.Start(new ProcessStartInfo("cert-sync", "--user " + ca) { UseShellExecute = false, RedirectStandardOutput = true }).WaitForExit();
        WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", proxy.Port);
        return proxy;
    }

    // Downloads one tile; returns the URL the stand-in was asked, the file in 'file'.
    static string Download(ArcGis server, int x, int y, int zoom, bool expected, out string file)
    {
        file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + server.ImageType);
        Assert.Equal(expected, server.DownloadTile(x, y, zoom, file));
        lock (Proxy.Urls) return Proxy.Urls[Proxy.Urls.Count - 1];
    }

    [Fact]
    public void DownloadTileSavesTheImageFromZoomPlusOneYX()
    {
        string url = Download(new ArcGisStreetMap(), 5, 3, 4, true, out string file);
        Assert.Equal("http://services.arcgisonline.com/ArcGIS/rest/services/World_Street_Map/MapServer/tile/5/3/5", url);
        using (var image = Image.FromFile(file)) Assert.Equal(256, image.Width);
    }

    [Fact]
    public void HttpsLayersDownloadThroughTheProxy()
    {
        string url = Download(new Navigation_Charts(), 1, 2, 0, true, out string file);
        Assert.Equal("https://server.arcgisonline.com/arcgis/rest/services/Specialty/World_Navigation_Charts/MapServer/tile/1/0/1", url);
        Assert.True(File.Exists(file));
    }

    [Fact]
    public void CoordinatesWrapAtTheTileCountOfTheShiftedZoom()
    {
        // Zoom 2 is level 3 with 8 tiles per axis: X 10 becomes 2, Y 9 becomes 1.
        Assert.EndsWith("/tile/3/1/2", Download(new ArcGisTopoMap(), 10, 9, 2, true, out _));
    }

    [Fact]
    public void NonImageReplyGivesFalseAndWritesNothing()
    {
        // A negative X stays negative under %, and the stand-in answers that with 404 text/plain.
        Assert.EndsWith("/tile/3/1/-1", Download(new ArcGisOcean(), -1, 1, 2, false, out string file));
        Assert.False(File.Exists(file));
    }
}
