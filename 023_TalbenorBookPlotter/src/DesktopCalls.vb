' Wraps calls on the GIS desktop object in Try/Catch blocks, so that a failed call becomes a
' neutral result (0, False, an empty string, -1 or a caller-supplied default) or is ignored. A few
' wrappers show the exception text in a message box before giving up. Higher-level helpers at the
' end chain these wrappers: they open list items, read properties by numeric object type and
' index, and fill Windows Forms combo and checked list boxes from catalogs, overlays and schemas.
' Some of these helpers depend on desktop state left by an earlier call, such as the item made
' current by OpenList or the schema named in GetOverlaySchema and LoadSchema, so the order of
' calls matters. Extents and positions are parsed with the thread culture switched to invariant
' for the length of the call.
Imports System.Text.RegularExpressions
Imports System.IO
Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' Friend scope keeps these helpers inside this assembly. Every member takes the Desktop instance
''' as its first argument, and the module keeps no fields, so all state lives in the desktop object
''' itself.
''' </summary>
Friend Module DesktopCalls

    ''' <summary>
    ''' Assigning False to the Integer result stores 0, so a failed read can't be told apart from a
    ''' property whose value really is 0. Loops written as 0 To ReadInt(...) - 1 therefore run zero
    ''' times when the count can't be read.
    ''' </summary>
    Public Function ReadInt(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objType As Short, ByVal index As Integer, ByVal propName As String) As Integer
        Try
            ReadInt = desktop.GetInt(objType, index, propName)
        Catch
            ReadInt = False
        End Try
    End Function

    ''' <summary>
    ''' On failure False converts to 0.0 for the Double result, and nothing is raised or logged.
    ''' </summary>
    Public Function ReadDouble(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objType As Short, ByVal index As Integer, ByVal propName As String) As Double
        Try
            ReadDouble = desktop.GetFlt(objType, index, propName)
        Catch
            ReadDouble = False
        End Try
    End Function

    ''' <summary>
    ''' Any exception, whether from an unknown property name, a bad index or a wrong object type,
    ''' yields an empty string. Comparisons against expected names then fail quietly instead of
    ''' throwing.
    ''' </summary>
    Public Function ReadString(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objType As Short, ByVal index As Integer, ByVal propName As String) As String
        Try
            ReadString = desktop.GetStr(objType, index, propName)
        Catch
            ReadString = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' GetProperty returns an untyped value that CType turns into a String. If the conversion
    ''' throws, that happens inside the Try, so a property that can't be converted also yields an
    ''' empty string.
    ''' </summary>
    Public Function ReadProperty(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objType As Short, ByVal index As Integer, ByVal propName As String) As String
        Try
            ReadProperty = CType(desktop.GetProperty(objType, index, propName), String)
        Catch
            ReadProperty = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Errors from SetStr are swallowed, so the caller gets no sign that the write did not happen.
    ''' The other setters below with an empty Catch behave the same way.
    ''' </summary>
    Public Sub WriteString(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objType As Short, ByVal index As Integer, ByVal propName As String, ByVal value As String)
        Try
            desktop.SetStr(objType, index, propName, value)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Same silent behaviour for integers; TestItemInsertion uses this to store the overlay count
    ''' before its Boolean test.
    ''' </summary>
    Public Sub WriteInt(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objType As Short, ByVal index As Integer, ByVal propName As String, ByVal value As Integer)
        Try
            desktop.SetInt(objType, index, propName, value)
        Catch
        End Try
    End Sub

    Public Sub WriteDouble(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objType As Short, ByVal index As Integer, ByVal propName As String, ByVal value As Double)
        Try
            desktop.SetFlt(objType, index, propName, value)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The value is typed Object, so any kind of value can be handed on unchanged to SetProperty.
    ''' </summary>
    Public Sub WriteProperty(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objType As Short, ByVal index As Integer, ByVal propName As String, ByVal value As Object)
        Try
            desktop.SetProperty(objType, index, propName, value)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Removing a property that is absent, or any other failure, is ignored.
    ''' </summary>
    Public Sub RemoveProperty(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objType As Short, ByVal index As Integer, ByVal propName As String)
        Try
            desktop.RemoveProperty(objType, index, propName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when the expression can't be evaluated, which is the same result as an expression
    ''' that evaluates to 0.
    ''' </summary>
    Public Function EvaluateInt(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objType As Short, ByVal index As Integer, ByVal expression As String) As Integer
        Try
            EvaluateInt = desktop.EvaluateInt(objType, index, expression)
        Catch
            EvaluateInt = 0
        End Try
    End Function

    ''' <summary>
    ''' The Double counterpart returns 0.0 on failure.
    ''' </summary>
    Public Function EvaluateDouble(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objType As Short, ByVal index As Integer, ByVal expression As String) As Double
        Try
            EvaluateDouble = desktop.EvaluateFlt(objType, index, expression)
        Catch
            EvaluateDouble = 0
        End Try
    End Function

    ''' <summary>
    ''' Goes through the untyped Evaluate call and converts whatever it returns with CType, whereas
    ''' EvaluateString uses the string-typed call directly. Both give an empty string on failure.
    ''' </summary>
    Public Function EvaluateText(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objType As Short, ByVal index As Integer, ByVal expression As String) As String
        Try
            EvaluateText = CType(desktop.Evaluate(objType, index, expression), String)
        Catch
            EvaluateText = String.Empty
        End Try
    End Function

    Public Function EvaluateString(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objType As Short, ByVal index As Integer, ByVal expression As String) As String
        Try
            EvaluateString = desktop.EvaluateStr(objType, index, expression)
        Catch
            EvaluateString = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' False converts to 0 on failure, so a missing list and an empty list look the same to
    ''' callers. FindMatchingIndex treats that 0 as "nothing to search" and returns -1.
    ''' </summary>
    Public Function GetListCount(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String) As Integer
        Try
            GetListCount = desktop.GetListSize(listName)
        Catch
            GetListCount = False
        End Try
    End Function

    ''' <summary>
    ''' Failures are ignored. TestItemInsertion calls this during cleanup whether or not its test
    ''' succeeded.
    ''' </summary>
    Public Sub ClearList(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String)
        Try
            desktop.EmptyList(listName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The listName argument is handed to Delete unchanged; errors are ignored.
    ''' </summary>
    Public Sub DeleteItem(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String)
        Try
            desktop.Delete(listName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Errors from CopyListItems are swallowed.
    ''' </summary>
    Public Sub CopyList(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String)
        Try
            desktop.CopyListItems(listName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when the axes type can't be read.
    ''' </summary>
    Public Function GetAxesType(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop) As Integer
        Try
            GetAxesType = desktop.GetAxesType()
        Catch
            GetAxesType = 0
        End Try
    End Function

    ''' <summary>
    ''' Errors from Compose are swallowed.
    ''' </summary>
    Public Sub ComposeItems(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop)
        Try
            desktop.Compose()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' GetNumSel's result is narrowed to Integer with CType. A failure reads as 0, which callers
    ''' can't distinguish from an empty selection.
    ''' </summary>
    Public Function GetSelectionCount(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop) As Integer
        Try
            GetSelectionCount = CType(desktop.GetNumSel(), Integer)
        Catch
            GetSelectionCount = 0
        End Try
    End Function

    ''' <summary>
    ''' Falls back to defaultValue on failure, so the caller receives the same string it would get
    ''' for a missing key when the library honours the default.
    ''' </summary>
    Public Function GetProfileString(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal key As String, ByVal defaultValue As String) As String
        Try
            GetProfileString = desktop.GetProfileStr(key, defaultValue)
        Catch
            GetProfileString = defaultValue
        End Try
    End Function

    ''' <summary>
    ''' A failed profile write is silent, so the next GetProfileString may still return the old
    ''' value or the default.
    ''' </summary>
    Public Sub SetProfileString(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal key As String, ByVal value As String)
        Try
            desktop.SetProfileStr(key, value)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns the dataset extent as text, or an empty string on failure. Passing that empty string
    ''' on to TrySplitExtent leads to its failure path.
    ''' </summary>
    Public Function GetDatasetExtent(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal dataset As Integer) As String
        Try
            GetDatasetExtent = desktop.GetDatasetExtent(dataset)
        Catch
            GetDatasetExtent = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Parses an extent string into two corner points through the six ByRef outputs. Returns True
    ''' only when SplitExtent itself returns True.
    ''' </summary>
    Public Function TrySplitExtent(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByVal extent As String) As Boolean
        TrySplitExtent = False
        ' The caller's culture is saved here so it can be restored after parsing.
        Dim orig As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Switching to the invariant culture makes any culture-sensitive number parsing inside
        ' SplitExtent read "." as the decimal point, whatever the user's regional settings are.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try
            ' Comparing with True coerces the library's return value to Boolean.
            TrySplitExtent = desktop.SplitExtent(x1, y1, z1, x2, y2, z2, extent) = True
        Catch
            ' On an exception, all six outputs are set to -1 so the caller never sees half-filled
            ' coordinates.
            x1 = -1.0#
            y1 = -1.0#
            z1 = -1.0#
            x2 = -1.0#
            y2 = -1.0#
            z2 = -1.0#
            TrySplitExtent = False
        End Try
        ' The Catch swallows every exception, so this restore is reached on both paths and the
        ' thread culture is never left as invariant.
        Threading.Thread.CurrentThread.CurrentCulture = orig
    End Function

    ''' <summary>
    ''' The three-coordinate counterpart of TrySplitExtent, with the same culture switch and
    ''' restore. On an exception x, y and z become -1.
    ''' </summary>
    Public Function TrySplitPosition(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByVal position As String) As Boolean
        TrySplitPosition = False
        Dim orig As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try
            TrySplitPosition = desktop.SplitPos(x, y, z, position) = True
        Catch
            x = -1.0#
            y = -1.0#
            z = -1.0#
            TrySplitPosition = False
        End Try
        Threading.Thread.CurrentThread.CurrentCulture = orig
    End Function

    ''' <summary>
    ''' Returns the current extent as text for TrySplitExtent, which is how GetCentreCoordinatesText
    ''' uses it. Returns an empty string on failure.
    ''' </summary>
    Public Function GetExtent(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop) As String
        Try
            GetExtent = desktop.GetExtent()
        Catch
            GetExtent = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' The result is a position string that GetCentreCoordinatesText passes to TrySplitPosition.
    ''' Returns an empty string on failure.
    ''' </summary>
    Public Function GetPhotoWorldPosition(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal x As Double, ByVal y As Double) As String
        Try
            GetPhotoWorldPosition = desktop.GetPhotoWorldPos(x, y)
        Catch
            GetPhotoWorldPosition = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string on failure, just like GetExtent.
    ''' </summary>
    Public Function GetDisplayExtent(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop) As String
        Try
            GetDisplayExtent = desktop.GetDisplayExtent()
        Catch
            GetDisplayExtent = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' The extent of the named list as text; returns an empty string when the list is missing or
    ''' the call fails.
    ''' </summary>
    Public Function GetListExtent(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String) As String
        Try
            GetListExtent = desktop.GetListExtent(listName)
        Catch
            GetListExtent = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' TestItemInsertion uses this to capture the current selection into a working list before
    ''' running its Boolean operation.
    ''' </summary>
    Public Sub CreateListFromSelection(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String)
        Try
            desktop.CreateListFromSelection(listName)
        Catch
        End Try
    End Sub

    Public Sub SetPhotoWorldCentre(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Try
            desktop.SetPhotoWorldCentre(x, y, z)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Corner coordinates are passed through unchanged, and failures are ignored.
    ''' </summary>
    Public Sub CreatePhoto(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        Try
            desktop.CreatePhoto(x1, y1, x2, y2)
        Catch
        End Try
    End Sub

    Public Sub UpdateItem(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop)
        Try
            desktop.UpdateItem()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Success means only that CreatePropertyFilter did not throw. No check is made on the filter
    ''' it produced.
    ''' </summary>
    Public Function TryCreatePropertyFilter(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal filterName As String, ByVal expression As String) As Boolean
        Try
            desktop.CreatePropertyFilter(filterName, expression)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The initial False (0) is replaced either by Scan's result or by 0 in the Catch, so the
    ''' result is 0 whenever scanning fails.
    ''' </summary>
    Public Function ScanItems(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal filter As String, ByVal locus As String, ByVal source As String) As Integer
        ScanItems = False
        Try
            ScanItems = desktop.Scan(listName, filter, locus, source)
        Catch
            ScanItems = 0
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as ScanItems, but limited to one overlay index.
    ''' </summary>
    Public Function ScanOverlay(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal overlay As Integer, ByVal filter As String, ByVal locus As String) As Integer
        ScanOverlay = False
        Try
            ScanOverlay = desktop.ScanOverlay(listName, overlay, filter, locus)
        Catch
            ScanOverlay = 0
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, limited to one dataset.
    ''' </summary>
    Public Function ScanDataset(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal dataset As Integer, ByVal filter As String, ByVal locus As String) As Integer
        ScanDataset = False
        Try
            ScanDataset = desktop.ScanDataset(listName, dataset, filter, locus)
        Catch
            ScanDataset = 0
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, scanning the items of sourceList into listName.
    ''' </summary>
    Public Function ScanList(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal sourceList As String, ByVal filter As String, ByVal locus As String) As Integer
        ScanList = False
        Try
            ScanList = desktop.ScanList(listName, sourceList, filter, locus)
        Catch
            ScanList = 0
        End Try
    End Function

    ''' <summary>
    ''' FindMatchingIndex opens list items this way and then reads the opened item through object
    ''' type 0 and index 0. Callers depend on that pairing.
    ''' </summary>
    Public Sub OpenList(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal index As Integer)
        Try
            desktop.OpenList(listName, index)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The offsets, angle and scale are passed through unchanged; errors are ignored.
    ''' </summary>
    Public Sub MoveList(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal dx As Double, ByVal dy As Double, ByVal dz As Double, ByVal angle As Double, ByVal scale As Double)
        Try
            desktop.MoveList(listName, dx, dy, dz, angle, scale)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The selection counterpart of OpenList; index is handed to OpenSel as is.
    ''' </summary>
    Public Sub OpenSelection(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal index As Integer)
        Try
            desktop.OpenSel(index)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The overlay index and list name are handed on as is; a failure leaves no list and gives no
    ''' sign.
    ''' </summary>
    Public Sub CreateListFromOverlay(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal overlay As Integer, ByVal listName As String)
        Try
            desktop.CreateListFromOverlay(overlay, listName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' PopulateSortedCombo calls this and then LoadSchema with the same schema name before it reads
    ''' the column entries through object types 11 and 12.
    ''' </summary>
    Public Sub GetOverlaySchema(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal overlay As Integer, ByVal schemaName As String)
        Try
            desktop.GetOverlaySchema(overlay, schemaName)
        Catch
        End Try
    End Sub

    Public Sub LoadSchema(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal schemaName As String)
        Try
            desktop.LoadSchema(schemaName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' GetScaleValue calls this and then asks GetImplicitNolObject for an object whose type string
    ''' is this same projection name.
    ''' </summary>
    Public Sub GetViewProjection(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal projectionName As String)
        Try
            desktop.GetViewPrj(projectionName)
        Catch
        End Try
    End Sub

    Public Sub SetViewProjection(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal projectionName As String)
        Try
            desktop.SetViewPrj(projectionName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Pre-set to empty, and reset to empty in the Catch, so the result is a defined string on
    ''' every path.
    ''' </summary>
    Public Function GetImplicitNolObject(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objectName As String, ByVal objectType As String) As String
        GetImplicitNolObject = String.Empty
        Try
            GetImplicitNolObject = desktop.GetImplicitNolObject(objectName, objectType)
        Catch
            GetImplicitNolObject = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' TestItemInsertion passes the current overlay count as the position, which places the new
    ''' overlay after the existing indices 0 to count-1. It later removes the overlay by that same
    ''' position.
    ''' </summary>
    Public Sub CreateInternalOverlay(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal overlayName As String, ByVal position As Integer)
        Try
            desktop.CreateInternalOverlay(overlayName, position)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Failures are ignored. If the overlay indices have shifted in the meantime, the overlay at
    ''' this index is the one removed.
    ''' </summary>
    Public Sub RemoveOverlay(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal overlay As Integer)
        Try
            desktop.RemoveOverlay(overlay)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new overlay at position from sourceOverlay through the named filter; errors are
    ''' ignored.
    ''' </summary>
    Public Sub CreateFilteredOverlay(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal sourceOverlay As Integer, ByVal position As Integer, ByVal overlayName As String, ByVal filter As String)
        Try
            desktop.CreateFilteredOverlay(sourceOverlay, position, overlayName, filter)
        Catch
        End Try
    End Sub

    Public Sub CreateRectangle(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        Try
            desktop.CreateRectangle(x1, y1, x2, y2)
        Catch
        End Try
    End Sub

    Public Sub CreateGroup(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal groupName As String)
        Try
            desktop.CreateGroup(groupName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' deleteItems is passed through to the library unchanged.
    ''' </summary>
    Public Sub CreateGroupFromItems(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal deleteItems As Boolean, ByVal groupName As String)
        Try
            desktop.CreateGroupFromItems(listName, deleteItems, groupName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Unlike most wrappers, a failure here is reported to the user in a message box showing the
    ''' exception text. The exception is then swallowed.
    ''' </summary>
    Public Sub DefineNolItem(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal itemName As String)
        Try
            desktop.DefineNolItem(itemName)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ResourceStrings.GetString(-268112723))
        End Try
    End Sub

    ''' <summary>
    ''' The theme wrappers are silent on failure, so a failed CreateLabelTheme or
    ''' CreateIndividualTheme followed by StoreTheme stores whatever theme the desktop already
    ''' holds.
    ''' </summary>
    Public Sub CreateLabelTheme(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal expression As String)
        Try
            desktop.CreateLabelTheme(expression)
        Catch
        End Try
    End Sub

    Public Sub CreateIndividualTheme(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal expression As String, ByVal flags As Integer)
        Try
            desktop.CreateIndividualTheme(expression, flags)
        Catch
        End Try
    End Sub

    Public Sub StoreTheme(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal themeName As String)
        Try
            desktop.StoreTheme(themeName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The overlay index, theme name and position are passed through unchanged.
    ''' </summary>
    Public Sub InsertOverlayTheme(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal overlay As Integer, ByVal themeName As String, ByVal position As Integer)
        Try
            desktop.InsertOverlayTheme(overlay, themeName, position)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The list attribute setters below share the silent-failure behaviour of the single-item
    ''' setters.
    ''' </summary>
    Public Sub SetListString(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal propName As String, ByVal value As String)
        Try
            desktop.SetListStr(listName, propName, value)
        Catch
        End Try
    End Sub

    Public Sub SetListInt(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal propName As String, ByVal value As Integer)
        Try
            desktop.SetListInt(listName, propName, value)
        Catch
        End Try
    End Sub

    Public Sub SetListFloat(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal propName As String, ByVal value As Double)
        Try
            desktop.SetListFlt(listName, propName, value)
        Catch
        End Try
    End Sub

    Public Sub RemoveListAttribute(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal propName As String)
        Try
            desktop.RemoveListAtt(listName, propName)
        Catch
        End Try
    End Sub

    Public Sub SetListFormula(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal propName As String, ByVal formula As String)
        Try
            desktop.SetListFormula(listName, propName, formula)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The corners, key map name, overlays and options are passed through unchanged.
    ''' </summary>
    Public Sub CreateKeyMap(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal keyMap As String, ByVal overlays As String, ByVal options As String)
        Try
            desktop.CreateKeyMap(x1, y1, x2, y2, keyMap, overlays, options)
        Catch
        End Try
    End Sub

    Public Sub AddToList(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String)
        Try
            desktop.AddToList(listName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only if CreateBoolean didn't throw. TestItemInsertion passes operation 2 and
    ''' uses a False result to report an error.
    ''' </summary>
    Public Function TryCreateBoolean(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal operation As Integer) As Boolean
        Try
            desktop.CreateBoolean(listName, operation)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' TestItemInsertion calls this with geomTest 1 and testMode 2 right after a successful Boolean
    ''' operation.
    ''' </summary>
    Public Function TryCreateLocusFromItem(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal locusName As String, ByVal geomTest As Integer, ByVal testMode As Integer) As Boolean
        Try
            desktop.CreateLocusFromItem(locusName, geomTest, testMode)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates a rectangular locus from two corners; errors are ignored.
    ''' </summary>
    Public Sub CreateRectLocus(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal locusName As String, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        Try
            desktop.CreateRectLocus(locusName, x1, y1, x2, y2)
        Catch
        End Try
    End Sub

    Public Sub ChangeLocusTestMode(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal locusName As String, ByVal geomTest As Integer, ByVal testMode As Integer)
        Try
            desktop.ChangeLocusTestMode(locusName, geomTest, testMode)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Shows the exception message before returning False, so callers need not report the failure
    ''' again.
    ''' </summary>
    Public Function TryExportJpeg(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal fileName As String, ByVal width As Integer, ByVal height As Integer) As Boolean
        Try
            desktop.ExportJpeg(fileName, width, height)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ResourceStrings.GetString(-268137616))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same reporting pattern as TryExportJpeg, with its own message box caption.
    ''' </summary>
    Public Function TryExportPdf(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal fileName As String, ByVal paperFormat As String, ByVal parameters As String) As Boolean
        Try
            desktop.ExportPdf(fileName, paperFormat, parameters)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ResourceStrings.GetString(-268137640))
            Return False
        End Try
    End Function

    Public Sub RegisterGroupType(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal groupType As String)
        Try
            desktop.RegisterGroupType(groupType)
        Catch
        End Try
    End Sub

    Public Sub DeselectAll(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop)
        Try
            desktop.DeselectAll()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 (False) on failure. FindMatchingIndex compares this value with the dataset it is
    ''' looking for, so a failed read only matches a dataset id of 0.
    ''' </summary>
    Public Function GetDatasetId(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop) As Integer
        GetDatasetId = False
        Try
            GetDatasetId = desktop.GetDataset()
        Catch
            GetDatasetId = False
        End Try
    End Function

    ''' <summary>
    ''' Failures are ignored.
    ''' </summary>
    Public Sub GetDatasetProjection(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal dataset As Integer, ByVal projectionName As String)
        Try
            desktop.GetDatasetPrj(dataset, projectionName)
        Catch
        End Try
    End Sub

    Public Sub SetDatasetProjection(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal dataset As Integer, ByVal projectionName As String)
        Try
            desktop.SetDatasetPrj(dataset, projectionName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string whether the list, index or property is missing.
    ''' </summary>
    Public Function GetListItemText(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal index As Integer, ByVal propName As String) As String
        GetListItemText = String.Empty
        Try
            GetListItemText = desktop.GetListItemStr(listName, index, propName)
        Catch
            GetListItemText = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' False gives 0 when the read fails.
    ''' </summary>
    Public Function GetListItemInt(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal index As Integer, ByVal propName As String) As Integer
        GetListItemInt = False
        Try
            GetListItemInt = desktop.GetListItemInt(listName, index, propName)
        Catch
            GetListItemInt = False
        End Try
    End Function

    ''' <summary>
    ''' Same default of 0 for the Double read.
    ''' </summary>
    Public Function GetListItemDouble(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal index As Integer, ByVal propName As String) As Double
        GetListItemDouble = False
        Try
            GetListItemDouble = desktop.GetListItemFlt(listName, index, propName)
        Catch
            GetListItemDouble = False
        End Try
    End Function

    ''' <summary>
    ''' The coordinates and text are passed to CreateText unchanged; errors are ignored.
    ''' </summary>
    Public Sub CreateText(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal text As String)
        Try
            desktop.CreateText(x, y, z, text)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Errors are ignored, so the view keeps its previous extent when the call fails.
    ''' </summary>
    Public Sub SetViewExtent(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double)
        Try
            desktop.SetViewExtent(x1, y1, z1, x2, y2, z2)
        Catch
        End Try
    End Sub

    Public Sub DefineNolView(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal viewName As String)
        Try
            desktop.DefineNolView(viewName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Symbol, angle and scale are handed to CreatePoint unchanged.
    ''' </summary>
    Public Sub CreatePoint(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal symbol As String, ByVal angle As Double, ByVal scale As Double)
        Try
            desktop.CreatePoint(x, y, z, symbol, angle, scale)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' MoveTo, LineTo and then StoreAsLine or StoreAsArea form one drawing sequence on the desktop.
    ''' Each step swallows its own errors, so a failed step just leaves the shape incomplete.
    ''' </summary>
    Public Sub MoveTo(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Try
            desktop.MoveTo(x, y, z)
        Catch
        End Try
    End Sub

    Public Sub LineTo(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Try
            desktop.LineTo(x, y, z)
        Catch
        End Try
    End Sub

    Public Sub StoreAsLine(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop)
        Try
            desktop.StoreAsLine()
        Catch
        End Try
    End Sub

    Public Sub StoreAsArea(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop)
        Try
            desktop.StoreAsArea()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Starts empty, and the empty Catch leaves it that way. Splitting an empty string with VB's
    ''' Split gives one empty element, which the callers' non-empty filters drop.
    ''' </summary>
    Public Function NolCatalog(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal objectType As String, ByVal includeHidden As Boolean) As String
        NolCatalog = String.Empty
        Try
            NolCatalog = desktop.NolCatalog(objectType, includeHidden)
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Any command error is swallowed, so the caller can't tell whether the command ran.
    ''' </summary>
    Public Sub RunCommand(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal command As String)
        Try
            desktop.DoCommand(command)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Failures are ignored.
    ''' </summary>
    Public Sub CreateClassTreeFilter(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal filterName As String, ByVal classes As String)
        Try
            desktop.CreateClassTreeFilter(filterName, classes)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Creates a circular locus with the given centre and radius; errors are ignored.
    ''' </summary>
    Public Sub CreateCircleLocus(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal locusName As String, ByVal x As Double, ByVal y As Double, ByVal radius As Double)
        Try
            desktop.CreateCircleLocus(locusName, x, y, radius)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The schema column helpers are silent on failure. A later StoreSchema stores whatever columns
    ''' actually exist.
    ''' </summary>
    Public Sub InsertSchemaColumn(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal columnName As String, ByVal position As Integer)
        Try
            desktop.InsertSchemaColumn(columnName, position)
        Catch
        End Try
    End Sub

    Public Sub RemoveSchemaColumn(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal position As Integer)
        Try
            desktop.RemoveSchemaColumn(position)
        Catch
        End Try
    End Sub

    Public Sub StoreSchema(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal schemaName As String)
        Try
            desktop.StoreSchema(schemaName)
        Catch
        End Try
    End Sub

    Public Sub SetOverlaySchema(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal overlay As Integer, ByVal schemaName As String)
        Try
            desktop.SetOverlaySchema(overlay, schemaName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reports a failure in a message box with the exception text, then swallows the exception.
    ''' </summary>
    Public Sub SetOverlayLocus(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal overlay As Integer, ByVal locusName As String)
        Try
            desktop.SetOverlayLocus(overlay, locusName)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ResourceStrings.GetString(-268112716))
        End Try
    End Sub

    Public Sub SetOverlayFilter(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal overlay As Integer, ByVal filterName As String)
        Try
            desktop.SetOverlayFilter(overlay, filterName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A cursor is addressed by its name in the later MoveCursor, GetCursorValues,
    ''' GetCursorFieldValues and CloseCursor calls. Opening one here is what makes those names
    ''' valid.
    ''' </summary>
    Public Sub OpenListCursor(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal cursorName As String, ByVal listName As String, ByVal fields As String)
        Try
            desktop.OpenListCursor(cursorName, listName, fields)
        Catch
        End Try
    End Sub

    Public Sub OpenOverlayCursor(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal cursorName As String, ByVal overlay As Integer, ByVal fields As String, ByVal flags As Long)
        Try
            desktop.OpenOverlayCursor(cursorName, overlay, fields, flags)
        Catch
        End Try
    End Sub

    Public Sub CloseCursor(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal cursorName As String)
        Try
            desktop.CloseCursor(cursorName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 on failure, which callers can't distinguish from a real result of 0.
    ''' </summary>
    Public Function MoveCursor(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal cursorName As String, ByVal offset As Integer) As Integer
        Try
            MoveCursor = desktop.MoveCursor(cursorName, offset)
        Catch
            MoveCursor = 0
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string on failure, the same as a page with no values.
    ''' </summary>
    Public Function GetCursorValues(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal cursorName As String, ByVal first As Long, ByVal count As Long, ByVal fields As String, ByVal separator As String) As String
        Try
            GetCursorValues = desktop.GetCursorValues(cursorName, first, count, fields, separator)
        Catch
            GetCursorValues = String.Empty
        End Try
    End Function

    Public Function GetCursorFieldValues(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal cursorName As String, ByVal fields As String, ByVal separator As String) As String
        Try
            GetCursorFieldValues = desktop.GetCursorFieldValues(cursorName, fields, separator)
        Catch
            GetCursorFieldValues = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Uses a Critical message box, rather than the Exclamation style of the export helpers, before
    ''' returning False.
    ''' </summary>
    Public Function TryDefineRecordset(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal recordsetName As String, ByVal connection As String, ByVal table As String, ByVal keyColumn As String, ByVal fields As String, ByVal options As String) As Boolean
        Try
            desktop.DefineRecordset(recordsetName, connection, table, keyColumn, fields, options)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, ResourceStrings.GetString(-268113059))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Every column index, flag and the scale are passed through unchanged. A failure is shown as a
    ''' Critical message box and gives False.
    ''' </summary>
    Public Function TryCreateDbPointOverlay(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal position As Integer, ByVal overlayName As String, ByVal recordsetName As String, ByVal keyColumn As String, ByVal xColumn As Integer, ByVal yColumn As Integer, ByVal zColumn As Integer, ByVal flags1 As Integer, ByVal flags2 As Integer, ByVal flags3 As Integer, ByVal scale As Double) As Boolean
        Try
            desktop.CreateDbPointOverlay(position, overlayName, recordsetName, keyColumn, xColumn, yColumn, zColumn, flags1, flags2, flags3, scale)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, ResourceStrings.GetString(-268113050))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A failed refresh leaves the dataset as it was, without notice.
    ''' </summary>
    Public Sub RefreshDataset(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal dataset As Integer)
        Try
            desktop.RefreshDataset(dataset)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The combine helpers for filters, lists and loci all swallow errors, so the target name may
    ''' not exist afterwards.
    ''' </summary>
    Public Sub CombineFilter(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal filterName As String, ByVal filter1 As String, ByVal filter2 As String, ByVal operation As Integer)
        Try
            desktop.CombineFilter(filterName, filter1, filter2, operation)
        Catch
        End Try
    End Sub

    Public Sub CombineLists(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal list1 As String, ByVal list2 As String, ByVal operation As Integer)
        Try
            desktop.CombineLists(listName, list1, list2, operation)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when routing fails.
    ''' </summary>
    Public Function MultiRoute(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal overlay As Integer, ByVal flags As Long, ByVal tolerance As Double, ByVal maxCost As Double, ByVal costExpression As String, ByVal options As String, ByVal resultList As String) As String
        Try
            MultiRoute = desktop.MultiRoute(listName, overlay, flags, tolerance, maxCost, costExpression, options, resultList)
        Catch
            MultiRoute = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string when nothing is snapped or the call throws.
    ''' </summary>
    Public Function Snap2D(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal x As Double, ByVal y As Double, ByVal aperture As Double, ByVal snapToLine As Boolean, ByVal listName As String, ByVal filter As String, ByVal options As String) As String
        Try
            Snap2D = desktop.Snap2D(x, y, aperture, snapToLine, listName, filter, options)
        Catch
            Snap2D = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Pre-set to empty, and the empty Catch keeps that value on failure.
    ''' </summary>
    Public Function GetClosestVertex(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal x As Double, ByVal y As Double, ByVal z As Double) As String
        GetClosestVertex = String.Empty
        Try
            GetClosestVertex = desktop.GetClosestVertex(x, y, z)
        Catch
        End Try
    End Function

    ''' <summary>
    ''' The mode is passed to Redraw unchanged; errors are ignored.
    ''' </summary>
    Public Sub Redraw(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal mode As Integer)
        Try
            desktop.Redraw(mode)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The geometry readers return 0 or an empty string on failure, so a loop bounded by these
    ''' counts simply does not run.
    ''' </summary>
    Public Function GetGeometryCount(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop) As Integer
        Try
            GetGeometryCount = desktop.GetNumGeom()
        Catch
            GetGeometryCount = 0
        End Try
    End Function

    Public Function GetGeomPointCount(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal geometry As Integer) As Integer
        Try
            GetGeomPointCount = desktop.GetGeomNumPt(geometry)
        Catch
            GetGeomPointCount = 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the point as text, or an empty string on failure.
    ''' </summary>
    Public Function GetGeomPoint(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal geometry As Integer, ByVal point As Integer) As String
        Try
            GetGeomPoint = desktop.GetGeomPt(geometry, point)
        Catch
            GetGeomPoint = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the file exists after NolCreate runs.
    ''' </summary>
    Public Function TryCreateNolFile(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal fileName As String) As Boolean
        Try
            ' An existing file is deleted first so that the existence check below reflects this
            ' creation rather than a file left from before. If the delete throws, for example
            ' because the file is locked, the Catch returns False.
            If File.Exists(fileName) Then
                File.Delete(fileName)
            End If
            desktop.NolCreate(fileName)
            ' The file's presence is the success test, because NolCreate's own outcome is not
            ' checked.
            If File.Exists(fileName) Then
                TryCreateNolFile = True
            Else
                TryCreateNolFile = False
            End If
        Catch
            TryCreateNolFile = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only if NolInsert didn't throw.
    ''' </summary>
    Public Function TryNolInsert(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal fileName As String, ByVal position As Integer, ByVal readOnlyMode As Boolean) As Boolean
        Try
            desktop.NolInsert(fileName, position, readOnlyMode)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The nol index and save flag are passed through unchanged; errors are ignored.
    ''' </summary>
    Public Sub NolClose(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal nol As Integer, ByVal save As Boolean)
        Try
            desktop.NolClose(nol, save)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Success means only that no exception occurred.
    ''' </summary>
    Public Function TryCreateBufferLocus(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal combine As Boolean, ByVal locusName As String, ByVal distance As Double, ByVal tolerance As Double) As Boolean
        Try
            desktop.CreateBufferLocusFromItems(listName, combine, locusName, distance, tolerance)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 on failure. Unlike TrySplitPosition, x, y and z are not reset here.
    ''' </summary>
    Public Function GetPosEx(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByRef x As Double, ByRef y As Double, ByRef z As Double) As Integer
        Try
            GetPosEx = desktop.GetPosEx(x, y, z)
        Catch
            GetPosEx = 0
        End Try
    End Function

    Public Sub RecallNolView(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal viewName As String)
        Try
            desktop.RecallNolView(viewName)
        Catch
        End Try
    End Sub

    Public Sub CombineLocus(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal locusName As String, ByVal locus1 As String, ByVal locus2 As String, ByVal operation As Integer)
        Try
            desktop.CombineLocus(locusName, locus1, locus2, operation)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when the count can't be read.
    ''' </summary>
    Public Function GetNumNol(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop) As Integer
        Try
            GetNumNol = desktop.GetNumNol()
        Catch
            GetNumNol = 0
        End Try
    End Function

    Public Sub DeleteNolObject(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal nol As Integer, ByVal objectType As String, ByVal objectName As String)
        Try
            desktop.DeleteNolObject(nol, objectType, objectName)
        Catch
        End Try
    End Sub

    Public Sub SelectList(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String)
        Try
            desktop.SelectList(listName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when the scan fails, the same as a scan that found nothing.
    ''' </summary>
    Public Function ScanGeometry(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal geomTest As Integer, ByVal testMode As Integer, ByVal filter As String, ByVal source As String) As Integer
        Try
            ScanGeometry = desktop.ScanGeometry(listName, geomTest, testMode, filter, source)
        Catch
            ScanGeometry = 0
        End Try
    End Function

    ''' <summary>
    ''' Returns -1.0 on failure, so callers can tell a failed measurement from a route of length 0.
    ''' </summary>
    Public Function MeasureRoute(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByVal listName As String, ByVal costExpression As String, ByVal options As String, ByVal directed As Boolean) As Double
        Try
            MeasureRoute = desktop.MeasureRoute(x1, y1, z1, x2, y2, z2, listName, costExpression, options, directed)
        Catch
            MeasureRoute = -1.0#
        End Try
    End Function

    ''' <summary>
    ''' Builds the text "x,y" for the world position at the centre of the current extent, followed
    ''' by a fixed resource suffix. Returns an empty string when the desktop property doesn't match
    ''' the expected value or the extent can't be parsed.
    ''' </summary>
    Public Function GetCentreCoordinatesText(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop) As String
        ' The desktop-level string property (object type 0, index 0) must equal a fixed resource
        ' value. Any other value, or a failed read, skips straight to the empty result.
        If ReadString(desktop, 0, 0, ResourceStrings.GetString(-268129277)) = ResourceStrings.GetString(-268135149) Then
            Dim ext As String = GetExtent(desktop)
            Dim x1, y1, x2, y2 As Double
            Dim llx, lly As Double
            Dim z1, z2 As Double
            If Not TrySplitExtent(desktop, x1, y1, z1, x2, y2, z2, ext) Then
                Return String.Empty
            End If
            ' The centre is the midpoint of the corners; for example x1=100 and x2=300 give 200.
            ' That point is then converted through GetPhotoWorldPosition.
            Dim pos As String = GetPhotoWorldPosition(desktop, (x1 + x2) / 2, (y1 + y2) / 2)
            ' The Boolean result is not checked. z1 is reused as the throwaway output for the
            ' position's third coordinate, since the extent's z is no longer needed.
            TrySplitPosition(desktop, llx, lly, z1, pos)
            Dim sb As New Text.StringBuilder
            ' CStr formats with the current culture, which TrySplitPosition has already restored.
            ' Replacing "," with "." makes the output culture-neutral: 12.5 formatted as "12,5"
            ' under a comma-decimal culture becomes "12.5", so the separating comma added next
            ' stays unambiguous.
            sb.Append(CStr(llx).Replace(","c, "."c))
            sb.Append(",")
            sb.Append(CStr(lly).Replace(","c, "."c))
            sb.Append(ResourceStrings.GetString(-268113148))
            Return sb.ToString
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Reads a scale number out of the text of an implicit object. Returns 1.0 when the expected
    ''' markers are missing.
    ''' </summary>
    Public Function GetScaleValue(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop) As Double
        ' Sets up the named projection before GetImplicitNolObject is asked for an object of that
        ' same type.
        GetViewProjection(desktop, ResourceStrings.GetString(-268132508))
        Dim sizeStr As String = GetImplicitNolObject(desktop, ResourceStrings.GetString(-268132494), ResourceStrings.GetString(-268132508))
        ' InStr is 1-based and returns 0 when the marker is absent, so x > 0 means at least one
        ' occurrence.
        Dim x As Short = InStr(sizeStr, ResourceStrings.GetString(-268132595))
        If x > 0 Then
            ' The search resumes at x + 1 to find the second occurrence of the same marker.
            Dim y As Short = InStr(x + 1, sizeStr, ResourceStrings.GetString(-268132595))
            If y > 0 Then
                ' Mid takes the text from the second marker onward, and Split by the other
                ' resource separator then gives element (1), the piece after the first separator.
                ' Val reads the leading number, so "2500 abc" gives 2500 and text without a
                ' leading number gives 0. That tail must contain the separator, otherwise element
                ' (1) does not exist and the exception reaches the caller.
                Return Val(Split((Mid(sizeStr, y)), ResourceStrings.GetString(-268130228))(1))
            End If
        End If
        ' Reached when the marker occurs fewer than twice.
        Return 1.0#
    End Function

    ''' <summary>
    ''' Fills combo with the sorted catalog entries of catalogType, leaving out entries whose level
    ''' prefix appears in excludedLevels (separated by "|"). The combo text is set to currentValue
    ''' only if that value survives the filtering.
    ''' </summary>
    Public Sub PopulateComboFromCatalog(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal catalogType As String, ByVal combo As System.Windows.Forms.ComboBox, ByVal currentValue As String, ByVal excludedLevels As String)
        ' Only two catalog types are accepted. Anything else gets a Critical message and the combo
        ' is left untouched, not cleared.
        If catalogType <> ResourceStrings.GetString(-268133565) And catalogType <> ResourceStrings.GetString(-268133560) Then
            MsgBox(ResourceStrings.GetString(-268113123) & catalogType & ResourceStrings.GetString(-268113118), MsgBoxStyle.Critical, ResourceStrings.GetString(-268112929))
            Exit Sub
        End If
        Dim levels As New System.Collections.Generic.List(Of String)
        ' An empty excludedLevels disables level filtering. "A||B" would add an empty level name
        ' that matches nothing, since entries are cut before the marker.
        If excludedLevels <> String.Empty Then
            For Each elt As String In excludedLevels.Split("|"c)
                levels.Add(elt)
            Next
        End If
        Dim al As New ArrayList
        Dim currentLevelInList As Boolean = False
        ' Calls desktop.NolCatalog directly rather than the wrapper, so a library exception here
        ' reaches the caller. The literal 0 converts to False for the includeHidden argument.
        For Each s As String In Split(desktop.NolCatalog(catalogType, 0), ResourceStrings.GetString(-268112916))
            If s <> String.Empty Then
                Dim skiplevel As Boolean = False
                If levels.Count > 0 Then
                    ' Entries without the level marker are always kept, even when exclusions are
                    ' given.
                    If s.Contains(ResourceStrings.GetString(-268132734)) Then
                        ' The level name is everything before the first marker. For example, with
                        ' exclusions "A|B", an entry whose prefix is "A" is skipped.
                        Dim levelname As String = s.Substring(0, s.IndexOf(ResourceStrings.GetString(-268132734)))
                        For Each l As String In levels
                            If levelname = l Then
                                skiplevel = True
                            End If
                        Next
                    End If
                End If
                If Not skiplevel Then
                    al.Add(s)
                    ' Only kept entries can make currentValue selectable, so an excluded current
                    ' value is not restored.
                    If s = currentValue Then
                        currentLevelInList = True
                    End If
                End If
            End If
        Next
        ' ArrayList.Sort uses the default comparer, so the combo order is culture-sensitive string
        ' order.
        al.Sort()
        combo.Items.Clear()
        For Each s As String In al
            combo.Items.Add(s)
        Next
        If currentLevelInList Then
            combo.Text = currentValue
        End If
    End Sub

    ''' <summary>
    ''' Lists the name of every overlay (object type 5, for indices 0 to the count read from type 4)
    ''' and selects selectedTheme if it is present.
    ''' </summary>
    Public Sub PopulateComboFromList(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal combo As System.Windows.Forms.ComboBox, ByVal selectedTheme As String)
        combo.Items.Clear()
        ' -1 means no match, and then SelectedIndex is left untouched.
        Dim index As Integer = -1
        ' The upper bound is evaluated once. A failed count read gives 0 and leaves the combo
        ' empty.
        For i1 As Integer = 0 To ReadInt(desktop, 4, 0, ResourceStrings.GetString(-268129033)) - 1
            Dim theme As String = ReadString(desktop, 5, i1, ResourceStrings.GetString(-268129176))
            combo.Items.Add(theme)
            ' Items are added in overlay order, so the overlay index equals the combo index. If a
            ' name occurs more than once, the last match wins.
            If theme = selectedTheme Then
                index = i1
            End If
        Next
        If index > -1 Then
            combo.SelectedIndex = index
        End If
    End Sub

    ''' <summary>
    ''' Same overlay enumeration as PopulateComboFromList, with no selection step.
    ''' </summary>
    Public Sub PopulateCheckedList(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal checkedList As System.Windows.Forms.CheckedListBox)
        checkedList.Items.Clear()
        For i1 As Integer = 0 To ReadInt(desktop, 4, 0, ResourceStrings.GetString(-268129033)) - 1
            Dim theme As String = ReadString(desktop, 5, i1, ResourceStrings.GetString(-268129176))
            checkedList.Items.Add(theme)
        Next
    End Sub

    ''' <summary>
    ''' Checks whether the current selection can be turned into a locus. A working list and a
    ''' temporary internal overlay are created first and are cleaned up on both outcomes. Returns
    ''' False, after showing a Critical message, when either step fails.
    ''' </summary>
    Public Function TestItemInsertion(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal locusName As String) As Boolean
        Dim ok As Boolean = True
        ' The selection is captured into the working list first, because the Boolean operation
        ' below works on that list.
        CreateListFromSelection(desktop, ResourceStrings.GetString(-268112924))
        ' The overlay count taken here is both the position of the temporary overlay and the index
        ' later used to remove it.
        Dim numThemes As Integer = ReadInt(desktop, 4, 0, ResourceStrings.GetString(-268129033))
        CreateInternalOverlay(desktop, ResourceStrings.GetString(-268112410), CShort(numThemes))
        ' Stores the count in a desktop property before the Boolean operation runs.
        WriteInt(desktop, 4, 0, ResourceStrings.GetString(-268131066), numThemes)
        ' Operation 2 must succeed before a locus is created from its result. Each failure gets
        ' its own message.
        If TryCreateBoolean(desktop, ResourceStrings.GetString(-268112924), 2) Then
            If Not TryCreateLocusFromItem(desktop, locusName, 1, 2) Then
                MsgBox(ResourceStrings.GetString(-268113016), MsgBoxStyle.Critical, ResourceStrings.GetString(-268112983))
                ok = False
            End If
        Else
            Dim msg As String = ResourceStrings.GetString(-268112970)
            MsgBox(msg, MsgBoxStyle.Critical, ResourceStrings.GetString(-268113282))
            ok = False
        End If
        ' Cleanup runs on every path, so neither the working list nor the temporary overlay
        ' outlives the test. Removing by numThemes assumes no overlay was inserted before it in
        ' the meantime.
        ClearList(desktop, ResourceStrings.GetString(-268112924))
        RemoveOverlay(desktop, CShort(numThemes))
        Return ok
    End Function

    ''' <summary>
    ''' A negative overlay index disables the combo and leaves it empty. Otherwise it loads the
    ''' overlay's schema and lists one entry per schema column (object types 11 and 12) in sorted
    ''' order.
    ''' </summary>
    Public Sub PopulateSortedCombo(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal combo As System.Windows.Forms.ComboBox, ByVal overlay As Integer)
        combo.Items.Clear()
        If overlay < 0 Then
            combo.Enabled = False
            Exit Sub
        End If
        ' The overlay's schema goes under a fixed name, and LoadSchema with that same name makes
        ' it the one read below. Swapping these two calls would read whatever schema was loaded
        ' before.
        GetOverlaySchema(desktop, overlay, ResourceStrings.GetString(-268113403))
        LoadSchema(desktop, ResourceStrings.GetString(-268113403))
        For i1 As Integer = 0 To ReadInt(desktop, 11, 0, ResourceStrings.GetString(-268127506)) - 1
            Dim layer As String = ReadString(desktop, 12, i1, ResourceStrings.GetString(-268127489))
            combo.Items.Add(layer)
        Next
        combo.Enabled = True
        ' Setting Sorted after the items are added makes the combo sort them and keep later
        ' additions in order.
        combo.Sorted = True
    End Sub

    ''' <summary>
    ''' Fills combo with the distinct non-empty catalog entries of catalogType in sorted order.
    ''' </summary>
    Public Sub PopulateUniqueSorted(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal catalogType As String, ByVal combo As System.Windows.Forms.ComboBox)
        Dim list As New System.Collections.Generic.List(Of String)
        For Each s As String In Split(NolCatalog(desktop, catalogType, False), ResourceStrings.GetString(-268112916))
            ' List.Contains drops duplicates while keeping the first occurrence; the check is
            ' linear, which is fine for catalog-sized lists.
            If s <> String.Empty AndAlso Not list.Contains(s) Then
                list.Add(s)
            End If
        Next
        list.Sort()
        combo.Items.Clear()
        For Each s As String In list
            combo.Items.Add(s)
        Next
    End Sub

    ''' <summary>
    ''' Finds the first qualifying overlay and returns its reference text and the page number
    ''' extracted from it by a named regex group. Both outputs stay empty when no overlay qualifies.
    ''' </summary>
    Public Sub FindMatchingValue(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByRef pageNumber As String, ByRef reference As String)
        ' Clearing both ByRef outputs up front means a caller never sees values from an earlier
        ' call.
        pageNumber = String.Empty
        reference = String.Empty
        For counter As Integer = 0 To ReadInt(desktop, 4, 0, ResourceStrings.GetString(-268129033)) - 1
            ' Overlays whose upper-cased name equals a fixed resource value are skipped. Because
            ' UCase is applied, the comparison ignores case only if that resource value is itself
            ' upper case.
            If UCase(ReadString(desktop, 5, counter, ResourceStrings.GetString(-268129176))) <> ResourceStrings.GetString(-268113352) Then
                ' Only overlays with a positive value for this integer property qualify. A failed
                ' read gives 0 and so disqualifies the overlay.
                If ReadInt(desktop, 5, counter, ResourceStrings.GetString(-268137559)) > 0 Then
                    Dim mapId As Integer = ReadInt(desktop, 5, counter, ResourceStrings.GetString(-268137289))
                    ' The integer read from the overlay is used as the index into object type 6,
                    ' where the reference string is stored.
                    reference = ReadString(desktop, 6, mapId, ResourceStrings.GetString(-268113191))
                    ' The pattern is built on each qualifying pass and lies outside the Try, so a
                    ' pattern that fails to parse reaches the caller.
                    Dim pageRef As New Regex(ResourceStrings.GetString(-268113172))
                    Try
                        ' A non-matching reference gives an empty group value without throwing. In
                        ' that case the method still exits with reference set and pageNumber
                        ' empty.
                        pageNumber = pageRef.Match(reference).Groups(ResourceStrings.GetString(-268113167)).Value
                    Catch
                        ' Only when an exception occurs is reference cleared and the search
                        ' continued with the next overlay.
                        reference = String.Empty
                        Continue For
                    End Try
                    ' The first overlay that gets this far ends the search, even if its page
                    ' number is empty.
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the index in listName of the first item whose map id and dataset id both match, or
    ''' -1 when the list is empty or nothing matches.
    ''' </summary>
    Public Function FindMatchingIndex(ByVal desktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String, ByVal mapId As Integer, ByVal datasetId As Integer) As Integer
        Dim num As Integer = GetListCount(desktop, listName)
        ' A count of 0 covers both an empty list and a failed count read.
        If num = 0 Then
            Return -1 'Empty list
        End If
        ' The last item is tested first as a fast path. When it matches, the full scan is skipped.
        OpenList(desktop, listName, num - 1)
        Dim testMapId As Integer = ReadInt(desktop, 0, 0, ResourceStrings.GetString(-268137139))
        Dim testDs As Integer = GetDatasetId(desktop)
        ' And evaluates both sides, but both values are already read at this point, so nothing is
        ' lost.
        If testMapId = mapId And testDs = datasetId Then
            Return num - 1
        Else
            ' The scan starts at 0 and tests the last item again. That is harmless, because the
            ' last item only matches here if an earlier identical item does not, and then the
            ' result is the same num - 1.
            For counter As Integer = 0 To num - 1
                OpenList(desktop, listName, counter)
                Dim testMap As Integer = ReadInt(desktop, 0, 0, ResourceStrings.GetString(-268137139))
                Dim testDataset As Integer = GetDatasetId(desktop)
                If testMap = mapId And testDataset = datasetId Then
                    Return counter
                End If
            Next
        End If
        Return -1 'Not found
    End Function

End Module
