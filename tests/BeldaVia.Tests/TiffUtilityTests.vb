Imports BeldaVia.ZENRATORImaging

Public Class TiffUtilityTests
    ''' <summary>
    ''' Each call returns a new temporary folder with a random suffix, so split output from
    ''' different tests can't mix.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim sDir As String = Path.Combine(Path.GetTempPath, "tiff" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    ''' <summary>
    ''' Returns bare file names in ordinal order, so the expected arrays can be written in a fixed
    ''' order whatever order the file system lists them.
    ''' </summary>
    Private Shared Function Pages(sDir As String) As String()
        Return Directory.GetFiles(sDir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray
    End Function

    ''' <summary>
    ''' Builds a minimal multi-page TIFF by hand: a header, then one block per page, each chained to
    ''' the next by an offset. Only BinaryWriter is used, so no imaging library is needed to make
    ''' test input.
    ''' </summary>
    Private Shared Sub MakeTiff(sFile As String, iPages As Integer)
        Using w As New BinaryWriter(File.Create(sFile))
            ' Writes the 4-byte header value and then the offset 8, so the first page block starts
            ' directly after these 8 bytes.
            w.Write(&H2A4949) : w.Write(8)
            For iPage As Integer = 1 To iPages
                ' Each block is a 2-byte count, nine 12-byte entries and a 4-byte next offset, 114
                ' bytes in all, so the data lands right after it. Page 1 starts at 8, giving iData
                ' 122. Page 2 then starts at 122 + 64 = 186, giving iData 300.
                Dim iData As Integer = CInt(w.BaseStream.Position) + 114
                ' The entries holding iData and 64 match the offset and length of the 64 zero
                ' bytes written after the block.
                Dim aTags As Integer(,) = {{256, 3, 8}, {257, 3, 8}, {258, 3, 8}, {259, 3, 1}, {262, 3, 1}, {273, 4, iData}, {277, 3, 1}, {278, 3, 8}, {279, 4, 64}}
                w.Write(9S)
                For i As Integer = 0 To 8
                    w.Write(CShort(aTags(i, 0))) : w.Write(CShort(aTags(i, 1))) : w.Write(1) : w.Write(aTags(i, 2))
                Next
                ' Points to the next page's block, which begins right after this page's 64 data
                ' bytes. The last page writes 0 to end the chain.
                w.Write(If(iPage < iPages, iData + 64, 0))
                w.Write(New Byte(63) {})
            Next
        End Using
    End Sub

    ''' <summary>Both SplitMultiPageTiff overloads write one file per page (the second numbered from its start page); the handler runs once per page.</summary>
    <Fact>
    Public Sub SplitsEveryPageWithBothOverloads()
        Dim sDir As String = NewFolder()
        Dim sFile As String = Path.Combine(sDir, "multi.tif")
        MakeTiff(sFile, 3)
        Dim aCalls As New List(Of Integer)
        Dim tiff As New TIFFUtility
        ' This overload names pages with "-" and calls the handler once per page, with page
        ' numbers 1 to 3.
        tiff.SplitMultiPageTiff(sFile, "A12", sDir, Sub(ByRef b As Bitmap, d As String, p As Integer) aCalls.Add(p))
        tiff.SplitMultiPageTiff(sFile, "B7", 1, sDir)
        ' The second overload numbers from the start page it is given. Start 1 gives _0001 to
        ' _0003 and start 4 gives _0004 to _0006, so the two runs together produce six distinct
        ' files.
        tiff.SplitMultiPageTiff(sFile, "B7", 4, sDir)
        Assert.Equal({1, 2, 3}, aCalls)
        ' The source multi.tif is still present after splitting.
        Assert.Equal({"A12-0001.tif", "A12-0002.tif", "A12-0003.tif", "B7_0001.tif", "B7_0002.tif", "B7_0003.tif", "B7_0004.tif", "B7_0005.tif", "B7_0006.tif", "multi.tif"}, Pages(sDir))
        Directory.Delete(sDir, True)
    End Sub

    ''' <summary>ProcessMultipageFilesInAdvance splits the image a text-driver row names into the department's record folder.</summary>
    <Fact>
    Public Sub PreSplitsFromTextDriverReader()
        Dim sDir As String = NewFolder()
        Dim sData As String = NewFolder()
        MakeTiff(Path.Combine(sDir, "12345.tif"), 3)
        ' The one row points at the 3-page image, with "/" turned into "\" in the image path.
        File.WriteAllText(Path.Combine(sData, "Images.csv"), "publicid,instrumentnumber,bookreel,pageframe,pages,imagedirectory" & vbLf &
            "12345,2001,B12,0034,3," & sDir.Replace("/", "\") & "\12345.tif" & vbLf)
        ' Must run before the ODBC connection is opened, because it sets the environment settings
        ' that the text-driver connection reads.
        TestDatabase.ServeTextFolder(sData)
        Using db As New TestDatabase, con As New Odbc.OdbcConnection(String.Format("Driver={{Microsoft Text Driver (*.txt; *.csv)}};Dbq={0};Extensions=asc,csv,tab,txt;", sData))
            ' A document whose number matches the folder and file prefix the split is expected to
            ' produce under RECORDER.
            db.Scalar("INSERT INTO Documents (DocNumber, DepartmentID, RecordDateTime, CreateDateTime, LastModDateTime) VALUES ('2001B12-0034', 1, '2001-01-05', '2001-01-05', '2001-01-05')")
            con.Open()
            Using cmd As New Odbc.OdbcCommand("SELECT * FROM Images.csv", con), dr As Odbc.OdbcDataReader = cmd.ExecuteReader()
                Assert.True(dr.Read())
                ' Cleared first, so the later assertion reflects only this call.
                modMain.bImageFileSplitFailed = False
                Call New TIFFUtility().ProcessMultipageFilesInAdvance(dr, db.Connection, sDir, "RECORDER", 1, New Status(0))
            End Using
        End Using
        Assert.False(modMain.bImageFileSplitFailed)
        Assert.Equal({"2001B12-0034_0001.tif", "2001B12-0034_0002.tif", "2001B12-0034_0003.tif"}, Pages(Path.Combine(sDir, "RECORDER", "2001B12-0034")))
        Directory.Delete(sDir, True)
        Directory.Delete(sData, True)
    End Sub
End Class
