Imports System.IO

Module DriveSpace

    ''' <summary>
    ''' Freier Speicherplatz in MB auf dem Laufwerk, auf dem path liegt: das Laufwerk mit dem
    ''' längsten passenden Stammpfad.
    ''' </summary>
    Public Function gvGetFreeSpace(ByVal path As String) As Integer
        Dim full As String = System.IO.Path.GetFullPath(path)
        Dim drive As DriveInfo = Nothing
        For Each d As DriveInfo In DriveInfo.GetDrives()
            If full.StartsWith(d.Name, StringComparison.OrdinalIgnoreCase) AndAlso (drive Is Nothing OrElse d.Name.Length > drive.Name.Length) Then
                drive = d
            End If
        Next
        Return CInt(drive.AvailableFreeSpace \ 1024 \ 1024)
    End Function

End Module
