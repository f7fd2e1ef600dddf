/// <summary>
/// Configures one tile service with .png as its image type, zoom up to 22 and a single address in
/// each slot. The slot DownloadTile chooses from X and Y therefore makes no difference to the
/// request.
/// </summary>
public class ArcGisTopoMap : ArcGis
{
    public ArcGisTopoMap()
    {
        BaseImageType = ".png";
        BaseMaximumZoom = 22;
        BaseServerName = "ArcGisTopoMap";
        BaseURL0 = "http://server.arcgisonline.com/ArcGIS/rest/services/World_Topo_Map/MapServer/tile/";
        BaseURL1 = "http://server.arcgisonline.com/ArcGIS/rest/services/World_Topo_Map/MapServer/tile/";
        BaseURL2 = "http://server.arcgisonline.com/ArcGIS/rest/services/World_Topo_Map/MapServer/tile/";
        BaseURL3 = "http://server.arcgisonline.com/ArcGIS/rest/services/World_Topo_Map/MapServer/tile/";
    }
}
