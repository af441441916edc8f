Imports System.Data.OracleClient

''' <summary>マスター参照フォーム: holds the shared connection.</summary>
Public Class FrmMs_Get
    Inherits Form
    Public mcnnMate As OracleConnection
End Class
