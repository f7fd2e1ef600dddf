' Downloads map tiles over HTTP and saves them as image files, for subclasses that supply the
' server settings. Derived constructors set the four base URLs, image type, server name and
' maximum zoom through the protected Base properties. The read-only properties expose those
' settings through TileServer.IServer. DownloadTile wraps the tile coordinates, builds the path
' with Tilename and picks one of the four URLs. Request, decode and save failures come back as
' False.
Imports System.Drawing

Public MustInherit Class Ask
    Implements TileServer.IServer

    Public Function DownloadTile(ByVal X As Integer, ByVal Y As Integer, ByVal Zoom As Integer, ByVal Filename As String) As Boolean Implements TileServer.IServer.DownloadTile
        Dim Result As Boolean
        ' The grid at a zoom level is 2^(Zoom+1) tiles wide, so X and Y wrap around it; Zoom 2
        ' gives 8, and X 9 becomes 1. Mod keeps the sign, so negative input stays negative.
        Dim TileCount As Integer = CInt(2 ^ (Zoom + 1))
        X = X Mod TileCount
        Y = Y Mod TileCount
        Dim PartialURL As String = Tilename(X, Y, Zoom)
        ' Spreads requests across the four URL entries; X 1, Y 5 gives 6 Mod 4 = 2. This lookup
        ' runs before the Try, so an index error from negative coordinates reaches the caller.
        Dim Subserver As Integer = (X + Y) Mod 4
        Dim TotalURL As String = URL(Subserver) + PartialURL
        Dim RS As System.Net.HttpWebResponse = Nothing
        Try
            Dim RQ As System.Net.HttpWebRequest = DirectCast(System.Net.WebRequest.Create(TotalURL), System.Net.HttpWebRequest)
            RS = DirectCast(RQ.GetResponse(), System.Net.HttpWebResponse)
            ' Only responses whose content type contains image are decoded and saved; any other
            ' reply returns False and leaves Filename untouched.
            Dim ImageIndex As Integer = RS.ContentType.IndexOf("image")
            If ImageIndex > -1 Then
                Using BMP As Image = Image.FromStream(RS.GetResponseStream)
                    BMP.Save(Filename)
                End Using
                Result = True
            Else
                Result = False
            End If
        Catch ex As Exception
            ' Request errors, including error status codes that GetResponse raises, and decode or
            ' save failures all end here as False.
            Result = False
        Finally
            ' Closed on every path, also when decoding or saving the image throws.
            If RS IsNot Nothing Then RS.Close()
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Shifts the wrapped coordinates by 2^Zoom so they run from -2^Zoom to 2^Zoom-1, and writes
    ''' the level as 18 - Zoom; Zoom 2, X 1, Y 5 gives 16/-3/1.
    ''' </summary>
    Protected Function Tilename(ByVal X As Integer, ByVal Y As Integer, ByVal Zoom As Integer) As String
        Dim Offset As Integer = CInt(2 ^ Zoom)
        X -= Offset
        Y -= Offset
        Dim R As String = (18 - Zoom).ToString + "/"
        R += X.ToString + "/"
        R += Y.ToString
        Return R
    End Function

    Protected ImageTypeValue As String
    Protected MaximumZoomValue As Integer
    Protected ServerNameValue As String
    ''' <summary>
    ''' Indexed 0 to 3 by the subserver number; each entry is joined to the Tilename path with no
    ''' separator added.
    ''' </summary>
    Protected URL(3) As String

    Public ReadOnly Property ImageType() As String Implements TileServer.IServer.ImageType
        Get
            Return ImageTypeValue
        End Get
    End Property

    Public ReadOnly Property MaximumZoom() As Integer Implements TileServer.IServer.MaximumZoom
        Get
            Return MaximumZoomValue
        End Get
    End Property

    Public ReadOnly Property ServerName() As String Implements TileServer.IServer.ServerName
        Get
            Return ServerNameValue
        End Get
    End Property

    ''' <summary>
    ''' These Base setters are for subclass constructors; the values they store feed DownloadTile
    ''' and the read-only interface properties.
    ''' </summary>
    Protected Property BaseURL0() As String
        Get
            Return URL(0)
        End Get
        Set(ByVal Value As String)
            URL(0) = Value
        End Set
    End Property

    Protected Property BaseURL1() As String
        Get
            Return URL(1)
        End Get
        Set(ByVal Value As String)
            URL(1) = Value
        End Set
    End Property

    Protected Property BaseURL2() As String
        Get
            Return URL(2)
        End Get
        Set(ByVal Value As String)
            URL(2) = Value
        End Set
    End Property

    Protected Property BaseURL3() As String
        Get
            Return URL(3)
        End Get
        Set(ByVal Value As String)
            URL(3) = Value
        End Set
    End Property

    Protected Property BaseImageType() As String
        Get
            Return ImageTypeValue
        End Get
        Set(ByVal Value As String)
            ImageTypeValue = Value
        End Set
    End Property

    Protected Property BaseServerName() As String
        Get
            Return ServerNameValue
        End Get
        Set(ByVal Value As String)
            ServerNameValue = Value
        End Set
    End Property

    Protected Property BaseMaximumZoom() As Integer
        Get
            Return MaximumZoomValue
        End Get
        Set(ByVal Value As Integer)
            MaximumZoomValue = Value
        End Set
    End Property
End Class
