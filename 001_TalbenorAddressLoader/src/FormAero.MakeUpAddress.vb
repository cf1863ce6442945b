' Builds a one-line, comma-separated postal address from the fields of one split input record,
' using a different assembly rule for each address data format held in _addressdata. Each branch
' reads fields through the column indices in _addressBaseColumnNo and appends the non-empty parts
' in order, from department or organisation down to postcode, joining them with ", " or a single
' space. The plus branch also builds secondary and primary numbering from start/end number and
' suffix columns when no name is given, and drops parts that would repeat another part.
' truncateWithDots caps long free-text parts and the whole plus result. makeUpAddress relies on
' _addressdata and _addressBaseColumnNo matching the layout of the fields array it is given.
Imports Talbenor.SIS.GeographicLocator.URI
Imports AeroWizard
Imports Talbenor.SIS.GeographicLocator.Modelling
Imports Torrito.Tools
Imports Ionic.Zip
Imports System.Text.RegularExpressions
Imports System.Text

Partial Public Class FormAero
    Inherits Form

    ''' <summary>
    ''' Returns the display address for one record, or "" when the format is not handled or a
    ''' premium row is not a delivery point record. Comparisons such as &lt;&gt; "" use VB string
    ''' semantics, so a Nothing field counts as empty and is skipped like a blank one.
    ''' </summary>
    Private Function makeUpAddress(ByVal fields() As String) As String

        Select Case _addressdata

            ' Standard formats simply concatenate the delivery point parts. This branch does not
            ' trim, so a record with no postcode comes back ending in ", ".
            Case Enums.addressBase.standard, Enums.addressBase.standard_v2
                Dim address As New Text.StringBuilder
                If fields(_addressBaseColumnNo.department_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.department_name))
                    address.Append(", ")
                End If

                If fields(_addressBaseColumnNo.organisation_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.organisation_name))
                    address.Append(", ")
                End If

                If fields(_addressBaseColumnNo.sub_building_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.sub_building_name))
                    address.Append(", ")
                End If

                If fields(_addressBaseColumnNo.building_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.building_name))
                    ' A plain house number, optionally with one capital letter, is joined to the
                    ' street by a space and not a comma. For example, "12A" followed by "High
                    ' Street" gives "12A High Street", but "Rose Cottage" gives "Rose Cottage,
                    ' High Street". The match is case-sensitive, so "12a" is followed by a comma.
                    If Regex.IsMatch(fields(_addressBaseColumnNo.building_name), "^\d+[A-Z]?$") Then
                        address.Append(" ")
                    Else
                        address.Append(", ")
                    End If
                End If

                If fields(_addressBaseColumnNo.building_number) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.building_number))
                    If Regex.IsMatch(fields(_addressBaseColumnNo.building_number), "^\d+[A-Z]?$") Then
                        address.Append(" ")
                    Else
                        address.Append(", ")
                    End If
                End If

                If fields(_addressBaseColumnNo.dependent_thoroughfare_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.dependent_thoroughfare_name))
                    address.Append(", ")
                End If

                If fields(_addressBaseColumnNo.thoroughfare_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.thoroughfare_name))
                    address.Append(", ")
                End If

                ' The double dependent locality is skipped when it is identical to the dependent
                ' locality, so that the same place name is not written twice in a row.
                If fields(_addressBaseColumnNo.double_dependent_locality) <> "" And fields(_addressBaseColumnNo.double_dependent_locality) <> fields(_addressBaseColumnNo.dependent_locality) Then
                    address.Append(fields(_addressBaseColumnNo.double_dependent_locality))
                    address.Append(", ")
                End If

                If fields(_addressBaseColumnNo.dependent_locality) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.dependent_locality))
                    address.Append(", ")
                End If

                If fields(_addressBaseColumnNo.postal_town) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.postal_town))
                    address.Append(", ")
                End If

                If fields(_addressBaseColumnNo.postcode) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.postcode))
                End If

                Return address.ToString()


            Case Enums.addressBase.plus, Enums.addressBase.plus_v2
                Dim address As New Text.StringBuilder

                If fields(_addressBaseColumnNo.department_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.department_name))
                    address.Append(", ")
                End If

                ' organisation_name is preferred and organisation is the fallback. The chosen name
                ' is left out when it equals sao_text or pao_text, because either text may be
                ' written later as part of the numbering.
                If fields(_addressBaseColumnNo.organisation) <> "" Or fields(_addressBaseColumnNo.organisation_name) <> "" Then
                    Dim org As String = ""
                    If fields(_addressBaseColumnNo.organisation_name) <> "" Then
                        org = fields(_addressBaseColumnNo.organisation_name)
                    Else
                        org = fields(_addressBaseColumnNo.organisation)
                    End If

                    If Not (org = fields(_addressBaseColumnNo.sao_text) Or org = fields(_addressBaseColumnNo.pao_text)) Then
                        address.Append(org)
                        address.Append(", ")
                    End If
                End If

                'sometimes sao number and suffix are duplicated in the building name - must cope with this! (Although, as it happens, this 
                'should have already been cleaned up during the address search index update.)
                If fields(_addressBaseColumnNo.sub_building_name) <> "" Then
                    ' A sub-building name takes the place of all secondary numbering. In that case
                    ' none of the sao number, suffix or text fields are used.
                    address.Append(fields(_addressBaseColumnNo.sub_building_name))
                    address.Append(", ")
                Else
                    ' Set when building_name already begins with the secondary start number (plus
                    ' suffix), so the number is not printed twice. For example, sao_start_number
                    ' "2", sao_start_suffix "A" and building_name "2A Mill House" append nothing
                    ' here, and the whole block below, including sao_text, is skipped.
                    Dim sao_start_number_suffix_found_in_name As Boolean = False
                    If fields(_addressBaseColumnNo.sao_start_number) <> "" And fields(_addressBaseColumnNo.sao_start_suffix) <> "" Then
                        If Not fields(_addressBaseColumnNo.building_name).StartsWith(fields(_addressBaseColumnNo.sao_start_number) & fields(_addressBaseColumnNo.sao_start_suffix)) Then
                            address.Append(fields(_addressBaseColumnNo.sao_start_number) & fields(_addressBaseColumnNo.sao_start_suffix))
                        Else
                            sao_start_number_suffix_found_in_name = True
                        End If
                    Else
                        ' Handles the case where only one of number and suffix is present. The
                        ' flag is always False on entry here, so only the StartsWith test decides
                        ' whether the number is written.
                        If fields(_addressBaseColumnNo.sao_start_number) <> "" Then
                            If Not fields(_addressBaseColumnNo.building_name).StartsWith(fields(_addressBaseColumnNo.sao_start_number)) And Not sao_start_number_suffix_found_in_name Then
                                address.Append(fields(_addressBaseColumnNo.sao_start_number))
                            Else
                                sao_start_number_suffix_found_in_name = True
                            End If
                        End If
                        If fields(_addressBaseColumnNo.sao_start_suffix) <> "" And Not sao_start_number_suffix_found_in_name Then
                            address.Append(fields(_addressBaseColumnNo.sao_start_suffix))
                        End If
                    End If
                    If Not sao_start_number_suffix_found_in_name Then
                        'finish searching for the sao numbers and suffix in sub building/building names
                        If fields(_addressBaseColumnNo.sao_start_number) <> "" Or fields(_addressBaseColumnNo.sao_start_suffix) <> "" Then
                            If fields(_addressBaseColumnNo.sao_end_number) <> "" Or fields(_addressBaseColumnNo.sao_end_suffix) <> "" Then
                                address.Append("-")
                            Else
                                address.Append(" ")
                            End If
                        End If
                        If fields(_addressBaseColumnNo.sao_end_number) <> "" Then
                            address.Append(fields(_addressBaseColumnNo.sao_end_number))
                        End If

                        If fields(_addressBaseColumnNo.sao_end_suffix) <> "" Then
                            address.Append(fields(_addressBaseColumnNo.sao_end_suffix))
                        End If
                        If fields(_addressBaseColumnNo.sao_end_number) <> "" Or fields(_addressBaseColumnNo.sao_end_suffix) <> "" Then
                            address.Append(" ")
                        End If

                        ' Secondary text follows the numbers and is capped at 50 characters. So
                        ' sao start "4" with sao_text "Flat" writes "4 Flat, ".
                        If fields(_addressBaseColumnNo.sao_text) <> "" Then
                            address.Append(truncateWithDots(fields(_addressBaseColumnNo.sao_text), 50))
                            address.Append(", ")
                        End If
                    End If
                End If

                ' Primary addressing follows the same pattern as secondary. building_name wins;
                ' otherwise the pao numbers and text are used. For example, pao start "10" and end
                ' "12" with no text give "10-12 ", which then runs into "High Street, ".
                If fields(_addressBaseColumnNo.building_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.building_name))
                    address.Append(", ")
                Else
                    If fields(_addressBaseColumnNo.pao_start_number) <> "" Then
                        address.Append(fields(_addressBaseColumnNo.pao_start_number))
                    End If
                    If fields(_addressBaseColumnNo.pao_start_suffix) <> "" Then
                        address.Append(fields(_addressBaseColumnNo.pao_start_suffix))
                    End If

                    If fields(_addressBaseColumnNo.pao_start_number) <> "" Or fields(_addressBaseColumnNo.pao_start_suffix) <> "" Then
                        If fields(_addressBaseColumnNo.pao_end_number) <> "" Or fields(_addressBaseColumnNo.pao_end_suffix) <> "" Then
                            address.Append("-")
                        Else
                            address.Append(" ")
                        End If
                    End If

                    If fields(_addressBaseColumnNo.pao_end_number) <> "" Then
                        address.Append(fields(_addressBaseColumnNo.pao_end_number))
                    End If

                    If fields(_addressBaseColumnNo.pao_end_suffix) <> "" Then
                        address.Append(fields(_addressBaseColumnNo.pao_end_suffix))
                    End If
                    If fields(_addressBaseColumnNo.pao_end_number) <> "" Or fields(_addressBaseColumnNo.pao_end_suffix) <> "" Then
                        address.Append(" ")
                    End If

                    If fields(_addressBaseColumnNo.pao_text) <> "" Then
                        address.Append(truncateWithDots(fields(_addressBaseColumnNo.pao_text), 50))
                        address.Append(", ")
                    End If
                End If


                ' Street names equal to pao_text are dropped because pao_text may already have
                ' written them in the primary block.
                If fields(_addressBaseColumnNo.dependent_thoroughfare_name) <> "" AndAlso
                    fields(_addressBaseColumnNo.dependent_thoroughfare_name) <> fields(_addressBaseColumnNo.pao_text) Then
                    address.Append(fields(_addressBaseColumnNo.dependent_thoroughfare_name))
                    address.Append(", ")
                End If

                ' street_description is used only when thoroughfare_name is empty, and it is
                ' capped at 80 characters. When thoroughfare_name equals pao_text, neither the
                ' thoroughfare nor the description is written.
                If fields(_addressBaseColumnNo.thoroughfare_name) <> "" Then
                    If fields(_addressBaseColumnNo.thoroughfare_name) <> fields(_addressBaseColumnNo.pao_text) Then
                        address.Append(fields(_addressBaseColumnNo.thoroughfare_name))
                        address.Append(", ")
                    End If
                ElseIf fields(_addressBaseColumnNo.street_description) <> "" Then
                    address.Append(truncateWithDots(fields(_addressBaseColumnNo.street_description), 80))
                    address.Append(", ")
                End If


                If fields(_addressBaseColumnNo.double_dependent_locality) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.double_dependent_locality))
                    address.Append(", ")
                End If

                If fields(_addressBaseColumnNo.dependent_locality) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.dependent_locality))
                    address.Append(", ")
                End If

                ' Skipped when it repeats the dependent locality written just before.
                If fields(_addressBaseColumnNo.locality_name) <> "" AndAlso
                    fields(_addressBaseColumnNo.locality_name) <> fields(_addressBaseColumnNo.dependent_locality) Then
                    address.Append(fields(_addressBaseColumnNo.locality_name))
                    address.Append(", ")
                End If

                ' Remembers the last town written so that administrative_area can be left out when
                ' it repeats that town. postal_town, when present, overwrites it.
                Dim townUsed As String = ""
                ' town_name is left out when it equals postal_town, which is written next anyway.
                ' It is also left out when the text so far ends with ", <dependent locality>, ",
                ' that is, when the dependent locality was the last part written after an earlier
                ' part.
                If fields(_addressBaseColumnNo.town_name) <> "" AndAlso
                  fields(_addressBaseColumnNo.town_name) <> fields(_addressBaseColumnNo.postal_town) AndAlso
                  Not address.ToString.EndsWith(String.Format(", {0}, ", fields(_addressBaseColumnNo.dependent_locality))) Then
                    address.Append(fields(_addressBaseColumnNo.town_name))
                    address.Append(", ")
                    townUsed = fields(_addressBaseColumnNo.town_name)
                End If


                If fields(_addressBaseColumnNo.postal_town) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.postal_town))
                    address.Append(", ")
                    townUsed = fields(_addressBaseColumnNo.postal_town)
                End If

                If fields(_addressBaseColumnNo.administrative_area) <> "" AndAlso
                  fields(_addressBaseColumnNo.administrative_area) <> townUsed Then
                    address.Append(fields(_addressBaseColumnNo.administrative_area))
                    address.Append(", ")
                End If

                ' Falls back to postcode_locator when there is no postal postcode.
                Dim pc As String = fields(_addressBaseColumnNo.postcode)
                If pc = "" Then
                    pc = fields(_addressBaseColumnNo.postcode_locator)
                End If
                If pc <> "" Then
                    address.Append(pc)
                End If

                ' Trim removes only spaces, so a trailing ", " becomes ",". The result is then
                ' capped at 255 characters, which keeps 252 characters followed by "...".
                Return truncateWithDots(Trim(address.ToString), 255)

            Case Enums.addressBase.premium, Enums.addressBase.premium_v2
                ' The test is an exact string match on the first field, so values such as " 28" or
                ' "028" are treated as other record types.
                If fields(0) <> "28" Then Return "" '"Record Identifier" not = 28, so skip row. Note we write the rows that we've created as we process the Delivery Point Address records.

                Dim address As New StringBuilder
                If fields(_addressBaseColumnNo.department_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.department_name))
                    address.Append(", ")
                End If

                If fields(_addressBaseColumnNo.organisation_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.organisation_name))
                    address.Append(", ")
                End If

                If fields(_addressBaseColumnNo.sub_building_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.sub_building_name))
                    ' Premium formats also treat a leading numeric range as a number. "12-14
                    ' Court" matches the second alternative because it has no end anchor, so it is
                    ' followed by a space. A value such as "Flat 3" matches neither alternative
                    ' and is followed by a comma.
                    If Regex.IsMatch(fields(_addressBaseColumnNo.sub_building_name), "(^\d+[A-Z]?$)|(^\d+-\d+)") Then
                        address.Append(" ")
                    Else
                        address.Append(", ")
                    End If
                End If

                If fields(_addressBaseColumnNo.building_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.building_name))
                    If Regex.IsMatch(fields(_addressBaseColumnNo.building_name), "(^\d+[A-Z]?$)|(^\d+-\d+)") Then
                        address.Append(" ")
                    Else
                        address.Append(", ")
                    End If
                End If

                If fields(_addressBaseColumnNo.building_number) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.building_number))
                    If Regex.IsMatch(fields(_addressBaseColumnNo.building_number), "(^\d+[A-Z]?$)|(^\d+-\d+)") Then
                        address.Append(" ")
                    Else
                        address.Append(", ")
                    End If
                End If

                If fields(_addressBaseColumnNo.dependent_thoroughfare_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.dependent_thoroughfare_name))
                    address.Append(", ")
                End If

                If fields(_addressBaseColumnNo.thoroughfare_name) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.thoroughfare_name))
                    address.Append(", ")
                End If

                ' Unlike the standard branch, premium writes the double dependent locality even
                ' when it equals the dependent locality.
                If fields(_addressBaseColumnNo.double_dependent_locality) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.double_dependent_locality))
                    address.Append(", ")
                End If

                If fields(_addressBaseColumnNo.dependent_locality) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.dependent_locality))
                    address.Append(", ")
                End If

                If fields(_addressBaseColumnNo.postal_town) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.postal_town))
                    address.Append(", ")
                End If


                If fields(_addressBaseColumnNo.postcode) <> "" Then
                    address.Append(fields(_addressBaseColumnNo.postcode))
                End If

                ' Only spaces are trimmed here, and, unlike the plus branch, no length cap is
                ' applied.
                Return Trim(address.ToString)

            Case Else
                ' Any format value not listed above produces an empty address.
                Return ""


        End Select

    End Function

    ''' <summary>
    ''' Shortens text to at most maxLength characters by cutting it and ending it with "...". For
    ''' example, a 60-character text with maxLength 50 becomes its first 47 characters plus "...",
    ''' 50 in all. When maxLength is 3 or less, there is no room for the dots, so the text is
    ''' returned unchanged whatever its length.
    ''' </summary>
    Private Function truncateWithDots(ByVal text As String, ByVal maxLength As Integer) As String
        If maxLength <= 3 Then
            Return text
        ElseIf text.Length <= maxLength Then
            Return text
        Else
            Return text.Substring(0, maxLength - 3) & "..."
        End If
    End Function

End Class
