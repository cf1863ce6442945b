Imports System.Text
Imports Talbenor.SIS.GisLink.Library
Imports Newtonsoft.Json

Friend Module OverlayTools

''' <summary>
''' Scans the document's overlays in index order and returns the first whose dataset number is above
''' 0, whose name matches exactly and whose status is at least nOrder; a blank name or no match
''' gives -1.
''' </summary>
Public Function FindOverlayIndex(ByVal dxp As Desktop, ByVal sOverlayName As String, ByVal nOrder As Integer) As Integer
    FindOverlayIndex = -1

    If Not String.IsNullOrWhiteSpace(sOverlayName) Then
        For i As Integer = 0 To dxp.GetInt(4, 0, ciFunctionCount) - 1
            Try
                ' An overlay whose properties fail to read is skipped and the scan goes on.
                If dxp.GetInt(5, i, ciOvl_ObjectID) > 0 AndAlso dxp.GetStr(5, i, ciOvl_Name) = sOverlayName AndAlso dxp.GetInt(5, i, ciOvl_Order) >= nOrder Then
                    FindOverlayIndex = i
                    Exit For
                End If
            Catch

            End Try
        Next
    End If
End Function

''' <summary>
''' Returns False on any exception; the picker's JSON takes the form
''' {"NolObject":"Overlay","Name":"Roads","Order":2}.
''' </summary>
Public Function TryPickOverlay(ByVal dxp As Desktop, ByVal strObjectID As String, ByVal strCurrentName As String, ByVal intOrder As Integer, _
                                 ByRef intOvlIndex As Integer, ByRef strNewName As String) As Boolean

    TryPickOverlay = False
    Try
        Dim strNOLObject As String = cINDEX_OVERLAYILLUSTRATION
        Dim Sb As New StringBuilder(cENCLOSING_BRACE_LEFT)
        If Not String.IsNullOrWhiteSpace(strObjectID) Then strNOLObject = strObjectID
        Sb.AppendFormat(FNCL_JASONNOL_OBJ_ID & cPAIR_JSON_VALUE, strNOLObject)

        ' The name is sent only when an overlay of that name already exists.
        If FindOverlayIndex(dxp, strCurrentName, 0) <> -1 Then
            Sb.AppendFormat(FNCL_JASONNOL_NAME & cPAIR_JSON_VALUE, strCurrentName)
        End If

        ' Order is sent unquoted and only for 1 to 3.
        If intOrder > 0 And intOrder <= 3 Then
            Sb.AppendFormat(FNCL_JASONNOL_ORDER & cPAIR_JSONNVALUE, intOrder)
        End If
        Sb.Append("}"c)

        ' The picker answers in JSON; its PickedOverlay text becomes the overlay index whose name
        ' is then read back.
        Dim results As OverlayPickResult = JsonConvert.DeserializeObject(Of OverlayPickResult)(dxp.ShowUI(FNCL_SHOWNOLOBJ, Sb.ToString))
        intOvlIndex = Convert.ToInt32(results.PickedOverlay)
        strNewName = dxp.GetStr(5, intOvlIndex, ciOvl_Name)
        TryPickOverlay = True
    Catch

    End Try
End Function

''' <summary>
''' A negative overlay leaves the combo empty and disabled; otherwise its schema's column formulas
''' are listed.
''' </summary>
Public Sub FillOverlayCombo(ByVal dxp As Desktop, ByVal cb As ComboBox, ByVal nOverlay As Integer, ByVal strSelectedColumn As String)

    cb.Items.Clear()
    If nOverlay < 0 Then
        cb.Enabled = False
        Return
    End If

    dxp.GetOverlaySchema(CType(nOverlay, Short), FNS_SDX_SCH_LKP)
    dxp.LoadSchema(FNS_SDX_SCH_LKP)
    For i As Integer = 0 To dxp.GetInt(11, 0, GET_FIELD_COUNT) - 1
        Dim strColumn As String = dxp.GetStr(12, i, ciSchLookupCode)
        cb.Items.Add(strColumn)
    Next i

    cb.Enabled = True
    ' Sorting comes before the lookup so the selected index refers to the sorted list; a missing
    ' column gives -1, no selection.
    cb.Sorted = True
    cb.SelectedIndex = cb.FindStringExact(strSelectedColumn)
End Sub

Public Class OverlayPickResult

    Public Property NolObject() As String
    'pickedOverlay-->to pick the Overlay by using showUI-In a Prompt
    Public Property PickedOverlay() As String

End Class

End Module
