' Wraps one QA/certification XML file. At construction it reads the file once through
' QACertWrapper with error messages suppressed, and it records a summary: the format version, the
' ORIS, the unit/stack/pipe IDs the file mentions, the span of test times it covers and whether it
' holds reference data. The parsed document is held only through a weak reference. QACertData
' returns that cached object while it survives garbage collection and otherwise reads the file
' again, this time raising messages. GetTestSummaryData works through QACertData, and the
' comparison members order files by Key, which is the file's write time followed by its path.
Imports System.IO
Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.OfficialData

    Public Class HistoryQACertFile
        Implements IComparable, IComparable(Of HistoryQACertFile)

        Private mFilename As String
        ''' <summary>
        ''' Starts as Unknown and stays so unless Parse recognizes the schema version; HistoryFolder
        ''' treats an Unknown file as unreadable.
        ''' </summary>
        Private mFileFormat As HistoryFileFormatVersion = HistoryFileFormatVersion.Unknown
        ''' <summary>
        ''' Last write time of the file, or DateTime.MinValue if the file did not exist at
        ''' construction; it forms the first part of Key.
        ''' </summary>
        Private mFileDate As DateTime

        Private mORIS As Integer
        ''' <summary>
        ''' Distinct IDs in the order first met across test summaries, certification events and
        ''' extension/exemption records; left Nothing when the file can't be loaded.
        ''' </summary>
        Private mUSPIDs() As String

        ''' <summary>
        ''' The bounds start at the extremes so that the first dated test sets each one. A file with
        ''' no dated tests keeps EarliestTestDate at MaxValue and LatestTestDate at MinValue, an
        ''' inverted range.
        ''' </summary>
        Private mFirstTestDateTime As DateTime = DateTime.MaxValue
        Private mLastTestDateTime As DateTime = DateTime.MinValue
        Private mContainsReference As Boolean

        ''' <summary>
        ''' Holds the parsed document without keeping it alive; the garbage collector may clear it
        ''' at any time, after which QACertData reads the file again.
        ''' </summary>
        Private mQACertDataWeakRef As New WeakReference(Nothing)

        Friend Sub New(ByVal filename As String)

            mFilename = filename
            ' A missing file gets MinValue, so its Key sorts before the Key of any existing file;
            ' Parse is still called for it.
            If File.Exists(mFilename) Then
                mFileDate = My.Computer.FileSystem.GetFileInfo(mFilename).LastWriteTime
            Else
                mFileDate = DateTime.MinValue
            End If
            If Parse() = False Then
                mFileFormat = HistoryFileFormatVersion.Unknown
            End If

        End Sub

        ''' <summary>
        ''' The full filename and path.
        ''' </summary>
        ReadOnly Property Filename() As String
            Get
                Return mFilename
            End Get
        End Property

        ''' <summary>
        ''' The filed date of the file.
        ''' </summary>
        ReadOnly Property FileDate() As DateTime
            Get
                Return mFileDate
            End Get
        End Property

        ReadOnly Property FileFormat() As HistoryFileFormatVersion
            Get
                Return mFileFormat
            End Get
        End Property

        ''' <summary>
        ''' The sort key: the file date followed by the filename.
        ''' </summary>
        Friend ReadOnly Property Key() As String
            Get
                ' Fixed-width date digits make binary string order follow write time, and the path
                ' breaks ties between files written in the same second.
                Return String.Format("{0:yyyyMMddHHmmss}:{1}", mFileDate, mFilename)
            End Get
        End Property

        ReadOnly Property ORIS() As Integer
            Get
                Return mORIS
            End Get
        End Property

        ReadOnly Property UnitStackPipeIDs() As String()
            Get
                Return mUSPIDs
            End Get
        End Property

        ReadOnly Property EarliestTestDate() As DateTime
            Get
                Return mFirstTestDateTime
            End Get
        End Property

        ReadOnly Property LatestTestDate() As DateTime
            Get
                Return mLastTestDateTime
            End Get
        End Property

        ReadOnly Property HasReferenceData() As Boolean
            Get
                Return mContainsReference
            End Get
        End Property

        Public Function ContainsUSPID(ByVal uspID As String) As Boolean
            Return Array.IndexOf(mUSPIDs, uspID) <> -1
        End Function

        ''' <summary>
        ''' The QA Cert data object that this class is wrapper around
        ''' </summary>
        ReadOnly Property QACertData() As QualityAssuranceAndCert
            Get
                ' Target is copied into a local once, so a collection between the check and the
                ' return can't turn a live result into Nothing.
                Dim theData As QualityAssuranceAndCert = mQACertDataWeakRef.Target
                If theData Is Nothing Then
                    ' If this read fails, theData stays Nothing and the property returns Nothing;
                    ' unlike the read in Parse, errors here are raised as messages.
                    LoadDataFromFile(theData)
                End If
                Return theData
            End Get
        End Property

        ''' <summary>
        ''' Load the data from file and set the weak ref.  Return true if loaded.
        ''' </summary>
        Private Function LoadDataFromFile(ByRef theData As QualityAssuranceAndCert, Optional ByVal raiseErrorMsgs As Boolean = True) As Boolean
            ' Clear the weak reference
            mQACertDataWeakRef.Target = Nothing
            ' Create from the file
            Dim myWrapper As New QACertWrapper
            ' The weak reference was cleared just above, so a failed read leaves nothing cached
            ' and leaves the caller's theData unchanged.
            Dim returnValue As Boolean = myWrapper.ReadFromFile(Me.Filename, raiseErrorMsgs)
            If returnValue Then
                ' Store the loaded data in the object passed ByRef
                mQACertDataWeakRef.Target = myWrapper.RawQACert
                theData = myWrapper.RawQACert
            End If
            Return returnValue
        End Function

        ''' <summary>
        ''' Fills the summary fields from one read of the file. Returns False only when the file
        ''' can't be read; a readable file with an unlisted schema version returns True but leaves
        ''' the format Unknown.
        ''' </summary>
        Private Function Parse() As Boolean

            ' Reset first, so a failed or unrecognized read reports Unknown and no reference data.
            mFileFormat = HistoryFileFormatVersion.Unknown
            mContainsReference = False
            Dim myQACert As QualityAssuranceAndCert = Nothing
            Dim returnValue As Boolean = LoadDataFromFile(myQACert, False)
            If returnValue Then
                Select Case myQACert.Version_
                    Case QualityAssuranceAndCert.QASchemaVersionType_.v10
                        mFileFormat = HistoryFileFormatVersion.ECMPS_QACert_10
                    Case QualityAssuranceAndCert.QASchemaVersionType_.v11
                        'for 1.1 files
                        mFileFormat = HistoryFileFormatVersion.ECMPS_QACert_11
                    Case QualityAssuranceAndCert.QASchemaVersionType_.v12
                        'for 1.2 files
                        mFileFormat = HistoryFileFormatVersion.ECMPS_QACert_12
                    Case QualityAssuranceAndCert.QASchemaVersionType_.v13
                        'for 1.3 files
                        mFileFormat = HistoryFileFormatVersion.ECMPS_QACert_13
                End Select
                ' ORISCode is converted to an integer here, while GetTestSummaryData compares it
                ' as text.
                mORIS = CInt(myQACert.ORISCode)
                Dim uspIDs As New List(Of String)
                For Each sum As TestSummaryData In myQACert.TestSummaryData
                    ' Keeps the IDs distinct: a unit with several tests is listed once.
                    If uspIDs.Contains(sum.USPID) = False Then
                        uspIDs.Add(sum.USPID)
                    End If
                    Select Case sum.TestTypeCode
                        ' Line and multi tests cover their whole quarter, so the range grows to
                        ' include the quarter's first date and the value GetLastDateTimeInQuarter
                        ' returns for that date.
                        Case TestTypeCodeType.LINE, TestTypeCodeType.MULTI
                            If sum.FirstDateInQuarter_.HasValue Then
                                If sum.FirstDateInQuarter_.Value < mFirstTestDateTime Then
                                    mFirstTestDateTime = sum.FirstDateInQuarter_.Value
                                End If
                                If GetLastDateTimeInQuarter(sum.FirstDateInQuarter_.Value) > mLastTestDateTime Then
                                    mLastTestDateTime = GetLastDateTimeInQuarter(sum.FirstDateInQuarter_.Value)
                                End If
                            End If
                        ' For RELAT the reference flag is set even when the end time is missing.
                        Case TestTypeCodeType.RELAT, TestTypeCodeType.FFACC, TestTypeCodeType.FFACC07, TestTypeCodeType.PEI, TestTypeCodeType.APPE
                            ' These tests are placed at their end time (as the collection places them),
                            ' so it is used for both the earliest and the latest bound.
                            If sum.EndDateTime_.HasValue Then
                                If sum.EndDateTime_.Value > mLastTestDateTime Then
                                    mLastTestDateTime = sum.EndDateTime_.Value
                                End If
                                If sum.EndDateTime_.Value < mFirstTestDateTime Then
                                    mFirstTestDateTime = sum.EndDateTime_.Value
                                End If
                            End If

                            If sum.TestTypeCode = TestTypeCodeType.RELAT Then
                                mContainsReference = True
                            End If

                            'Parse the reinstallation date on the FFACC.
                            If sum.TestTypeCode = TestTypeCodeType.FFACC Then
                                ' Only the first item of an FFACC summary that has an end time is
                                ' examined for a reinstallation date.
                                If sum.EndDateTime_.HasValue Then
                                    Dim objFfaccData As FuelFlowmeterAccuracyData = Nothing
                                    If sum.Items.Count > 0 Then
                                        objFfaccData = TryCast(sum.Items(0), FuelFlowmeterAccuracyData)
                                    End If

                                    If objFfaccData IsNot Nothing Then
                                        Dim myDateTime As Date = Nothing
                                        Dim myHour As Integer = 0

                                        ' The hour is added only when the date parses, and an
                                        ' unparsable hour leaves myHour at 0. For example, a
                                        ' reinstallation hour of 13 places the point at 13:00 of
                                        ' that date, and the range widens to include it like any
                                        ' test time.
                                        If Date.TryParse(objFfaccData.ReinstallationDate, myDateTime) = True Then
                                            Integer.TryParse(objFfaccData.ReinstallationHour, myHour)
                                            myDateTime = myDateTime.AddHours(myHour)

                                            If myDateTime > mLastTestDateTime Then
                                                mLastTestDateTime = myDateTime
                                            End If

                                            If myDateTime < mFirstTestDateTime Then
                                                mFirstTestDateTime = myDateTime
                                            End If
                                        End If


                                    End If

                                End If

                            End If

                        Case TestTypeCodeType.CYCLE, TestTypeCodeType.FF2LBAS
                            ' Marked as reference data even when the test has no dates. A fuel
                            ' flow-to-load baseline spans its begin to end hour and is the reference
                            ' data that the collection's fuel flow-to-load queries require of a file.
                            mContainsReference = True
                            If sum.BeginDateHour_.HasValue Then
                                If sum.BeginDateHour_.Value < mFirstTestDateTime Then
                                    mFirstTestDateTime = sum.BeginDateHour_.Value
                                End If
                            End If
                            If sum.EndDateHour_.HasValue Then
                                If sum.EndDateHour_.Value > mLastTestDateTime Then
                                    mLastTestDateTime = sum.EndDateHour_.Value
                                End If
                            End If
                        ' These tests span their begin and end times: the begin time can only
                        ' lower the earliest bound and the end time can only raise the latest, and
                        ' each is checked on its own.
                        Case TestTypeCodeType.GAS2, TestTypeCodeType.LBAF, TestTypeCodeType.LINI
                            If sum.BeginDateTime_.HasValue Then
                                If sum.BeginDateTime_.Value < mFirstTestDateTime Then
                                    mFirstTestDateTime = sum.BeginDateTime_.Value
                                End If
                            End If
                            If sum.EndDateTime_.HasValue Then
                                If sum.EndDateTime_.Value > mLastTestDateTime Then
                                    mLastTestDateTime = sum.EndDateTime_.Value
                                End If
                            End If
                        Case Else
                            ' Unhandled test types still add their ID but no times; the note is
                            ' logged at MinorFeature level and is not shown to the user.
                            RaiseMessage(SeverityLevel.MinorFeature, UserDisplayLevel.None, "BOD-0086", String.Format("Software is not prepared to parse time for test type '{0}'.", FirstEnumName(sum.TestTypeCode)))

                    End Select
                Next

                ' Certification events and extension/exemption records add only IDs, never times,
                ' and one message is raised for each record.
                For Each QACE As QACertificationEventData In myQACert.QACertificationEventData
                    If uspIDs.Contains(QACE.USPID) = False Then
                        uspIDs.Add(QACE.USPID)
                    End If

                    RaiseMessage(SeverityLevel.MinorFeature, UserDisplayLevel.None, "BOD-0087", "Software is not prepared to parse times for qa event data.")
                Next

                For Each testExtension As TestExtensionExemptionData In myQACert.TestExtensionExemptionData
                    If uspIDs.Contains(testExtension.USPID) = False Then
                        uspIDs.Add(testExtension.USPID)
                    End If
                    RaiseMessage(SeverityLevel.MinorFeature, UserDisplayLevel.None, "BOD-0088", "Software is not prepared to parse times for test exemption data.")
                Next
                ' Assigned only after a successful read, so a file that failed to load keeps
                ' mUSPIDs as Nothing.
                mUSPIDs = uspIDs.ToArray
            End If

            Return returnValue

        End Function

        ''' <summary>
        ''' Goes through QACertData, so it may read the file again. Returns an empty list when the
        ''' data can't be loaded or the ORIS differs. The ORIS is compared as text, so 3 matches an
        ''' ORISCode of "3" but not "03".
        ''' </summary>
        Function GetTestSummaryData(ByVal oris As Integer, ByVal uspID As String) As System.Collections.Generic.List(Of TestSummaryData)
            Dim returnValue As New System.Collections.Generic.List(Of TestSummaryData)
            Dim myQACert As QualityAssuranceAndCert = Me.QACertData
            If myQACert Is Nothing Then
                ' Do nothing
            ElseIf myQACert.ORISCode <> oris.ToString Then
                ' Do nothing
            Else
                For Each mySummary As TestSummaryData In myQACert.TestSummaryData
                    If mySummary.USPID = uspID Then
                        returnValue.Add(mySummary)
                    End If
                Next

            End If
            Return returnValue
        End Function

#Region "IComparable Members"

        ''' <summary>
        ''' Nothing sorts first. A string is compared with Key, so a key string can be compared
        ''' directly against a file, and any other type throws.
        ''' </summary>
        Public Function CompareTo1(ByVal obj As Object) As Integer Implements IComparable.CompareTo

            If obj Is Nothing Then
                Return 1
            End If

            If TypeOf obj Is HistoryQACertFile Then
                Return Me.CompareTo(CType(obj, HistoryQACertFile))
            ElseIf TypeOf obj Is String Then
                'Compare it to be key
                Return StrComp(Key, CStr(obj), CompareMethod.Binary)
            Else
                Throw New ArgumentException("Object is not a HistoryXMLQACertFile or string [BOD-0089]")
            End If

        End Function

#End Region

#Region "IComparable(Of HistoryXMLQACertFile) Members"

        Public Function CompareTo(ByVal other As HistoryQACertFile) As Integer Implements IComparable(Of HistoryQACertFile).CompareTo
            ' Ordinal comparison of Keys: older files come first, and files written in the same
            ' second are ordered by path.
            Return StrComp(Me.Key, other.Key, CompareMethod.Binary)
        End Function

#End Region

    End Class

End Namespace
