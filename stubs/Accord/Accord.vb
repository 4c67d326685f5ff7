' Stand-in for the Accord.NET video writer (Accord.Math and Accord.Video.FFMPEG), which wraps
' Windows DLLs. It hands the work to Debian's ffmpeg program: raw frames go to its standard input
' and it writes the video file.
Imports System.Diagnostics
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Accord.Math
    Public Structure Rational
        Public ReadOnly Numerator As Integer

        Public Sub New(numerator As Integer)
            Me.Numerator = numerator
        End Sub
    End Structure
End Namespace

Namespace Accord.Video.FFMPEG
    Public Enum VideoCodec
        MPEG4 = 4
    End Enum

    Public Class VideoFileWriter
        Private ffmpeg As Process
        Private frameWidth As Integer
        Private frameHeight As Integer
        Private rate As Integer
        Private written As Long

        Public Sub Open(fileName As String, width As Integer, height As Integer, frameRate As Accord.Math.Rational, codec As VideoCodec, bitRate As Integer)
            frameWidth = width
            frameHeight = height
            rate = frameRate.Numerator
            written = 0
            ' ffmpeg does not read MONO_IOMAP, so it gets the path with the system's separators.
            Dim target As String = Path.GetFullPath(fileName.Replace("\"c, Path.DirectorySeparatorChar))
            Dim info As New ProcessStartInfo("ffmpeg", String.Format("-y -loglevel error -f rawvideo -pixel_format bgr24 -video_size {0}x{1} -framerate {2} -i - -c:v mpeg4 -b:v {3} -pix_fmt yuv420p ""{4}""", width, height, frameRate.Numerator, bitRate, target))
            info.UseShellExecute = False
            info.RedirectStandardInput = True
            ffmpeg = Process.Start(info)
        End Sub

        ''' <summary>
        ''' Writes the frame at its time from the start: it fills the frames up to that time, and a
        ''' frame whose time is already filled is dropped.
        ''' </summary>
        Public Sub WriteVideoFrame(frame As Bitmap, timestamp As TimeSpan)
            Dim row(frameWidth * 3 - 1) As Byte
            Dim data As BitmapData = frame.LockBits(New Rectangle(0, 0, frameWidth, frameHeight), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
            Try
                Dim input As Stream = ffmpeg.StandardInput.BaseStream
                Do While written <= timestamp.TotalSeconds * rate
                    For y As Integer = 0 To frameHeight - 1
                        Marshal.Copy(data.Scan0 + y * data.Stride, row, 0, row.Length)
                        input.Write(row, 0, row.Length)
                    Next
                    written += 1
                Loop
            Finally
                frame.UnlockBits(data)
            End Try
        End Sub

        Public Sub Close()
            If ffmpeg Is Nothing Then Return
            ffmpeg.StandardInput.Close()
            ffmpeg.WaitForExit()
            ffmpeg = Nothing
        End Sub
    End Class
End Namespace
