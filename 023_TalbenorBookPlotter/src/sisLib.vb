' Wraps calls on a GisLink Desktop object in Try blocks that print the exception message to the
' debug output and return a fixed fallback: 0, 0.0, an empty string, False, -1 or the caller's own
' default. Callers therefore test returned values rather than catching exceptions. Setter and
' action wrappers return nothing, so their failures show only in the debug output, or in a message
' box for a few calls such as item definition, exports, recordsets and overlay locus. The helpers
' near the end are built on these wrappers and walk overlays by count and index to fill ListView,
' ComboBox and CheckedListBox controls, turn photo paper extents into world coordinates, and build
' a locus from the selection. Some helpers depend on Desktop state left by an earlier call, such
' as the item made current by sisOpenList or the temporary overlay made default before a boolean
' is created.
Imports System.IO
Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' Every member takes the Desktop as its first argument instead of holding it, so the module keeps
''' no state of its own; the state shared between calls lives in the Desktop.
''' </summary>
Module sisLib
    'Wrapper function to allow the code to act more like a standard GisLink Script
    'GisLink Script Functions will return Variant.Empty on error

    Public Function sisGetInt _
        (ByVal sis As Desktop, _
         ByVal objectType As Int16, _
         ByVal nObject As Integer, _
         ByVal propertyName As String) As Integer

        Dim Value As Integer

        ' Any exception from the Desktop read is caught here, so a caller such as the overlay
        ' loops below cannot tell a failed read from a stored value of 0.
        Try
            Value = sis.GetInt(objectType, nObject, propertyName)
        Catch ex As Exception
            ' The property name is placed in the debug line so the failing name can be traced;
            ' nothing is shown to the user.
            Debug.Print(String.Format("sisGetInt '{0}' - {1}", propertyName, ex.Message))
            Value = 0
        End Try

        Return Value
    End Function

    Public Function sisGetFlt _
        (ByVal sis As Desktop, _
         ByVal objectType As Int16, _
         ByVal nObject As Integer, _
         ByVal propertyName As String) As Double

        Dim Value As Double

        ' Same pattern as sisGetInt for floating-point values.
        Try
            Value = sis.GetFlt(objectType, nObject, propertyName)
        Catch ex As Exception
            Debug.Print(String.Format("sisGetFlt '{0}' - {1}", propertyName, ex.Message))
            ' A zero coordinate or scale cannot be told apart from a failed read, because both
            ' come back as 0.
            Value = 0
        End Try

        Return Value
    End Function

    Public Function sisGetStr _
        (ByVal sis As Desktop, _
         ByVal objectType As Int16, _
         ByVal nObject As Integer, _
         ByVal propertyName As String) As String

        Dim Value As String

        ' On failure the empty string is returned, so name comparisons such as the one in
        ' GetOverlayNoFromName find no match rather than raising an error.
        Try
            Value = sis.GetStr(objectType, nObject, propertyName)
        Catch ex As Exception
            Debug.Print(String.Format("sisGetStr '{0}' - {1}", propertyName, ex.Message))
            Value = ""
        End Try

        Return Value
    End Function

    Public Function sisGetProperty _
        (ByVal sis As Desktop, _
         ByVal objectType As Int16, _
         ByVal nObject As Integer, _
         ByVal propertyName As String) As String

        Dim Value As String

        ' Goes through GetProperty instead of GetStr. The result is held as a String, and a
        ' failure returns the empty string in the same way as sisGetStr.
        Try
            Value = sis.GetProperty(objectType, nObject, propertyName)
        Catch ex As Exception
            Debug.Print(String.Format("sisGetProperty '{0}' - {1}", propertyName, ex.Message))
            Value = ""
        End Try

        Return Value
    End Function

    Public Sub sisSetStr _
        (ByVal sis As Desktop, _
         ByVal objectType As Int16, _
         ByVal nObject As Integer, _
         ByVal propertyName As String, _
         ByVal propertyValue As String)

        ' Setter wrappers have no result, so a failed write shows up only as a debug line. Unlike
        ' the getters, that line does not include the property name.
        Try
            sis.SetStr(objectType, nObject, propertyName, propertyValue)
        Catch ex As Exception
            Debug.Print("sisSetStr - " & ex.Message)
        End Try

    End Sub

    Public Sub sisSetInt _
        (ByVal sis As Desktop, _
         ByVal objectType As Int16, _
         ByVal nObject As Integer, _
         ByVal propertyName As String, _
         ByVal propertyValue As Integer)

        ' createInternalOverlay and CreateLocusFromSelection use this wrapper to set
        ' _nDefaultOverlay&. If the write fails, the value that was already in place stays
        ' unchanged.
        Try
            sis.SetInt(objectType, nObject, propertyName, propertyValue)
        Catch ex As Exception
            Debug.Print("sisSetInt - " & ex.Message)
        End Try

    End Sub

    Public Sub sisSetFlt _
        (ByVal sis As Desktop, _
         ByVal objectType As Int16, _
         ByVal nObject As Integer, _
         ByVal propertyName As String, _
         ByVal propertyValue As Double)

        ' Floating-point counterpart of sisSetInt. A failure is printed and nothing is returned.
        Try
            sis.SetFlt(objectType, nObject, propertyName, propertyValue)
        Catch ex As Exception
            Debug.Print("sisSetFlt - " & ex.Message)
        End Try

    End Sub

    Public Sub sisSetProperty _
        (ByVal sis As Desktop, _
         ByVal objectType As Int16, _
         ByVal nObject As Integer, _
         ByVal propertyName As String, _
         ByVal propertyValue As Object)

        ' The value is typed Object, so the caller's value goes to SetProperty without any
        ' conversion in this wrapper.
        Try
            sis.SetProperty(objectType, nObject, propertyName, propertyValue)
        Catch ex As Exception
            Debug.Print("sisSetProperty - " & ex.Message)
        End Try

    End Sub

    Public Sub sisRemoveProperty _
        (ByVal sis As Desktop, _
         ByVal objectType As Int16, _
         ByVal nObject As Integer, _
         ByVal propertyName As String)

        ' A failed removal is printed only. The caller gets no indication of whether the property
        ' existed.
        Try
            sis.RemoveProperty(objectType, nObject, propertyName)
        Catch ex As Exception
            Debug.Print("sisRemoveProperty - " & ex.Message)
        End Try

    End Sub

    Public Function sisEvaluateInt _
        (ByVal sis As Desktop, _
         ByVal objectType As Int16, _
         ByVal nObject As Integer, _
         ByVal propertyName As String) As Integer

        Dim nVal As Integer

        ' propertyName is passed to EvaluateInt as its third argument. A failure returns 0, just
        ' as sisGetInt does.
        Try
            nVal = sis.EvaluateInt(objectType, nObject, propertyName)
        Catch ex As Exception
            Debug.Print("sisEvaluateInt - " & ex.Message)
            nVal = 0
        End Try

        Return nVal
    End Function

    Public Function sisEvaluateFlt _
        (ByVal sis As Desktop, _
         ByVal objectType As Int16, _
         ByVal nObject As Integer, _
         ByVal propertyName As String) As Double

        Dim nVal As Double

        ' Floating-point form of sisEvaluateInt, with 0 as the fallback.
        Try
            nVal = sis.EvaluateFlt(objectType, nObject, propertyName)
        Catch ex As Exception
            Debug.Print("sisEvaluateFlt - " & ex.Message)
            nVal = 0
        End Try

        Return nVal
    End Function

    Public Function sisEvaluate _
        (ByVal sis As Desktop, _
         ByVal objectType As Int16, _
         ByVal nObject As Integer, _
         ByVal propertyName As String) As String

        Dim sVal As String

        ' Uses Evaluate rather than EvaluateStr. Both string forms return the empty string on
        ' failure.
        Try
            sVal = sis.Evaluate(objectType, nObject, propertyName)
        Catch ex As Exception
            Debug.Print("sisEvaluate - " & ex.Message)
            sVal = ""
        End Try

        Return sVal
    End Function

    Public Function sisEvaluateStr _
        (ByVal sis As Desktop, _
         ByVal objectType As Int16, _
         ByVal nObject As Integer, _
         ByVal propertyName As String) As String

        Dim sVal As String

        ' Same as sisEvaluate, but calls EvaluateStr.
        Try
            sVal = sis.EvaluateStr(objectType, nObject, propertyName)
        Catch ex As Exception
            Debug.Print("sisEvaluateStr - " & ex.Message)
            sVal = ""
        End Try

        Return sVal
    End Function

    Public Function sisGetListSize _
        (ByVal sis As Desktop, _
         ByVal listName As String) As Integer

        Dim Value As Integer

        ' A failed size read looks like an empty list. getListIndex treats an empty list as not
        ' found and returns -1 without opening anything.
        Try
            Value = sis.GetListSize(listName)
        Catch ex As Exception
            Debug.Print(String.Format("sisGetListSize '{0}' - {1}", listName, ex.Message))
            Value = 0
        End Try

        Return Value
    End Function

    Public Sub sisEmptyList _
        (ByVal sis As Desktop, _
         ByVal listName As String)

        ' CreateLocusFromSelection calls this on every path, including after earlier steps have
        ' failed, so a failure here is only printed.
        Try
            sis.EmptyList(listName)
        Catch ex As Exception
            Debug.Print(String.Format("sisEmptyList '{0}' - {1}", listName, ex.Message))
        End Try

    End Sub

    Public Sub sisDelete _
        (ByVal sis As Desktop, _
         ByVal listName As String)

        ' The named object is passed straight to Delete, and errors are only printed.
        Try
            sis.Delete(listName)
        Catch ex As Exception
            Debug.Print(String.Format("sisDelete '{0}' - {1}", listName, ex.Message))
        End Try

    End Sub

    Public Sub sisCopyListItems(ByVal sis As Desktop, ByVal listName As String)

        ' Passes the list name to CopyListItems, and errors are only printed.
        Try
            sis.CopyListItems(listName)
        Catch ex As Exception
            Debug.Print(String.Format("sisCopyListItems '{0}' - {1}", listName, ex.Message))
        End Try

    End Sub

    Public Function sisGetAxesType(ByVal sis As Desktop) As Integer

        Dim nVal As Integer

        ' 0 comes back both on failure and when the Desktop itself reports 0.
        Try
            nVal = sis.GetAxesType()
        Catch ex As Exception
            Debug.Print("sisGetAxesType - " & ex.Message)
            nVal = 0
        End Try

        Return nVal
    End Function

    Public Sub sisCompose(ByVal sis As Desktop)

        ' No result is returned, so a failed Compose is visible only in the debug output.
        Try
            sis.Compose()
        Catch ex As Exception
            Debug.Print("sisCompose - " & ex.Message)
        End Try

    End Sub

    Public Function sisGetNumSel(ByVal sis As Desktop) As Integer

        Dim nVal As Integer

        ' On failure the selection count reads as 0.
        Try
            nVal = sis.GetNumSel()
        Catch ex As Exception
            Debug.Print("sisGetNumSel - " & ex.Message)
            nVal = 0
        End Try

        Return nVal
    End Function

    Public Function sisGetProfileStr _
        (ByVal sis As Desktop, _
         ByVal propertyName As String, _
         ByVal defaultValue As String) As String

        Dim sVal As String

        ' This is the only getter here whose fallback comes from the caller. On an exception,
        ' defaultValue is returned instead of an empty string.
        Try
            sVal = sis.GetProfileStr(propertyName, defaultValue)
        Catch ex As Exception
            Debug.Print("sisGetProfileStr - " & ex.Message)
            sVal = defaultValue
        End Try

        Return sVal
    End Function

    Public Sub sisSetProfileStr _
        (ByVal sis As Desktop, _
         ByVal propertyName As String, _
         ByVal value As String)

        ' A failed write is printed only, so the caller cannot tell whether the value was stored.
        Try
            sis.SetProfileStr(propertyName, value)
        Catch ex As Exception
            Debug.Print("sisSetProfileStr - " & ex.Message)
        End Try

    End Sub

    Public Function sisGetDatasetExtent(ByVal sis As Desktop, ByVal datasetNo As Integer) As String

        Dim sVal As String

        ' GetOverlayExtent calls this only for dataset numbers above 0. An empty result tells
        ' callers that no extent is available.
        Try
            sVal = sis.GetDatasetExtent(datasetNo)
        Catch ex As Exception
            Debug.Print("sisGetDatasetExtent - " & ex.Message)
            sVal = ""     'probably deleted dataset
        End Try

        Return sVal
    End Function

    Public Function sisSplitExtent _
        (ByVal sis As Desktop, _
         ByRef x1 As Double, _
         ByRef y1 As Double, _
         ByRef z1 As Double, _
         ByRef x2 As Double, _
         ByRef y2 As Double, _
         ByRef z2 As Double, _
         ByVal strExtent As String) As Boolean

        Dim saveCulture As Globalization.CultureInfo

        Dim res As Boolean = False

        'Make sure a comma is not used to separate decimal portion of values
        saveCulture = Threading.Thread.CurrentThread.CurrentCulture
        ' The thread culture is switched to invariant before the call and restored after the Try
        ' block. Because the Catch does not rethrow, the saved culture is put back on both the
        ' success path and the exception path.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture

        Try
            ' Only a return value of -1 counts as success. Any other return value gives False, and
            ' the six outputs are not reset to -1 in that case.
            res = (sis.SplitExtent(x1, y1, z1, x2, y2, z2, strExtent) = -1)
        Catch ex As Exception
            Debug.Print("sisSplitExtent - " & ex.Message)

            ' On an exception all six outputs are forced to -1, so a caller that ignores the
            ' Boolean still holds defined values rather than leftovers.
            x1 = -1
            y1 = -1
            z1 = -1
            x2 = -1
            y2 = -1
            z2 = -1
            res = False
        End Try

        'Restore culture info
        Threading.Thread.CurrentThread.CurrentCulture = saveCulture

        Return res
    End Function

    Public Function sisSplitPos _
        (ByVal sis As Desktop, _
         ByRef x As Double, _
         ByRef y As Double, _
         ByRef z As Double, _
         ByVal strPos As String) As Boolean

        Dim saveCulture As Globalization.CultureInfo

        Dim res As Boolean = False

        'Make sure a comma is not used to separate decimal portion of values
        saveCulture = Threading.Thread.CurrentThread.CurrentCulture
        ' Uses the same culture bracket as sisSplitExtent. The photo helpers below ignore this
        ' wrapper's Boolean, so after an exception they format -1 for both x and y.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture

        Try
            ' As in sisSplitExtent, -1 from SplitPos means success. On an exception, all three
            ' outputs are set to -1 below.
            res = (sis.SplitPos(x, y, z, strPos) = -1)
        Catch ex As Exception
            Debug.Print("sisSplitPos - " & ex.Message)
            x = -1
            y = -1
            z = -1
            res = False
        End Try

        'Restore culture info
        Threading.Thread.CurrentThread.CurrentCulture = saveCulture

        Return res
    End Function

    Public Function sisGetExtent(ByVal sis As Desktop) As String

        Dim sVal As String

        Try
            ' GetPhotoWorldExtent treats an empty result as meaning there is no extent, and then
            ' returns empty itself.
            sVal = sis.GetExtent()
        Catch ex As Exception
            Debug.Print("sisGetExtent - " & ex.Message)
            sVal = ""     'probably empty selection
        End Try

        Return sVal
    End Function

    Public Function sisGetPhotoWorldPos _
        (ByVal sis As Desktop, _
         ByVal paperX As Double, _
         ByVal paperY As Double) As String

        Dim sVal As String

        Try
            ' Takes a paper position and returns a position string. The photo helpers split that
            ' string with sisSplitPos, and an empty string here gives them nothing usable to
            ' split.
            sVal = sis.GetPhotoWorldPos(paperX, paperY)
        Catch ex As Exception
            Debug.Print("sisGetPhotoWorldPos - " & ex.Message)
            sVal = ""
        End Try

        Return sVal
    End Function

    Public Function sisGetDisplayExtent(ByVal sis As Desktop) As String

        Dim sVal As String

        Try
            ' The display extent comes back as a string, or as empty on failure.
            sVal = sis.GetDisplayExtent()
        Catch ex As Exception
            Debug.Print("sisGetDisplayExtent - " & ex.Message)
            sVal = ""
        End Try

        Return sVal
    End Function

    Public Function sisGetListExtent _
        (ByVal sis As Desktop, _
         ByVal listName As String) As String

        Dim sVal As String

        Try
            ' Uses the same string-extent form as sisGetExtent. The list name is included in the
            ' debug line.
            sVal = sis.GetListExtent(listName)
        Catch ex As Exception
            Debug.Print(String.Format("sisGetListExtent '{0}' - {1}", listName, ex.Message))
            sVal = ""
        End Try

        Return sVal
    End Function

    Public Sub sisCreateListFromSelection _
        (ByVal sis As Desktop, _
         ByVal listName As String)

        Try
            ' This is step 1 of CreateLocusFromSelection. A failure here is not passed back to
            ' that caller, which goes on to create the overlay and the boolean.
            sis.CreateListFromSelection(listName)
        Catch ex As Exception
            Debug.Print(String.Format("sisCreateListFromSelection '{0}' - {1}", listName, ex.Message))
        End Try

    End Sub

    Public Sub sisSetPhotoWorldCentre _
        (ByVal sis As Desktop, _
         ByVal x As Double, _
         ByVal y As Double, _
         ByVal z As Double)

        Try
            ' SetRealPhotoCentre sends its computed centre here, together with the z value read
            ' from the current centre.
            sis.SetPhotoWorldCentre(x, y, z)
        Catch ex As Exception
            Debug.Print("sisSetPhotoWorldCentre - " & ex.Message)
        End Try

    End Sub

    Public Sub sisCreatePhoto _
        (ByVal sis As Desktop, _
         ByVal x1 As Double, _
         ByVal y1 As Double, _
         ByVal x2 As Double, _
         ByVal y2 As Double)

        Try
            ' The two corners are passed through in the order the caller gives them.
            sis.CreatePhoto(x1, y1, x2, y2)
        Catch ex As Exception
            Debug.Print("sisCreatePhoto - " & ex.Message)
        End Try

    End Sub

    Public Sub sisUpdateItem(ByVal sis As Desktop)

        Try
            ' No result is returned, so a failed update shows only in the debug output.
            sis.UpdateItem()
        Catch ex As Exception
            Debug.Print("sisUpdateItem - " & ex.Message)
        End Try

    End Sub

    Public Function sisCreatePropertyFilter _
        (ByVal sis As Desktop, _
         ByVal filterName As String, _
         ByVal formula As String) As Boolean

        Dim res As Boolean

        ' CreatePropertyFilter gives back nothing to check, so res becomes True simply when the
        ' call returns without throwing.
        Try
            sis.CreatePropertyFilter(filterName, formula)
            res = True

        Catch ex As Exception
            Debug.Print("sisCreatePropertyFilter - " & ex.Message)
            res = False
        End Try

        Return res
    End Function

    Public Function sisScan _
        (ByVal sis As Desktop, _
         ByVal returnedList As String, _
         ByVal status As String, _
         ByVal filterName As String, _
         ByVal locusName As String) As Integer

        Dim res As Integer = 0

        Try
            ' A failed scan returns 0, so the caller cannot tell it apart from a scan whose own
            ' result was 0.
            res = sis.Scan(returnedList, status, filterName, locusName)
        Catch ex As Exception
            Debug.Print("sisScan - " & ex.Message)
            res = 0
        End Try

        Return res
    End Function

    Public Function sisScanOverlay _
        (ByVal sis As Desktop, _
         ByVal returnedList As String, _
         ByVal overlayPos As Integer, _
         ByVal filterName As String, _
         ByVal locusName As String) As Integer

        Dim res As Integer = 0

        Try
            ' Same fallback of 0 as sisScan, but scans by overlay position.
            res = sis.ScanOverlay(returnedList, overlayPos, filterName, locusName)
        Catch ex As Exception
            Debug.Print("sisScanOverlay - " & ex.Message)
            res = 0
        End Try

        Return res
    End Function

    Public Function sisScanDataset _
        (ByVal sis As Desktop, _
         ByVal returnedList As String, _
         ByVal datasetNo As Integer, _
         ByVal filterName As String, _
         ByVal locusName As String) As Integer

        Dim res As Integer = 0

        Try
            ' Same fallback of 0 as sisScan, but scans by dataset number.
            res = sis.ScanDataset(returnedList, datasetNo, filterName, locusName)
        Catch ex As Exception
            Debug.Print("sisScanDataset - " & ex.Message)
            res = 0
        End Try

        Return res
    End Function

    Public Function sisScanList _
        (ByVal sis As Desktop, _
         ByVal returnedList As String, _
         ByVal listIn As String, _
         ByVal filterName As String, _
         ByVal locusName As String) As Integer

        Dim res As Integer = 0

        Try
            ' Same fallback of 0 as sisScan, but scans the items of listIn.
            res = sis.ScanList(returnedList, listIn, filterName, locusName)
        Catch ex As Exception
            Debug.Print("sisScanList - " & ex.Message)
            res = 0
        End Try

        Return res
    End Function

    Public Sub sisOpenList _
        (ByVal sis As Desktop, _
         ByVal listName As String, _
         ByVal itemPosition As Integer)

        Try
            ' getListIndex calls this before each read of _id& on object type 0 and of the
            ' dataset, so those reads belong to the list position opened here.
            sis.OpenList(listName, itemPosition)
        Catch ex As Exception
            Debug.Print(String.Format("sisOpenList '{0}', {1} - {2}", listName, itemPosition, ex.Message))
        End Try

    End Sub

    Public Sub sisMoveList _
        (ByVal sis As Desktop, _
         ByVal listName As String, _
         ByVal x As Double, _
         ByVal y As Double, _
         ByVal z As Double, _
         ByVal angle As Double, _
         ByVal scale As Double)

        Try
            ' Position, angle and scale are passed through unchanged. The list name goes into the
            ' debug line.
            sis.MoveList(listName, x, y, z, angle, scale)
        Catch ex As Exception
            Debug.Print(String.Format("sisMoveList '{0}' - {1}", listName, ex.Message))
        End Try

    End Sub

    Public Sub sisOpenSel(ByVal sis As Desktop, ByVal itemPosition As Integer)

        Try
            ' Opens the selected item at itemPosition. A failure is only printed.
            sis.OpenSel(itemPosition)
        Catch ex As Exception
            Debug.Print("sisOpenSel - " & ex.Message)
        End Try

    End Sub

    Public Sub sisCreateListFromOverlay _
        (ByVal sis As Desktop, _
         ByVal OverlayPos As Integer, _
         ByVal listName As String)

        Try
            ' Overlay position comes first and the list name second, the reverse of the order used
            ' in most list wrappers here.
            sis.CreateListFromOverlay(OverlayPos, listName)
        Catch ex As Exception
            Debug.Print("sisCreateListFromOverlay - " & ex.Message)
        End Try

    End Sub

    Public Sub sisGetOverlaySchema _
        (ByVal sis As Desktop, _
         ByVal OverlayPos As Integer, _
         ByVal SchemaName As String)

        Try
            ' PopulateSchemaComboWithFormula calls this with the name TempSchema and then calls
            ' sisLoadSchema with the same name, so the two names must agree.
            sis.GetOverlaySchema(OverlayPos, SchemaName)
        Catch ex As Exception
            Debug.Print("sisGetOverlaySchema - " & ex.Message)
        End Try

    End Sub

    Public Sub sisLoadSchema(ByVal sis As Desktop, ByVal SchemaName As String)

        Try
            ' Failures are printed only, so any schema reads that follow see whatever the Desktop
            ' holds at that point.
            sis.LoadSchema(SchemaName)
        Catch ex As Exception
            Debug.Print("sisLoadSchema - " & ex.Message)
        End Try

    End Sub

    Public Sub sisGetViewPrj(ByVal sis As Desktop, ByVal ProjectionName As String)

        Try
            ' sisGetMetresConversion passes TempPrj here, then reads the APrj object of that same
            ' name.
            sis.GetViewPrj(ProjectionName)
        Catch ex As Exception
            Debug.Print("sisGetViewPrj - " & ex.Message)
        End Try

    End Sub

    Public Sub sisSetViewPrj(ByVal sis As Desktop, ByVal ProjectionName As String)

        Try
            ' The name is passed straight to SetViewPrj, and a failure is only printed.
            sis.SetViewPrj(ProjectionName)
        Catch ex As Exception
            Debug.Print("sisSetViewPrj - " & ex.Message)
        End Try

    End Sub

    Public Function sisGetImplicitNolObject _
        (ByVal sis As Desktop, _
         ByVal objectClass As String, _
         ByVal objectName As String) As String

        Dim res As String = ""

        Try
            ' An empty result contains no UNIT text, so sisGetMetresConversion falls back to 1.0.
            res = sis.GetImplicitNolObject(objectClass, objectName)
        Catch ex As Exception
            Debug.Print("sisGetImplicitNolObject - " & ex.Message)
            res = ""
        End Try

        Return res
    End Function

    Public Sub sisCreateInternalOverlay _
        (ByVal sis As Desktop, _
         ByVal overlayName As String, _
         ByVal overlayPosition As Integer)

        Try
            ' Callers in this module pass the current overlay count as the position, which places
            ' the new overlay after the existing ones.
            sis.CreateInternalOverlay(overlayName, overlayPosition)
        Catch ex As Exception
            Debug.Print("sisCreateInternalOverlay - " & ex.Message)
        End Try

    End Sub

    Public Sub sisRemoveOverlay _
        (ByVal sis As Desktop, _
         ByVal overlayPosition As Integer)

        Try
            ' CreateLocusFromSelection calls this on every path to remove its temporary overlay.
            sis.RemoveOverlay(overlayPosition)
        Catch ex As Exception
            Debug.Print("sisRemoveOverlay - " & ex.Message)
        End Try

    End Sub

    Public Sub sisCreateFilteredOverlay _
        (ByVal sis As Desktop, _
         ByVal oldOverlayPos As Integer, _
         ByVal newOverlayPos As Integer, _
         ByVal filterName As String, _
         ByVal locusName As String)

        Try
            ' Both overlay positions and the filter and locus names are passed through unchanged.
            sis.CreateFilteredOverlay(oldOverlayPos, newOverlayPos, filterName, locusName)
        Catch ex As Exception
            Debug.Print("sisCreateFilteredOverlay - " & ex.Message)
        End Try

    End Sub

    Public Sub sisCreateRectangle _
        (ByVal sis As Desktop, _
         ByVal x1 As Double, _
         ByVal y1 As Double, _
         ByVal x2 As Double, _
         ByVal y2 As Double)

        Try
            ' Creates the rectangle from the two corners. A failure is only printed.
            sis.CreateRectangle(x1, y1, x2, y2)
        Catch ex As Exception
            Debug.Print("sisCreateRectangle - " & ex.Message)
        End Try

    End Sub

    Public Sub sisCreateGroup _
        (ByVal sis As Desktop, _
         ByVal groupType As String)

        Try
            ' The group type string is passed through unchanged.
            sis.CreateGroup(groupType)
        Catch ex As Exception
            Debug.Print("sisCreateGroup - " & ex.Message)
        End Try

    End Sub

    Public Sub sisCreateGroupFromItems _
        (ByVal sis As Desktop, _
         ByVal listName As String, _
         ByVal deleteItems As Boolean, _
         ByVal groupType As String)

        Try
            ' deleteItems is passed on as given. This wrapper does not check the list first.
            sis.CreateGroupFromItems(listName, deleteItems, groupType)
        Catch ex As Exception
            Debug.Print("sisCreateGroupFromItems - " & ex.Message)
        End Try

    End Sub

    Public Sub sisDefineNolItem(ByVal sis As Desktop, ByVal item As String)

        Try
            ' Unlike most wrappers here, a failure also opens an exclamation message box, which
            ' blocks until the user closes it.
            sis.DefineNolItem(item)
        Catch ex As Exception
            Debug.Print("sisDefineNolItem - " & ex.Message)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "sisDefineNolItem")
        End Try

    End Sub

    Public Sub sisCreateLabelTheme(ByVal sis As Desktop, ByVal formula As String)

        Try
            ' The formula is passed through unchanged, and errors are printed only.
            sis.CreateLabelTheme(formula)
        Catch ex As Exception
            Debug.Print("sisCreateLabelTheme - " & ex.Message)
        End Try

    End Sub

    Public Sub sisCreateIndividualTheme _
        (ByVal sis As Desktop, _
         ByVal formula As String, _
         ByVal numValues As Integer)

        Try
            ' numValues is passed on without any check.
            sis.CreateIndividualTheme(formula, numValues)
        Catch ex As Exception
            Debug.Print("sisCreateIndividualTheme - " & ex.Message)
        End Try

    End Sub

    Public Sub sisStoreTheme(ByVal sis As Desktop, ByVal themeName As String)

        Try
            ' The theme is stored under the name given. A failure is only printed.
            sis.StoreTheme(themeName)
        Catch ex As Exception
            Debug.Print("sisStoreTheme - " & ex.Message)
        End Try

    End Sub

    Public Sub sisInsertOverlayTheme _
        (ByVal sis As Desktop, _
         ByVal overlayPos As Integer, _
         ByVal themeName As String, _
         ByVal themePos As Integer)

        Try
            ' The overlay position, theme name and theme position are passed on unchanged.
            sis.InsertOverlayTheme(overlayPos, themeName, themePos)
        Catch ex As Exception
            Debug.Print("sisInsertOverlayTheme - " & ex.Message)
        End Try

    End Sub

    Public Sub sisSetListStr _
        (ByVal sis As Desktop, _
         ByVal listName As String, _
         ByVal propertyName As String, _
         ByVal value As String)

        Try
            ' Sets the string property on the named list. Failures are printed only.
            sis.SetListStr(listName, propertyName, value)
        Catch ex As Exception
            Debug.Print("sisSetListStr - " & ex.Message)
        End Try

    End Sub

    Public Sub sisSetListInt _
        (ByVal sis As Desktop, _
         ByVal listName As String, _
         ByVal propertyName As String, _
         ByVal value As Integer)

        Try
            ' Integer counterpart of sisSetListStr.
            sis.SetListInt(listName, propertyName, value)
        Catch ex As Exception
            Debug.Print("sisSetListInt - " & ex.Message)
        End Try

    End Sub

    Public Sub sisSetListFlt _
        (ByVal sis As Desktop, _
         ByVal listName As String, _
         ByVal propertyName As String, _
         ByVal value As Double)

        Try
            ' Floating-point counterpart of sisSetListStr.
            sis.SetListFlt(listName, propertyName, value)
        Catch ex As Exception
            Debug.Print("sisSetListFlt - " & ex.Message)
        End Try

    End Sub

    Public Sub sisRemoveListAtt _
        (ByVal sis As Desktop, _
         ByVal listName As String, _
         ByVal propertyName As String)

        Try
            ' Removes the named property from the list. A failure is only printed.
            sis.RemoveListAtt(listName, propertyName)
        Catch ex As Exception
            Debug.Print("sisRemoveListAtt - " & ex.Message)
        End Try

    End Sub

    Public Sub sisSetListFormula _
        (ByVal sis As Desktop, _
         ByVal listName As String, _
         ByVal propertyName As String, _
         ByVal formula As String)

        Try
            ' The formula is passed through unchanged, and errors are printed only.
            sis.SetListFormula(listName, propertyName, formula)
        Catch ex As Exception
            Debug.Print("sisSetListFormula - " & ex.Message)
        End Try

    End Sub

    Public Sub sisCreateKeyMap _
        (ByVal sis As Desktop, _
         ByVal x1 As Double, _
         ByVal y1 As Double, _
         ByVal x2 As Double, _
         ByVal y2 As Double, _
         ByVal listName As String, _
         ByVal backdropName As String, _
         ByVal viewName As String)

        Try
            ' The keymap corners, list, backdrop and view names are all passed through unchanged.
            sis.CreateKeyMap(x1, y1, x2, y2, listName, backdropName, viewName)
        Catch ex As Exception
            Debug.Print("sisCreateKeyMap - " & ex.Message)
        End Try

    End Sub

    Public Sub sisAddToList(ByVal sis As Desktop, ByVal listName As String)

        Try
            ' A failure here is printed only. The caller is not told whether anything was added.
            sis.AddToList(listName)
        Catch ex As Exception
            Debug.Print("sisAddToList - " & ex.Message)
        End Try

    End Sub

    Public Function sisCreateBoolean(ByVal sis As Desktop, ByVal listName As String, ByVal booleanOperator As Integer) As Boolean

        Dim res As Boolean

        Try
            ' CreateLocusFromSelection calls this with operator 2 on the SelectedItems list, and
            ' builds the locus only when this returns True.
            sis.CreateBoolean(listName, booleanOperator)
            res = True

        Catch ex As Exception
            Debug.Print("sisCreateBoolean - " & ex.Message)
            res = False
        End Try

        Return res
    End Function

    Public Function sisCreateLocusFromItem _
        (ByVal sis As Desktop, _
         ByVal locusName As String, _
         ByVal geomTest As Integer, _
         ByVal geomMode As Integer) As Boolean

        Dim res As Boolean

        Try
            ' CreateLocusFromSelection passes 1 and 2 here. True only means that no exception was
            ' thrown.
            sis.CreateLocusFromItem(locusName, geomTest, geomMode)
            res = True

        Catch ex As Exception
            Debug.Print("sisCreateLocusFromItem - " & ex.Message)
            res = False
        End Try

        Return res
    End Function

    Public Sub sisCreateRectLocus _
        (ByVal sis As Desktop, _
         ByVal locusName As String, _
         ByVal x1 As Double, _
         ByVal y1 As Double, _
         ByVal x2 As Double, _
         ByVal y2 As Double)

        Try
            ' Builds the locus from the two corners under locusName.
            sis.CreateRectLocus(locusName, x1, y1, x2, y2)
        Catch ex As Exception
            Debug.Print("sisCreateRectLocus - " & ex.Message)
        End Try

    End Sub

    Public Sub sisChangeLocusTestMode _
        (ByVal sis As Desktop, _
         ByVal locusName As String, _
         ByVal geomTest As Integer, _
         ByVal geomMode As Integer)

        Try
            ' The test and mode values are passed on unchanged.
            sis.ChangeLocusTestMode(locusName, geomTest, geomMode)
        Catch ex As Exception
            Debug.Print("sisChangeLocusTestMode - " & ex.Message)
        End Try

    End Sub

    Public Function sisExportJpeg _
        (ByVal sis As Desktop, _
         ByVal filename As String, _
         ByVal width As Integer, _
         ByVal height As Integer) As Boolean

        Dim res As Boolean

        Try
            ' True only means that ExportJpeg returned without throwing. This wrapper does not
            ' check for the output file.
            sis.ExportJpeg(filename, width, height)
            res = True

        Catch ex As Exception
            ' A failure is reported in three ways: a debug line, a blocking exclamation message
            ' box, and False returned to the caller.
            Debug.Print("ExportJpeg - " & ex.Message)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "SIS - ExportJpeg failed")
            res = False
        End Try

        Return res
    End Function

    Public Function sisExportPdf _
        (ByVal sis As Desktop, _
         ByVal filename As String, _
         ByVal paperFormat As String, _
         ByVal parameters As String) As Boolean

        Dim res As Boolean

        Try
            ' Same reporting as sisExportJpeg: a debug line, a message box and a False result.
            sis.ExportPdf(filename, paperFormat, parameters)
            res = True

        Catch ex As Exception
            Debug.Print("sisExportPdf - " & ex.Message)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "SIS - ExportPdf failed")
            res = False
        End Try

        Return res
    End Function

    Public Sub sisRegisterGroupType(ByVal sis As Desktop, ByVal groupType As String)

        Try
            ' Registers the group type. A failure is only printed.
            sis.RegisterGroupType(groupType)
        Catch ex As Exception
            Debug.Print("sisRegisterGroupType - " & ex.Message)
        End Try

    End Sub

    Public Sub sisDeselectAll(ByVal sis As Desktop)

        Try
            ' The call is made without a result, and errors are printed only.
            sis.DeselectAll()
        Catch ex As Exception
            Debug.Print("sisDeselectAll - " & ex.Message)
        End Try

    End Sub

    Public Function sisGetDataset(ByVal sis As Desktop) As Integer

        Dim res As Integer = 0

        Try
            ' Returns 0 on failure. In getListIndex, a failed read therefore matches only when the
            ' dataset being sought is 0.
            res = sis.GetDataset()
        Catch ex As Exception
            Debug.Print("sisGetDataset - " & ex.Message)
            res = 0
        End Try

        Return res
    End Function

    Public Sub sisGetDatasetPrj _
        (ByVal sis As Desktop, _
         ByVal DataSetNo As Integer, _
         ByVal NewProjectionName As String)

        Try
            ' Despite its wording, this calls GetDatasetPrj with the dataset number and the name
            ' given. Errors are printed only.
            sis.GetDatasetPrj(DataSetNo, NewProjectionName)
        Catch ex As Exception
            Debug.Print("sisGetDatasetPrj - " & ex.Message)
        End Try

    End Sub

    Public Sub sisSetDatasetPrj _
       (ByVal sis As Desktop, _
        ByVal DataSetNo As Integer, _
        ByVal ProjectionName As String)

        Try
            ' The projection name is passed to SetDatasetPrj for the dataset given.
            sis.SetDatasetPrj(DataSetNo, ProjectionName)
        Catch ex As Exception
            Debug.Print("sisSetDatasetPrj - " & ex.Message)
        End Try

    End Sub

    Public Function sisGetListItemStr _
        (ByVal sis As Desktop, _
         ByVal listName As String, _
         ByVal itemPosition As Integer, _
         ByVal propertyName As String) _
         As String

        Dim res As String = ""

        Try
            ' An empty string comes back both on failure and when the stored value is empty.
            res = sis.GetListItemStr(listName, itemPosition, propertyName)
        Catch ex As Exception
            Debug.Print("sisGetListItemStr - " & ex.Message)
            res = ""
        End Try

        Return res
    End Function

    Public Function sisGetListItemInt _
        (ByVal sis As Desktop, _
         ByVal listName As String, _
         ByVal itemPosition As Integer, _
         ByVal propertyName As String) _
         As Integer

        Dim res As Integer = 0

        Try
            ' Integer form of sisGetListItemStr, with 0 as the fallback.
            res = sis.GetListItemInt(listName, itemPosition, propertyName)
        Catch ex As Exception
            Debug.Print("sisGetListItemInt - " & ex.Message)
            res = 0
        End Try

        Return res
    End Function

    Public Function sisGetListItemFlt _
        (ByVal sis As Desktop, _
         ByVal listName As String, _
         ByVal itemPosition As Integer, _
         ByVal propertyName As String) _
         As Double

        Dim res As Double = 0.0

        Try
            ' Floating-point form of sisGetListItemStr, with 0.0 as the fallback.
            res = sis.GetListItemFlt(listName, itemPosition, propertyName)
        Catch ex As Exception
            Debug.Print("sisGetListItemFlt - " & ex.Message)
            res = 0.0
        End Try

        Return res
    End Function

    Public Sub sisCreateText _
        (ByVal sis As Desktop, _
         ByVal x As Double, _
         ByVal y As Double, _
         ByVal z As Double, _
         ByVal text As String)

        Try
            ' The text is placed at x, y, z as passed in.
            sis.CreateText(x, y, z, text)
        Catch ex As Exception
            Debug.Print("sisCreateText - " & ex.Message)
        End Try

    End Sub

    Public Sub sisSetViewExtent _
        (ByVal sis As Desktop, _
         ByVal x1 As Double, _
         ByVal y1 As Double, _
         ByVal z1 As Double, _
         ByVal x2 As Double, _
         ByVal y2 As Double, _
         ByVal z2 As Double)

        Try
            ' All six extent values are passed through unchanged.
            sis.SetViewExtent(x1, y1, z1, x2, y2, z2)
        Catch ex As Exception
            Debug.Print("sisSetViewExtent - " & ex.Message)
        End Try

    End Sub

    Public Sub sisDefineNolView(ByVal sis As Desktop, ByVal viewName As String)

        Try
            ' Failures are printed only. The caller gets no result.
            sis.DefineNolView(viewName)
        Catch ex As Exception
            Debug.Print("sisDefineNolView - " & ex.Message)
        End Try

    End Sub

    Public Sub sisCreatePoint _
        (ByVal sis As Desktop, _
         ByVal x As Double, _
         ByVal y As Double, _
         ByVal z As Double, _
         ByVal shape As String, _
         ByVal angle As Double, _
         ByVal scale As Double)

        Try
            ' The point's shape, angle and scale are passed through unchanged.
            sis.CreatePoint(x, y, z, shape, angle, scale)
        Catch ex As Exception
            Debug.Print("sisCreatePoint - " & ex.Message)
        End Try

    End Sub

    Public Sub sisMoveTo _
        (ByVal sis As Desktop, _
         ByVal x As Double, _
         ByVal y As Double, _
         ByVal z As Double)

        ' sisMoveTo, sisLineTo and then sisStoreAsLine or sisStoreAsArea are called in that order.
        ' Each one handles its own errors, so a failure partway through does not stop the later
        ' calls.
        Try
            sis.MoveTo(x, y, z)
        Catch ex As Exception
            Debug.Print("sisMoveTo - " & ex.Message)
        End Try

    End Sub

    Public Sub sisLineTo _
        (ByVal sis As Desktop, _
         ByVal x As Double, _
         ByVal y As Double, _
         ByVal z As Double)

        Try
            ' A failed segment is printed and the sequence carries on.
            sis.LineTo(x, y, z)
        Catch ex As Exception
            Debug.Print("sisLineTo - " & ex.Message)
        End Try

    End Sub

    Public Sub sisStoreAsLine(ByVal sis As Desktop)

        Try
            ' No result is returned, so a failed store is visible only in the debug output.
            sis.StoreAsLine()
        Catch ex As Exception
            Debug.Print("sisStoreAsLine - " & ex.Message)
        End Try

    End Sub

    Public Sub sisStoreAsArea(ByVal sis As Desktop)

        Try
            ' Area counterpart of sisStoreAsLine.
            sis.StoreAsArea()
        Catch ex As Exception
            Debug.Print("sisStoreAsArea - " & ex.Message)
        End Try

    End Sub

    Public Function sisNolCatalog _
        (ByVal sis As Desktop, _
         ByVal objectClass As String, _
         ByVal CurrentNolOnly As Boolean) _
         As String

        ' res starts empty and the Catch does not change it, so a failure returns the empty
        ' string. Splitting that on tabs gives a single empty entry, which the combo helpers skip.
        Dim res As String = ""

        Try
            res = sis.NolCatalog(objectClass, CurrentNolOnly)
        Catch ex As Exception
            Debug.Print("sisNolCatalog - " & ex.Message)
        End Try

        Return res
    End Function

    Public Sub sisDoCommand _
        (ByVal sis As Desktop, _
         ByVal CommandName As String)

        Try
            ' The command name is passed through unchanged, and errors are printed only.
            sis.DoCommand(CommandName)
        Catch ex As Exception
            Debug.Print("sisDoCommand - " & ex.Message)
        End Try

    End Sub

    Public Sub sisCreateClassTreeFilter _
        (ByVal sis As Desktop, _
         ByVal filterName As String, _
         ByVal formula As String)

        Try
            ' Creates the filter from the formula under filterName.
            sis.CreateClassTreeFilter(filterName, formula)
        Catch ex As Exception
            Debug.Print("sisCreateClassTreeFilter - " & ex.Message)
        End Try

    End Sub

    Public Sub sisCreateCircleLocus _
        (ByVal sis As Desktop, _
         ByVal locusName As String, _
         ByVal x As Double, _
         ByVal y As Double, _
         ByVal radius As Double)

        Try
            ' The centre and radius are passed on unchanged.
            sis.CreateCircleLocus(locusName, x, y, radius)
        Catch ex As Exception
            Debug.Print("sisCreateCircleLocus - " & ex.Message)
        End Try

    End Sub

    Public Sub sisInsertSchemaColumn _
        (ByVal sis As Desktop, _
         ByVal formula As String, _
         ByVal columnNo As Integer)

        Try
            ' The formula is inserted at columnNo. A failure is only printed.
            sis.InsertSchemaColumn(formula, columnNo)
        Catch ex As Exception
            Debug.Print("sisInsertSchemaColumn - " & ex.Message)
        End Try

    End Sub

    Public Sub sisRemoveSchemaColumn _
        (ByVal sis As Desktop, _
         ByVal columnNo As Integer)

        Try
            ' Removes the column at columnNo. A failure is only printed.
            sis.RemoveSchemaColumn(columnNo)
        Catch ex As Exception
            Debug.Print("sisRemoveSchemaColumn - " & ex.Message)
        End Try

    End Sub

    Public Sub sisStoreSchema _
        (ByVal sis As Desktop, _
         ByVal schemaName As String)

        Try
            ' Stores the schema under the name given.
            sis.StoreSchema(schemaName)
        Catch ex As Exception
            Debug.Print("sisStoreSchema - " & ex.Message)
        End Try

    End Sub

    Public Sub sisSetOverlaySchema _
        (ByVal sis As Desktop, _
         ByVal overlayPos As Integer, _
         ByVal schemaName As String)

        Try
            ' The overlay position and schema name are passed on unchanged.
            sis.SetOverlaySchema(overlayPos, schemaName)
        Catch ex As Exception
            Debug.Print("sisSetOverlaySchema - " & ex.Message)
        End Try

    End Sub

    Public Sub sisSetOverlayLocus _
        (ByVal sis As Desktop, _
         ByVal overlayPos As Integer, _
         ByVal locusName As String)

        Try
            ' Unlike the sibling filter wrapper, a failure here also opens an exclamation message
            ' box.
            sis.SetOverlayLocus(overlayPos, locusName)
        Catch ex As Exception
            Debug.Print("sisSetOverlayLocus - " & ex.Message)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "sisSetOverlayLocus")
        End Try

    End Sub

    Public Sub sisSetOverlayFilter _
        (ByVal sis As Desktop, _
         ByVal overlayPos As Integer, _
         ByVal filterName As String)

        Try
            ' Errors are printed only, with no message box.
            sis.SetOverlayFilter(overlayPos, filterName)
        Catch ex As Exception
            Debug.Print("sisSetOverlayFilter - " & ex.Message)
        End Try

    End Sub

    Public Sub sisOpenListCursor _
        (ByVal sis As Desktop, _
         ByVal cursorName As String, _
         ByVal listName As String, _
         ByVal fields As String)

        Try
            ' The cursor is named here, and that name is the only link to the later calls to
            ' sisMoveCursor, sisGetCursorValues and sisCloseCursor.
            sis.OpenListCursor(cursorName, listName, fields)
        Catch ex As Exception
            Debug.Print("sisOpenListCursor - " & ex.Message)
        End Try

    End Sub

    Public Sub sisOpenOverlayCursor _
        (ByVal sis As Desktop, _
         ByVal cursorName As String, _
         ByVal overlayPos As Integer, _
         ByVal fields As String, _
         ByVal forwardOnly As Int64)

        Try
            ' forwardOnly is held as Int64 and passed to OpenOverlayCursor unchanged.
            sis.OpenOverlayCursor(cursorName, overlayPos, fields, forwardOnly)
        Catch ex As Exception
            Debug.Print("sisOpenOverlayCursor - " & ex.Message)
        End Try

    End Sub

    Public Sub sisCloseCursor _
        (ByVal sis As Desktop, _
         ByVal cursorName As String)

        Try
            ' Closes the cursor by its name. A failure is only printed.
            sis.CloseCursor(cursorName)
        Catch ex As Exception
            Debug.Print("sisCloseCursor - " & ex.Message)
        End Try

    End Sub

    Public Function sisMoveCursor _
        (ByVal sis As Desktop, _
         ByVal cursorName As String, _
         ByVal nDelta As Integer) As Integer

        Dim nVal As Integer

        Try
            ' Returns 0 on failure, so a loop that stops on 0 also stops when the move throws.
            nVal = sis.MoveCursor(cursorName, nDelta)
        Catch ex As Exception
            Debug.Print("sisMoveCursor - " & ex.Message)
            nVal = 0
        End Try

        Return nVal
    End Function

    Public Function sisGetCursorValues _
        (ByVal sis As Desktop, _
         ByVal cursorName As String, _
         ByVal nField As Int64, _
         ByVal nDelta As Int64, _
         ByVal separator As String, _
         ByVal nullValue As String) As String

        Dim sVal As String

        Try
            ' nField and nDelta are Int64 values passed through unchanged. An empty string comes
            ' back on failure.
            sVal = sis.GetCursorValues(cursorName, nField, nDelta, separator, nullValue)
        Catch ex As Exception
            Debug.Print("sisGetCursorValues - " & ex.Message)
            sVal = ""
        End Try

        Return sVal
    End Function

    Public Function sisGetCursorFieldValues _
        (ByVal sis As Desktop, _
         ByVal cursorName As String, _
         ByVal separator As String, _
         ByVal nullValue As String) As String

        Dim sVal As String

        Try
            ' Same separator and nullValue handling as sisGetCursorValues, with an empty string on
            ' failure.
            sVal = sis.GetCursorFieldValues(cursorName, separator, nullValue)
        Catch ex As Exception
            Debug.Print("sisGetCursorFieldValues - " & ex.Message)
            sVal = ""
        End Try

        Return sVal
    End Function

    Public Function sisDefineRecordset _
        (ByVal sis As Desktop, _
         ByVal rsName As String, _
         ByVal conString As String, _
         ByVal tables As String, _
         ByVal columns As String, _
         ByVal aliases As String, _
         ByVal sqlWhere As String) As Boolean

        Dim res As Boolean

        Try
            ' The connection string, tables, columns, aliases and where clause are all passed
            ' through exactly as given.
            sis.DefineRecordset(rsName, conString, tables, columns, aliases, sqlWhere)
            res = True

        Catch ex As Exception
            Debug.Print("sisDefineRecordset - " & ex.Message)
            ' A failure opens a critical message box as well as returning False.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "sisDefineRecordset")
            res = False
        End Try

        Return res
    End Function

    Public Function sisCreateDbPointOverlay _
        (ByVal sis As Desktop, _
         ByVal OverlayPos As Integer, _
         ByVal projName As String, _
         ByVal rsName As String, _
         ByVal itemClass As String, _
         ByVal XcolIndex As Integer, _
         ByVal YcolIndex As Integer, _
         ByVal IdColIndex As Integer, _
         ByVal CrsColIndex As Integer, _
         ByVal ZcolIndex As Integer, _
         ByVal minusOne As Integer, _
         ByVal span As Double) As Boolean

        Dim res As Boolean

        Try
            ' All eleven values after the Desktop are passed through in order, minusOne included.
            sis.CreateDbPointOverlay(OverlayPos, projName, rsName, itemClass, XcolIndex, YcolIndex, IdColIndex, CrsColIndex, ZcolIndex, minusOne, span)
            res = True

        Catch ex As Exception
            Debug.Print("sisCreateDbPointOverlay - " & ex.Message)
            ' Critical message box plus False, as in sisDefineRecordset.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "sisCreateDbPointOverlay")
            res = False
        End Try

        Return res
    End Function

    Public Sub sisRefreshDataset(ByVal sis As Desktop, ByVal datasetNo As Integer)

        Try
            ' Refreshes the dataset. A failure is only printed.
            sis.RefreshDataset(datasetNo)
        Catch ex As Exception
            Debug.Print("sisRefreshDataset - " & ex.Message)
        End Try

    End Sub

    Public Sub SisCombineFilter _
         (ByVal sis As Desktop, _
          ByVal filterOutput As String, _
          ByVal filter1 As String, _
          ByVal filter2 As String, _
          ByVal mode As Integer)

        Try
            ' mode is passed on without any check.
            sis.CombineFilter(filterOutput, filter1, filter2, mode)
        Catch ex As Exception
            Debug.Print("SisCombineFilter - " & ex.Message)
        End Try

    End Sub

    Public Sub SisCombineLists _
        (ByVal sis As Desktop, _
         ByVal listOutput As String, _
         ByVal list1 As String, _
         ByVal list2 As String, _
         ByVal mode As Integer)

        Try
            ' Same argument order as SisCombineFilter: the output list first, then the two inputs,
            ' then mode.
            sis.CombineLists(listOutput, list1, list2, mode)
        Catch ex As Exception
            Debug.Print("SisCombineLists - " & ex.Message)
        End Try

    End Sub

    Public Function sisMultiRoute _
        (ByVal sis As Desktop, _
         ByVal listOutput As String, _
         ByVal nStart As Integer, _
         ByVal maxNum As Int64, _
         ByVal maxVal As Double, _
         ByVal snapRadius As Double, _
         ByVal formula As String, _
         ByVal filterName As String, _
         ByVal locusNoGo As String) As String

        Dim sVal As String

        Try
            ' maxNum is Int64 while nStart is Integer. Both are passed on unchanged, and an empty
            ' string comes back on failure.
            sVal = sis.MultiRoute(listOutput, nStart, maxNum, maxVal, snapRadius, formula, filterName, locusNoGo)
        Catch ex As Exception
            Debug.Print("sisMultiRoute - " & ex.Message)
            sVal = ""
        End Try

        Return sVal
    End Function

    Public Function sisSnap2D _
        (ByVal sis As Desktop, _
         ByVal x As Double, _
         ByVal y As Double, _
         ByVal snapRadius As Double, _
         ByVal editableOnly As Boolean, _
         ByVal snapCodes As String, _
         ByVal filterName As String, _
         ByVal locusName As String) As String

        Dim sVal As String

        Try
            ' editableOnly is passed as a Boolean. An empty string means either that nothing was
            ' returned or that the call failed.
            sVal = sis.Snap2D(x, y, snapRadius, editableOnly, snapCodes, filterName, locusName)
        Catch ex As Exception
            Debug.Print("sisSnap2D - " & ex.Message)
            sVal = ""
        End Try

        Return sVal
    End Function

    Public Function sisGetClosestVertex _
        (ByVal sis As Desktop, _
         ByVal x As Double, _
         ByVal y As Double, _
         ByVal snapRadius As Double) As String

        Dim sVal As String

        Try
            ' An empty string comes back when the call throws.
            sVal = sis.GetClosestVertex(x, y, snapRadius)
        Catch ex As Exception
            Debug.Print("sisGetClosestVertex - " & ex.Message)
            sVal = ""
        End Try

        Return sVal
    End Function

    Public Sub sisRedraw(ByVal sis As Desktop, ByVal redrawCode As Integer)
        ' redrawCode is passed through unchanged.
        Try
            sis.Redraw(redrawCode)
        Catch ex As Exception
            Debug.Print("sisRedraw - " & ex.Message)
        End Try

    End Sub

    Public Function sisGetNumGeom(ByVal sis As Desktop) As Integer
        Dim nVal As Integer

        ' sisGetNumGeom, SisGetGeomNumPt and SisGetGeomPt return 0, 0 and an empty string on
        ' failure, so a loop bounded by these counts runs zero times.
        Try
            nVal = sis.GetNumGeom()
        Catch ex As Exception
            Debug.Print("sisGetNumGeom - " & ex.Message)
            nVal = 0
        End Try

        Return nVal
    End Function

    Public Function SisGetGeomNumPt _
        (ByVal sis As Desktop, _
         ByVal nGeom As Integer) As Integer
        Dim nVal As Integer

        Try
            ' Returns 0 points on failure.
            nVal = sis.GetGeomNumPt(nGeom)
        Catch ex As Exception
            Debug.Print("SisGetGeomNumPt - " & ex.Message)
            nVal = 0
        End Try

        Return nVal
    End Function

    Public Function SisGetGeomPt _
        (ByVal sis As Desktop, _
         ByVal nGeom As Integer, _
         ByVal nPt As Integer) As String
        Dim sVal As String

        Try
            ' Returns an empty position string on failure.
            sVal = sis.GetGeomPt(nGeom, nPt)
        Catch ex As Exception
            Debug.Print("SisGetGeomPt - " & ex.Message)
            sVal = ""
        End Try

        Return sVal
    End Function

    Public Function sisNolCreate _
    (ByVal sis As Desktop, _
     ByVal NolName As String) As Boolean

        Dim res As Boolean

        Try
            ' If the delete throws, for example because the file is locked, the Catch returns
            ' False before NolCreate is called.
            If File.Exists(NolName) Then File.Delete(NolName) 'not allowed to overwrite
            sis.NolCreate(NolName)

            ' Success is judged by whether the file exists afterwards, not by whether the call
            ' returned. A call that returns without writing the file still gives False.
            If File.Exists(NolName) Then
                res = True
            Else
                res = False
            End If
        Catch ex As Exception
            Debug.Print("sisNolCreate - " & ex.Message)
            res = False
        End Try
        Return res
    End Function

    Public Function sisNolInsert _
        (ByVal sis As Desktop, _
         ByVal NolName As String, _
         ByVal nolPosition As Integer, _
         ByVal nolReadOnly As Boolean) As Boolean

        Dim res As Boolean

        Try
            ' True only means that NolInsert did not throw.
            sis.NolInsert(NolName, nolPosition, nolReadOnly)
            res = True
        Catch ex As Exception
            Debug.Print("sisNolInsert - " & ex.Message)
            res = False
        End Try
        Return res
    End Function

    Public Sub sisNolClose _
    (ByVal sis As Desktop, _
        ByVal nolPosition As Integer, _
        ByVal nolSaveChanges As Boolean)

        Try
            ' nolSaveChanges is passed on unchanged. The caller is not told whether the close
            ' worked.
            sis.NolClose(nolPosition, nolSaveChanges)
        Catch ex As Exception
            Debug.Print("sisNolClose - " & ex.Message)
        End Try
    End Sub

    Public Function sisCreateBufferLocusFromItems _
        (ByVal sis As Desktop, _
         ByVal listName As String, _
         ByVal deleteItems As Boolean, _
         ByVal locusName As String, _
         ByVal radius As Double, _
         ByVal resolution As Double) As Boolean

        Dim res As Boolean

        Try
            ' deleteItems, radius and resolution are passed on unchanged. True only means that no
            ' exception was thrown.
            sis.CreateBufferLocusFromItems(listName, deleteItems, locusName, radius, resolution)
            res = True

        Catch ex As Exception
            Debug.Print("CreateBufferLocusFromItems - " & ex.Message)
            res = False
        End Try

        Return res
    End Function

    Public Function sisGetPosEx _
        (ByVal sis As Desktop, _
         ByRef x As Double, _
         ByRef y As Double, _
         ByRef z As Double) As Integer

        Dim res As Integer

        Try
            ' Returns 0 on failure. Unlike sisSplitPos, the wrapper does not reset x, y and z to
            ' -1.
            res = sis.GetPosEx(x, y, z)
        Catch ex As Exception
            Debug.Print("GetPosEx - " & ex.Message)
            res = 0
        End Try

        Return res
    End Function

    Public Sub sisRecallNolView _
        (ByVal sis As Desktop, _
         ByVal viewName As String)

        Try
            ' Failures are printed only.
            sis.RecallNolView(viewName)
        Catch ex As Exception
            Debug.Print("RecallNolView - " & ex.Message)
        End Try

    End Sub

    Public Sub sisCombineLocus _
        (ByVal sis As Desktop, _
         ByVal locusOutput As String, _
         ByVal locus1 As String, _
         ByVal locus2 As String, _
         ByVal mode As Int32)

        Try
            ' mode is Int32 here, which is the same type as the Integer mode used in the other
            ' combine wrappers.
            sis.CombineLocus(locusOutput, locus1, locus2, mode)
        Catch ex As Exception
            Debug.Print("CombineLocus - " & ex.Message)
        End Try

    End Sub

    Public Function sisGetNumNol(ByVal sis As Desktop) As Integer

        Dim res As Integer

        Try
            ' Returns 0 on failure.
            res = sis.GetNumNol
        Catch ex As Exception
            Debug.Print("GetNumNol - " & ex.Message)
            res = 0
        End Try

        Return res
    End Function

    Public Sub sisDeleteNolObject _
        (ByVal sis As Desktop, _
         ByVal nolPos As Integer, _
         ByVal objectClass As String, _
         ByVal objectName As String)

        Try
            ' Deletes by position, class and name. A failure is only printed.
            sis.DeleteNolObject(nolPos, objectClass, objectName)
        Catch ex As Exception
            Debug.Print("DeleteNolObject - " & ex.Message)
        End Try

    End Sub

    Public Sub sisSelectList _
        (ByVal sis As Desktop, _
         ByVal listName As String)

        Try
            ' Errors are printed only.
            sis.SelectList(listName)
        Catch ex As Exception
            Debug.Print("SelectList - " & ex.Message)
        End Try

    End Sub

    Public Function sisScanGeometry _
        (ByVal sis As Desktop, _
         ByVal listName As String, _
         ByVal geomTest As Integer, _
         ByVal geomMode As Integer, _
         ByVal filterName As String, _
         ByVal locusName As String) As Integer

        Dim res As Integer

        Try
            ' Same fallback of 0 as the other scan wrappers.
            res = sis.ScanGeometry(listName, geomTest, geomMode, filterName, locusName)
        Catch ex As Exception
            Debug.Print("ScanGeometry - " & ex.Message)
            res = 0
        End Try

        Return res
    End Function

    Public Function sisMeasureRoute _
        (ByVal sis As Desktop, _
         ByVal x1 As Double, _
         ByVal y1 As Double, _
         ByVal z1 As Double, _
         ByVal x2 As Double, _
         ByVal y2 As Double, _
         ByVal z2 As Double, _
         ByVal routingFormula As String, _
         ByVal filterName As String, _
         ByVal nogoLocusName As String, _
         ByVal createLine As Boolean) As Double

        Dim res As Double

        Try
            res = sis.MeasureRoute(x1, y1, z1, x2, y2, z2, routingFormula, filterName, nogoLocusName, createLine)
        Catch ex As Exception
            Debug.Print("MeasureRoute - " & ex.Message)
            ' The fallback is -1 rather than 0, so a zero-length route can still be told apart
            ' from a failed one.
            res = -1
        End Try

        Return res
    End Function

    Public Sub populateOverlayListView(ByVal sis As Desktop, ByVal lv As ListView)

        ' The view is cleared first so repeated calls do not add duplicates. Each overlay index
        ' from 0 to _nOverlay& minus 1 becomes one item, so with a count of 3 the items are 0, 1
        ' and 2, and each item's position matches its overlay number.
        lv.Items.Clear()

        ' A failed count read gives 0, so the loop does not run and the view stays empty.
        Dim numOverlays As Integer = sisGetInt(sis, 4, 0, "_nOverlay&")
        For Ovl As Integer = 0 To numOverlays - 1
            Dim overlayName As String = sisGetStr(sis, 5, Ovl, "_name$")
            Dim lvi As New ListViewItem
            lvi.Text = overlayName
            lv.Items.Add(lvi)
        Next
    End Sub

    Public Sub PopulatePrintTemplateCombo(ByVal sis As Desktop, ByVal cb As ComboBox)
        'We need to sort alphabetically and remove blanks lines, so process the list ourselves
        Dim arr As New ArrayList


        ' The catalog is split on tabs. Empty pieces, such as the single one from a failed read,
        ' are dropped before sorting.
        Dim res As String = sisNolCatalog(sis, "APrintTemplate", False)
        Dim acList() As String = Split(res, vbTab)
        For Each printTemplateName As String In acList

            If printTemplateName <> "" Then
                arr.Add(printTemplateName)
            End If

        Next
        ' ArrayList.Sort uses the default comparer, which compares strings by the current culture.
        ' Duplicates are kept, unlike in PopulateNolObjectCombo.
        arr.Sort()
        cb.Items.Clear()
        For Each item As String In arr
            cb.Items.Add(item)
        Next

    End Sub

    Public Function GetOverlayExtent(ByVal sis As Desktop, ByVal OverlayNo As Integer) As String
        ' A dataset number of 0 or below, including the 0 a failed read gives, returns an empty
        ' extent without calling the Desktop.
        Dim datasetNo = sisGetInt(sis, 5, OverlayNo, "_nDataset&")
        If datasetNo > 0 Then
            Return sisGetDatasetExtent(sis, datasetNo)
        Else
            Return ""
        End If

    End Function
    Public Function GetPhotoWorldExtent(ByVal sis As Desktop) As String

        ' Only an item on object type 0 whose _class$ is Photo is handled. Any other class, or a
        ' failed read that gives an empty string, returns empty.
        If sisGetStr(sis, 0, 0, "_class$") <> "Photo" Then Return ""

        Dim photoExtent As String = sisGetExtent(sis)
        If photoExtent = "" Then Return ""

        Dim X1, Y1, Z1, X2, Y2, Z2 As Double
        ' The paper extent is split into two corners. Their z values are not used later, because
        ' the output writes 0 for z.
        If Not sisSplitExtent(sis, X1, Y1, Z1, X2, Y2, Z2, photoExtent) Then Return ""

        ' Each corner is converted on its own, so the result holds the two converted corners in
        ' the same order as the paper extent.
        Dim pos1wld As String = sisGetPhotoWorldPos(sis, X1, Y1)
        Dim pos2wld As String = sisGetPhotoWorldPos(sis, X2, Y2)

        Dim X3, X4 As Double
        Dim Y3, Y4 As Double
        ' Z1 and Z2 only receive the split z values. Just x and y are kept from each position.
        sisSplitPos(sis, X3, Y3, Z1, pos1wld)
        sisSplitPos(sis, X4, Y4, Z2, pos2wld)

        Dim str As New System.Text.StringBuilder
        ' CStr follows the current culture, so a comma decimal separator is swapped for a point.
        ' The six fields are then joined with commas, so corners at 100.5,200 and 150,250 give
        ' 100.5,200,0,150,250,0.
        str.Append(CStr(X3).Replace(",", "."))
        str.Append(",")
        str.Append(CStr(Y3).Replace(",", "."))
        str.Append(",0,")
        str.Append(CStr(X4).Replace(",", "."))
        str.Append(",")
        str.Append(CStr(Y4).Replace(",", "."))
        str.Append(",0")

        Return str.ToString
    End Function
    ''' <summary>
    ''' The photo centre is the midpoint of its paper extent, changed into world coordinates. For
    ''' example, a paper extent of 0,0 to 0.2,0.1 gives a paper centre of 0.1,0.05. The result is
    ''' "x,y,0", and it is empty when the open item is not a Photo or when its extent cannot be
    ''' split.
    ''' </summary>
    Public Function GetPhotoWorldCentre(ByVal sis As Desktop) As String

        If sisGetStr(sis, 0, 0, "_class$") <> "Photo" Then Return ""

        ' The extent string goes straight to sisSplitExtent, and an unsuccessful split ends in an
        ' empty result.
        Dim photoExtent As String = sisGetExtent(sis)

        Dim X1, Y1, Z1, X2, Y2, Z2 As Double
        If Not sisSplitExtent(sis, X1, Y1, Z1, X2, Y2, Z2, photoExtent) Then Return ""

        Dim posWld As String = sisGetPhotoWorldPos(sis, (X1 + X2) / 2, (Y1 + Y2) / 2)

        Dim X3 As Double
        Dim Y3 As Double
        ' Z1 receives the world z, but the string built below always writes 0 for z.
        sisSplitPos(sis, X3, Y3, Z1, posWld)

        Dim str As New System.Text.StringBuilder
        ' Uses the same comma-to-point replacement as GetPhotoWorldExtent, because CStr follows
        ' the current culture.
        str.Append(CStr(X3).Replace(",", "."))
        str.Append(",")
        str.Append(CStr(Y3).Replace(",", "."))
        str.Append(",0")

        Return str.ToString
    End Function

    Public Sub SetRealPhotoCentre(ByVal sis As Desktop, ByVal X As Double, ByVal Y As Double)

        Dim X1, Y1, Z1 As Double
        ' Exits without moving anything when splitting the current centre does not report success.
        If Not sisSplitPos(sis, X1, Y1, Z1, GetPhotoWorldCentre(sis)) Then Exit Sub

        ' X1 + (X - X1) equals X, so the requested point becomes the new centre. For example, a
        ' current centre of 100,200 and a request of 130,180 give offsets 30 and -20, which
        ' produce 130,180. Z1 keeps the 0 written by GetPhotoWorldCentre.
        Dim offsetX As Double = X - X1
        Dim offsetY As Double = Y - Y1

        sisSetPhotoWorldCentre(sis, X1 + offsetX, Y1 + offsetY, Z1)

    End Sub

    Public Function GetOverlayNoFromName(ByVal Sis As Desktop, ByVal OverlayName As String, Optional ByVal IsVisible As Boolean = False) As Integer

        ' -1 marks not found. It is returned when no name matches and also when the count read
        ' fails and gives 0.
        Dim OverlayNo As Integer = -1

        Dim OverlayCount As Integer = sisGetInt(Sis, 4, 0, "_nOverlay&")
        For i As Integer = 0 To OverlayCount - 1
            Dim Status As Integer = sisGetInt(Sis, 5, i, "_status&")
            ' With IsVisible set, overlays whose _status& is 0 are skipped. A failed status read
            ' also gives 0, so those overlays are skipped too.
            If IsVisible And Status = 0 Then
                Continue For
            End If

            Dim Name As String = sisGetStr(Sis, 5, i, "_name$")

            ' The comparison is exact and case-sensitive unless the project sets Option Compare
            ' Text. When names repeat, the lowest matching index is returned.
            If Name = OverlayName Then
                OverlayNo = i
                Exit For
            End If
        Next

        Return OverlayNo

    End Function

    Public Function GetFirstOverlayForDataset(ByVal Sis As Desktop, ByVal datasetNo As Integer, _
                                              Optional ByVal IsVisible As Boolean = False) As Integer

        Dim OverlayCount As Integer = sisGetInt(Sis, 4, 0, "_nOverlay&")
        For ovl As Integer = 0 To OverlayCount - 1
            ' An exception in one overlay's body is printed, and the loop moves on to the next
            ' overlay.
            Try
                Dim Status As Integer = sisGetInt(Sis, 5, ovl, "_status&")
                If IsVisible And Status = 0 Then
                    Continue For
                End If

                Dim ds As Integer = sisGetInt(Sis, 5, ovl, "_nDataset&")
                ' Returns the lowest overlay index that holds the dataset. A datasetNo of 0 also
                ' matches an overlay whose _nDataset& read failed, because that read returns 0.
                If ds = datasetNo Then Return ovl
            Catch ex As Exception
                Debug.Print(String.Format("GetFirstOverlayForDataset '{0}' - {1}", datasetNo, ex.Message))
            End Try
        Next
        ' Reached when no overlay, or no visible overlay, holds the dataset.
        Return -1

    End Function

    Public Function sisGetMetresConversion(ByVal sis As Desktop) As Double

        'There must be a number of quicker ways of doing this
        sisGetViewPrj(sis, "TempPrj")
        ' The view projection is copied under the name TempPrj and then read back as text, so it
        ' can be searched.
        Dim prjNol As String = sisGetImplicitNolObject(sis, "APrj", "TempPrj")

        ' The first UNIT is passed over and the second is used, taking the field after its first
        ' comma. If the text from there is UNIT["X",0.5] then the second field is 0.5] and Val
        ' reads 0.5.
        Dim pfrm As Int16 = InStr(prjNol, "UNIT")
        If pfrm > 0 Then
            ' Searching starts one character after the first match so that the same occurrence is
            ' not found again.
            Dim pto As Int16 = InStr(pfrm + 1, prjNol, "UNIT")
            If pto > 0 Then
                Dim sLine As String = Mid(prjNol, pto)
                Dim units() As String = Split(sLine, ",")
                ' Val reads leading numeric characters with a point as the decimal separator
                ' whatever the culture, and stops at the first character it cannot use. Text with
                ' no leading number gives 0.
                Return Val(units(1))
            Else
                Return 1.0 'default to 1 m possibly dangerous
            End If
        End If

        ' Reached when no UNIT is found, including when the read fails and returns empty text.
        Return 1.0

    End Function

    Public Function createInternalOverlay(ByVal sis As Desktop, ByVal overlayName As String) As Integer
        ' The current overlay count is used as the new position, so with 3 overlays the new one
        ' goes to position 3. It is then made the default overlay, and its position is returned.
        Dim oc As Integer = sisGetInt(sis, 4, 0, "_nOverlay&")
        sisCreateInternalOverlay(sis, overlayName, oc)
        sisSetInt(sis, 4, 0, "_nDefaultOverlay&", oc)
        Return oc
    End Function

    Public Sub PopulateStyleCombo(ByVal sis As Desktop, ByVal objectClass As String, ByVal cb As ComboBox, ByVal selectedObject As String, ByVal folderIgnoreList As String)


        ' Only ABrush and APen are accepted. Any other class shows an error box and leaves the
        ' combo as it was.
        If Not (objectClass = "ABrush" Or objectClass = "APen") Then
            MsgBox("Object class '" & objectClass & "' not recognised in PopulateStyleCombo", MsgBoxStyle.Critical, "Error!")
            Return
        End If

        Dim ignoreFolders As New List(Of String)
        If folderIgnoreList <> "" Then
            ' The ignore list is split on pipes, so Old|Temp gives two names. An empty string
            ' gives none, and then every catalog entry is kept.
            Dim aIgn() As String = folderIgnoreList.Split("|")
            For Each s As String In aIgn
                ignoreFolders.Add(s)
            Next
        End If

        Dim arr As New ArrayList
        Dim found As Boolean = False
        ' This calls NolCatalog on the Desktop directly, with 0 as the second argument, rather
        ' than through sisNolCatalog. An exception here therefore reaches the caller.
        Dim res As String = sis.NolCatalog(objectClass, 0) ' get all NOL object Files
        Dim acList() As String = Split(res, vbTab)
        For Each pren As String In acList
            If pren <> "" Then

                Dim bSkip As Boolean = False
                If ignoreFolders.Count > 0 Then
                    ' Only the text before the first point is compared with the ignore list, and a
                    ' name without a point is always kept. For example, Old.Red is skipped when
                    ' Old is listed, but Old on its own is kept.
                    If pren.Contains(".") Then
                        Dim dp As Integer = pren.IndexOf(".")
                        Dim sub_f As String = pren.Substring(0, dp)

                        For Each s As String In ignoreFolders
                            If sub_f = s Then
                                bSkip = True
                            End If
                        Next
                    End If
                End If

                If Not bSkip Then
                    arr.Add(pren)
                    ' found is set only for names that pass the filter, so an ignored or absent
                    ' selectedObject is never put into the combo text.
                    If pren = selectedObject Then
                        found = True
                    End If
                End If
            End If
        Next
        ' Sorted with the current-culture default comparer. Duplicate names are kept.
        arr.Sort()

        cb.Items.Clear()
        For Each item As String In arr

            cb.Items.Add(item)
        Next

        ' cb.Text is set only when selectedObject is among the items just added.
        If found Then cb.Text = selectedObject
    End Sub

    Public Sub PopulateOverlayCombo(ByVal sis As Desktop, ByVal cb As ComboBox, ByVal overlayToSelect As String)

        cb.Items.Clear()

        Dim idxToSelect As Integer = -1
        Dim numOverlays As Integer = sisGetInt(sis, 4, 0, "_nOverlay&")
        For Ovl As Integer = 0 To numOverlays - 1
            Dim overlayName As String = sisGetStr(sis, 5, Ovl, "_name$")
            cb.Items.Add(overlayName)
            ' When several overlays share a name, the last one wins because idxToSelect is
            ' overwritten each time. Items are added in overlay order, so the item index equals
            ' the overlay number.
            If overlayName = overlayToSelect Then
                idxToSelect = Ovl
            End If

        Next

        ' When no overlay matched, no index is set after the Clear above.
        If idxToSelect > -1 Then cb.SelectedIndex = idxToSelect

    End Sub
    Public Sub PopulateOverlayCheckedListBox(ByVal sis As Desktop, ByVal clb As CheckedListBox)

        ' Items are added unchecked and in overlay order, so each item's index equals its overlay
        ' number.
        clb.Items.Clear()

        Dim idxToSelect As Integer = -1
        Dim numOverlays As Integer = sisGetInt(sis, 4, 0, "_nOverlay&")
        For Ovl As Integer = 0 To numOverlays - 1
            Dim overlayName As String = sisGetStr(sis, 5, Ovl, "_name$")
            clb.Items.Add(overlayName)
        Next

    End Sub

    Public Function CreateLocusFromSelection(ByVal sis As Desktop, ByVal LocusName As String) As Boolean


        ' success starts True and is cleared by either failing step. Steps 4 and 5 still run on
        ' every path, so the list is emptied and the temporary overlay removed either way.
        Dim success As Boolean = True

        'STEP 1. Create a list (called 'SelectedItems') containing the items on the map
        sisCreateListFromSelection(sis, "SelectedItems")

        'STEP 2. Create an (internal) 'temporary' overlay to hold the selected items
        Dim OverlayPos As Integer = sisGetInt(sis, 4, 0, "_nOverlay&")
        ' The count is used as the position, so the temporary overlay goes after the existing
        ' ones. It is made the default before the boolean is created in step 3.
        sisCreateInternalOverlay(sis, "Locus", CShort(OverlayPos))
        sisSetInt(sis, 4, 0, "_nDefaultOverlay&", OverlayPos)

        'STEP 3. Create a boolean containing just the selected items
        If sisCreateBoolean(sis, "SelectedItems", 2) Then

            '3a. Create a locus from any item in the boolean. NB locus default is enclosed by
            If sisCreateLocusFromItem(sis, LocusName, 1, 2) = False Then
                ' The failure is shown in a message box as well as being returned as False.
                MsgBox("Locus could not be created", MsgBoxStyle.Critical, "sisCreateLocusFromItem")
                success = False
            End If

        Else
            ' When the boolean cannot be created, the locus step is skipped entirely and False is
            ' returned.
            MsgBox("Boolean could not be created" & vbCrLf & "CreateBoolean Error", MsgBoxStyle.Critical, "sisCreateBoolean")
            success = False
        End If

        'STEP 4. Empty SelectedItems list
        sisEmptyList(sis, "SelectedItems")

        'STEP 5. Remove the temporary overlay
        sisRemoveOverlay(sis, CShort(OverlayPos))

        Return success
    End Function

    Public Sub PopulateSchemaComboWithFormula(ByVal sis As Desktop, ByVal cb As ComboBox, ByVal OverlayNo As Integer)

        cb.Items.Clear()
        ' A negative overlay number, such as the -1 from GetOverlayNoFromName, leaves the combo
        ' empty and disabled.
        If OverlayNo < 0 Then
            cb.Enabled = False

            Return ' not valid overlay
        End If

        'Load the overlay schema, and then load it in
        sisGetOverlaySchema(sis, OverlayNo, "TempSchema")
        sisLoadSchema(sis, "TempSchema")
        ' The column count and each column's _formula$ are read from object types 11 and 12, after
        ' the schema has been loaded.
        Dim nColumns As Integer = sisGetInt(sis, 11, 0, "_nColumns&") ' number of columns
        For fld As Integer = 0 To nColumns - 1
            Dim FieldName As String = sisGetStr(sis, 12, fld, "_formula$")
            cb.Items.Add(FieldName)
        Next
        cb.Enabled = True
        ' Sorted is set after the items are added. Setting it to True also sorts the items already
        ' present, and Enabled restores a combo disabled by an earlier call.
        cb.Sorted = True

    End Sub


    Public Sub PopulateNolObjectCombo(ByVal sis As Desktop, ByVal objectClass As String, ByVal cb As ComboBox)
        'We need to sort alphabetically and remove blanks lines, so process the list ourselves
        Dim existingList As New List(Of String)


        Dim res As String = sisNolCatalog(sis, objectClass, False)
        Dim acList() As String = Split(res, vbTab)
        For Each objectName As String In acList

            If objectName <> "" Then
                ' Duplicates are removed with List.Contains, which is a linear scan, so each name
                ' appears once: A, B, A gives A, B.
                If Not existingList.Contains(objectName) Then
                    existingList.Add(objectName) ' remove duplicate entries
                End If
            End If

        Next
        ' List(Of String).Sort uses the default string comparer, which follows the current
        ' culture.
        existingList.Sort()
        cb.Items.Clear()
        For Each item As String In existingList
            cb.Items.Add(item)
        Next

    End Sub

    Public Sub getCrsString(ByVal sis As Desktop, ByRef projClass As String, ByRef wkt As String)

        'In GisLink there can be more than one overlay and more than one dataset
        'However if using GL to draw the map, the first dataset we come accross will 
        ' be used to determin the crs
        'This is consistent with the way the nt-client works, but does lead to some 
        ' strange results if you have multiple datasets in different crs.

        projClass = ""
        ' Both outputs are cleared first, so when no overlay qualifies the caller receives two
        ' empty strings.
        wkt = ""

        Dim noOvl As Integer = sisGetInt(sis, 4, 0, "_nOverlay&")
        For ovl As Integer = 0 To noOvl - 1
            Dim dsetName As String = UCase(sisGetStr(sis, 5, ovl, "_name$"))

            ' The name was upper-cased above, so this marker matches in any letter case.
            If dsetName = "<<FAILED TO OPEN DATASET>>" Then
                Continue For
            End If

            Dim MapType As Integer = sisGetInt(sis, 5, ovl, "_status&") 'Calculated, complete or incomplete.

            ' Only overlays with _status& above 0 are considered. A value of 0, including from a
            ' failed read, is passed over.
            If MapType > 0 Then
                'Found a valid dataset
                'Use first overlay for name
                Dim datasetNo As Integer = sisGetInt(sis, 5, ovl, "_nDataset&")

                'NB breaks if another object interferes - NtCon!

                wkt = sisGetStr(sis, 6, datasetNo, "_projection$")
                ' The pattern lazily captures the text inside the first pair of double quotes, so
                ' PROJCS["Name A",GEOGCS["B"]] gives Name A. If there are no quotes the match
                ' fails, Value is empty, and no exception is raised.
                Dim re As New System.Text.RegularExpressions.Regex("""(?<Proj>.*?)""")
                Try

                    projClass = re.Match(wkt).Groups("Proj").Value


                Catch ex As Exception
                    wkt = "" ' do not worry if WKT string not available
                    Continue For

                End Try
                ' The loop stops at the first qualifying overlay, even when its projection text
                ' was empty.
                Exit For ' found a valid dataset with - will exit loop
            End If

        Next


    End Sub

    Public Function getListIndex(ByVal sis As Desktop, ByVal listName As String, ByVal itemId As Integer, ByVal itemDataset As Integer) As Integer
        Dim listSize As Integer = sisGetListSize(sis, listName)
        ' An empty list, or a failed size read, returns -1 without opening anything.
        If listSize = 0 Then
            Return -1
        End If

        ' The last item is checked first. If it does not match, the full scan below starts again
        ' from position 0 and checks the last item a second time.
        sisOpenList(sis, listName, listSize - 1)

        Dim tmpId As Integer
        Dim tmpDs As Integer
        tmpId = sisGetInt(sis, 0, 0, "_id&")
        tmpDs = sisGetDataset(sis)
        ' A match needs both _id& and the dataset to equal the arguments, so the same id in a
        ' different dataset is not taken as a match.
        If tmpId = itemId And tmpDs = itemDataset Then
            ' it is the last one on the list - great we can stop here
            Return listSize - 1
        End If
        ' Need to search list
        For i As Integer = 0 To listSize - 1
            sisOpenList(sis, listName, i)

            tmpId = sisGetInt(sis, 0, 0, "_id&")
            tmpDs = sisGetDataset(sis)
            ' Returns the first matching position counted from the start. If the loop ends without
            ' a match, -1 is returned.
            If tmpId = itemId And tmpDs = itemDataset Then
                Return i

            End If
        Next
        ' could not find list - should not happen!
        Return -1

    End Function

End Module
