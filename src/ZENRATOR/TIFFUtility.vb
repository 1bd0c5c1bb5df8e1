' Splits a multi-page TIFF into one CCITT Group 4 compressed TIFF file per page, named from the
' document number and a four-digit page number. Both overloads share this flow; the first can also
' pass each selected page to a caller-supplied annotation delegate before it is saved. If the
' source file is missing, nothing is written and nothing is logged. If the file cannot be opened,
' an entry is logged through frmMain and no pages are written. The total page count is published
' to frmMain.iActualPageCount.
Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace ZENRATOR

Public Class TIFFUtility

    ''' <summary>
    ''' Called once per page, after the frame is selected and before it is saved, with the 1-based
    ''' page number; because the bitmap is passed ByRef, a handler can replace the bitmap that is
    ''' then saved and disposed.
    ''' </summary>
    Public Delegate Sub AnnotationHandler(ByRef image As System.Drawing.Bitmap, ByVal docNumber As String, ByVal page As Int32)

    Public Sub SplitMultiPageTiff(ByVal multiPageFile As String, ByVal docNumber As String, ByVal destinationPath As String, ByVal annHandler As AnnotationHandler)
        ' Adds a trailing backslash so the file name can be appended directly.
        If Not destinationPath.EndsWith("\") Then
            destinationPath &= "\"
        End If
        Dim imageCodec As ImageCodecInfo = Nothing
        ' Takes the first installed encoder whose MIME type is TIFF and stops searching there.
        For Each codecEncoder As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()
            If codecEncoder.MimeType = "image/tiff" Then
                imageCodec = codecEncoder
                Exit For
            End If
        Next
        Dim encoderParams As New EncoderParameters(1)
        ' A single parameter, CCITT Group 4 compression, is applied to every saved page.
        encoderParams.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionCCITT4)
        Dim myimage As Bitmap
        Dim newFileName As String
        Dim picturesStored As Integer
        If File.Exists(multiPageFile) Then
            Try
                ' FromFile keeps the source file locked until the bitmap is disposed.
                myimage = Bitmap.FromFile(multiPageFile)
            Catch ex As Exception
                frmMain.WriteLogEntry(docNumber & "> could not open file " & multiPageFile & ". Unable to convert image.")
            End Try
            If Not myimage Is Nothing Then
                ' Counts frames along the page dimension, so a three-page file produces files 0001
                ' to 0003.
                picturesStored = myimage.GetFrameCount(FrameDimension.Page)
                Try
                    For i As Integer = 1 To picturesStored
                        ' For example, docNumber "A12" and i = 7 give "A12-0007.tif"; PadLeft
                        ' never truncates, so page 12345 keeps all five digits.
                        newFileName = docNumber & "-" & i.ToString().PadLeft(4, "0") & ".tif"
                        ' Frame indexes start at zero, hence i - 1, and Save writes only the
                        ' active frame.
                        myimage.SelectActiveFrame(FrameDimension.Page, i - 1)
                        If Not annHandler Is Nothing Then
                            annHandler.Invoke(myimage, docNumber, i)
                        End If
                        myimage.Save(destinationPath & newFileName, imageCodec, encoderParams)
                        ' Assigned the full page count on every pass, not the running page number.
                        frmMain.iActualPageCount = picturesStored
                    Next
                Finally
                    ' Frees the lock FromFile holds on the source file, also when a page fails to save.
                    myimage.Dispose()
                End Try
                'kill myimage in memory
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same split as the other overload, but without the annotation step.
    ''' </summary>
    Public Sub SplitMultiPageTiff(ByVal multiPageFile As String, ByVal docNumber As String, ByVal destinationPath As String)
        If Not destinationPath.EndsWith("\") Then
            destinationPath &= "\"
        End If
        Dim imageCodec As ImageCodecInfo = Nothing
        For Each codecEncoder As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()
            If codecEncoder.MimeType = "image/tiff" Then
                imageCodec = codecEncoder
                Exit For
            End If
        Next
        Dim encoderParams As New EncoderParameters(1)
        encoderParams.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionCCITT4)
        Dim myimage As Bitmap
        Dim newFileName As String
        Dim picturesStored As Integer
        If File.Exists(multiPageFile) Then
            Try
                myimage = Bitmap.FromFile(multiPageFile)
            Catch ex As Exception
                frmMain.WriteLogEntry(docNumber & "> could not open file " & multiPageFile & ". Unable to convert image.")
            End Try
            If Not myimage Is Nothing Then
                picturesStored = myimage.GetFrameCount(FrameDimension.Page)
                Try
                    For i As Integer = 1 To picturesStored
                        newFileName = docNumber & "-" & i.ToString().PadLeft(4, "0") & ".tif"
                        myimage.SelectActiveFrame(FrameDimension.Page, i - 1)

                        myimage.Save(destinationPath & newFileName, imageCodec, encoderParams)
                        frmMain.iActualPageCount = picturesStored
                    Next
                Finally
                    myimage.Dispose()
                End Try
                'kill myimage in memory
            End If
        End If
    End Sub
End Class

End Namespace
