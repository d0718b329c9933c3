Imports System.Data.OracleClient

''' <summary>
''' 買掛売掛明細画面（この処理では接続の受け渡しのみ）
''' </summary>
Public Class Frm買掛売掛明細
    Inherits Form

    ''' <summary>
    ''' Connection passed in by the caller.
    ''' </summary>
    Public gcnnMate As OracleConnection

End Class
