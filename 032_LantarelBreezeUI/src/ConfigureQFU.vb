Imports System.IO

Namespace Lantarel.Breeze.UI
''' <summary>
''' Edits the facility/unit configuration file in an XML grid. The file path is the FacilityFile
''' setting, and Changed is raised after each successful save.
''' </summary>
Public Class ConfigureQFU

    Public Sub Setup()
        ' At design time the designer hosts this control, so the grid is left empty rather than
        ' reading the configured file from disk.
        If DesignMode Then
            ' are we running in design mode? then don't attempt to read from xml
        Else
            ReadXml()
        End If
    End Sub

    Public Event Changed(ByVal sender As Object, ByVal e As System.EventArgs)

    ' True from New File until the grid is saved or read from a file, so Save asks for a name.
    Private mIsNewFile As Boolean

    ''' <summary>
    ''' Backed by the text box, which is bound to the FacilityFile setting with OnPropertyChanged,
    ''' so assigning here also updates that setting value.
    ''' </summary>
    Public Property Filename() As String
        Get
            Return Me.txtFacilityFile.Text
        End Get
        Set(ByVal value As String)
            Me.txtFacilityFile.Text = value
        End Set
    End Property

    Private Sub ReadXml()
        ' Cleared first so a missing file or a failed load leaves an empty grid rather than the
        ' previous file's contents.
        Me.XmlGridEditor1.Clear()
        mIsNewFile = False
        Try
            ' A missing file is not treated as an error; the grid simply stays empty.
            If File.Exists(Me.Filename) Then
                Dim xml As String = GetUpgradedConfigXML(Me.Filename)
                Me.XmlGridEditor1.ReadXml(New StringReader(xml), Data.XmlReadMode.InferSchema, Nothing, True)
            End If
        Catch ex As Exception
            MsgBox("Can't load facility/unit configuration. " & ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
        End Try
    End Sub

    ''' <summary>
    ''' Upgrades happen only in memory. The file on disk keeps its old form until the user saves,
    ''' and that save writes the added elements.
    ''' </summary>
    Private Function GetUpgradedConfigXML(ByVal filename As String) As String
        Dim xml As String = File.ReadAllText(filename)

        ' first version of config xml didn't have a few elements
        ' convert old format to new
        ' we don't upgrade the xml file, just load up the form with something not too old

        ' if the config xml is missing these items, assume it's an older version
        ' then insert the new (default) elements into the in-memory working xml
        ' so the user can edit it as if it had this info in it - we never save this older
        ' version of the wip xml to disk.
        Dim startpos As Integer
        Dim endpos As Integer
        Dim newConfigInfo As String
        ' Add EnableSubpartTTTT to Configure Facility and Units form
        If Not xml.Contains("EnableSubpartTTTT") Then
            newConfigInfo = My.Resources.Breeze75FacilityInfo_BlankXML
            startpos = newConfigInfo.IndexOf("<EnableSubpartTTTT>")
            ' endpos points just past the closing tag. With the opening tag at 100 and the closing
            ' tag at 130 (length 20), endpos is 150 and the substring is 50 characters. If the
            ' blank resource lacks the tag, IndexOf gives -1, Substring throws, and ReadXml
            ' reports the error.
            endpos = newConfigInfo.IndexOf("</EnableSubpartTTTT>") + "</EnableSubpartTTTT>".Length
            newConfigInfo = newConfigInfo.Substring(startpos, endpos - startpos)
            ' Replace hits every occurrence, so each UnitMonPlanFile is followed by its own copy.
            ' A file without that closing tag gets nothing.
            xml = xml.Replace("</UnitMonPlanFile>", "</UnitMonPlanFile>" & newConfigInfo)
        End If

        ' add <LikeKindAnalyzerUsagePeriod> if it doesn't exist in the xml
        If Not xml.Contains("LikeKindAnalyzerUsagePeriod") Then
            newConfigInfo = My.Resources.Breeze75FacilityInfo_BlankXML
            startpos = newConfigInfo.IndexOf("<LikeKindAnalyzerUsagePeriod>")
            endpos = newConfigInfo.IndexOf("</LikeKindAnalyzerUsagePeriod>") + "</LikeKindAnalyzerUsagePeriod>".Length
            newConfigInfo = newConfigInfo.Substring(startpos, endpos - startpos)
            ' Inserted as the last child of every Unit.
            xml = xml.Replace("</Unit>", newConfigInfo & "</Unit>")
        End If


        If Not xml.Contains("DataImportOverridePeriod") Then
            newConfigInfo = My.Resources.Breeze75FacilityInfo_BlankXML
            startpos = newConfigInfo.IndexOf("<DataImportOverridePeriod>")
            endpos = newConfigInfo.IndexOf("</DataImportOverridePeriod>") + "</DataImportOverridePeriod>".Length
            newConfigInfo = newConfigInfo.Substring(startpos, endpos - startpos)
            ' Runs after the previous insert, so when both are missing this element lands after
            ' LikeKindAnalyzerUsagePeriod.
            xml = xml.Replace("</Unit>", newConfigInfo & "</Unit>")
        End If


        Return xml
    End Function

    Private Function WriteXml() As Boolean
        Try
            ' Writes to Filename, so callers must set it first.
            Me.XmlGridEditor1.WriteXML(Me.Filename, Data.XmlWriteMode.IgnoreSchema)
            mIsNewFile = False
            ' Raised only after a successful write.
            RaiseEvent Changed(Me, New EventArgs)
            Return True
        Catch ex As Exception
            MsgBox("Can't save facility/unit configuration. " & ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            ' False lets Save As restore the previous file name.
            Return False
        End Try
    End Function

    Private Sub ConfigureQFU_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Setup()
    End Sub

    Private Sub btnOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click
        Try
            ' Path methods can throw on an invalid path in the text box; in that case the dialog
            ' is never opened.
            If File.Exists(Me.Filename) Then
                Me.OpenFileDialog1.FileName = Path.GetFileName(Me.Filename)
                Me.OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(Me.Filename)
            Else
                Me.OpenFileDialog1.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            End If
        Catch ex As Exception
            MsgBox("Error. " & ex.Message, MsgBoxStyle.Critical, My.Application.Info.ProductName)
            Exit Sub
        End Try

        Me.OpenFileDialog1.Title = "Open File"
        If Me.OpenFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
            ' Set before ReadXml, which reads from Filename.
            Me.Filename = Me.OpenFileDialog1.FileName
            ReadXml()
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' With no file name yet, fall back to Save As to get one.
        If String.IsNullOrEmpty(Me.Filename) OrElse mIsNewFile Then
            Me.btnSaveAs_Click(Me, e)
        Else
            WriteXml()
        End If
    End Sub

    Private Sub btnSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        ' Becomes False when the current file is missing or its path cannot be parsed, and the
        ' dialog then starts in My Documents.
        Dim gotdefaultfolder As Boolean = True
        Try
            If File.Exists(Me.Filename) Then
                Me.SaveFileDialog1.FileName = Path.GetFileName(Me.Filename)
                Me.SaveFileDialog1.InitialDirectory = Path.GetDirectoryName(Me.Filename)
            Else
                gotdefaultfolder = False
            End If
        Catch ex As Exception
            gotdefaultfolder = False
        End Try
        If gotdefaultfolder = False Then
            Try
                Me.SaveFileDialog1.FileName = "Breeze75FacilityConfig.xml"
                Me.SaveFileDialog1.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            Catch ex As Exception
            End Try
        End If

        Me.SaveFileDialog1.Title = "Save File"
        If Me.SaveFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
            Dim origname As String = Me.Filename
            ' Set before WriteXml, which writes to Filename. It is restored on failure so the box
            ' does not name a file that was never written.
            Me.Filename = Me.SaveFileDialog1.FileName
            If WriteXml() = False Then
                Me.Filename = origname
            End If
        End If
    End Sub

    Private Sub btnNewFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewFile.Click
        ' Blank out the XML grid

        Me.XmlGridEditor1.Clear()
        ' The blank configuration has no file yet, so Save falls back to Save As.
        mIsNewFile = True

        ' Created before the Try and disposed after it. The catch swallows load errors, so Dispose
        ' is still reached.
        Dim dw As Common.CedarAxBridge.DIWrapper = New Common.CedarAxBridge.DIWrapper(0, My.Application.Info.ProductName, Common.CedarAxBridge.COMWrapperVersion.Cedar4Wrapper)
        Try
            Dim configdbname As String = ""
            Dim datadbname As String = ""
            Dim userdbname As String = ""
            ' Without a working setup the names stay empty and the blank template keeps its
            ' default paths.
            Dim haveaxbridge As Boolean = dw.SetupIsOK
            If haveaxbridge AndAlso dw IsNot Nothing Then
                configdbname = dw.SelectedDahs_ConfigDBName.Trim
                datadbname = dw.SelectedDahs_DataDBName.Trim
                userdbname = dw.SelectedDahs_UserDBName.Trim
            End If

            ' --- Create blank XML in "user" format   ---
            Dim xml As String = My.Resources.Breeze75FacilityInfo_BlankXML
            ' Insert DB names (or leave the original defaults intact on empty)
            If configdbname.Length Then
                xml = Replace(xml, "C:\Cedar\ConfigDB.cec", configdbname)
            End If
            If datadbname.Length Then
                xml = Replace(xml, "C:\Cedar\DataDB.ced", datadbname)
            End If
            If userdbname.Length Then
                xml = Replace(xml, "C:\Cedar\UserDB.ceu", userdbname)
            End If

            ' --- Load into the XML editor   ---
            Dim reader As New System.IO.StringReader(xml)
            ' Nothing is written to disk here; the new file exists only after Save or Save As.
            XmlGridEditor1.ReadXml(reader, XmlReadMode.InferSchema, Nothing, True)

            ' Auto-expand the UnitList
            Me.XmlGridEditor1.Expand()
        Catch ex As Exception
            MsgBox("Can't load blank facility/unit configuration. " & ex.Message, MsgBoxStyle.Critical, My.Application.Info.ProductName)
        End Try
        dw.Dispose()

    End Sub

End Class
End Namespace
