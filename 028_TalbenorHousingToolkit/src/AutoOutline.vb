Imports System.Text.RegularExpressions
Imports Talbenor.SIS.GisLink.Library

Public Class AutoOutline

    Public Property ShowSchema As Boolean = True

    Public Sub ApplyAutoOutline()

        Dim temporaryOverlay, schemaOverlay As Integer
        Dim sisIndex As Integer
        Dim attributesToResetToDefaults() As String


        ' 1. Get or create a schema feature to attach to
        schemaOverlay = getSchemaOverlay()


        ' 2. Create a temporary overlay and place the source selection in it
        temporaryOverlay = Loader.SIS.GetInt(4, 0, StringDecoder.DecodeString(-2032972220))
        ' Using the overlay count as the index appends the temporary overlay after all
        ' existing ones.
        Loader.SIS.CreateInternalOverlay(StringDecoder.DecodeString(-2032972203), temporaryOverlay)
        Loader.SIS.SetInt(4, 0, StringDecoder.DecodeString(-2032972191), temporaryOverlay)

        ' Place the selected (source) objects in the list.
        Loader.SIS.CreateListFromSelection(StringDecoder.DecodeString(-2032972167))
        ' Deselecting the sources here means the later SelectItem leaves only the schema
        ' copies selected.
        Loader.SIS.DeselectAll()
        ' Copy them into the new target overlay.
        Loader.SIS.CopyListItems(StringDecoder.DecodeString(-2032972167))
        ' The attribute resets below act on the opened list item, which is the copy in the
        ' temporary overlay, so the originals keep their data.
        Loader.SIS.OpenList(StringDecoder.DecodeString(-2032972167), 0)

        ' 3. Set to default values
        '    Remove the existing attributes
        attributesToResetToDefaults = Split(Loader.SIS.GetStr(0, 0, StringDecoder.DecodeString(-2032972280)), StringDecoder.DecodeString(-2032972261))

        ' Splitting an empty string yields one empty entry, so the loop still runs once and
        ' skips it.
        For sisIndex = 0 To attributesToResetToDefaults.Count - 1 Step 1
            If Not String.IsNullOrWhiteSpace(attributesToResetToDefaults(sisIndex)) Then Loader.SIS.RemoveAtt(attributesToResetToDefaults(sisIndex))
        Next

        Loader.SIS.SetInt(0, 0, StringDecoder.DecodeString(-2032972253), 0)
        Loader.SIS.SetStr(0, 0, StringDecoder.DecodeString(-2032972242), String.Empty)
        Loader.SIS.SetStr(0, 0, StringDecoder.DecodeString(-2032972093), StringDecoder.DecodeString(-2032972079))
        Loader.SIS.SetStr(0, 0, StringDecoder.DecodeString(-2032972052), StringDecoder.DecodeString(-2032972040))
        Loader.SIS.SetFlt(0, 0, StringDecoder.DecodeString(-2032972140), 0.0)
        Loader.SIS.SetFlt(0, 0, StringDecoder.DecodeString(-2032972123), 0.0)
        ' The resets must be committed before the second copy, or the schema copies would
        ' carry the old values.
        Loader.SIS.UpdateItem()

        ' 4. Copy the items to the schema overlay and select them
        Loader.SIS.SetInt(4, 0, StringDecoder.DecodeString(-2032972191), schemaOverlay)
        ' If any step here fails, a warning names the schema overlay, and the cleanup below
        ' still runs.
        Try
            Loader.SIS.CopyListItems(StringDecoder.DecodeString(-2032972167))
            Loader.SIS.OpenList(StringDecoder.DecodeString(-2032972167), 0)

            Loader.SIS.SelectItem()
            If Loader.SIS.GetInt(0, 0, StringDecoder.DecodeString(-2032972106)) = -1 Then Loader.SIS.DoCommand(StringDecoder.DecodeString(-2032971959))

            If Me.ShowSchema Then SchemaDialog.ShowAttributes()

        Catch

            Loader.topMostMsgBox(String.Format(StringDecoder.DecodeString(-2032971941), Loader.SIS.GetStr(5, schemaOverlay, StringDecoder.DecodeString(-2032972026))), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)

        End Try

        ' 5. Delete the temporary overlay
        Loader.SIS.RemoveOverlay(temporaryOverlay)
        ' necessary to restore the current list back to what
        ' it was prior to this function, otherwise the control 
        ' running this function might not be working with the item 
        ' that is is expecting to when returned back to it, which 
        ' could cause problems.
        Loader.SIS.EmptyList(StringDecoder.DecodeString(-2032972167))
        ' This ends the session for every later caller, so the session must be set up again
        ' before this command can run another time.
        Loader.SIS.Dispose()
        Loader.SIS = Nothing

    End Sub


    ''' <summary>
    ''' Returns the index of a schema overlay and always leaves it as the current overlay: the
    ''' current one if its type value is 3, else the first such overlay, else a newly created
    ''' one.
    ''' </summary>
    Private Function getSchemaOverlay() As Integer

        Dim result As Integer = -1
        Dim currentOverlay As Integer = Loader.SIS.GetInt(4, 0, StringDecoder.DecodeString(-2032972191))

        ' check to see if the current overlay is a schema overlay
        If currentOverlay <> -1 Then
            If Loader.SIS.GetInt(5, currentOverlay, StringDecoder.DecodeString(-2032972013)) = 3 Then result = currentOverlay
        End If

        ' check to see if any other overlay is a schema overlay
        If result = -1 Then
            For i As Integer = 0 To Loader.SIS.GetInt(4, 0, StringDecoder.DecodeString(-2032972220)) - 1
                If Loader.SIS.GetInt(5, i, StringDecoder.DecodeString(-2032972013)) = 3 Then
                    result = i
                    Loader.SIS.SetInt(4, 0, StringDecoder.DecodeString(-2032972191), result)
                    Exit For
                End If
            Next
        End If

        ' Create new schema object if it does not exist on the map
        ' if there are no unused schema numbers, create a new schema feature
        If result = -1 Then

            Dim iOverlayCount As Integer = Loader.SIS.GetInt(4, 0, StringDecoder.DecodeString(-2032972220))

            Dim pattern As String = StringDecoder.DecodeString(-2032971998)

            ' Names that don't match or don't parse, including numbers too large for Int32,
            ' are skipped. For example, with 2 and 5 present, the new overlay gets 6, and with
            ' none present it gets 1.
            Dim highestNum As Integer = 0
            For i As Integer = 0 To iOverlayCount - 1 Step 1
                Try
                    Dim overlayName As String = Loader.SIS.GetStr(5, i, StringDecoder.DecodeString(-2032972026))
                    If Regex.IsMatch(overlayName, pattern, RegexOptions.IgnoreCase) Then
                        Dim number As Integer = Int32.Parse(Regex.Match(overlayName, pattern, RegexOptions.IgnoreCase).Groups(StringDecoder.DecodeString(-2032971833)).Value)
                        If number > highestNum Then highestNum = number
                    End If
                Catch
                End Try
            Next

            ' Appended at the end, so its index equals the old overlay count.
            Loader.SIS.CreateInternalOverlay(String.Format(StringDecoder.DecodeString(-2032971820), highestNum + 1), iOverlayCount)

            Dim schemaItemIndex As Integer = Loader.SIS.GetInt(5, iOverlayCount, StringDecoder.DecodeString(-2032971799))
            Loader.SIS.SetFlt(6, schemaItemIndex, StringDecoder.DecodeString(-2032971782), 500.0)

            Loader.SIS.SetInt(4, 0, StringDecoder.DecodeString(-2032972191), iOverlayCount)

            result = iOverlayCount

        End If

        Return result

    End Function

End Class
