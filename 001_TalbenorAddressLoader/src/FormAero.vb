' Designer-generated partial form that declares its dialog, label, checkbox and panel controls and
' releases its component container on disposal. It also keeps a shared flag and private fields for
' PostgreSQL (Npgsql), OLE DB, SQL Server and Oracle connections, a command-line parser, a
' column-number holder and a tile name.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormAero
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' Components are released only on explicit disposal, not during finalization, and the
            ' container may be Nothing if no components were created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents OpenFileDialog1 As Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As Windows.Forms.SaveFileDialog
    Friend WithEvents LabelFinishPageHelp As Windows.Forms.Label
    Friend WithEvents LabelTableNewOrExists As Windows.Forms.Label
    Friend WithEvents LabelPremiumTablesNewOrExists As Windows.Forms.Label
    Friend WithEvents CheckBoxFullTextIndex As Windows.Forms.CheckBox
    Friend WithEvents PanelSqlServerTransactionSize As Windows.Forms.Panel
    Friend WithEvents Label15 As Windows.Forms.Label
    Friend WithEvents Label16 As Windows.Forms.Label
    Friend WithEvents LabelChunkType As Windows.Forms.Label

    ''' <summary>
    ''' Because this is Shared, every instance of the form sees one value, which starts as False.
    ''' </summary>
    Public Shared Property createIfaceTableNow As Boolean = False

    Private _postgisConnection As Npgsql.NpgsqlConnection
    Private _oledbConnection As System.Data.OleDb.OleDbConnection
    Private _sqlConnection As SqlClient.SqlConnection

    Private _oracleConnection As Oracle.ManagedDataAccess.Client.OracleConnection
    Private _addressBaseColumnNo As addressBaseColumnNo
    Private _cla As CommandLineArgumentsParser
    Private _tileName As String
    Private Const _tileColumnName As String = "tilename"
End Class
