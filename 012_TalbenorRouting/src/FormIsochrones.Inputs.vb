Imports Talbenor.SIS.GisLink.Library

Partial Public Class FormIsochrones

    Partial Private NotInheritable Class IsochroneInputs
        ''' <summary>
        ''' Writes the attributes read from the isochrone item onto the current item (the halo
        ''' buffer), each by the type its name ends with.
        ''' </summary>
        Public Sub Apply()
            For i As Integer = 0 To attributeNames.Count - 1
                Dim attName As String = attributeNames(i)
                Select Case attName.Substring(attName.Length - 1, 1)
                    Case gslStringIndicator
                        sisDesktop.SetStr(0, 0, attName, stringValues(i))
                    Case gslFloatIndicator
                        sisDesktop.SetFlt(0, 0, attName, floatValues(i))
                    Case gslIntIndicator
                        sisDesktop.SetInt(0, 0, attName, intValues(i))
                    Case gslPropertyIndicator
                        sisDesktop.SetProperty(0, 0, attName, propertyValues(i))
                End Select
            Next
        End Sub
    End Class

End Class
