' Sets the heading of the results-and-processing wizard page as it initialises, choosing simple or
' advanced map-configuration text from the state of the simple option button.
Option Explicit On

Imports System.Windows.Forms
Imports Talbenor.Algorithms.Geometry
Imports Talbenor.RoutingTools.Common
Imports Talbenor.RoutingTools.Common.Dialogs
Imports Talbenor.RoutingTools.Common.Logging
Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.SIS.GisLink.Library.Enums
Imports AeroWizard
Imports Talbenor.Routing.Tracers

Partial Public Class FormItinerary
    Inherits System.Windows.Forms.Form


#Region " Private Methods "

    ''' <summary>
    ''' Handles the Results and Processing page initialising event of the wizard.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnPageInitialized(ByVal sender As Object, ByVal e As WizardPageInitEventArgs)
        ' Only rbSimple is tested, so any other selection falls through to the advanced text.
        If Me.rbSimple.Checked Then

            pnlResultsAndProcessing.Text = My.Resources.strItineraryConfigureMap
        Else

            pnlResultsAndProcessing.Text = My.Resources.strItineraryConfigureMapAdvanced
        End If
    End Sub

#End Region

End Class
