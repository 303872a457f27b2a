''' <summary>
''' Checks the book vault, historical index, iDoc export and county products services on the shared
''' fixture database. Saved entities receive their generated ids on the objects themselves, and
''' later calls and raw SQL checks use those ids. The tests read results back both through the
''' services and with direct queries. The county products test swaps an environment variable to
''' point its service at the fixture, and restores it afterwards.
''' </summary>
Public Class VaultExportServiceTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _db As DatabaseFixture

    Public Sub New(db As DatabaseFixture)
        _db = db
    End Sub

    <Fact>
    Public Sub BookVault_SavesItemsAndImagesAndChangesThem()
        Dim vault As New BookVaultService(_db.ConnectionString)
        Dim top As New BookVaultEntity With {.Name = "Deeds"}
        ' The first save inserts the row and sets BookVaultId. Saving the same object again
        ' updates that row: is_private becomes true and the count stays at 2.
        vault.SaveVault(top)
        top.IsPrivate = True
        vault.SaveVault(top)
        ' The child uses the parent's generated id, so the parent must be saved first.
        Dim child As New BookVaultEntity With {.Name = "Book 1", .ParentId = top.BookVaultId}
        vault.SaveVault(child)
        Dim image As New BookVaultImageEntity With {.BookVaultId = child.BookVaultId, .PageNumber = 1, .FileName = "1.tif"}
        vault.SaveImage(image)
        ' A top-level item has no parent, so Nothing comes back.
        Assert.Null(vault.GetParentId(top.BookVaultId))
        Assert.Equal(top.BookVaultId, vault.GetParentId(child.BookVaultId))

        ' The entity itself is the parameter object, and its BookVaultId property fills
        ' @BookVaultId.
        Assert.True(_db.Query(Of Boolean)("SELECT is_private FROM book_vault WHERE book_vault_id = @BookVaultId", top).Single())
        vault.UpdateRemovedFlag(child.BookVaultId, True)
        vault.UpdateRestrictedFlag(child.BookVaultId, True)
        vault.UpdateBookVaultItemName(child.BookVaultId, "Book A")
        Assert.Equal(("Book A", True, True), _db.Query(Of (String, Boolean, Boolean))("SELECT name, is_removed, is_private FROM book_vault WHERE book_vault_id = @BookVaultId", child).Single())
        ' Two vault rows (top and child) and one image.
        Assert.Equal((2, 1), (vault.GetVaultCount(), vault.GetImagesCount()))
        ' Both the vault and image tables are emptied.
        vault.TruncateTables()
        Assert.Equal((0, 0), (vault.GetVaultCount(), vault.GetImagesCount()))
    End Sub

    <Fact>
    Public Sub HistoricalIndex_SavesListingsAndImages()
        Dim index As New HistoricalIndexService(_db.ConnectionString)
        Dim listing As New HistoricalIndexListingEntity With {.Name = "1890 Grantors"}
        index.SaveListing(listing)
        Dim image As New HistoricalIndexImageEntity With {.HistoricalIndexId = listing.HistoricalIndexId, .PageNumber = 1, .FileName = "a.tif"}
        index.SaveImage(image)
        index.UpdateHistoricalIndexItemName(listing.HistoricalIndexId, "1890 Index")
        index.UpdateRestrictedFlag(listing.HistoricalIndexId, True)
        ' The rename and the restricted flag both land on the listing's row.
        Assert.Equal(("1890 Index", True), _db.Query(Of (String, Boolean))("SELECT name, is_private FROM historical_index WHERE historical_index_id = @HistoricalIndexId", listing).Single())
        Assert.Equal((1, 1), (index.GetListingsCount(), index.GetImagesCount()))
    End Sub

    <Fact>
    Public Sub IDocExport_ChecksLogsAndWritesTheSelectedDocuments()
        Dim export As New iDocSyncService(_db.ConnectionString)
        Dim folder As String = IO.Directory.CreateTempSubdirectory().FullName
        _db.AddDocuments("X_1", "X_2", "XY1")
        ' These arguments give two validation messages.
        Assert.Equal(2, export.PerformInitialExportValidation("Z-", folder & "/missing").Messages.Count)
        export.PerformInitialExportLogging()
        ' Logging adds a single event whose description starts with "iDoc".
        Assert.Equal(1, _db.Query(Of Integer)("SELECT count(*) FROM event_log WHERE event_description LIKE 'iDoc%'").Single())

        ' "X_" picks X_1 and X_2 but not XY1, so the underscore is matched literally and not as a
        ' one-character wildcard.
        Dim results = export.DoExport(New iDocExportCriteria With {.Filter = "X_", .FilePath = folder})
        Assert.Equal(2, results.ExportedCount)
        ' Skip(1) drops the header line. The second tab-separated column holds the document
        ' number.
        Assert.Equal({"X_1", "X_2"}, IO.File.ReadAllLines(results.ExportFile).Skip(1).Select(Function(line) line.Split(vbTab)(1)))
        ' With no filter, all three documents are exported.
        Assert.Equal(3, export.DoExport(New iDocExportCriteria With {.FilePath = folder}).ExportedCount)
        IO.Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub CountyProducts_AreReadThroughTheDefaultConnection()
        ' KEY-1 maps to county 7 with version 5.2. WS3 belongs to county 8 so the workstation
        ' query can be seen to filter by county.
        _db.Query(Of Integer)("INSERT INTO county_customers VALUES ('KEY-1', 7, '5.2'); INSERT INTO county_server_info (county_id, server_name) VALUES (7, 'SRV'); " &
                              "INSERT INTO county_workstation_details (county_id, workstation_name) VALUES (7, 'WS1'), (7, 'WS2'), (8, 'WS3')")
        ' ApexProductsService takes its connection from this variable. The old value is kept so
        ' the Finally block can put it back even if an assertion fails.
        Dim defaultConnection As String = Environment.GetEnvironmentVariable("SERVICES_CONNECTION_STRING")
        Environment.SetEnvironmentVariable("SERVICES_CONNECTION_STRING", _db.ConnectionString)
        Try
            Dim products As New ApexProductsService()
            Assert.Equal("5.2", products.GetAssignedDocumentProVersion("KEY-1"))
            Assert.Equal("SRV", products.GetServerInfo(7).Single().ServerName)
            Assert.Equal({"WS1", "WS2"}, products.GetWorkstationDetails(7).Select(Function(detail) detail.WorkstationName))
        Finally
            Environment.SetEnvironmentVariable("SERVICES_CONNECTION_STRING", defaultConnection)
        End Try
    End Sub

End Class
