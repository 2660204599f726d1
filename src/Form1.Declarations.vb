' Holds the form's shared state: Oracle connections, helper forms, an encryptor, a config-backed
' list of DDL object types and a blink counter. Disposal releases the designer components before
' the base form.
Imports Oracle.ManagedDataAccess.Client
Imports System.Windows.Forms
Imports ScintillaNET
Imports System.Data.OleDb
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    'Required by the Windows Form Designer

    Private _appName As String = "Deploy Manager for Oracle"
    Private _appVersion As String = "1.2"
    Private _testDataSet As New DataSet

    Public conSource As New OracleConnection
    Private _targetConnection As New OracleConnection
    Private _databaseConnection As New OracleConnection

    Private _fillingTargetEnvironments As Object = True
    Private _falseFlag As Object = False

    Private _scriptWorkForm As New DeployManagerScriptWorkNew
    Private _loadingForm As New LoadingScreen
    Private _encryptor As New Encrypt

    Private _selectedProjectId As Integer = -1
    Private _configStore As Object = New mycfg()
    ''' <summary>
    ''' Because the store is typed Object, this ReadList call is late-bound and resolved at run
    ''' time. Field initializers run during construction, before InitializeComponent.
    ''' </summary>
    Private _objectTypesIncluded As List(Of String) = _configStore.ReadList("DDL_OBJECTS_INCLUDED")
    Private _blinkCount As Short = 0

#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container may be Nothing when the designer added no components.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Placed in Finally so base disposal runs even if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
