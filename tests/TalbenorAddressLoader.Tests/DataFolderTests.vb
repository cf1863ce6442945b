Imports Talbenor.AddressLoader

''' <summary>The data folder's first file decides the edition; the file names decide the chunking.</summary>
Public Class DataFolderTests
    <Theory>
    <InlineData("SX9292.csv", "AddressBaseColumns.csv", Nothing, "standard", "Data Model: AddressBase", "Geographic chunks (Tiles)")>
    <InlineData("AB_COU_1.csv", "AddressBaseColumnsV2.csv", Nothing, "standard_v2", "Data Model: AddressBase Version 2", "Non geographic chunks (COU)")>
    <InlineData("plus.csv", "AddressBasePlusColumns.csv", Nothing, "plus", "Data Model: AddressBase Plus", "Non geographic chunks")>
    <InlineData("plus2.zip", "AddressBasePlusColumnsV2.csv", Nothing, "plus_v2", "Data Model: AddressBase Plus Version 2", "Non geographic chunks")>
    <InlineData("premium.zip", Nothing, "1.0", "premium", "Data Model: AddressBase Premium", "Non geographic chunks")>
    <InlineData("premium2.csv", Nothing, "2.1", "premium_v2", "Data Model: AddressBase Premium Version 2", "Non geographic chunks")>
    <InlineData("other.csv", Nothing, Nothing, "None", "Data Model: NOT RECOGNISED", "Non geographic chunks")>
    Public Sub TheFirstRecordGivesTheEditionAndTheNameTheChunking(ByVal fileName As String, ByVal definition As String, ByVal premiumVersion As String,
                                                                ByVal edition As String, ByVal modelLabel As String, ByVal chunkLabel As String)
        Dim data As String = NewFolder()
        Dim lines As String()
        If definition IsNot Nothing Then
            lines = {Record(definition, Nothing, "uprn=100000000001")}
        ElseIf premiumVersion IsNot Nothing Then
            lines = PremiumLines(premiumVersion)
        Else
            lines = {String.Join(",", Enumerable.Repeat("x", 30))}
        End If
        If fileName.EndsWith(".zip") Then WriteZip(data, fileName, "data.csv", lines) Else WriteCsv(data, fileName, lines)
        WriteCsv(data, "second_header.csv", {"ignored"})

        Using form As FormAero = NewLoaderForm()
            SetField(form, "_workspaceFolder", NewFolder())
            Assert.True(CBool(Invoke(form, "populateCheckListBox", data)))
            Assert.Equal(CInt([Enum].Parse(GetType(Enums.addressBase), edition)), CInt(GetField(form, "_addressdata")))
            Assert.Equal(modelLabel, form.LabelAddessType.Text)
            Assert.Equal(chunkLabel, form.LabelChunkType.Text)
            Assert.Equal(edition <> "None", form.WizardPage2.AllowNext)
            Assert.Equal({fileName}, form.CheckedListBoxCsvFiles.Items.Cast(Of String)())
        End Using
    End Sub
End Class
