''' <summary>
''' A plain property bag for a project's token, refresh token, realm, base URL, last code, staff
''' value and three timestamps. Strings start empty and dates start as Nothing, which is the Date
''' minimum value.
''' </summary>
Public Class QuickBooksSettings
Public Property ProjectToken As String = ""
Public Property ProjectRefreshToken As String = ""
Public Property ProjectRealm As String = ""
Public Property ProjectBaseUrl As String = ""
Public Property LastCode As String = ""
Public Property DateCreated As Date = Nothing
Public Property LastEdit As Date = Nothing
Public Property ctStaff As String = ""
Public Property LastRefresh As Date = Nothing
End Class
