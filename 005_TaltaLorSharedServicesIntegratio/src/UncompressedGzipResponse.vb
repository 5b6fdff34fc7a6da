' Turns a gzip-compressed HTTP response into one that callers read as plain bytes.
' GetResponseStream inflates the whole wrapped body into memory and returns it rewound, while
' ContentType and Headers pass through to the wrapped response.
Imports System.Net
Imports System.IO.Compression
Imports System.Text
Imports System.IO
Imports System.Web.HttpUtility
Imports System.Windows.Forms

Public Class UncompressedGzipResponse
    Inherits WebResponse
    Private m_CompressedGzipResponse As HttpWebResponse
    Public Sub New(ByVal compressedGzipResponse As HttpWebResponse)
        Me.m_CompressedGzipResponse = compressedGzipResponse
    End Sub

    Public Overrides Function GetResponseStream() As Stream
        ' Inflates on the fly as the wrapped response stream is read.
        Dim gzipStream As Stream = New GZipStream(Me.m_CompressedGzipResponse.GetResponseStream(), CompressionMode.Decompress)
        Dim output As MemoryStream = New MemoryStream()

        Dim totalBytes As Integer = 2048
        Dim Buffer2k(2048) As Byte 'Read in 2K chunks.

        Do While totalBytes > 0
            ' Lets the Windows Forms message loop run, so the interface keeps responding while the
            ' body downloads and inflates.
            System.Windows.Forms.Application.DoEvents()
            'do the read
            totalBytes = gzipStream.Read(Buffer2k, 0, totalBytes)
            If totalBytes > 0 Then
                'write to stream if we got anything
                output.Write(Buffer2k, 0, totalBytes)
                System.Windows.Forms.Application.DoEvents()
            End If
        Loop
        gzipStream.Close()
        ' Rewinds so the caller starts reading at the first decompressed byte.
        output.Seek(0, SeekOrigin.Begin)
        Return output

    End Function

    Public Overrides Property ContentType() As String
        Get
            Return Me.m_CompressedGzipResponse.ContentType
        End Get
        Set(ByVal value As String)
            Me.m_CompressedGzipResponse.ContentType = value
        End Set
    End Property

    Public Overrides Property ContentLength() As Long
        Get
            ' The decompressed length is not known before the body is read.
            Return -1
        End Get
        Set(ByVal value As Long)
            ' The value goes to the wrapped response, but the getter above still returns -1.
            Me.m_CompressedGzipResponse.ContentLength = value
        End Set
    End Property

    Public Overrides ReadOnly Property Headers() As System.Net.WebHeaderCollection
        Get
            Return Me.m_CompressedGzipResponse.Headers
        End Get
    End Property

End Class
