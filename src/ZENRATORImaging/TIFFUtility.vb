Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.IO


Namespace ZENRATORImaging

''' <summary>
''' Splits a multi-page TIFF into one file per page. Every page is re-encoded as a TIFF with CCITT
''' Group 4 compression in destinationPath.
''' </summary>
Public Class TIFFUtility
    ''' <summary>
    ''' Pages are named "&lt;docNumber&gt;-0001.tif" upward. If annHandler is set, it is called for
    ''' each page after that page's frame is selected and before it is saved.
    ''' </summary>
    Public Sub SplitMultiPageTiff(ByVal multiPageFile As String, docNumber As String, ByVal destinationPath As String,
             ByVal annHandler As AnnotationHandler)
        Dim img As Bitmap = Nothing
        Dim frameCount As Integer

        Dim encoderParams As New EncoderParameters(1)
        Dim TiffEncoderInfo As System.Drawing.Imaging.ImageCodecInfo = Nothing
        Dim currentPage As Integer
        Dim newFile As String

        ' The file name is joined straight onto destinationPath, so the folder must end in a
        ' backslash.
        If Not destinationPath.EndsWith("\") Then
            destinationPath &= "\"
        End If
        ' GDI+ under Mono opens paths natively, where MONO_IOMAP does not turn "\" into "/".
        destinationPath = destinationPath.Replace("\"c, Path.DirectorySeparatorChar)
        multiPageFile = multiPageFile.Replace("\"c, Path.DirectorySeparatorChar)

        For Each encoder As System.Drawing.Imaging.ImageCodecInfo In System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
            If encoder.MimeType = "image/tiff" Then
                TiffEncoderInfo = encoder
                Exit For
            End If
        Next encoder

        encoderParams.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.Compression, CLng(EncoderValue.CompressionCCITT4))

        ' If the source file is missing, nothing is written and nothing is logged. If it cannot be
        ' opened, the failure is logged and img stays Nothing, so no pages are written.
        If System.IO.File.Exists(multiPageFile) = True Then
            Try
                img = System.Drawing.Bitmap.FromFile(multiPageFile)
            Catch ex As Exception
                frmMain.WriteLogEntry(docNumber & "> could not open file " & multiPageFile & ". Unable to convert image.")
            End Try

            If Not img Is Nothing Then
                Try
                    frameCount = img.GetFrameCount(FrameDimension.Page)

                    For currentPage = 1 To frameCount
                        ' Example: docNumber "A12", page 7 gives "A12-0007.tif". PadLeft only pads, so
                        ' a page number of 10000 or more keeps all its digits.
                        newFile = docNumber & "-" & currentPage.ToString().PadLeft(4, "0"c) & ".tif"

                        ' Save the current page frame
                        img.SelectActiveFrame(FrameDimension.Page, currentPage - 1)

                        ' image is ByRef, so a handler that assigns a new bitmap replaces img for this
                        ' save and for every later page.
                        If annHandler IsNot Nothing Then annHandler(img, docNumber, currentPage)

                        img.Save(destinationPath & newFile, TiffEncoderInfo, encoderParams)
                    Next currentPage
                Finally
                    img.Dispose()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same split as above, but pages are named "&lt;docNumber&gt;_0001.tif" with an underscore,
    ''' numbered from startPage, and no annotation handler is run.
    ''' </summary>
    Public Sub SplitMultiPageTiff(ByVal multiPageFile As String, docNumber As String, startPage As Integer, ByVal destinationPath As String)
        Dim img As Bitmap = Nothing
        Dim frameCount As Integer

        Dim encoderParams As New EncoderParameters(1)
        Dim TiffEncoderInfo As System.Drawing.Imaging.ImageCodecInfo = Nothing
        Dim currentPage As Integer
        Dim newFile As String

        If Not destinationPath.EndsWith("\") Then
            destinationPath &= "\"
        End If
        ' GDI+ under Mono opens paths natively, where MONO_IOMAP does not turn "\" into "/".
        destinationPath = destinationPath.Replace("\"c, Path.DirectorySeparatorChar)
        multiPageFile = multiPageFile.Replace("\"c, Path.DirectorySeparatorChar)

        For Each encoder As System.Drawing.Imaging.ImageCodecInfo In System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
            If encoder.MimeType = "image/tiff" Then
                TiffEncoderInfo = encoder
                Exit For
            End If
        Next encoder

        encoderParams.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.Compression, CLng(EncoderValue.CompressionCCITT4))

        If System.IO.File.Exists(multiPageFile) = True Then
            Try
                img = System.Drawing.Bitmap.FromFile(multiPageFile)
            Catch ex As Exception
                frmMain.WriteLogEntry(docNumber & "> could not open file " & multiPageFile & ". Unable to convert image.")
            End Try


            If Not img Is Nothing Then
                Try
                    frameCount = img.GetFrameCount(FrameDimension.Page)

                    For currentPage = 1 To frameCount
                        ' Example: docNumber "2001B12-0034", startPage 1, page 3 gives "2001B12-0034_0003.tif".
                        newFile = docNumber & "_" & (startPage + currentPage - 1).ToString().PadLeft(4, "0"c) & ".tif"

                        ' Save the current page frame
                        img.SelectActiveFrame(FrameDimension.Page, currentPage - 1)

                        img.Save(destinationPath & newFile, TiffEncoderInfo, encoderParams)
                    Next currentPage
                Finally
                    img.Dispose()
                End Try
            End If
        End If
    End Sub


    ' Prepack multi-page .tif files ahead of time so we don't have to later in the main conversion process.  This has
    ' the disadvantage of needing to have extra storage space to hold the converted images, but should speed up
    ' ingestion as well as reduce shared network load.
    Public Sub ProcessMultipageFilesInAdvance(ByVal dr As Odbc.OdbcDataReader, ByVal con As SqlConnection, _
       ByVal imageFolder As String, ByVal Dept As String, iDept As Integer, status As Status)

        Dim origFileName As String = String.Empty
        Dim docId As Integer = 0
        Dim lastPage As Integer = 0
        Dim currentRecord As String = String.Empty

        ' Any failure while reading the record, looking up the document or splitting only sets
        ' bImageFileSplitFailed. Nothing is logged here.
        Try
            ' The publicid field in the docsdirect database names the image file.  The imagedirectory field
            ' holds the path, and publicid is a number.

            Dim publicId As String = GlobalMethods.GetDataField(dr, "publicid")
            Dim instrumentNumber As String = GlobalMethods.GetDataField(dr, "instrumentnumber")
            Dim bookReel As String = GlobalMethods.GetDataField(dr, "bookreel")
            Dim pageFrame As String = GlobalMethods.GetDataField(dr, "pageframe")
            ' Appending "" turns a Nothing field into an empty string. Val then reads leading
            ' digits only, so "" gives 0 and "12x" gives 12.
            Dim numPages As Integer = Val(GlobalMethods.GetDataField(dr, "pages") & "")

            Dim origImageDir As String = GlobalMethods.GetDataField(dr, "imagedirectory")


            ' instrumentNumber and bookReel are joined with no separator. Example: "2001", "B12",
            ' "0034" gives "2001B12-0034".
            currentRecord = String.Format("{0}{1}-{2}", instrumentNumber, bookReel, pageFrame)

            docId = GlobalMethods.GetDocID(con, currentRecord, iDept)
            ' How many pages does this document already have?
            lastPage = GlobalMethods.GetDocPages(con, docId) + 1

            origFileName = publicId & ".tif"

            ' This shouldn't change, other than the tif naming convention.  
            Dim realImageDir As String = origImageDir.Replace("\\192.168.1.5\", imageFolder)
            ' Drops the last path segment, e.g. "X:\imgs\2001\12345.tif" becomes "X:\imgs\2001". A
            ' path with no backslash makes Substring throw, which lands in the catch below.
            realImageDir = realImageDir.Substring(0, realImageDir.LastIndexOf("\"))

            ' The trailing backslash lets Dept sit directly before currentRecord. An empty Dept
            ' leaves the record folder straight under realImageDir.
            If Not String.IsNullOrEmpty(Dept) Then
                Dept = Dept & "\"
            End If

            If Not Directory.Exists(realImageDir & "\" & Dept & currentRecord) Then
                Directory.CreateDirectory(realImageDir & "\" & Dept & currentRecord)
            End If

            status.UpdateStatus("Processing multi-page images for document " & currentRecord, False)

            ' The source image is "<publicId>.tif" beside the stored path. Its pages go into the
            ' per-record subfolder. A missing source file is skipped silently.
            If System.IO.File.Exists(realImageDir & "\" & origFileName) Then
                SplitMultiPageTiff(realImageDir & "\" & origFileName, currentRecord, lastPage, realImageDir & "\" & Dept & currentRecord)
            End If


        Catch e As Exception
            bImageFileSplitFailed = True
        End Try
    End Sub

    Public Delegate Sub AnnotationHandler(ByRef image As Bitmap, docNumber As String, page As Integer)
End Class

End Namespace
