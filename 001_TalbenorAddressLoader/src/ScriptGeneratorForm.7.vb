' Turns one row of split address fields into a single display address, and runs the post-load
' database steps for each configured table. FormatAddress picks a field layout from the license
' tier. It reads each part through the column map's index methods, joins the non-empty parts with
' a shared separator resource and uses TruncateText to cap long text. RunDatabaseUpdates walks
' _tables in order: an optional per-kind statement for tables with a collection name, then
' ExecuteTableDdl, then one statement per flagged import option. After that come the PostgreSQL
' column indexes or the SQL Server spatial index and view chain. All SQL is assembled from
' resource strings and the name-formatting helpers, and progress goes to lbl_status, the logger
' and AppendLog or LogMessage.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql

Partial Public NotInheritable Class ScriptGeneratorForm
	Inherits System.Windows.Forms.Form

#Region "Member Variables"

	'The connection type.

	'The current address model to load the data into.

	'The "connection" object created from the type.

	'Oracle.NET connection.

#End Region

#Region "Address Formatting"

	''' <summary>
	''' Builds the address for one input row. fields is indexed by the positions the column map
	''' returns, so every mapped index used by the chosen tier must lie inside the array. Standard
	''' tiers return the joined parts as built. Plus tiers trim and cap the result at 255
	''' characters. Premium tiers trim only and need fields(0) to match a resource marker. Any other
	''' tier yields String.Empty.
	''' </summary>
	Private Function FormatAddress(fields As String()) As String
		Select Case _licenseTier
			Case TableTypes.TableType.standard, TableTypes.TableType.standard_v2
				' Standard layout: each non-empty part is followed by the separator, except the
				' postcode, which ends the string.
				Dim fullAddress As New StringBuilder

				If fields(_columnMap.DepartmentName()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.DepartmentName()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				If fields(_columnMap.OrganisationName()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.OrganisationName()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				If fields(_columnMap.SecondaryAddress()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.SecondaryAddress()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				If fields(_columnMap.SubBuildingName()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.SubBuildingName()))
					' A sub-building name that matches the resource pattern is joined to the next
					' part by a single space instead of the separator, so both sit in the same
					' segment.
					If Regex.IsMatch(fields(_columnMap.SubBuildingName()), ResourceStrings.GetString(1018767883)) Then
						fullAddress.Append(" "c)
					Else
						fullAddress.Append(ResourceStrings.GetString(1018772153))
					End If
				End If

				If fields(_columnMap.PrimaryAddress()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.PrimaryAddress()))
					' Same pattern test as for the sub-building name, applied to the primary
					' address, which here follows the sub-building name.
					If Regex.IsMatch(fields(_columnMap.PrimaryAddress()), ResourceStrings.GetString(1018767883)) Then
						fullAddress.Append(" "c)
					Else
						fullAddress.Append(ResourceStrings.GetString(1018772153))
					End If
				End If

				If fields(_columnMap.DependentThoroughfare()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.DependentThoroughfare()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				If fields(_columnMap.Thoroughfare()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.Thoroughfare()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				' The double dependent locality is dropped when it equals the dependent locality,
				' so a repeated value appears once.
				If fields(_columnMap.DoubleDependentLocality()) <> String.Empty And fields(_columnMap.DoubleDependentLocality()) <> fields(_columnMap.DependentLocality()) Then
					fullAddress.Append(fields(_columnMap.DoubleDependentLocality()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				If fields(_columnMap.DependentLocality()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.DependentLocality()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				If fields(_columnMap.PostTown()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.PostTown()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				If fields(_columnMap.Postcode()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.Postcode()))
				End If

				Return fullAddress.ToString
			Case TableTypes.TableType.plus, TableTypes.TableType.plus_v2
				' Plus layout: it adds an organisation fallback and rebuilds number ranges from
				' the start/end number and suffix fields when the ready-made address lines are
				' empty. It also suppresses parts that repeat the text fields and falls back to a
				' second postcode field.
				Dim fullAddress As New StringBuilder

				If fields(_columnMap.DepartmentName()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.DepartmentName()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				' The organisation name is preferred over the alternative one. Whichever is chosen
				' is skipped when it equals SaoText or PaoText, so the same text is not written
				' twice.
				If fields(_columnMap.AlternativeOrganisationName()) <> String.Empty Or fields(_columnMap.OrganisationName()) <> String.Empty Then
					Dim saon_and_locality As String = String.Empty
					If fields(_columnMap.OrganisationName()) <> String.Empty Then
						saon_and_locality = fields(_columnMap.OrganisationName())
					Else
						saon_and_locality = fields(_columnMap.AlternativeOrganisationName())
					End If

					If Not (saon_and_locality = fields(_columnMap.SaoText()) Or saon_and_locality = fields(_columnMap.PaoText())) Then
						fullAddress.Append(saon_and_locality)
						fullAddress.Append(ResourceStrings.GetString(1018772153))
					End If
				End If

				If fields(_columnMap.SecondaryAddress()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.SecondaryAddress()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				Else
					' bldngFlatFound becomes True when PrimaryAddress already starts with
					' SaoStartNumber, plus SaoStartSuffix when both are set. It then suppresses
					' the whole range and SaoText output, because that number is already in the
					' primary line. Example: SaoStartNumber 12, SaoStartSuffix A and
					' PrimaryAddress "12A Mill Court" append nothing from this block.
					Dim bldngFlatFound As Boolean = False

					If fields(_columnMap.SaoStartNumber()) <> String.Empty And fields(_columnMap.SaoStartSuffix()) <> String.Empty Then
						If Not fields(_columnMap.PrimaryAddress()).StartsWith(fields(_columnMap.SaoStartNumber()) & fields(_columnMap.SaoStartSuffix())) Then
							fullAddress.Append(fields(_columnMap.SaoStartNumber()) & fields(_columnMap.SaoStartSuffix()))
						Else
							bldngFlatFound = True
						End If
					Else
						If fields(_columnMap.SaoStartNumber()) <> String.Empty Then
							If Not fields(_columnMap.PrimaryAddress()).StartsWith(fields(_columnMap.SaoStartNumber())) And Not bldngFlatFound Then
								fullAddress.Append(fields(_columnMap.SaoStartNumber()))
							Else
								bldngFlatFound = True
							End If
						End If

						If fields(_columnMap.SaoStartSuffix()) <> String.Empty And Not bldngFlatFound Then
							fullAddress.Append(fields(_columnMap.SaoStartSuffix()))
						End If
					End If

					' Range trace: start 12, no suffixes, end 14 and SaoText Flat give "12-14
					' Flat" then the separator. With no end value, the start is followed by a
					' single space instead of a hyphen, giving "12 Flat".
					If Not bldngFlatFound Then
						If fields(_columnMap.SaoStartNumber()) <> String.Empty Or fields(_columnMap.SaoStartSuffix()) <> String.Empty Then
							If fields(_columnMap.SaoEndNumber()) <> String.Empty Or fields(_columnMap.SaoEndSuffix()) <> String.Empty Then
								fullAddress.Append("-"c)
							Else
								fullAddress.Append(" "c)
							End If
						End If

						If fields(_columnMap.SaoEndNumber()) <> String.Empty Then
							fullAddress.Append(fields(_columnMap.SaoEndNumber()))
						End If
						If fields(_columnMap.SaoEndSuffix()) <> String.Empty Then
							fullAddress.Append(fields(_columnMap.SaoEndSuffix()))
						End If

						If fields(_columnMap.SaoEndNumber()) <> String.Empty Or fields(_columnMap.SaoEndSuffix()) <> String.Empty Then
							fullAddress.Append(" "c)
						End If

						If fields(_columnMap.SaoText()) <> String.Empty Then
							' SaoText is capped at 50 characters through TruncateText.
							fullAddress.Append(TruncateText(fields(_columnMap.SaoText()), 50))
							fullAddress.Append(ResourceStrings.GetString(1018772153))
						End If
					End If
				End If

				' When PrimaryAddress is empty, the primary part is rebuilt from the Pao number
				' and suffix fields the same way as the Sao range, with PaoText capped at 50
				' characters. Unlike the Sao branch, nothing is compared against another line
				' first.
				If fields(_columnMap.PrimaryAddress()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.PrimaryAddress()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				Else
					If fields(_columnMap.PaoStartNumber()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.PaoStartNumber()))
					End If
					If fields(_columnMap.PaoStartSuffix()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.PaoStartSuffix()))
					End If

					If fields(_columnMap.PaoStartNumber()) <> String.Empty Or fields(_columnMap.PaoStartSuffix()) <> String.Empty Then
						If fields(_columnMap.PaoEndNumber()) <> String.Empty Or fields(_columnMap.PaoEndSuffix()) <> String.Empty Then
							fullAddress.Append("-"c)
						Else
							fullAddress.Append(" "c)
						End If
					End If

					If fields(_columnMap.PaoEndNumber()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.PaoEndNumber()))
					End If
					If fields(_columnMap.PaoEndSuffix()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.PaoEndSuffix()))
					End If

					If fields(_columnMap.PaoEndNumber()) <> String.Empty Or fields(_columnMap.PaoEndSuffix()) <> String.Empty Then
						fullAddress.Append(" "c)
					End If

					If fields(_columnMap.PaoText()) <> String.Empty Then
						fullAddress.Append(TruncateText(fields(_columnMap.PaoText()), 50))
						fullAddress.Append(ResourceStrings.GetString(1018772153))
					End If
				End If

				' DependentThoroughfare and Thoroughfare are skipped when they equal PaoText,
				' because that text can already have been written by the branch above.
				If fields(_columnMap.DependentThoroughfare()) <> String.Empty AndAlso fields(_columnMap.DependentThoroughfare()) <> fields(_columnMap.PaoText()) Then
					fullAddress.Append(fields(_columnMap.DependentThoroughfare()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				If fields(_columnMap.Thoroughfare()) <> String.Empty Then
					If fields(_columnMap.Thoroughfare()) <> fields(_columnMap.PaoText()) Then
						fullAddress.Append(fields(_columnMap.Thoroughfare()))
						fullAddress.Append(ResourceStrings.GetString(1018772153))
					End If
				ElseIf fields(_columnMap.StreetDescription()) <> String.Empty Then
					fullAddress.Append(TruncateText(fields(_columnMap.StreetDescription()), 80))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				If fields(_columnMap.DoubleDependentLocality()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.DoubleDependentLocality()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				If fields(_columnMap.DependentLocality()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.DependentLocality()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				' Locality is skipped when it repeats DependentLocality, which was written just
				' before.
				If fields(_columnMap.Locality()) <> String.Empty AndAlso fields(_columnMap.Locality()) <> fields(_columnMap.DependentLocality()) Then
					fullAddress.Append(fields(_columnMap.Locality()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				Dim postcode_text As String
				Dim town_text As String = String.Empty

				' TownName is added only when it differs from PostTown and the text built so far
				' does not end with the resource-formatted dependent locality. town_text remembers
				' the last town written, and PostTown overwrites it when present, so
				' AdministrativeArea is dropped when it repeats that town.
				If fields(_columnMap.TownName()) <> String.Empty AndAlso fields(_columnMap.TownName()) <> fields(_columnMap.PostTown()) AndAlso Not fullAddress.ToString().EndsWith(String.Format(ResourceStrings.GetString(1018767929), fields(_columnMap.DependentLocality()))) Then
					fullAddress.Append(fields(_columnMap.TownName()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
					town_text = fields(_columnMap.TownName())
				End If

				If fields(_columnMap.PostTown()) <> String.Empty Then
					fullAddress.Append(fields(_columnMap.PostTown()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
					town_text = fields(_columnMap.PostTown())
				End If

				If fields(_columnMap.AdministrativeArea()) <> String.Empty AndAlso fields(_columnMap.AdministrativeArea()) <> town_text Then
					fullAddress.Append(fields(_columnMap.AdministrativeArea()))
					fullAddress.Append(ResourceStrings.GetString(1018772153))
				End If

				' Postcode falls back to PostcodeLocator when empty. When both are empty, no
				' postcode is added and the string ends with whatever the last appended part left.
				postcode_text = fields(_columnMap.Postcode())
				If postcode_text = String.Empty Then
					postcode_text = fields(_columnMap.PostcodeLocator())
				End If
				If postcode_text <> String.Empty Then
					fullAddress.Append(postcode_text)
				End If

				' Trim runs before the 255 cap, so leading and trailing white space does not use
				' up the limit.
				Return TruncateText(Trim(fullAddress.ToString), 255)
			Case TableTypes.TableType.premium, TableTypes.TableType.premium_v2
				' Premium rows whose first field is not the resource marker produce String.Empty
				' instead of an address.
				If fields(0) = ResourceStrings.GetString(1018767915) Then
					Dim fullAddress As New StringBuilder

					If fields(_columnMap.DepartmentName()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.DepartmentName()))
						fullAddress.Append(ResourceStrings.GetString(1018772153))
					End If

					If fields(_columnMap.OrganisationName()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.OrganisationName()))
						fullAddress.Append(ResourceStrings.GetString(1018772153))
					End If

					If fields(_columnMap.SecondaryAddress()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.SecondaryAddress()))
						' The premium layout uses a different resource pattern for the
						' space-instead-of-separator test. It puts the secondary address, primary
						' address and sub-building name in that order, unlike the standard layout.
						If Regex.IsMatch(fields(_columnMap.SecondaryAddress()), ResourceStrings.GetString(1018768080)) Then
							fullAddress.Append(" "c)
						Else
							fullAddress.Append(ResourceStrings.GetString(1018772153))
						End If
					End If

					If fields(_columnMap.PrimaryAddress()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.PrimaryAddress()))
						If Regex.IsMatch(fields(_columnMap.PrimaryAddress()), ResourceStrings.GetString(1018768080)) Then
							fullAddress.Append(" "c)
						Else
							fullAddress.Append(ResourceStrings.GetString(1018772153))
						End If
					End If

					If fields(_columnMap.SubBuildingName()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.SubBuildingName()))
						If Regex.IsMatch(fields(_columnMap.SubBuildingName()), ResourceStrings.GetString(1018768080)) Then
							fullAddress.Append(" "c)
						Else
							fullAddress.Append(ResourceStrings.GetString(1018772153))
						End If
					End If

					If fields(_columnMap.DependentThoroughfare()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.DependentThoroughfare()))
						fullAddress.Append(ResourceStrings.GetString(1018772153))
					End If

					If fields(_columnMap.Thoroughfare()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.Thoroughfare()))
						fullAddress.Append(ResourceStrings.GetString(1018772153))
					End If

					If fields(_columnMap.DoubleDependentLocality()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.DoubleDependentLocality()))
						fullAddress.Append(ResourceStrings.GetString(1018772153))
					End If

					If fields(_columnMap.DependentLocality()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.DependentLocality()))
						fullAddress.Append(ResourceStrings.GetString(1018772153))
					End If

					If fields(_columnMap.PostTown()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.PostTown()))
						fullAddress.Append(ResourceStrings.GetString(1018772153))
					End If

					If fields(_columnMap.Postcode()) <> String.Empty Then
						fullAddress.Append(fields(_columnMap.Postcode()))
					End If

					Return Trim(fullAddress.ToString)
				Else
					Return String.Empty
				End If
			Case Else
				Return String.Empty
		End Select

	End Function

	''' <summary>
	''' Returns aval_text unchanged when max_len is 3 or less or when the text fits. Otherwise it
	''' keeps the first max_len - 3 characters and appends the resource suffix. Example: a
	''' 60-character text with max_len 50 becomes its first 47 characters plus that suffix. With
	''' max_len above 3, aval_text must not be Nothing, because its Length is read.
	''' </summary>
	Private Function TruncateText(aval_text As String, max_len As Integer) As String
		If max_len > 3 Then
			If aval_text.Length > max_len Then
				Return aval_text.Substring(0, max_len - 3) & ResourceStrings.GetString(1018768115)
			Else
				Return aval_text
			End If
		Else
			Return aval_text
		End If
	End Function

#End Region

	''' <summary>
	''' Runs the per-table database steps in _tables order, then the kind-specific index work. A
	''' failing statement inside a Try is logged and shown in a message box, and processing moves on
	''' to the next step. Application.DoEvents after each status update lets the form repaint while
	''' long statements run.
	''' </summary>
	Private Sub RunDatabaseUpdates()
		For Each t As TableDefinition In _tables
			' Only tables with a collection name get this first statement. Access and spatial
			' databases run nothing here, and an unlisted kind shows the resource error message.
			If t.GetCollectionName() <> String.Empty Then
				Select Case _databaseKind
					Case TableTypes.DatabaseKind.access, TableTypes.DatabaseKind.spatial

					'Postgres
					Case TableTypes.DatabaseKind.postgresql
						' The PostgreSQL statement joins resource text with the owned name and the
						' qualified name of the same table.
						Dim sql As String = ResourceStrings.GetString(1018768121) & FormatOwnedName(t.GetName()) & ResourceStrings.GetString(1018768109) & FormatQualifiedName(t.GetName()) & ResourceStrings.GetString(1018768010)

						lbl_status.Text = ResourceStrings.GetString(1018768038) & t.GetName() & ResourceStrings.GetString(1018768115)
						Dialogs.Logger.WriteLine(ResourceStrings.GetString(1018768038) & t.GetName())
						Application.DoEvents()

						Try
							If _postgresConnection.State <> ConnectionState.Open Then
								_postgresConnection.Open()
							End If

							' CommandTimeout 0 removes the ADO.NET command time limit, so a long
							' statement on a large table is not cut off.
							Dim comm As New NpgsqlCommand() With {.Connection = _postgresConnection, .CommandTimeout = 0, .CommandText = sql}
							comm.ExecuteNonQuery()

							AppendLog(ResourceStrings.GetString(1018768196) & FormatQualifiedName(t.GetName()))

							' The connection is closed after each statement and reopened by the
							' state check on its next use.
							comm.Dispose()
							_postgresConnection.Close()
						Catch ex As Exception
							Dialogs.Logger.WriteLine(ex.Message)
							Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
						End Try

					'SQL Server
					Case TableTypes.DatabaseKind.sqlserver
						' The SQL Server statement uses the owned name plus a case-adjusted
						' resource suffix as its first name, followed by the qualified table name.
						Dim fullSqlName As String = FormatOwnedName(t.GetName()) & ApplyNameCase(ResourceStrings.GetString(1018768229))

						Dim ddl_sql As New StringBuilder(ResourceStrings.GetString(1018768158))
						ddl_sql.Append(fullSqlName)
						ddl_sql.Append(ResourceStrings.GetString(1018768187))
						ddl_sql.Append(FormatQualifiedName(t.GetName()))
						ddl_sql.Append(ResourceStrings.GetString(1018768167))

						lbl_status.Text = ResourceStrings.GetString(1018768038) & t.GetName() & ResourceStrings.GetString(1018768115)
						Dialogs.Logger.WriteLine(ResourceStrings.GetString(1018768038) & t.GetName())
						Application.DoEvents()

						Try
							If _sqlConnection.State <> ConnectionState.Open Then
								_sqlConnection.Open()
							End If

							Dim comm As New SqlCommand() With {.Connection = _sqlConnection, .CommandTimeout = 0, .CommandText = ddl_sql.ToString}
							comm.ExecuteNonQuery()

							AppendLog(ResourceStrings.GetString(1018768196) & ApplyNameCase(t.GetName()))

							comm.Dispose()
							_sqlConnection.Close()
						Catch ex As Exception
							Dialogs.Logger.WriteLine(ex.Message)
							Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
						End Try

					'Oracle
					Case TableTypes.DatabaseKind.oracle
						' The Oracle statement builds both of its names with ApplyNameCase rather
						' than the owned and qualified name helpers.
						Dim sql As String = ResourceStrings.GetString(1018768121) & ApplyNameCase(t.GetName() & ResourceStrings.GetString(1018768281)) & ResourceStrings.GetString(1018768306) & ApplyNameCase(t.GetName()) & ResourceStrings.GetString(1018768313)

						lbl_status.Text = ResourceStrings.GetString(1018768038) & t.GetName() & ResourceStrings.GetString(1018768115)
						Dialogs.Logger.WriteLine(ResourceStrings.GetString(1018768038) & t.GetName())
						Application.DoEvents()

						Try
							If _oracleConnection.State <> ConnectionState.Open Then
								_oracleConnection.Open()
							End If

							Dim comm As New Oracle.ManagedDataAccess.Client.OracleCommand() With {.Connection = _oracleConnection, .CommandTimeout = 0, .CommandText = sql}
							comm.ExecuteNonQuery()

							AppendLog(ResourceStrings.GetString(1018768196) & ApplyNameCase(t.GetName()))

							comm.Dispose()
							_oracleConnection.Close()
						Catch ex As Exception
							Dialogs.Logger.WriteLine(ex.Message)
							Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
						End Try

					Case Else
						Dialogs.ShowMessage(ResourceStrings.GetString(1018778703), MsgBoxStyle.Critical, _appTitle)
				End Select
			End If

			' ExecuteTableDdl runs for every table, whether or not it has a collection name, and
			' only after that table's collection statement.
			ExecuteTableDdl(t.GetName())

			' One statement is built and run per flagged import option; unflagged options are
			' skipped.
			For Each importOption As ImportOptions In t.Options
				If importOption.GetIsFlagged() Then
					lbl_status.Text = ResourceStrings.GetString(1018778629) & importOption.GetPath().ToLower() & ResourceStrings.GetString(1018768115)
					Dialogs.Logger.WriteLine(ResourceStrings.GetString(1018778629) & t.GetName() & ResourceStrings.GetString(1018778658) & importOption.GetPath().ToLower())
					Application.DoEvents()

					Dim sql As StringBuilder = New StringBuilder(ResourceStrings.GetString(1018768121))
					' The identifier joins the owned table name, a resource joiner, the option
					' path and a resource ending. It passes through FormatIdentifier before the
					' per-kind target expression is appended.
					Dim sqlLayerInsert As String = FormatOwnedName(t.GetName()) & ResourceStrings.GetString(1018772141) & importOption.GetPath() & ResourceStrings.GetString(1018778666)
					sql.Append(FormatIdentifier(sqlLayerInsert))
					sql.Append(ResourceStrings.GetString(1018768306))
					' Oracle and Access use the case-adjusted table name and path. PostgreSQL uses
					' the qualified name, a resource fragment and the lower-cased path. SQL Server
					' and spatial use a resource format filled with the qualified name, followed
					' by the case-adjusted path.
					Select Case _databaseKind
						Case TableTypes.DatabaseKind.oracle, TableTypes.DatabaseKind.access
							sql.Append(ApplyNameCase(t.GetName()))
							sql.Append("("c)
							sql.Append(ApplyNameCase(importOption.GetPath()))
							sql.Append(")"c)
						Case TableTypes.DatabaseKind.postgresql
							sql.Append(FormatQualifiedName(t.GetName()))
							sql.Append(ResourceStrings.GetString(1018778833))
							sql.Append("("c)
							sql.Append(importOption.GetPath().ToLower())
							sql.Append(")"c)
						Case TableTypes.DatabaseKind.sqlserver, TableTypes.DatabaseKind.spatial
							sql.AppendFormat(ResourceStrings.GetString(1018778820), FormatQualifiedName(t.GetName()))
							sql.Append(ApplyNameCase(importOption.GetPath()))
							sql.Append(")"c)
						Case Else
							Dialogs.ShowMessage(ResourceStrings.GetString(1018778703), MsgBoxStyle.Critical, _appTitle)
					End Select
					' Execution goes through the connection that matches the kind; spatial
					' databases share the SQL Server connection.
					Select Case _databaseKind
						Case TableTypes.DatabaseKind.access
							'Add Access record
							Try
								Dim comm As OleDbCommand = New OleDbCommand()
								If _oleDbConnection.State <> ConnectionState.Open Then
									_oleDbConnection.Open()
								End If
								comm.Connection = _oleDbConnection

								comm.CommandText = sql.ToString
								comm.ExecuteNonQuery()

								AppendLog(ResourceStrings.GetString(1018778864) & ApplyNameCase(t.GetName()) & ResourceStrings.GetString(1018778856) & ApplyNameCase(importOption.GetPath()) & ResourceStrings.GetString(1018778768))

								comm.Dispose()
								_oleDbConnection.Close()
							Catch ex As Exception
								Dialogs.Logger.WriteLine(ex.Message)
								Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
							End Try
						Case TableTypes.DatabaseKind.postgresql
							'Add postgres record
							If _postgresConnection.State <> ConnectionState.Open Then
								_postgresConnection.Open()
							End If
							Dim comm As NpgsqlCommand = New NpgsqlCommand()
							comm.Connection = _postgresConnection
							comm.CommandTimeout = 0
							Try
								comm.CommandText = sql.ToString
								comm.ExecuteNonQuery()

								AppendLog(ResourceStrings.GetString(1018778864) & ApplyNameCase(t.GetName()) & ResourceStrings.GetString(1018778856) & ApplyNameCase(importOption.GetPath()) & ResourceStrings.GetString(1018778768))

								comm.Dispose()
								_postgresConnection.Close()
							Catch ex As Exception
								Dialogs.Logger.WriteLine(ex.Message)
								Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
							End Try

						Case TableTypes.DatabaseKind.sqlserver, TableTypes.DatabaseKind.spatial
							'Add sqlserver record
							If _sqlConnection.State <> ConnectionState.Open Then
								_sqlConnection.Open()
							End If
							Dim comm As SqlCommand = New SqlCommand
							comm.Connection = _sqlConnection
							comm.CommandTimeout = 0

							Try
								comm.CommandText = sql.ToString
								comm.ExecuteNonQuery()

								AppendLog(ResourceStrings.GetString(1018778864) & ApplyNameCase(t.GetName()) & ResourceStrings.GetString(1018778856) & ApplyNameCase(importOption.GetPath()) & ResourceStrings.GetString(1018778768))

								comm.Dispose()
								_sqlConnection.Close()
							Catch ex As Exception
								Dialogs.Logger.WriteLine(ex.Message)
								Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
							End Try

						Case TableTypes.DatabaseKind.oracle
							'Add oracle record
							If _oracleConnection.State <> ConnectionState.Open Then
								_oracleConnection.Open()
							End If
							Dim comm As Oracle.ManagedDataAccess.Client.OracleCommand = New Oracle.ManagedDataAccess.Client.OracleCommand()
							comm.Connection = _oracleConnection
							comm.CommandTimeout = 0
							Try
								comm.CommandText = sql.ToString
								comm.ExecuteNonQuery()

								AppendLog(ResourceStrings.GetString(1018778864) & ApplyNameCase(t.GetName()) & ResourceStrings.GetString(1018778856) & ApplyNameCase(importOption.GetPath()) & ResourceStrings.GetString(1018778768))

								comm.Dispose()
								_oracleConnection.Close()
							Catch ex As Exception
								' For Oracle, an error whose message starts with the resource
								' prefix is only written to the log with the table and path names,
								' without a message box. Other errors are logged and shown.
								If ex.Message.StartsWith(ResourceStrings.GetString(1018778776)) Then
									Dialogs.Logger.WriteLine(ApplyNameCase(t.GetName()) & ResourceStrings.GetString(1018778856) & ApplyNameCase(importOption.GetPath()) & ResourceStrings.GetString(1018778761))
								Else
									Dialogs.Logger.WriteLine(ex.Message)
									Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
								End If
							End Try
						Case Else
							Dialogs.ShowMessage(ResourceStrings.GetString(1018778703), MsgBoxStyle.Critical, _appTitle)
					End Select
				End If
			Next
		Next

		'Create the collection index on each collection layer
		If _databaseKind = TableTypes.DatabaseKind.postgresql Then
			' PostgreSQL only: one index per column returned by LoadPgColumns, named from the
			' owned table name, the column and resource affixes. The index name, qualified table
			' and column are passed as format arguments 0, 1 and 2.
			For Each t As TableDefinition In _tables
				Dim pgColumns As List(Of String) = LoadPgColumns(t.GetName())
				For Each columnName As String In pgColumns
					Dim indexName As String = FormatOwnedName(t.GetName()) & ResourceStrings.GetString(1018772141) & columnName & ResourceStrings.GetString(1018778798)
					Dim createIndexStr As String = String.Format(ResourceStrings.GetString(1018778965), indexName, FormatQualifiedName(t.GetName()), columnName)

					' A failed index statement is not reported here; success is written both to
					' AppendLog and to the logger.
					If TryExecuteSql(createIndexStr, False, 0) Then
						AppendLog(String.Format(ResourceStrings.GetString(1018778982), t.GetName(), columnName))
						Dialogs.Logger.WriteLine(String.Format(ResourceStrings.GetString(1018778886), indexName))
					End If
				Next
			Next
		End If

		'Create the spatial indexes on each collection layer
		If _databaseKind = TableTypes.DatabaseKind.sqlserver Or _databaseKind = TableTypes.DatabaseKind.spatial Then
			' The spatial index and view work runs only when ChB_SpatialInd is checked.
			If ChB_SpatialInd.Checked Then
				Dim spatialInd As String = ResourceStrings.GetString(1018778942)
				If TryExecuteSql(spatialInd, False, 0) Then
					LogMessage(ResourceStrings.GetString(1018779128), False)
				ElseIf Not _lastError.Contains(ResourceStrings.GetString(1018779032)) Then
					Dialogs.Logger.WriteError(_lastError)
				End If

				' The view name is built from _databaseName2 and the first table's name and
				' upper-cased, so _tables must hold at least one table.
				Dim viewName As String = String.Format(ResourceStrings.GetString(1018779021), _databaseName2, _tables(0).GetName()).ToUpper()

				Dim createViewStr As String = String.Format(ResourceStrings.GetString(1018779043), viewName, ResourceStrings.GetString(1018779233), _databaseName2.ToUpper(), _tables(0).GetName().ToUpper())

				' View creation, view index and column rename each run only after the previous
				' step succeeded. The first failure is logged from _lastError and ends the chain.
				If TryExecuteSql(createViewStr, False, 0) Then
					LogMessage(ResourceStrings.GetString(1018779155), False)
					Dim viewIndexStr As String = String.Format(ResourceStrings.GetString(1018779192), viewName)

					If TryExecuteSql(viewIndexStr, False, 0) Then
						LogMessage(ResourceStrings.GetString(1018779383), False)
						Dim renameColumnStr As String = String.Format(ResourceStrings.GetString(1018779288), viewName)

						If TryExecuteSql(renameColumnStr, False, 0) Then
							LogMessage(ResourceStrings.GetString(1018779472), False)
						Else
							Dialogs.Logger.WriteError(_lastError)
						End If
					Else
						Dialogs.Logger.WriteError(_lastError)
					End If
				Else
					Dialogs.Logger.WriteError(_lastError)
				End If
			End If
		End If

		' The status label is hidden once all steps have finished.
		lbl_status.Visible = False
	End Sub
End Class
