Public Class SN

    Public Shared Property SN_TMP As String = ""

End Class
