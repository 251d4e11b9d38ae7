' Stand-in for the platform's metafile recorder. Where the platform records nothing into an enhanced
' metafile (libgdiplus under Mono leaves the file empty), a plot's file gets a blank picture instead:
' an enhanced metafile of a header and an end record, which loads as a picture, while the plot is
' drawn into a metafile in memory and dropped. Where the platform records, nothing here is used.
Imports System.Drawing.Imaging
Imports System.IO

Namespace Reporting
Module BlankMetafile

    ''' <summary>Width and height of the blank picture, in pixels at 96 per inch.</summary>
    Private Const PictureWidth As Integer = 640, PictureHeight As Integer = 480

    Private recordsChecked As Boolean, recordsPictures As Boolean

    ''' <summary>True when a metafile drawn into by the platform holds what was drawn.</summary>
    Function PlatformRecords() As Boolean
        If Not recordsChecked Then
            recordsChecked = True
            Dim probe As String = Path.GetTempFileName()
            Try
                Using reference As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(reference)
                    Dim hdc As IntPtr = g.GetHdc()
                    Try
                        Using picture As New Metafile(probe, hdc, EmfType.EmfPlusDual), drawn As Graphics = Graphics.FromImage(picture)
                            drawn.DrawLine(Pens.Black, 0, 0, 10, 10)
                        End Using
                    Finally
                        g.ReleaseHdc(hdc)
                    End Try
                End Using
                recordsPictures = New FileInfo(probe).Length > 0
            Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is Runtime.InteropServices.ExternalException
                recordsPictures = False
            Finally
                File.Delete(probe)
            End Try
        End If
        Return recordsPictures
    End Function

    ''' <summary>Writes the blank picture to the file and returns a metafile in memory to draw into.</summary>
    Function Create(ByVal fileName As String, ByVal hdc As IntPtr) As Metafile
        Using stream As New FileStream(fileName, IO.FileMode.Create), writer As New BinaryWriter(stream)
            ' The header record: type 1, its size, the bounds in pixels and the frame in 0.01 mm.
            For Each value As Integer In {1, 88, 0, 0, PictureWidth - 1, PictureHeight - 1, 0, 0, PictureWidth * 2540 \ 96, PictureHeight * 2540 \ 96, &H464D4520, &H10000, 108, 2}
                writer.Write(value)
            Next
            ' One handle, no description, no palette; the reference device in pixels and millimetres.
            writer.Write(CShort(1))
            writer.Write(CShort(0))
            For Each value As Integer In {0, 0, 0, 1024, 768, 320, 240}
                writer.Write(value)
            Next
            ' The end record: type 14, its size, no palette.
            For Each value As Integer In {14, 20, 0, 16, 20}
                writer.Write(value)
            Next
        End Using
        Return New Metafile(New MemoryStream(), hdc, EmfType.EmfPlusDual)
    End Function

End Module
End Namespace
