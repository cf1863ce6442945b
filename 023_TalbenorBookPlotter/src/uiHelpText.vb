''' <summary>
''' Maps an integer command code to a short title and a longer description for the book plotter user
''' interface. Both methods compare the code with BookPlotterCommand members, so callers can pass
''' that enum converted to Integer. Each method builds a fresh string per call and keeps no state
''' between calls, so they can be called in any order.
''' </summary>
Public Class uiHelpText
 Dim helpText As String = ""
 Dim descriptionText As String = ""

 Public Sub New()

 End Sub

 ''' <summary>
 ''' Returns the short title; for example, code 3 matches multiGrid and gives "Multi-Grid".
 ''' </summary>
 Function GetHelpText(ByVal uiCommand As Integer) As String
   Dim sbHelp As New System.Text.StringBuilder

   Select Case uiCommand
      Case BookPlotterCommand.bookPlotter
         sbHelp.Append("Book Plot")
      Case BookPlotterCommand.userGrid
         sbHelp.Append("Grid")
      Case BookPlotterCommand.saveUserGrid
         sbHelp.Append("Save Grid")
      Case BookPlotterCommand.multiGrid
         sbHelp.Append("Multi-Grid")
      Case BookPlotterCommand.AddText
         sbHelp.Append("Add Text")
      Case BookPlotterCommand.KeyMap
         sbHelp.Append("Key Map")
      Case BookPlotterCommand.OverlapStyles
         sbHelp.Append("Overlap Style")
      Case BookPlotterCommand.recallGrid
         sbHelp.Append("Recall Grid")
      ' Any code outside 0 to 7, such as -1 or 8, gets the generic title.
      Case Else
         sbHelp.Append("Help")
   End Select


   Return sbHelp.ToString
 End Function


 ''' <summary>
 ''' Returns the longer description, using the same code matching as GetHelpText so that each title
 ''' and description stay paired.
 ''' </summary>
 Function GetHelpDescription(ByVal uiCommand As Integer) As String
   Dim sbDesc As New System.Text.StringBuilder

   Select Case uiCommand
      Case BookPlotterCommand.bookPlotter
         sbDesc.Append("Create book pages of map data")
      Case BookPlotterCommand.userGrid
         sbDesc.Append("Create a grid of pages to plot")
      Case BookPlotterCommand.saveUserGrid
         sbDesc.Append("Save a grid definition in a file for creating book plots at any time")
      Case BookPlotterCommand.multiGrid
         sbDesc.Append("Create a multi-grid of pages to plot")
      Case BookPlotterCommand.AddText
         sbDesc.Append("Shows the dialog for creating text items as text place-holders on Book Plot print templates")
      Case BookPlotterCommand.KeyMap
         sbDesc.Append("Add a rectangular area to the Print Template as a marker for an automatically generated Index Key Map")
      Case BookPlotterCommand.OverlapStyles
         sbDesc.Append("Specify styles to be used in map overlap areas")
      Case BookPlotterCommand.recallGrid
         sbDesc.Append("Create a new overlay containing a previously saved grid")
      ' Unmatched codes fall back to a generic description, just as GetHelpText does.
      Case Else
         sbDesc.Append("Description")
   End Select

   Return sbDesc.ToString

 End Function
End Class
