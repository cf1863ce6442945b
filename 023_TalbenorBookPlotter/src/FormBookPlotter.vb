' Holds the fields and lifetime code of a wizard form whose controls span four wizard pages, with
' options for sheets, layers, paper, orientation, scale and output to a file or printer. The
' constructor builds the controls, then stores the desktop and parent tool it receives. It then
' gives the form a new GUID-based window name and passes that name to the desktop. Dispose
' releases the component container before the base form.
Option Strict Off
Option Explicit On

Imports Talbenor.SIS.GisLink.Library

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormBookPlotter
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Private _sheetLabel As System.Windows.Forms.Label
    Private _copiesCount As System.Windows.Forms.NumericUpDown
    Private _landscapeRadio As System.Windows.Forms.RadioButton
    Private _portraitRadio As System.Windows.Forms.RadioButton
    Private _autoScaleRadio As System.Windows.Forms.RadioButton
    Private _colorCheck As System.Windows.Forms.CheckBox
    Private _borderCheck As System.Windows.Forms.CheckBox
    Private _outputPathBox As System.Windows.Forms.TextBox
    Private _paperA4Radio As System.Windows.Forms.RadioButton
    Private _paperA3Radio As System.Windows.Forms.RadioButton
    Private _paperLetterRadio As System.Windows.Forms.RadioButton
    Private _paperCustomRadio As System.Windows.Forms.RadioButton
    Private _selectionPage As AeroWizard.WizardPage
    Private _layoutPage As AeroWizard.WizardPage
    Private _outputPage As AeroWizard.WizardPage
    Private _progressPage As AeroWizard.WizardPage
    Private _fileRadio As System.Windows.Forms.RadioButton
    Private _printerRadio As System.Windows.Forms.RadioButton
    Private _destinationGroup As System.Windows.Forms.GroupBox
    Private _printerNameBox As System.Windows.Forms.TextBox
    Private _layerGroup As System.Windows.Forms.GroupBox
    Private _layerCombo As System.Windows.Forms.ComboBox
    Private _layerColumn As System.Windows.Forms.ColumnHeader
    Private _allLayersRadio As System.Windows.Forms.RadioButton
    Private _visibleLayersRadio As System.Windows.Forms.RadioButton
    Private _sheetList As System.Windows.Forms.ListView
    Private _sheetColumn As System.Windows.Forms.ColumnHeader
    Private _marginLabel As System.Windows.Forms.Label
    Private _orientationLabel As System.Windows.Forms.Label
    Private _paperLabel As System.Windows.Forms.Label
    Private _showFrameCheck As System.Windows.Forms.CheckBox
    Private _scaleTextLabel As System.Windows.Forms.Label
    Private _scaleCombo As System.Windows.Forms.ComboBox
    Private _offsetLabel As System.Windows.Forms.Label
    Private _offsetCombo As System.Windows.Forms.ComboBox
    Private _widthLabel As System.Windows.Forms.Label
    Private _widthCombo As System.Windows.Forms.ComboBox
    Private _heightLabel As System.Windows.Forms.Label
    Private _addButton As System.Windows.Forms.Button
    Private _keepAspectCheck As System.Windows.Forms.CheckBox
    Private _pageNumberLabel As System.Windows.Forms.Label
    Private _fileNameLabel As System.Windows.Forms.Label
    Private _fileNameBox As System.Windows.Forms.TextBox
    Private _titleBox As System.Windows.Forms.TextBox
    Private _autoRotateCheck As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Both references come only from the constructor and stay Nothing until it has run.
    ''' </summary>
    Private _gisDesktop As Desktop                  ' SIS GisLink Desktop
    Private _plotter As BookPlotter                 ' Parent Tool

    ''' <summary>
    ''' Filled by a resource lookup when the instance is created, before the constructor body runs.
    ''' </summary>
    Private _defaultSchemaText As String = ResourceStrings.GetString(-268131759)
    Private _cancelRequested As Boolean = False
    Private _defaultWindowName As String = String.Empty
    ''' <summary>
    ''' Starts False and changes only if other code sets it.
    ''' </summary>
    Private _isXmlGrid As Boolean = False

    Public Sub New(sisDesktop As Desktop, myparent As BookPlotter)
        InitializeComponent()
        _gisDesktop = sisDesktop
        _plotter = myparent
        ' A fresh GUID string keeps this instance's window name distinct from any other
        ' instance's.
        _defaultWindowName = Guid.NewGuid.ToString()
        ' Passes the new name to the desktop together with a resource string; a Nothing sisDesktop
        ' makes this line throw a NullReferenceException.
        _gisDesktop.SetStr(4, 0, ResourceStrings.GetString(-268131717), _defaultWindowName)
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' _components may be Nothing when no component used the container, and disposing is
            ' False on the finalizer path, where managed objects must not be touched.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Finally ensures the base form is still disposed even if disposing the container
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
