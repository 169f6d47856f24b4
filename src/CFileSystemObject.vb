Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' The program's Scripting.FileSystemObject: the drive name of a path and the drive's serial number
''' (the volume serial under Windows, the file system id elsewhere).
''' </summary>
<ProgId("Scripting.FileSystemObject")>
Friend Class CFileSystemObject

    ''' <summary>
    ''' "C:" for "C:\dir\file", "\\server\share" for a network path; on other systems the mount point
    ''' that holds the path. "" when the path names no drive.
    ''' </summary>
    Public Function GetDriveName(Path As String) As String
        If String.IsNullOrEmpty(Path) Then Return ""
        If Path.Length >= 2 AndAlso Path(1) = ":"c AndAlso Char.IsLetter(Path(0)) Then Return Path.Substring(0, 2)
        If Path.StartsWith("\\") OrElse Path.StartsWith("//") Then
            Dim parti = Path.Substring(2).Split({"\"c, "/"c}, StringSplitOptions.RemoveEmptyEntries)
            If parti.Length >= 2 Then Return "\\" & parti(0) & "\" & parti(1)
            Return ""
        End If
        If IO.Path.DirectorySeparatorChar = "/"c AndAlso (Path.StartsWith("/") OrElse Path.StartsWith("\")) Then
            Return PuntoDiMontaggio(Path.Replace("\"c, "/"c))
        End If
        Return ""
    End Function

    Public Function GetDrive(DriveSpec As String) As CDrive
        Return New CDrive(DriveSpec)
    End Function

    ''' <summary>The longest mount point in /proc/self/mounts that the path lies under.</summary>
    Private Shared Function PuntoDiMontaggio(percorso As String) As String
        Dim migliore As String = "/"
        Try
            For Each riga In File.ReadAllLines("/proc/self/mounts")
                Dim campi = riga.Split(" "c)
                If campi.Length < 2 Then Continue For
                Dim punto = campi(1).Replace("\040", " ")
                If (percorso = punto OrElse percorso.StartsWith(punto.TrimEnd("/"c) & "/")) AndAlso punto.Length > migliore.Length Then
                    migliore = punto
                End If
            Next
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
        Return migliore
    End Function

    Friend Class CDrive
        Private ReadOnly _Nome As String
        Private _Letto As Boolean
        Private _Pronto As Boolean
        Private _Seriale As Integer

        Friend Sub New(nome As String)
            _Nome = nome
        End Sub

        Public ReadOnly Property IsReady As Boolean
            Get
                Leggi()
                Return _Pronto
            End Get
        End Property

        ''' <summary>The volume serial number (32 bits, signed as the original object gives it).</summary>
        Public ReadOnly Property SerialNumber As Integer
            Get
                Leggi()
                If Not _Pronto Then Throw New IOException("Device unavailable: " & _Nome)
                Return _Seriale
            End Get
        End Property

        Private Sub Leggi()
            If _Letto Then Return
            _Letto = True
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                Dim radice = If(_Nome.EndsWith("\"), _Nome, _Nome & "\")
                Dim seriale As UInteger, lunghezza As UInteger, opzioni As UInteger
                If GetVolumeInformation(radice, Nothing, 0, seriale, lunghezza, opzioni, Nothing, 0) Then
                    _Seriale = BitConverter.ToInt32(BitConverter.GetBytes(seriale), 0)
                    _Pronto = True
                End If
            Else
                ' struct statvfs: eight unsigned longs/counters, then f_fsid (an unsigned long).
                Dim buffer = Marshal.AllocHGlobal(512)
                Try
                    If statvfs(_Nome, buffer) = 0 Then
                        ' the low 32 bits of f_fsid (the whole of it where a long has 32 bits)
                        _Seriale = Marshal.ReadInt32(buffer, 8 * IntPtr.Size)
                        _Pronto = True
                    End If
                Finally
                    Marshal.FreeHGlobal(buffer)
                End Try
            End If
        End Sub

        <DllImport("kernel32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
        Private Shared Function GetVolumeInformation(lpRootPathName As String, lpVolumeNameBuffer As System.Text.StringBuilder, nVolumeNameSize As Integer,
                                                     ByRef lpVolumeSerialNumber As UInteger, ByRef lpMaximumComponentLength As UInteger,
                                                     ByRef lpFileSystemFlags As UInteger, lpFileSystemNameBuffer As System.Text.StringBuilder, nFileSystemNameSize As Integer) As Boolean
        End Function

        <DllImport("libc", SetLastError:=True)>
        Private Shared Function statvfs(path As String, buf As IntPtr) As Integer
        End Function
    End Class

End Class
