''' <summary>
''' Enumerations for book plotter command codes, page-extent choices and grid alignment; GridAlign's
''' Centre and Middle share value 0.
''' </summary>
Enum BookPlotterCommand
   bookPlotter = 0
   userGrid
   saveUserGrid
   multiGrid
   AddText
   KeyMap
   OverlapStyles
   recallGrid
End Enum

Enum ExtentOption
   None = -1
   CurrentViewExtent = 0
   SelectedItems = 1
   UserDefinedGrid = 2
   PagePerItem = 3
End Enum

Enum GridAlign
   Centre = 0
   Left = 2
   Right = 4
   Middle = 0
   Top = 3
   Bottom = 6
End Enum
