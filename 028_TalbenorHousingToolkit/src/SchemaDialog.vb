''' <summary>
''' A modal dialog used for viewing and editing the properties of an overlay item. It displays the properties
''' evaluated from the schema of the current overlay.
''' </summary>
Partial Public Class SchemaDialog

    Dim prevCell As DataGridViewCell

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' Open Sel
        Call Loader.SIS.OpenSel(0)

        ' Iterate through each row of schema dialog
        For Each row As DataGridViewRow In Me.dataGridView1.Rows
            Dim attrFormula As String = row.Tag
            ' The formula's last character picks the setter below; an empty formula gives an empty
            ' suffix, matching no case, so that row is never written.
            Dim attrFormulaSuffix As String = If(String.IsNullOrEmpty(attrFormula), String.Empty, attrFormula.Substring(attrFormula.Length - 1))
            Dim attrValue As String = CStr(row.Cells(1).Value)

            ' Empty values will be skipped. This also applies to cells which are ReadOnly
            If row.Cells(1).ReadOnly = False AndAlso Not String.IsNullOrWhiteSpace(attrValue) Then
                ' A write the item rejects is reported and the dialog stays open so the value can be
                ' corrected; the item is not updated.
                Try
                    Select Case attrFormulaSuffix
                        Case "S"
                            Call Loader.SIS.SetStr(0, 0, attrFormula, attrValue)
                        Case "I"
                            ' Val reads only the leading number, so "12abc" gives 12 and text
                            ' without a number gives 0; CInt then rounds, e.g. 12.7 to 13.
                            Call Loader.SIS.SetInt(0, 0, attrFormula, CInt(Val(attrValue)))
                        Case "F"
                            Call Loader.SIS.SetFlt(0, 0, attrFormula, Val(attrValue))
                        Case "P"
                            Call Loader.SIS.SetProperty(0, 0, attrFormula, attrValue)
                    End Select
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show(Me, CStr(row.Cells(0).Value) & ": " & ex.Message, Me.Text)
                    Exit Sub
                End Try
            End If
        Next
        ' Update current item
        Call Loader.SIS.UpdateItem()
        ' Dialog Result OK
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        ' Dialog Result Cancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Show the attributes of an overlay item. Each formula of the current overlay's schema is evaluated and displayed
    ''' in the dialog. If the schema evaluation column contains the property formula, the cell will be editable, using
    ''' the schema dialog to set the property value.
    ''' </summary>
    Public Shared Sub ShowAttributes()
        ' Get item from overlay
        Dim datasetId As Integer = Loader.SIS.GetDataset()
        Dim overlayIndex As Integer = Loader.SIS.FindDatasetOverlay(datasetId, -1, -1)

        Using dialog As New SchemaDialog
            Dim propFormula As String
            Dim propDescription As String
            Dim propValue As String
            Call Loader.SIS.GetOverlaySchema(overlayIndex, "evaluationSchema")
            Call Loader.SIS.LoadSchema("evaluationSchema")

            For i = 0 To (Loader.SIS.GetInt(11, 0, "items") - 1)
                propDescription = Loader.SIS.GetStr(12, i, "description")
                propFormula = Loader.SIS.GetStr(12, i, "formula")
                ' Reset each pass so a formula that fails every evaluation shows an empty cell,
                ' which OK then skips.
                propValue = String.Empty
                ' Some of our schema dialog variables do not return a string or float values. Skip attributes for which 
                ' we cannot evaluate a value.
                Try
                    ' Float is tried first, so integer values also display through Str, which puts
                    ' a leading space before positive numbers, e.g. " 5".
                    propValue = Str(Loader.SIS.EvaluateFlt(0, 0, propFormula))
                Catch
                    Try
                        propValue = Str(Loader.SIS.EvaluateInt(0, 0, propFormula))
                    Catch
                        Try
                            propValue = Loader.SIS.EvaluateStr(0, 0, propFormula)
                        Catch
                            Try
                                propValue = Loader.SIS.Evaluate(0, 0, propFormula)
                            Catch
                            End Try
                        End Try
                    End Try
                End Try

                ' Add item to datagridview
                dialog.dataGridView1.Rows.Add()
                ' Rows(i) is the row just added because AllowUserToAddRows is False, so the grid
                ' has no trailing new row.
                dialog.dataGridView1.Rows(i).SetValues(New Object() {propDescription, propValue})
                ' I tag the formula from the ScriptColumn to the selected datagridviewrow
                dialog.dataGridView1.Rows(i).Tag = propFormula
                ' Checks for any null formulas
                If System.Text.RegularExpressions.Regex.IsMatch(propFormula, "{.*}") Then


                    ' Property getters are editable only when listed in SchemaEvalColumn; any
                    ' other braced formula is always editable.
                    If propFormula.StartsWith("{get(0,0,Thisitem.p.") Then
                        If SchemaDialog.IsPropertyEditable(propFormula) Then
                            dialog.dataGridView1.Rows(i).ReadOnly = False
                        Else
                            dialog.dataGridView1.Rows(i).ReadOnly = True
                        End If
                    Else
                        dialog.dataGridView1.Rows(i).ReadOnly = False

                    End If
                Else
                    dialog.dataGridView1.Rows(i).ReadOnly = True
                End If
            Next

            ' Show dialog
            dialog.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Determine if the property is editable, i.e. if the property formula is contained in the schemaEvalColumn
    ''' </summary>
    Public Shared Function IsPropertyEditable(ByVal formula As String) As Boolean
        Dim schemaEvalColumn As String = Loader.SIS.GetStr(0, 0, "SchemaEvalColumn")
        ' Substring test, so the formula plus ".P" may sit anywhere in the column text.
        If schemaEvalColumn.Contains(formula & ".P") Then
            Return True
        End If

        Return False
    End Function

End Class
