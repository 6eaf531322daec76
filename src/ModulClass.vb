Imports System.Globalization

Module ModulClass
    Public TSVName As String
    Public TDBName As String
    Public TUID As String
    Public TPW As String
    Public TIP As String
    Public sqlcon As String
    Public sqlconHR As String
    Public Ck_TigerDB As Boolean
    ' Dates written into SQL text use the Gregorian calendar, even on a Thai-culture machine.
    Public cultureEnUS As New CultureInfo("en-US")
End Module
