using System;
using System.Drawing;
using System.Net;
using TileServer;

/// <summary>
/// An abstract class that implements the IServer interface. All ArcGis
/// servers derive from this class.
/// </summary>

public abstract class ArcGis : TileServer.IServer
{
    /// <summary>
    /// Image type of the tiles (file extension, e.g. ".png")
    /// </summary>

    protected string ImageTypeValue;

    /// <summary>
    /// Maximum zoom level (0..22)
    /// </summary>

    protected int MaximumZoomValue;

    /// <summary>
    /// Name of the server
    /// </summary>

    protected string ServerNameValue;

    /// <summary>
    /// Download a tile bitmap from the server.
    /// </summary>
    /// <param name="X">X coordinate</param>
    /// <param name="Y">Y coordinate</param>
    /// <param name="Zoom">0..22</param>
    /// <param name="Filename">File name to store bitmap</param>
    /// <returns>true if successful</returns>
    /// <remarks>
    /// The zoom level is incremented by one before the request is built.
    /// The tile address has the form zoom/y/x and is appended to one of
    /// the server addresses set up by the derived class.
    /// </remarks>

    public bool DownloadTile(int X, int Y, int Zoom, string Filename)
    {
        // Incoming zoom is shifted up one before use, so zoom 0 requests level 1 and zoom 22
        // requests level 23.
        Zoom++;

        // N is the tile count per axis at the shifted level, e.g. zoom 2 gives level 3 and N = 8.
        int N = (int)Math.Round(Math.Pow(2, Zoom));
        // Wraps coordinates into 0..N-1, e.g. X = 10 at N = 8 becomes 2. Negative input stays
        // negative under %.
        X = X % N;
        Y = Y % N;

        string T = Zoom.ToString()+ "/" + Y.ToString() + "/" + X.ToString();

        // Only slots 0..2 are reachable: (X + Y) % 3 never picks URL[3]. For X = 2, Y = 5 the slot
        // is 1.
        string MyURL = URL[(X + Y) % 3] + T;

        bool Result;
        HttpWebResponse Response = null;

        try
        {
            Response = (HttpWebResponse)WebRequest.Create(MyURL).GetResponse();
            // Non-image responses, such as error pages, count as failure and nothing is written.
            if (Response.ContentType.IndexOf("image") > -1)
            {
                using (Image MyImage = Image.FromStream(Response.GetResponseStream()))
                    MyImage.Save(Filename);
                Result = true;
            }
            else
            {
                Result = false;
            }

        }
        catch (Exception)
        {
            // Any failure, network, decoding or file save, is reported as false with no detail.
            Result = false;
        }
        finally
        {
            // Closed on every path, also when decoding or saving the image throws.
            if (Response != null) Response.Close();
        }

        return Result;
    }

    /// <summary>
    /// Convert absolute tile coordinates to tile name format
    /// </summary>
    /// <param name="X">Tile X coordinate</param>
    /// <param name="Y">Tile Y coordinate</param>
    /// <param name="Zoom">Tile Z coordinate (Zoom 0..22)</param>
    /// <returns>Tile name</returns>
    /// <remarks>
    /// The name holds one digit per level, from the given zoom down to 0.
    /// Each digit gives the quadrant: 0 upper left, 1 upper right,
    /// 2 lower left, 3 lower right.
    /// </remarks>

    protected string Tilename(int X, int Y, int Zoom)
    {
        string Result = "";

        // Emits Zoom + 1 digits, from the largest half-size 2^Zoom down to 1.
        for (int Counter = Zoom; Counter >= 0; Counter--)
        {
            int N = (int)Math.Round(Math.Pow(2, Counter));

            // X and Y are reduced by N whenever they fall in the right or lower half, so each step
            // tests the remainder.
            if (X < N)
            {
                //We are on the left hand side of the plane.
                if (Y < N)
                {
                    Result += "0";
                }
                else
                {
                    Result += "2";
                    Y -= N;
                }
            }
            else
            {
                //We are on the right hand side of the plane.
                if (Y < N)
                {
                    Result += "1";
                }
                else
                {
                    Result += "3";
                    Y -= N;
                }
                X -= N;
            }
        }

        return Result;
    }

    protected string BaseImageType
    {
        get { return ImageTypeValue; }
        set { ImageTypeValue = value; }
    }

    protected int BaseMaximumZoom
    {
        get { return MaximumZoomValue; }
        set { MaximumZoomValue = value; }
    }

    protected string BaseServerName
    {
        get { return ServerNameValue; }
        set { ServerNameValue = value; }
    }

    protected string BaseURL0
    {
        get { return URL[0]; }
        set { URL[0] = value; }
    }

    protected string BaseURL1
    {
        get { return URL[1]; }
        set { URL[1] = value; }
    }

    protected string BaseURL2
    {
        get { return URL[2]; }
        set { URL[2] = value; }
    }

    protected string BaseURL3
    {
        get { return URL[3]; }
        set { URL[3] = value; }
    }

    /// <summary>
    /// Image type (PNG, JPEG, JPG, etc.)
    /// </summary>

    public string ImageType
    {
        get { return ImageTypeValue; }
    }

    /// <summary>
    /// Maximum zoom level (0..22)
    /// </summary>

    public int MaximumZoom
    {
        get { return MaximumZoomValue; }
    }

    /// <summary>
    /// Name of the server
    /// </summary>

    public string ServerName
    {
        get { return ServerNameValue; }
    }

    /// <summary>
    /// Server addresses (derived classes need to set these up
    /// because they are UNIQUE for each server)
    /// </summary>

    protected string[] URL = new string[4];
}
