/// <summary>
/// Gives the base class its image type .png, maximum zoom 22 and server name, and puts the same
/// address in every slot. For X 5, Y 3 and zoom 2, the request ends in 3/3/5 below that address.
/// </summary>
public class ArcGisNatGeo : ArcGis
{
    public ArcGisNatGeo()
    {
        BaseImageType = ".png";
        BaseMaximumZoom = 22;
        BaseServerName = "ArcGisNatGeo";
        BaseURL0 = "http://services.arcgisonline.com/ArcGIS/rest/services/NatGeo_World_Map/MapServer/tile/";
        BaseURL1 = "http://services.arcgisonline.com/ArcGIS/rest/services/NatGeo_World_Map/MapServer/tile/";
        BaseURL2 = "http://services.arcgisonline.com/ArcGIS/rest/services/NatGeo_World_Map/MapServer/tile/";
        BaseURL3 = "http://services.arcgisonline.com/ArcGIS/rest/services/NatGeo_World_Map/MapServer/tile/";
    }
}
