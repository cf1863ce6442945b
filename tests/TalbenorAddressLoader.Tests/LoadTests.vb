Imports Talbenor.AddressLoader

''' <summary>Loads into the test PostGIS database, run unattended behind the licence check.</summary>
Public Class LoadTests
    Private Const Std As String = "AddressBaseColumns.csv"

    <Fact>
    Public Sub StandardTileLoadsIntoOneTableWithGeometryViewAndIndexesAndReloadsItsTile()
        Dim data As String = NewFolder(), work As String = NewFolder()
        WriteCsv(data, "SX9292.csv", {
            Record(Std, Nothing, "uprn=400000000001", "building_number=12", "thoroughfare_name=HIGH STREET", "post_town=EXETER", "postcode=EX1 1AA",
                   "x_coordinate=292000.00", "y_coordinate=92000.00", "change_type=I", "start_date=2010-03-12", "class=RD04"),
            Record(Std, Nothing, "uprn=400000000002", "organisation_name=ACME LTD", "building_name=ROSE HOUSE", "thoroughfare_name=LOW ROAD",
                   "post_town=EXETER", "postcode=EX2 2BB", "x_coordinate=292100.50", "y_coordinate=92100.25", "change_type=I", "class=CR01"),
            Record(Std, Nothing, "uprn=400000000003", "postcode=EX1 1AB", "x_coordinate=ABC", "y_coordinate=92000.00", "change_type=I"),
            Record(Std, Nothing, "uprn=400000000001", "building_number=12", "thoroughfare_name=HIGH STREET", "post_town=EXETER", "postcode=EX1 1AZ",
                   "x_coordinate=292000.00", "y_coordinate=92000.00", "change_type=U", "class=RD04")})
        Dim run = LoadIntoPostgis(data, work, "-table:tile_std", "-gazetteerView:tile_gaz")
        Assert.Equal(0, run.Item1)
        Assert.Contains("Invalid coordinates: ABC, 92000.00", LastLog(work))
        Dim found = Rows("SELECT uprn, address, feature_code, tilename, ST_AsText(geometry), ST_SRID(geometry), start_date::text FROM tile_std ORDER BY uprn")
        Assert.Equal(2, found.Count)
        Assert.Equal({400000000001L, "12 HIGH STREET, EXETER, EX1 1AZ", 7006, "SX9292", "POINT(292000 92000)", 27700, "2010-03-12"}, found(0))
        Assert.Equal({400000000002L, "ACME LTD, ROSE HOUSE, LOW ROAD, EXETER, EX2 2BB", 7011, "SX9292", "POINT(292100.5 92100.25)", 27700, DBNull.Value}, found(1))
        Assert.Equal(2L, Scalar("SELECT count(*) FROM tile_gaz WHERE address_vector @@ to_tsquery('exeter')"))
        ' The update's new postcode is searchable too.
        Assert.Equal(1L, Scalar("SELECT count(*) FROM tile_std WHERE address_vector @@ to_tsquery('1az')"))
        Assert.Equal(5L, Scalar("SELECT count(*) FROM pg_indexes WHERE tablename = 'tile_std' AND indexname IN ('tile_std_geometry_sidx', 'tile_std_tilename_idx', 'tile_std_postcode_idx', 'tile_std_class_idx', 'tile_std_address_vector_gin')"))

        ' The same tile again: its earlier rows go before it is loaded.
        run = LoadIntoPostgis(data, work, "-table:tile_std")
        Assert.Equal(0, run.Item1)
        Assert.Contains("2 records deleted from tile_std for SX9292", LastLog(work))
        Assert.Equal(2L, Scalar("SELECT count(*) FROM tile_std"))
    End Sub

    <Fact>
    Public Sub StandardAddressPutsTheBuildingNameBeforeTheNumberAndStreet()
        Dim data As String = NewFolder()
        Dim line As String = Record(Std, Nothing, "uprn=400000000004", "building_name=ROSE COTTAGE", "building_number=12", "thoroughfare_name=HIGH STREET",
                                    "post_town=EXETER", "postcode=EX1 1AA")
        WriteCsv(data, "SX9292.csv", {line})
        Using form As FormAero = NewLoaderForm()
            SetField(form, "_workspaceFolder", NewFolder())
            Invoke(form, "populateCheckListBox", data)
            Assert.Equal("ROSE COTTAGE, 12 HIGH STREET, EXETER, EX1 1AA", Invoke(form, "makeUpAddress", Invoke(form, "ParseFields", line, ",")))
        End Using
    End Sub

    <Fact>
    Public Sub UnattendedLoadIntoATableOfAnotherLayoutEndsBeforeLoading()
        Using conn As New Npgsql.NpgsqlConnection(TestDatabase.ConnectionString)
            conn.Open()
            Using cmd As New Npgsql.NpgsqlCommand("CREATE TABLE other_layout (id integer, name text); INSERT INTO other_layout VALUES (1, 'kept')", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim data As String = NewFolder(), work As String = NewFolder()
        WriteCsv(data, "AB_COU_1.csv", {Record(Std, Nothing, "uprn=800000000001", "change_type=I", "x_coordinate=292000", "y_coordinate=92000", "postcode=EX1 1AA")})
        Dim run = LoadIntoPostgis(data, work, "-table:other_layout", "-truncate")
        Assert.Equal(2, run.Item1)
        Assert.Contains("Target table not suitable for this data", run.Item2)
        Assert.Equal({1, "kept"}, Rows("SELECT id, name FROM other_layout").Single())
    End Sub

    Private Shared Function PremiumRecords(ByVal definition As String, ByVal locality As String) As String()
        Return {
            Record(definition, "street", "record_identifier=11", "change_type=I", "usrn=14200100", "street_start_x=291900", "street_start_y=91900", "street_end_x=292200", "street_end_y=92200"),
            Record(definition, "street_descriptor", "record_identifier=15", "change_type=I", "usrn=14200100", "street_description=HIGH STREET", locality & "=ST THOMAS", "town_name=EXETER", "language=ENG"),
            Record(definition, "blpu", "record_identifier=21", "change_type=I", "uprn=500000000001", "x_coordinate=292000", "y_coordinate=92000", "postcode_locator=EX1 1AA"),
            Record(definition, "blpu", "record_identifier=21", "change_type=I", "uprn=500000000002", "x_coordinate=292100", "y_coordinate=92100", "postcode_locator=EX1 1AB"),
            Record(definition, "crossref", "record_identifier=23", "change_type=I", "uprn=500000000001", "xref_key=1110X000001", "cross_reference=E04003123", "source=7666MT"),
            Record(definition, "lpi", "record_identifier=24", "change_type=I", "uprn=500000000001", "lpi_key=1110L000001", "pao_start_number=12", "usrn=14200100"),
            Record(definition, "lpi", "record_identifier=24", "change_type=I", "uprn=500000000002", "lpi_key=1110L000002", "sao_start_number=1", "sao_start_suffix=A",
                   "sao_text=FLAT", "pao_start_number=14", "pao_end_number=16", "pao_text=ROSE HOUSE", "usrn=14200100"),
            Record(definition, "dpaddress", "record_identifier=28", "change_type=I", "uprn=500000000001", "udprn=10000001", "building_number=12",
                   "thoroughfare=HIGH STREET", "post_town=EXETER", "postcode=EX1 1AA"),
            Record(definition, "organisation", "record_identifier=31", "change_type=I", "uprn=500000000002", "org_key=1110O000001", "organisation_name=ACME LTD"),
            Record(definition, "classification", "record_identifier=32", "change_type=I", "uprn=500000000001", "class_key=1110C000001", "classification_code=RD04"),
            Record(definition, "classification", "record_identifier=32", "change_type=X", "uprn=500000000002", "class_key=1110C000002", "classification_code=CR01")}
    End Function

    <Fact>
    Public Sub PremiumLoadsIntoItsTablesWithGeometryAndThePafAndLpiViews()
        Dim data As String = NewFolder(), work As String = NewFolder()
        WriteCsv(data, "AB_COU_1.csv", PremiumLines("1.0", PremiumRecords("AddressBasePremiumColumns.csv", "locality_name")))
        Dim run = LoadIntoPostgis(data, work, "-prefix:prem_", "-gazetteerView:prem_paf_gaz", "-lpiGazetteerView:prem_lpi_gaz")
        Assert.Equal(0, run.Item1)
        Assert.Contains("Unrecognised CHANGE_TYPE_CODE: X", run.Item2)
        Assert.Equal("LINESTRING(291900 91900,292200 92200)", Scalar("SELECT ST_AsText(geometry) FROM prem_street"))
        Assert.Equal("POINT(292100 92100)", Scalar("SELECT ST_AsText(geometry) FROM prem_blpu WHERE uprn = 500000000002 AND ST_SRID(geometry) = 27700"))
        Assert.Equal("12 HIGH STREET, EXETER, EX1 1AA", Scalar("SELECT dpaddress FROM prem_dpaddress WHERE dpaddress_vector @@ to_tsquery('exeter')"))
        Assert.Equal({"RD04", 7006}, Rows("SELECT classification_code, feature_code FROM prem_classification").Single())
        Assert.Equal(2L, Scalar("SELECT count(*) FROM prem_lpi"))
        Assert.Equal(1L, Scalar("SELECT count(*) FROM prem_organisation"))
        Assert.Equal(1L, Scalar("SELECT count(*) FROM prem_crossref"))
        Assert.Equal({"12 HIGH STREET, EXETER, EX1 1AA", 500000000001L}, Rows("SELECT dpaddress, prem_blpu_uprn FROM prem_paf_gaz WHERE dpaddress IS NOT NULL").Single())
        Assert.Equal({"ACME LTD", "ROSE HOUSE", "HIGH STREET"}, Rows("SELECT prem_organisation_organisation_name, prem_lpi_pao_text, prem_street_descriptor_street_description FROM prem_lpi_gaz WHERE prem_blpu_uprn = 500000000002").Single())
    End Sub

    <Fact>
    Public Sub PremiumInterfaceTableJoinsTheRecordsWithAddressesAndCrossReferences()
        Dim data As String = NewFolder(), work As String = NewFolder()
        WriteCsv(data, "AB_COU_1.csv", PremiumLines("2.0", PremiumRecords("AddressBasePremiumColumnsV2.csv", "locality")))
        Dim run = LoadIntoPostgis(data, work, "-prefix:prem2_", "-interfaceTable")
        Assert.Equal(0, run.Item1)
        Assert.Contains("Interface table created", LastLog(work))
        Dim found = Rows("SELECT blpu_uprn, lpiaddress, dpaddress, x7666mt, feature_code, ST_AsText(geometry) FROM prem2_interface ORDER BY blpu_uprn")
        Assert.Equal(2, found.Count)
        Assert.Equal({500000000001L, "12 HIGH STREET, ST THOMAS, EXETER, EX1 1AA", "12 HIGH STREET, EXETER, EX1 1AA", "E04003123", 7006, "POINT(292000 92000)"}, found(0))
        Assert.Equal({500000000002L, "ACME LTD, 1A FLAT, ROSE HOUSE, 14-16 HIGH STREET, ST THOMAS, EXETER, EX1 1AB", DBNull.Value, DBNull.Value, DBNull.Value, "POINT(292100 92100)"}, found(1))
        Assert.Equal(2L, Scalar("SELECT count(*) FROM prem2_interface WHERE lpiaddress_vector @@ to_tsquery('exeter')"))

        ' Built now from the options dialog while no table definitions load: the failure is shown
        ' and the run no longer counts as in progress, so Cancel closes the wizard.
        Using form As FormAero = NewLoaderForm()
            _log.LogfileFolder = NewFolder()
            ' The dialog's confirmed Create raises the flag and closes; each message box is read and closed.
            Dim messages As New List(Of String)
            Dim answer As New Timer With {.Interval = 50}
            AddHandler answer.Tick, Sub()
                                        For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList()
                                            If TypeOf dialog Is FormInterfaceTableOptions Then FormAero.createIfaceTableNow = True Else messages.Add(CStr(GetField(dialog, "msgbox_text")))
                                            dialog.Close()
                                        Next
                                    End Sub
            answer.Start()
            Try
                Invoke(form, "ButtonCreatePremiumInterfaceTable_Click", Nothing, EventArgs.Empty)
            Finally
                answer.Dispose()
            End Try
            Assert.StartsWith("Error creating interface table", messages.Last())
            Assert.Equal(Enums.loadStatus.complete, CType(GetField(form, "_loadStatus"), Enums.loadStatus))
        End Using
    End Sub

    <Fact>
    Public Sub VersionOneAndTwoAdjustTheTableOrTheData()
        Dim data1 As String = NewFolder(), data2 As String = NewFolder(), work As String = NewFolder()
        WriteCsv(data1, "AB_COU_1.csv", {Record(Std, Nothing, "uprn=700000000001", "change_type=I", "x_coordinate=292000", "y_coordinate=92000",
                                               "start_date=2010-03-12", "process_date=2012-01-01", "postcode=EX1 1AA")})
        WriteCsv(data2, "AB_COU_2.csv", {Record("AddressBaseColumnsV2.csv", Nothing, "uprn=700000000002", "change_type=I", "x_coordinate=292100",
                                               "y_coordinate=92100", "latitude=50.72", "la_start_date=2011-05-06", "postcode=EX1 1AB")})
        Assert.Equal(0, LoadIntoPostgis(data1, work, "-table:versions_std").Item1)
        Dim columns As String = "SELECT string_agg(column_name, ',' ORDER BY column_name) FROM information_schema.columns WHERE table_name = 'versions_std' AND column_name IN ('start_date', 'la_start_date', 'process_date', 'latitude')"
        Assert.Equal("process_date,start_date", Scalar(columns))

        ' Version 2 data into the version 1 table: the table is altered.
        Assert.Equal(0, LoadIntoPostgis(data2, work, "-table:versions_std").Item1)
        Assert.Contains("Upgrade successful", LastLog(work))
        Assert.Equal("la_start_date,latitude", Scalar(columns))

        ' Version 1 data into the (now) version 2 table: the data is mapped.
        WriteCsv(data1, "AB_COU_1.csv", {Record(Std, Nothing, "uprn=700000000003", "change_type=I", "start_date=2009-01-02", "process_date=2012-01-01")})
        Assert.Equal(0, LoadIntoPostgis(data1, work, "-table:versions_std").Item1)
        Assert.Contains("Mapping successful", LastLog(work))
        Assert.Equal({"2010-03-12", "2011-05-06", "2009-01-02"}, Rows("SELECT la_start_date::text FROM versions_std ORDER BY uprn").Select(Function(r) r(0)))
        Assert.Equal(50.72, Scalar("SELECT latitude FROM versions_std WHERE uprn = 700000000002"))

        ' Definitions that cannot be read (none stand beside this test process's entry program) fail the mapping.
        Using form As FormAero = NewLoaderForm()
            _log.LogfileFolder = NewFolder()
            SetField(form, "_addressdata", Enums.addressBase.standard)
            SetField(form, "_targetTableFormat", Enums.addressBase.standard_v2)
            SetField(form, "_upgradeSqlToFormat", Enums.addressBase.standard_v2)
            _gvRunFromCommandLine = True
            Try
                Assert.False(CBool(Invoke(form, "upgradeSqlColumns")))
            Finally
                _gvRunFromCommandLine = False
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub UnattendedPlusLoadCommitsInBatchesCountsDuplicatesAndTruncates()
        Dim data As String = NewFolder(), work As String = NewFolder()
        Dim records As New List(Of String)
        For i = 1 To 4
            records.Add(Record("AddressBasePlusColumns.csv", Nothing, "uprn=60000000000" & i, "change_type=I", "class=RD", "x_coordinate=29200" & i,
                               "y_coordinate=92000", "pao_start_number=" & i, "street_description=HIGH STREET", "town_name=EXETER", "postcode=EX1 1AA"))
        Next
        records.Add(records(0))
        WriteCsv(data, "AB_COU_1.csv", records)

        ' In batches of 2: the duplicate in the last batch discards it and fails the run.
        Dim run = LoadIntoPostgis(data, work, "-table:batch_plus", "-transactionSize:2")
        Assert.Equal(1, run.Item1)
        Assert.Contains("*** transaction/batch discarded", LastLog(work))
        Assert.Equal(4L, Scalar("SELECT count(*) FROM batch_plus"))
        Assert.Equal("1 HIGH STREET, EXETER, EX1 1AA", Scalar("SELECT address FROM batch_plus WHERE uprn = 600000000001 AND feature_code = 7002"))

        ' Without transactions the rows already there are counted as duplicates.
        run = LoadIntoPostgis(data, work, "-table:batch_plus")
        Assert.Equal(0, run.Item1)
        Assert.Contains("Inserts:" & vbTab & "0" & vbTab & "(5 duplicates)", LastLog(work))

        ' -truncate empties the table first; -dropIndexes rebuilds its indexes.
        run = LoadIntoPostgis(data, work, "-table:batch_plus", "-truncate", "-dropIndexes")
        Assert.Equal(0, run.Item1)
        Assert.Contains("Inserts:" & vbTab & "4" & vbTab & "(1 duplicates)", LastLog(work))
        Assert.Equal(4L, Scalar("SELECT count(*) FROM batch_plus"))
        Assert.Equal(1L, Scalar("SELECT count(*) FROM pg_indexes WHERE indexname = 'batch_plus_postcode_idx'"))
    End Sub
End Class
