/// <summary>
/// Calls the protected base setters to fill the image type .png, zoom limit 22 and server name. It
/// also fills the address slots that DownloadTile reads, giving all four of them one address.
/// </summary>
public class ArcGisOcean : ArcGis
{
    public ArcGisOcean()
    {
        BaseImageType = ".png";
        BaseMaximumZoom = 22;
        BaseServerName = "ArcGisOcean";
        BaseURL0 = "http://services.arcgisonline.com/ArcGIS/rest/services/Ocean_Basemap/MapServer/tile/";
        BaseURL1 = "http://services.arcgisonline.com/ArcGIS/rest/services/Ocean_Basemap/MapServer/tile/";
        BaseURL2 = "http://services.arcgisonline.com/ArcGIS/rest/services/Ocean_Basemap/MapServer/tile/";
        BaseURL3 = "http://services.arcgisonline.com/ArcGIS/rest/services/Ocean_Basemap/MapServer/tile/";
    }
}
