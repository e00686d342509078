' Converts images to and from Base64 text. Encoding saves the image in the requested format to a
' memory stream and Base64-encodes the bytes. The path overload loads the file as a Bitmap and
' delegates to the Image overload. Decoding rebuilds an Image from the bytes, and the second
' overload saves that image to a file.
Imports System.Drawing
Imports System.IO
Imports System.Drawing.Imaging

Public Class clsImageTools


    Public Function ImageToBase64(ByVal image As System.Drawing.Image,
                                  ByVal format As System.Drawing.Imaging.ImageFormat) As String

        '----------------------------------------------------
        ' Convert Image to Base64  
        '----------------------------------------------------
        Using m As MemoryStream = New MemoryStream()
            image.Save(m, format)
            Dim imageBytes As Byte() = m.ToArray()
            ' Convert byte[] to Base64 String 
            Dim base64String As String = Convert.ToBase64String(imageBytes)
            Return base64String
        End Using

    End Function


    Public Function ImageToBase64(ByVal strImageFullPath As String,
                                  ByVal format As System.Drawing.Imaging.ImageFormat) As String

        ' A missing file raises a plain Exception naming the path.
        If Not IO.File.Exists(strImageFullPath) Then Throw New Exception("File " & strImageFullPath & " is not available")

        ' The Bitmap is disposed after encoding, which releases the file lock that Image.FromFile
        ' holds.
        Using imgb As Drawing.Bitmap = CType(System.Drawing.Image.FromFile(strImageFullPath), Drawing.Bitmap)
            Return ImageToBase64(imgb, format)
        End Using

    End Function

    Public Function Base64ToImage(ByVal base64String As String) As Image
        ' Convert base64 string to byte[] 
        Dim imageBytes As Byte() = Convert.FromBase64String(base64String)
        Dim ms As New MemoryStream(imageBytes, 0, imageBytes.Length)
        ' Convert byte[] to Image 
        ms.Write(imageBytes, 0, imageBytes.Length)
        ' The stream is not disposed here because GDI+ needs it open for the Image's lifetime. The
        ' caller owns the Image and must dispose it.
        Dim img As Image = System.Drawing.Image.FromStream(ms, True)
        Return img
    End Function

    Public Function Base64ToImage(ByVal base64String As String, ByVal strToFileFullPath As String) As Boolean

        Using Img As Image = Base64ToImage(base64String)

            ' Called without a format, so the encoder follows the decoded image's own format, not
            ' the target file's extension.
            Img.Save(strToFileFullPath)
        End Using

        ' Failures surface as exceptions, so the method returns only True.
        Return True

    End Function

End Class
