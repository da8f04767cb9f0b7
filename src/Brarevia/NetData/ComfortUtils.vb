Namespace Brarevia.NetData

    ''' <summary>
    ''' SQL literal pieces shared by the Connection partials.
    ''' </summary>
    Friend Module ComfortUtils
        Friend Const APEX As String = "'"
        Friend Const APEX_TYPE_DATE As String = "'::date"
        Friend Const NULLS As String = "NULL"
        Friend Const QUOTATION As String = """"
        Friend Const HASH As String = "#"
        Friend Const NOW_QC As String = "NOW"
        Friend Const SQL_WORD_COLUMN_NAME As String = "$exp0"

        ''' <summary>
        ''' Turns a numbered placeholder of the SQL helpers into the driver template form: "%1" gives
        ''' "$exp0", "%2" gives "$exp1".
        ''' </summary>
        Friend Function TemplatePlaceholder(ByVal sPlaceholder As String) As String
            Return "$exp" & (CInt(sPlaceholder.Substring(1)) - 1).ToString
        End Function
    End Module

    ''' <summary>
    ''' Registry names under which the dialogs keep their settings.
    ''' </summary>
    Friend NotInheritable Class DataStrings
        Friend Const sAppName As String = "BrareVia"
        Friend Const sSubkeyNetData As String = "NetData"
        Friend Const sSubkeyDriverType As String = "DriverType"
    End Class

End Namespace
