/// <summary>
/// Fills the base fields with image type .png, top zoom 22 and the server name, and copies one
/// address into all four slots. The slot that DownloadTile picks by (X + Y) % 3 therefore never
/// changes where the request goes.
/// </summary>
public class ArcGisLightGray : ArcGis
{
    public ArcGisLightGray()
    {
        BaseImageType = ".png";
        BaseMaximumZoom = 22;
        BaseServerName = "ArcGisLightGray";
        BaseURL0 = "http://services.arcgisonline.com/ArcGIS/rest/services/Canvas/World_Light_Gray_Base/MapServer/tile/";
        BaseURL1 = "http://services.arcgisonline.com/ArcGIS/rest/services/Canvas/World_Light_Gray_Base/MapServer/tile/";
        BaseURL2 = "http://services.arcgisonline.com/ArcGIS/rest/services/Canvas/World_Light_Gray_Base/MapServer/tile/";
        BaseURL3 = "http://services.arcgisonline.com/ArcGIS/rest/services/Canvas/World_Light_Gray_Base/MapServer/tile/";
    }
}
