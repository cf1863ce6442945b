' Holds the field declarations, constructor and disposal for a wizard-style Windows Forms dialog
' built from AeroWizard pages, tab pages, lists, a tree and a step grid. The constructor runs
' InitializeComponent first and then keeps the SisApplication it was given. The remaining fields
' hold the dialog's working state as plain values: text from ResourceStrings, coordinate pairs,
' counters, a distance matrix and routing settings.
Imports System.Runtime.InteropServices
Imports System.Data.SQLite
Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.Routing.Common

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormItinerary
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Container for designer-created components; Dispose releases it only when disposing is True
    ''' and it is not Nothing.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer

    Private _startPage As AeroWizard.WizardPage
    Private _optionsPage As AeroWizard.WizardPage
    Private _summaryPage As AeroWizard.WizardPage
    Private _tabControl As System.Windows.Forms.TabControl
    Private _tabStops As System.Windows.Forms.TabPage
    Private _searchTextBox As System.Windows.Forms.TextBox
    Private _searchButton As System.Windows.Forms.Button
    Private _searchLabel As System.Windows.Forms.Label
    Private _titleLabel As System.Windows.Forms.Label
    Private _sourceComboBox As System.Windows.Forms.ComboBox
    Private _itineraryTree As System.Windows.Forms.TreeView
    Private _avoidTollsCheckBox As System.Windows.Forms.CheckBox
    Private _notesTextBox As System.Windows.Forms.TextBox
    Private _notesLabel As System.Windows.Forms.Label
    Private _tabRoute As System.Windows.Forms.TabPage
    Private _stopsListBox As System.Windows.Forms.ListBox
    Private _tabResults As System.Windows.Forms.TabPage
    Private _resultsListBox As System.Windows.Forms.ListBox
    Private _showAllCheckBox As System.Windows.Forms.CheckBox
    Private _optionsGroup As System.Windows.Forms.GroupBox
    Private _optionsLabel As System.Windows.Forms.Label
    Private _modeComboBox As System.Windows.Forms.ComboBox
    Private _shortestRadio As System.Windows.Forms.RadioButton
    Private _fastestRadio As System.Windows.Forms.RadioButton
    Private _distanceGroup As System.Windows.Forms.GroupBox
    Private _clearButton As System.Windows.Forms.Button
    Private _metricRadio As System.Windows.Forms.RadioButton
    Private _distanceTextBox As System.Windows.Forms.TextBox
    Private _imperialRadio As System.Windows.Forms.RadioButton
    Private _milesRadio As System.Windows.Forms.RadioButton
    Private _autoRadio As System.Windows.Forms.RadioButton
    Private _reverseCheckBox As System.Windows.Forms.CheckBox
    Private _addButton As System.Windows.Forms.Button
    Private _removeButton As System.Windows.Forms.Button
    Private _moveUpButton As System.Windows.Forms.Button
    Private _startLabel As System.Windows.Forms.Label
    Private _endLabel As System.Windows.Forms.Label
    Private _viaLabel As System.Windows.Forms.Label
    Private _durationLabel As System.Windows.Forms.Label
    Private _printButton As System.Windows.Forms.Button
    Private _mapButton As System.Windows.Forms.Button
    Private _stepsGrid As System.Windows.Forms.DataGridView
    Private _stepColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private _distanceColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private _timeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private _instructionColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private _routePage As AeroWizard.WizardPage
    Private _summaryGroup As System.Windows.Forms.GroupBox
    Private _totalDistanceLabel As System.Windows.Forms.Label
    Private _totalTimeLabel As System.Windows.Forms.Label
    Private _fromLabel As System.Windows.Forms.Label
    Private _toLabel As System.Windows.Forms.Label
    Private _reverseButton As System.Windows.Forms.Button
    Private _costLabel As System.Windows.Forms.Label
    Private _energyLabel As System.Windows.Forms.Label
    Private _saveButton As System.Windows.Forms.Button
    Private _dateLabel As System.Windows.Forms.Label
    Private _vehicleLabel As System.Windows.Forms.Label
    Private _ferryCheckBox As System.Windows.Forms.CheckBox
    Private _highwayCheckBox As System.Windows.Forms.CheckBox
    Private _distanceLabel2 As System.Windows.Forms.Label
    Private _seasonalCheckBox As System.Windows.Forms.CheckBox
    Private _applyButton As System.Windows.Forms.Button

    ''' <summary>
    ''' InitializeComponent runs before anything else so the control fields are set up before use;
    ''' SisApp is stored without a Nothing check.
    ''' </summary>
    Public Sub New(ByVal SisApp As SisApplication)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.  
        _sisApplication = SisApp
    End Sub

    ''' <summary>
    ''' The attribute makes the debugger step over this method by default.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes MyBase.Dispose run even if disposing the container throws.
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Field initializers run before the constructor body, so this Nothing is replaced by the
    ''' SisApp argument once New finishes.
    ''' </summary>
    Dim _sisApplication As SisApplication = Nothing
    Dim _desktop As Desktop = Nothing
    ''' <summary>
    ''' These texts are looked up by numeric key in ResourceStrings.fb each time an instance is
    ''' created.
    ''' </summary>
    Dim _defaultTitle As String = ResourceStrings.fb(480918155)
    Dim _routeLength As Double = 0.0
    Dim _isDirty As Boolean = False
    ''' <summary>
    ''' Starts as Nothing, unlike the String.Empty fields further down, so code that reads it must
    ''' allow for Nothing.
    ''' </summary>
    Dim _expressionGuid As String = Nothing
    Dim _footerText As String = ResourceStrings.fb(480918247)

    Dim _distancePattern As String = ResourceStrings.fb(480918269)
    ''' <summary>
    ''' Each coordinate pair starts at 0.0, so a point actually at 0,0 looks the same as one never
    ''' set.
    ''' </summary>
    Dim _lastPickX As Double = 0.0
    Dim _lastPickY As Double = 0.0
    Dim _endX As Double = 0.0
    Dim _endY As Double = 0.0
    Dim _clickX As Double = 0.0
    Dim _clickY As Double = 0.0
    Dim _selectedX As Double = 0.0
    Dim _selectedY As Double = 0.0
    Dim _listCount As Integer = 0
    Dim _listName As String = ResourceStrings.fb(480918065)
    Dim _exportActive As Boolean = True
    ''' <summary>
    ''' An untyped ArrayList, so entries can be any object and need a cast when read.
    ''' </summary>
    Dim _logEntries As ArrayList = New ArrayList
    ''' <summary>
    ''' Stays Nothing until a list is assigned, so reads before then must check for Nothing.
    ''' </summary>
    Dim _locationPoints As List(Of LocationPoint) = Nothing
    Dim _hasDuplicates As Boolean = False

    ''' <summary>
    ''' VB array bounds are upper indices, so (1, 1) gives a 2×2 matrix of four cells, indices 0 and
    ''' 1 in each dimension, all 0.0.
    ''' </summary>
    Dim _distanceMatrix(,) As Double = New Double(1, 1) {}
    Dim _bestDistance As Double = 0.0
    Dim _bestOrder As String = String.Empty

    Dim _cancelRequested As Boolean = False
    ''' <summary>
    ''' A Long counter holds large counts such as 13! = 6,227,020,800, which would overflow Integer
    ''' beyond 2,147,483,647.
    ''' </summary>
    Dim _permutationCount As Long = 0
    ''' <summary>
    ''' Identifiers start at 1, not 0.
    ''' </summary>
    Dim _nextId As Long = 1

    ''' <summary>
    ''' These settings start as String.Empty rather than Nothing, so string operations on them work
    ''' before any value is assigned.
    ''' </summary>
    Dim _routingEngine As String = String.Empty
    Dim _expressionName As String = String.Empty
    Dim _expression As String = String.Empty
    Dim _units As String = String.Empty
    Dim _spatialFilter As String = String.Empty

    ''' <summary>
    ''' -1 sits below every zero-based index, so it cannot be taken for a real row or step position.
    ''' </summary>
    Dim _activeStep As Integer = -1
End Class
