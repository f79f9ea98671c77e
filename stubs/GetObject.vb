' A plain stand-in for the VB runtime's GetObject(, Class), which cannot attach to a running program
' off Windows. The stand-ins keep their state process-wide, so CreateObject hands back the running one.
Friend Module modGetObject
    Friend Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        Return CreateObject([Class])
    End Function
End Module
