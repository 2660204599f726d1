' Declares the state of a Windows Forms partial class that works with Oracle repository data
' through managed ODP.NET adapters, commands and connections. It holds designer controls, paired
' adapters and DataSets, connection strings, role flags and test-run settings. It also holds
' date/time formats, a log writer and licence data. These are shared between the class's methods
' across its partial declarations, and the constants fix a page size and a registry key path.
Imports Oracle.ManagedDataAccess.Client
Imports System.Threading
Imports System.IO
Imports ScintillaNET
Imports System.Data.OleDb

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private _components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents lets Handles clauses bind event handlers to these controls, and assigning a new
    ''' control to the field moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents PROD_INVALID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents btUserAdminAddNewUserContributorSave As System.Windows.Forms.Button
    Friend WithEvents txUserAdminErorMsg As System.Windows.Forms.Label
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents txTrialWarningSourceObj As System.Windows.Forms.Label
    Friend WithEvents txTrialWarningEnvironComparison As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents txStepsRecorder As System.Windows.Forms.LinkLabel
    Friend WithEvents txPersonalScriptFolder As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents pbCopy As System.Windows.Forms.PictureBox
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents rbCopyAllEnvironments As System.Windows.Forms.RadioButton
    Friend WithEvents rbCopyOneEnvironment As System.Windows.Forms.RadioButton
    Friend WithEvents ttCopyTo As System.Windows.Forms.ToolTip
    Friend WithEvents txCopyProjectName As System.Windows.Forms.TextBox
    Friend WithEvents btDependencyManagerDatabase As System.Windows.Forms.Button
    Friend WithEvents Label46 As System.Windows.Forms.Label

    ''' <summary>
    ''' StreamWriter buffers its writes, so logged text reaches the file only when the writer is
    ''' flushed or closed.
    ''' </summary>
    Private _logWriter As StreamWriter
    ''' <summary>
    ''' Each OracleDataAdapter moves rows between an Oracle command and a DataSet or DataTable; the
    ''' contributors and users adapters are each paired with their own DataSet.
    ''' </summary>
    Private _testConfigAdapter As OracleDataAdapter
    Private _argDefinitionAdapter As OracleDataAdapter
    Private _contributorsAdapter As OracleDataAdapter
    Private _contributorsDataSet As System.Data.DataSet
    Private _usersDataAdapter As OracleDataAdapter
    Private _usersDataSet As System.Data.DataSet
    Private _environmentTable As System.Data.DataTable
    Private _targetEnvironmentsTable As System.Data.DataTable
    Public sDataProjectModules As System.Data.DataTable
    Private _projectsTable As System.Data.DataTable
    Private _projectFileRepo As String
    Public sDataProjectContributorFileRepo As String
    Private _compareToolPath As String
    Private _contributorId As Integer
    Private _sourceScriptFile As String
    Private _targetScriptFile As String
    ''' <summary>
    ''' These connection strings are Public, so code outside the class can read or overwrite them.
    ''' </summary>
    Public conSourceConnectionString As String
    Public conTargetConnectionString As String
    Public conConnectionString As String
    Private _schemaConnection As OracleConnection
    Private _isAdmin As Short
    Private _isReader As Short
    Private _isWriter As Short
    Private _isTester As Short
    Public sDataSourceEnvironmentConnString As String
    Private _targetEnvironmentConnectionString As String
    Private _sourceSchemaName As String
    Private _targetSchemaName As String
    Private _targetEnvironmentUser As String
    Private _repositoryCommand As OracleCommand
    Private _testAdapter As OracleDataAdapter
    Private _deployEnvironmentDataSet As System.Data.DataSet
    Private _dataTable As System.Data.DataTable
    Private _targetCommand As OracleCommand
    Private _dateFormat As String
    Private _timeFormat As String
    ''' <summary>
    ''' These settings are Short, so they hold at most 32767; abort-after-seconds therefore caps
    ''' near 9.1 hours (32767 / 3600), and converting a larger value into them throws
    ''' OverflowException.
    ''' </summary>
    Private _percentOfTestArgs As Short
    Private _executionRuns As Short
    Private _abortTestAfterSec As Short
    Private _testProgressForm As DeployManagerTestProgressResults
    Private _testPassed As Integer
    ''' <summary>
    ''' The Const is substituted at compile time wherever it is used.
    ''' </summary>
    Private Const DefaultPageSize As Integer = 25
    Private _contactReference As String
    Private _testIndex As Integer
    Private _licenseData As String()
    ''' <summary>
    ''' VB string literals have no escape sequences, so "\\" stores two backslash characters, not
    ''' one.
    ''' </summary>
    Private Const RegistryKeyPath As String = "Miveto\\DBDeployManager"
End Class
