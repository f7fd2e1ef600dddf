/// <summary>
/// Sets image type .png, maximum zoom 22 and the server name, and writes one street map address
/// into all four slots. DownloadTile appends zoom + 1, then y, then x to that address.
/// </summary>
public class ArcGisStreetMap : ArcGis
{
    public ArcGisStreetMap()
    {
        BaseImageType = ".png";
        BaseMaximumZoom = 22;
        BaseServerName = "ArcGisStreetMap";
        BaseURL0 = "http://services.arcgisonline.com/ArcGIS/rest/services/World_Street_Map/MapServer/tile/";
        BaseURL1 = "http://services.arcgisonline.com/ArcGIS/rest/services/World_Street_Map/MapServer/tile/";
        BaseURL2 = "http://services.arcgisonline.com/ArcGIS/rest/services/World_Street_Map/MapServer/tile/";
        BaseURL3 = "http://services.arcgisonline.com/ArcGIS/rest/services/World_Street_Map/MapServer/tile/";
    }
}
