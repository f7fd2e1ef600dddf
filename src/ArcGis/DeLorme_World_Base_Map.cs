/// <summary>
/// Sets the base fields for a tile service reached over https: image type .png, maximum zoom 22,
/// its server name and one address in all four slots. DownloadTile requests zoom+1/y/x beneath that
/// address, with X and Y taken modulo 2 to the power zoom+1.
/// </summary>
public class DeLorme_World_Base_Map : ArcGis
{
    public DeLorme_World_Base_Map()
    {
        BaseImageType = ".png";
        BaseMaximumZoom = 22;
        BaseServerName = "DeLorme_World_Base_Map";
        BaseURL0 = "https://server.arcgisonline.com/arcgis/rest/services/Specialty/DeLorme_World_Base_Map/MapServer/tile/";
        BaseURL1 = "https://server.arcgisonline.com/arcgis/rest/services/Specialty/DeLorme_World_Base_Map/MapServer/tile/";
        BaseURL2 = "https://server.arcgisonline.com/arcgis/rest/services/Specialty/DeLorme_World_Base_Map/MapServer/tile/";
        BaseURL3 = "https://server.arcgisonline.com/arcgis/rest/services/Specialty/DeLorme_World_Base_Map/MapServer/tile/";
    }
}
