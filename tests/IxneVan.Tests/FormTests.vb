Imports ConversionStorage
Imports IxneVan.ZENRATOR

' The window tests share one desktop, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class FormTests

    <Fact>
    Public Sub StartShowsSavedSettingsAndVersion()
        Dim settings = Global.IxneVan.My.MySettings.Default
        settings.SourceData = "C:\Source"
        settings.SrcDatabase = "records.mdb"
        settings.DestServer = "localhost"
        ' With a database named, Load would read the departments through OleDb, which Mono lacks.
        settings.DestDatabase = ""
        settings.LogFolder = "C:\Logs"
        settings.ImageFolder = "C:\Images"

        Dim form = Global.IxneVan.My.MyProject.Forms.frmMain
        form.Show()
        Try
            Assert.Equal("C:\Source", form.txtSrcData.Text)
            Assert.Equal("records.mdb", form.txtSrcDatabase.Text)
            Assert.Equal("localhost", form.txtDestSql.Text)
            Assert.Equal("C:\Logs", form.txtLog.Text)
            Assert.Equal("C:\Images", form.txtSrcImages.Text)
            Assert.Matches("^Version \d+(\.\d+)+", form.lblVersion.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SplitMultiPageTiffWritesOnePageFileAPage()
        ' TIFFUtility ends the folder with a backslash, which Linux keeps in the file name; the
        ' expected names are built the same way on either system.
        Dim destination As String = Path.Combine(Path.GetTempPath(), "IxneVanSplit" & Guid.NewGuid().ToString("N")) & "\"
        Directory.CreateDirectory(destination)
        Dim pages = {"A12-0001.tif", "A12-0002.tif", "A12-0003.tif"}
        Try
            Dim source As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "ThreePages.tif")
            Call New TIFFUtility().SplitMultiPageTiff(source, "A12", destination)

            For Each page In pages
                Assert.True(File.Exists(destination & page), page)
            Next
            Assert.False(File.Exists(destination & "A12-0004.tif"))
            Assert.Equal(3, Global.IxneVan.My.MyProject.Forms.frmMain.iActualPageCount)
        Finally
            For Each page In pages
                File.Delete(destination & page)
            Next
            Directory.Delete(destination)
        End Try
    End Sub

End Class
