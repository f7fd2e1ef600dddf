/// <summary>
/// Sets up a navigation chart service reached over https, with image type .png, maximum zoom 22 and
/// one address in each of the four slots. If the request fails or the reply is not an image,
/// DownloadTile returns false.
/// </summary>
public class Navigation_Charts : ArcGis
{
    public Navigation_Charts()
    {
        BaseImageType = ".png";
        BaseMaximumZoom = 22;
        BaseServerName = "Navigation_Charts";
        BaseURL0 = "https://server.arcgisonline.com/arcgis/rest/services/Specialty/World_Navigation_Charts/MapServer/tile/";
        BaseURL1 = "https://server.arcgisonline.com/arcgis/rest/services/Specialty/World_Navigation_Charts/MapServer/tile/";
        BaseURL2 = "https://server.arcgisonline.com/arcgis/rest/services/Specialty/World_Navigation_Charts/MapServer/tile/";
        BaseURL3 = "https://server.arcgisonline.com/arcgis/rest/services/Specialty/World_Navigation_Charts/MapServer/tile/";
    }
}
