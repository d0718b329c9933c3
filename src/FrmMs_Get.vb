Imports System.Data.OracleClient

''' <summary>
''' マスタ検索画面（この処理では接続の受け渡しのみ）
''' </summary>
Public Class FrmMs_Get
    Inherits Form

    ''' <summary>
    ''' Connection passed in by the caller.
    ''' </summary>
    Public mcnnMate As OracleConnection

End Class
