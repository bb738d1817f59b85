Imports System.IO
Imports System.Web.Routing
Imports System.Web
Imports Lantarel.C6.DBIL.F40
Imports Lantarel.Patterns.Jalvivex1.F40
Imports Lantarel.XmlUtilities.Jalvivex1.DotNet4


Public Class Global_asax
    Inherits System.Web.HttpApplication

    ' Short constant NAMEs for names used in DahsIniSection class in DahsIni.ini 
    ' LHS is local name & value of RHS is in DahsIni.ini
    Public Const Name_For_DahsIniSection_Db As String = "Db"

    ' Short constant NAMEs for keys used in DahsIniMain class to keydef names used in DahsIni.ini 
    Public Const Key_For_DBIL_DatabaseConfig As String = "Config"
    Public Const Key_For_DBIL_DatabaseRealtime As String = "RT"
    Public Const Key_For_DBIL_DatabaseArchive As String = "AR"

    Friend Shared m_sqlMsgX2ifDirectory As String = "" 'set in Global.asax.vb


    ' Keyed list of DahsIniMain info with all DahsIniSection
    Public Shared DahsIniInfo As New ZZDahsIniMain


    ' Instance of DBIL (database interaction layer) which provides access to the databases.
    Public Shared DBILMain As DBIL.DBILMain

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        Me.Application.Item(Constants.Application_Item_DBIL_Main) = Global_asax.DBILMain


        ' Register routes
        RegisterRoutes(RouteTable.Routes)

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Code that runs on application shutdown
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Code that runs when an unhandled error occurs
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Code that runs when a new session is started
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Code that runs when a session ends. 
        ' Note: The Session_End event is raised only when the sessionstate mode
        ' is set to InProc in the Web.config file. If session mode is set to StateServer 
        ' or SQLServer, the event is not raised.
    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        Me.Application.Item(Constants.Application_Item_request_URL) = Me.Request.Url.ToString
    End Sub

End Class

Class ZZDahsIniMain : Inherits ZZDahsIniMainBase
    Friend Shared Function GetNewInstanceWithAllDahsInfo() As ZZDahsIniMain
        Dim allDahsInfo As New ZZDahsIniMain
        Dim strOut As String = Nothing
        Dim success As Boolean = allDahsInfo.LoadFromIniFile(FixDahsIniPathAndFilenameDotIni(), strOut)
        If success = True Then Return allDahsInfo
        Return Nothing
    End Function
End Class

Public Class ZZHelpDahsIni
    Public Shared Function SplitKeyAndValueFromItemsInIniFile(ByVal nameValueString As String, ByRef keyPart As String, ByRef valuePart As String) As Boolean
        'Break the string into 2 parts, the NAME part and the VALUE part.
        'Parse a command string in the format 
        '    KEY=VALUE
        '    KEY=
        '    (Value can be a macro-expression.)

        If nameValueString Is Nothing OrElse Trim(nameValueString) = "" Then Return False
        If nameValueString.Contains("=") = False Then Return False

        'See whether the VALUE includes an equals-sign.
        Dim temp3() As String
        temp3 = nameValueString.Split("="c)
        If temp3.Length < 2 Then Return False
        valuePart = temp3(1)
        If temp3.Length > 2 Then
            'The value includes an equals sign.
            'Loop thru the array with 3-to-N parts:
            '   Rejoin the 2nd thru Nth parts.
            For i As Integer = 2 To temp3.Length - 1
                valuePart = valuePart & "=" & temp3(i)
            Next i
        End If

        'Copy the array elements.
        keyPart = Trim(temp3(0))

        Return True
    End Function

End Class
