''' <summary>
''' Holds module-wide constants: a marker string, date and numeric format patterns, an error code of
''' -1 and an earliest allowed date.
''' </summary>
Module mLib
    Public Const ADD_NEW_ITEM As String = "BNH_ADDNEW"
    Public Const FORMAT_DATE As String = "MM/dd/yyyy"
    Public Const FORMAT_DATE_TIME As String = "ddMMMyyyy HH:mm"
    Public Const FORMAT_NUMBER As String = "#.##"
    Public Const FORMAT_CURRENTCY As String = "############.##"
    Public Const BNH_ERR_CODE As Integer = -1
    Public Const BNH_MIN_DATE As Date = #1/1/1900#

End Module
