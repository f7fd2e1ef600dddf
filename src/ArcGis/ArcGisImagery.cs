/// <summary>
/// Sets up one tile service for the base class with image type .png, maximum zoom 22 and its server
/// name. The same address goes into all four slots, so DownloadTile requests zoom/y/x from one
/// place whatever slot it picks.
/// </summary>
public class ArcGisImagery : ArcGis
{
    public ArcGisImagery()
    {
        BaseImageType = ".png";
        BaseMaximumZoom = 22;
        BaseServerName = "ArcGisImagery";
        BaseURL0 = "http://server.arcgisonline.com/ArcGIS/rest/services/World_Imagery/MapServer/tile/";
        BaseURL1 = "http://server.arcgisonline.com/ArcGIS/rest/services/World_Imagery/MapServer/tile/";
        BaseURL2 = "http://server.arcgisonline.com/ArcGIS/rest/services/World_Imagery/MapServer/tile/";
        BaseURL3 = "http://server.arcgisonline.com/ArcGIS/rest/services/World_Imagery/MapServer/tile/";
    }
}
