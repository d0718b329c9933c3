''' <summary>The calendar settings the dialog's date ranges follow.</summary>
Public Class cls日付管理
    Public mint週開始 As Integer
    Public mint期首 As Integer
    Public mint締日 As Integer
End Class
