Public Class frmStart

    Private Sub frmStart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Msg As String
        Msg = "This programme reorganizes the structure of the cache tiles folders  "
        Msg = Msg & "previously recorded with SBuilderX version 3.10. It should run from the "
        Msg = Msg & "root \SBuilderX\ folder. It will read all the \SBuilderX\Tiles\ subfolders "
        Msg = Msg & "and will move found tiles to inner subfolders according to the "
        Msg = Msg & "new cache structure definied in SBuilderX version 3.13."
        Label1.Text = Msg

    End Sub

    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click

        Dim DirTiles As String, DirImage As String, NameImage As String, ExtImage As String
        Dim X As Integer, Y As Integer, Z As Integer

        Label2.Visible = True
        DirTiles = My.Application.Info.DirectoryPath & "\Tiles"
        For Each Dir As String In My.Computer.FileSystem.GetDirectories(DirTiles)
            ' GetFiles lists only top-level files, so tiles already in quadrant subfolders are not
            ' revisited on a rerun.
            For Each Image As String In My.Computer.FileSystem.GetFiles(Dir)
                Try
                    NameImage = System.IO.Path.GetFileNameWithoutExtension(Image)
                    ExtImage = System.IO.Path.GetExtension(Image)
                    If GetXYZ(X, Y, Z, NameImage) Then
                        DirImage = Dir & TileDirFromXYZ(X, Y, Z) & "\" & NameImage & ExtImage
                        ' Overwrite is True, so a tile already at the target is replaced.
                        My.Computer.FileSystem.MoveFile(Image, DirImage, True)
                        Label2.Text = NameImage
                        ' The loop holds the UI thread, so the label repaints only when forced.
                        Label2.Refresh()
                    End If
                Catch ex As Exception    'catch here any windows error occurred
                End Try
            Next
        Next
        End
    End Sub

    Private Function GetXYZ(ByRef X As Integer, ByRef Y As Integer, ByRef Z As Integer, ByVal Tile As String) As Boolean
        'Extracts X, Y, Z from the tile' file name.
        Dim ptr As Integer
        Dim ptrY As Integer

        GetXYZ = False
        ' Names read as L, Z, X, X, Y, Y. Example: "L5X12Y7" gives Z=5, X=12, Y=7. A non-numeric
        ' part throws and leaves the result False.
        If Not Tile.Substring(0, 1) = "L" Then Exit Function
        Try
            ptr = InStr(Tile, "X")
            Z = Tile.Substring(1, ptr - 2)
            ptrY = InStr(Tile, "Y")
            X = Tile.Substring(ptr, ptrY - ptr - 1)
            ptr = InStr(Tile, ".")
            Y = Tile.Substring(ptrY)
            ' Only zooms above 3 are moved, matching TileDirFromXYZ returning "" below 4.
            If Z > 3 Then
                GetXYZ = True
            End If
        Catch ex As Exception 'catch here any windows error occurred
        End Try
    End Function

    Private Function TileDirFromXYZ(ByVal X As Integer, ByVal Y As Integer, ByVal Z As Integer) As String
        'Depending on X, Y, Z, returns the related tile directory 
        Dim k As Integer
        Dim nSq As Integer     'number of squares by direction in the Z quadrant

        TileDirFromXYZ = ""
        If Z < 4 Then Exit Function

        ' One digit per level from Z down to 4, so Z-3 levels. Example: Z=5, X=40, Y=10 gives
        ' "\1\0".
        For k = Z To 4 Step -1
            nSq = 2 ^ k
            If X < nSq Then      'X is in the left half
                If Y < nSq Then      'Y in the upper half
                    TileDirFromXYZ = TileDirFromXYZ & "\0"
                Else             'Y is in the lower half
                    TileDirFromXYZ = TileDirFromXYZ & "\2"
                    Y = Y - nSq
                End If
            Else                 'X is in the right half
                If Y < nSq Then      'Y in the upper half
                    TileDirFromXYZ = TileDirFromXYZ & "\1"
                Else             'Y is in the lower half
                    TileDirFromXYZ = TileDirFromXYZ & "\3"
                    Y = Y - nSq
                End If
                ' X and Y are ByVal, so this reduction stays local.
                X = X - nSq
            End If
        Next k
    End Function

End Class
