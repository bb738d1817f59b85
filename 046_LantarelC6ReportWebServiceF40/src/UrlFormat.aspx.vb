''' <summary>
''' On page load, fills SiteList with one "DahsID - SiteID" item per entry in
''' Global_asax.DahsIniInfo, or a single message when there are no entries or reading them fails.
''' </summary>
Public Class UrlFormat
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            If Global_asax.DahsIniInfo.DahsEntries.Count = 0 Then
                SiteList.Items.Add("No DAHS entries found")
            Else
                For Each EntryX As ZZDahsIniEntry In Global_asax.DahsIniInfo.DahsEntries
                    SiteList.Items.Add(String.Format("{0} - {1}", EntryX.DahsID, EntryX.SiteID))
                Next
            End If
        Catch ex As Exception
            ' Items added before the exception stay in the list, so this message can follow a
            ' partial list.
            SiteList.Items.Add("Error loading DAHS list")
        End Try
    End Sub

End Class
