Imports System.IO
Imports System.Xml.Serialization
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MessageRaising
Imports System.Reflection
Imports System.Xml
Imports System.Text

''' <summary>
''' Wrapper of the GHGDataType class. This class knows how to read/write a XML file that conforms to the GHG version 3 schema.
''' Usage example... Create an instance of this class and call ReadFromFile() to read a XML file and populate the 'GHG' property. Then, you can edit the 'GHG' property.
''' To write the updated data, call WriteToFile() which saves the contents of the 'GHG' property back to the same XML file.
''' To write the content to a new XML file, call WriteToFile().
''' </summary>
Public Class GHGWrapper
#Region "Private Data"

    ''' <summary>
    ''' This stays Nothing until a constructor supplies data or ReadFromFile succeeds. Most members
    ''' below use FacilitySiteInformation(0) and expect at least one site.
    ''' </summary>
    Dim ghgField As GHGDataType

#End Region

#Region "Public Class Interface"

    Public Sub New()
    End Sub

    Public Sub New(ghgData As GHGDataType)
        ghgField = ghgData
    End Sub


    ''' <summary>
    ''' The property returns the same object held here, so edits made through it are what
    ''' WriteToFile and GetXml save.
    ''' </summary>
    Public ReadOnly Property GHG() As GHGDataType
        Get
            Return ghgField
        End Get
    End Property

    Public Function ReadFromFile(filename As String) As Boolean
        ' The report is cleared first, so after any failed read GHG is Nothing. Any earlier data
        ' is never left in place.
        ghgField = Nothing

        ' If file doesn't exist, then return False (i.e. the XML file hasn't been downloaded yet). 
        If Not IO.File.Exists(filename) Then
            RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0001", String.Format("Can't find '{0}'.", filename))
            Return False
        End If

        ' Read the XML file.
        Dim sr As StringReader = Nothing
        Dim xmlText As String
        Dim readerSettings As New XmlReaderSettings
        Dim xmlReader As XmlReader = Nothing
        Dim serializer As XmlSerializer = Nothing
        Try
            ' Read XML as raw text data so that we can fix storage of comment nodes.
            xmlText = File.ReadAllText(filename, System.Text.Encoding.UTF8)
            ' When the file uses "ghg:" prefixes, the default namespace declaration is rewritten
            ' as a "ghg" prefix declaration so that the prefixed element names are bound to the
            ' schema namespace. Files without the prefix are left unchanged.
            If xmlText.Contains("<ghg:") Then
                xmlText = xmlText.Replace("xmlns=""http://www.ccdsupport.com/schema/ghg""", "xmlns:ghg=""http://www.ccdsupport.com/schema/ghg""")
            End If
            ' This reverses the wrapping done in WriteToStream. LantarelComment elements are saved
            ' inside XML comments, so they must be uncommented here before the serializer sees
            ' them. The two pairs of replacements must stay exact mirror images, or the extra data
            ' is lost on the next read.
            xmlText = xmlText.Replace("<!--<LantarelComment>", "<LantarelComment>")
            xmlText = xmlText.Replace("</LantarelComment>-->", "</LantarelComment>")

            sr = New StringReader(xmlText)
            xmlReader = XmlReader.Create(sr, readerSettings)

            serializer = New XmlSerializer(GetType(GHGDataType))
            ' CanDeserialize checks only whether the root element matches GHGDataType. A file with
            ' a different root is rejected here, without raising an exception.
            If Not serializer.CanDeserialize(xmlReader) Then
                RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0002", String.Format("Can't deserialize XML GHG data in '{0}'.", filename))
                Return False
            End If
            ' Unknown nodes are reported only as debug messages. They never cause the read to
            ' fail, and their content is not kept in GHG.
            AddHandler serializer.UnknownNode, AddressOf DeserializationEventHandler_UnknownNode

            RaiseMessage(SeverityLevel.DebugOnly, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0003", String.Format("Deserializing '{0}'...", filename))
            ghgField = CType(serializer.Deserialize(xmlReader), GHGDataType)
            RemoveHandler serializer.UnknownNode, AddressOf DeserializationEventHandler_UnknownNode

        Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0004", String.Format("Can't deserialize XML GHG data from '{0}'. {1}", filename, ex.Message), ex)
            Return False
        Finally
            serializer = Nothing
            If Not xmlReader Is Nothing Then
                xmlReader.Close()
                xmlReader = Nothing
            End If
            If Not sr Is Nothing Then
                sr.Close()
                sr = Nothing
            End If
        End Try

        Return (True)
    End Function

    ''' <summary>
    ''' Handler for unknown XML node deserialization events. We want to be informed if an unknown node name is present in the XML data we're reading.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DeserializationEventHandler_UnknownNode(sender As Object, e As XmlNodeEventArgs)
        RaiseMessage(SeverityLevel.DebugOnly, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0005", String.Format("Unknown XML node. Name={0}; Type={1}; Text={2}; Line={3}; Col={4}", _
                                                                                                                                  e.Name, _
                                                                                                                                  e.NodeType.ToString(), _
                                                                                                                                  e.Text, _
                                                                                                                                  e.LineNumber, _
                                                                                                                                  e.LinePosition))

    End Sub

    Public Function GetXml() As String
        GetXml = Nothing
        If ghgField Is Nothing Then Return Nothing

        Dim s As New MemoryStream
        Dim rval As String = ""

        Try
            s = New MemoryStream
            ' Pass False so WriteToStream leaves the MemoryStream open. It is then read back from
            ' position 0; if the stream were closed, the seek would throw.
            If Not WriteToStream(s, False) Then
                RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0006", "Can't write XML emissions data to stream.")
                rval = Nothing
            Else
                s.Seek(0, SeekOrigin.Begin)
                rval = New StreamReader(s).ReadToEnd
            End If

        Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0007", String.Format("Can't write XML emissions data to stream. {0}", ex.Message), ex)
            Return Nothing

        Finally
            If s IsNot Nothing Then
                s.Close()
                s = Nothing
            End If
        End Try

        Return (rval)
    End Function

    ''' <summary>
    ''' If the specified file exists, it is overwritten with the GHG data.
    ''' </summary>
    ''' <param name="filename">Name of file to write XML data to.</param>
    ''' <returns></returns>
    Public Function WriteToFile(filename As String) As Boolean
        If ghgField Is Nothing Then Return False

        Dim fs As FileStream = Nothing
        Dim rval = True

        Try
            ' Write XML to a file stream. If file exists, it is overwritten.
            fs = New FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.Read)
            If Not WriteToStream(fs, True) Then
                RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0008", String.Format("Can't write XML emissions data to '{0}'.", filename))
                rval = False
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0009", String.Format("Can't write XML emissions data to '{0}'. {1}", filename, ex.Message), ex)
            Return False

        Finally
            If fs IsNot Nothing Then
                fs.Close()
                fs = Nothing
            End If
        End Try

        Return (rval)
    End Function

    Private Function WriteToStream(s As Stream, Optional closeStreamWhenDone As Boolean = True) As Boolean
        If ghgField Is Nothing Then Return False

        Dim serializer As XmlSerializer = Nothing

        Try

            ' Update "report date" with the current date/time of when GHG data is being saved (sent out).
            ghgField.FacilitySiteInformation(0).DateTimeReportGenerated = DateTime.Now

            ' Check if any enumerations are populated with "illegal" values. If so, report it.
            If Not ghgField.CheckEnumValues_ Then
                RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0010", "Found illegal value. This may prevent the software from saving GHG data to XML.")
            End If

            ' Check if we need to put in a namespace. If we don't, the XML
            ' will be deserialized with all namespace values as strings...which
            ' makes the work done before we serialized incorrect during deserialization.
            If ghgField.xmlns.Count = 0 Then
                ghgField.xmlns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
                ghgField.xmlns.Add("ghg", "http://www.ccdsupport.com/schema/ghg")
            End If

            ' Serialize the document in XML format to a temporary stream first.
            Dim tempStream As New MemoryStream
            serializer = New XmlSerializer(GetType(GHGDataType))
            ' Writing UTF8Encoding(False) means the output has no byte-order mark. The same
            ' encoding is used for the final output stream.
            Dim xw As New XmlTextWriter(tempStream, New System.Text.UTF8Encoding(False))
            xw.Formatting = Formatting.Indented
            xw.WriteStartDocument()
            xw.WriteComment(String.Format(" Generated at {0:yyyy/MM/dd HH:mm:ss} by {1} (assembly {2}). ", DateTime.Now, My.Application.Info.AssemblyName, My.Application.Info.Version))
            serializer.Serialize(xw, ghgField)

            ' Read the text back before closing the writer, because closing the XmlTextWriter also
            ' closes tempStream. Reading from position 0 picks up the comment and the serialized
            ' report as one string.
            tempStream.Seek(0, SeekOrigin.Begin)
            Dim xmlText = New StreamReader(tempStream).ReadToEnd
            xw.Close()
            xw = Nothing

            serializer = Nothing

            ' Save all the XML data to the output stream.

            ' LantarelComment nodes are written out as XML comments so that
            ' the extra information they hold does not make the XML format invalid.
            xmlText = xmlText.Replace("<LantarelComment>", "<!--<LantarelComment>")
            xmlText = xmlText.Replace("</LantarelComment>", "</LantarelComment>-->")
            ' The serialization process comes up with a <LantarelComment /> node
            ' even if the node is not used. Simply replacing with nothing keeps
            ' the XML clean.
            xmlText = xmlText.Replace("<LantarelComment/>", "")
            xmlText = xmlText.Replace("<LantarelComment />", "")

            Dim sw As New StreamWriter(s, New System.Text.UTF8Encoding(False))
            sw.Write(xmlText)
            sw.Flush()
            ' If the caller keeps the stream open, the writer is only flushed and not closed,
            ' because closing it would also close s.
            If closeStreamWhenDone Then sw.Close()
            sw = Nothing

        Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0011", String.Format("Can't write XML emissions data to stream. {0}", ex.Message), ex)
            If Not s Is Nothing AndAlso s.CanWrite Then s.Flush()
            Return False

        Finally
            serializer = Nothing
            ' When closing was requested, the caller's stream is closed on both success and
            ' failure, so it must not be used afterwards.
            If closeStreamWhenDone AndAlso Not s Is Nothing Then s.Close() : s = Nothing
        End Try

        Return (True)
    End Function

    ''' <summary>
    ''' Create a new GHG wrapper object with the basic fields populated. Basic fields are those specified by the schema, but which often never have a
    ''' default value, mostly because they're time-related (e.g. reporting year, start/end dates).  This routine returns a new GHGWrapper object with
    ''' those fields populated to something reasonable. This routine should only be called if one is creating a blank GHG data file and needs a very
    ''' basic GHG data file to work with.
    ''' </summary>
    ''' <returns>New instance of GHG wrapper class</returns>
    Public Shared Function GetNewGhgWrapperWithBasicFieldsCompleted() As GHGWrapper
        Dim ghgFile As New GHGDataType

        Dim currentDateTime = DateTime.Now
        ' A blank report covers the year before the current one. For example, a report built
        ' during year N is set to year N-1, running from 1 January to 31 December of N-1.
        Dim previousYear = currentDateTime.Year - 1

        Dim recordZero As New FacilitySiteInfoDetails
        recordZero.ReportingYear = previousYear
        recordZero.StartDate = DateSerial(previousYear, 1, 1)
        recordZero.EndDate = DateSerial(previousYear, 12, 31)
        recordZero.DateTimeReportGenerated = currentDateTime
        recordZero.CalculationMethodologyChangesDescription = "None"

        With recordZero
            .FacilitySiteDetails.CogenerationUnitEmissionsIndicator.Value = YesNoNATypeList.N
            .FacilitySiteDetails.PrimaryNAICSCode = "221112"
        End With

        ' Add the basic stuff to our empty GHG data container.
        ghgFile.FacilitySiteInformation.Add(recordZero)

        Return New GHGWrapper(ghgFile)
    End Function

    Public Function DoesUnitExist(unitName As String) As Boolean
        Try
            '-------------------------------------------------------------------
            ' Check if Unit ID is already defined in C or D utilities.
            '-------------------------------------------------------------------
            If FindSubpartCUnit(unitName) IsNot Nothing Then
                ' Found. C Utility.
                MsgBox(String.Format("Unit '{0}' is already defined.", unitName), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                Return True
            End If
            If FindSubpartDUnit(unitName) IsNot Nothing Then
                ' Found. D Utility
                MsgBox(String.Format("Unit '{0}' is already defined.", unitName), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                Return True
            End If

            ' The method also returns False when an exception occurs, so an error looks the same
            ' to callers as "name free".
            Return False
        Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0019", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Find a specific sub part C utility.
    ''' </summary>
    ''' <param name="unitName">Unit ID of utility to find.</param>
    ''' <returns>Reference to utility data structure if found; Nothing if not found or another error occurred.</returns>
    Public Function FindSubpartCUnit(unitName As String) As UnitsCDetailsDataType
        Try
            ' Only the first site is searched. If there is no report or no site, the exception
            ' path returns Nothing, the same result as "not found".
            Dim subPartCObj = ghgField.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartC
            If subPartCObj IsNot Nothing Then
                For Each unit As UnitsCDetailsDataType In subPartCObj.UnitsCDetails
                    ' Passing True to String.Compare makes the match case-insensitive.
                    If String.Compare(unit.UnitIdentification.UnitName, unitName, True) = 0 Then
                        ' Utility found.
                        Return unit
                    End If
                Next
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0023", String.Format("An error occurred. {0}", ex.Message), ex)
            Return Nothing
        End Try

        ' Unit not found. Doesn't mean that an error occurred.
        Return Nothing
    End Function

    ''' <summary>
    ''' Find a specific sub part D utility.
    ''' </summary>
    ''' <param name="unitName">Unit ID of utility to find.</param>
    ''' <returns>Reference to utility data structure if found; Nothing if not found or another error occurred.</returns>
    Public Function FindSubpartDUnit(unitName As String) As UnitDDetailsDataType
        Try
            Dim subPartDObj = ghgField.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartD
            If subPartDObj IsNot Nothing Then
                For Each unit As UnitDDetailsDataType In subPartDObj.UnitDDetails
                    If String.Compare(unit.UnitIdentification.UnitName, unitName, True) = 0 Then
                        ' Utility found.
                        Return unit
                    End If
                Next
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0024", String.Format("An error occurred. {0}", ex.Message), ex)
            Return Nothing
        End Try

        ' Unit not found.
        Return Nothing
    End Function

#Region "Add new units."

    ''' <summary>
    ''' Add a new subpart D unit to a GHG wrapper.
    ''' </summary>
    ''' <param name="unitName">Requested ID for this unit. Presumably unique.</param>
    ''' <returns>Pointer to new data structure for holding utility information.</returns>
    Public Function AddNewSubpartDUnit(unitName As String, unitDescription As String, part75Method As Part75MethodologyList, plantCode As String) As UnitDDetailsDataType
        Try
            Dim newUnit As New UnitDDetailsDataType
            With newUnit
                .UnitIdentification.UnitName = unitName
                .UnitIdentification.UnitDescription = unitDescription
                .UnitIdentification.UnitType.Value = UnitType.ElectricityGenerator
                .PlantCode = plantCode
                .Part75Methodology.Value = part75Method
                .isAcidRainProgramIndicator.Value = IndicatorDataType.Y

                ' The unit's methodology period is copied from site 0. The report's start and end
                ' dates must therefore be set before units are added.
                .TierMethodologyStartDate.Value = ghgField.FacilitySiteInformation(0).StartDate
                .TierMethodologyEndDate.Value = ghgField.FacilitySiteInformation(0).EndDate

                .AnnualCO2EmissionsAllBiomassFuelsCombined.CalculatedValue = 0
                .AnnualCO2EmissionsAllBiomassFuelsCombined.massUOM = massUOM.MetricTons
                .AnnualCO2EmissionsMonitoredLocationMetricTons.CalculatedValue = 0
                .AnnualCO2EmissionsMonitoredLocationMetricTons.massUOM = massUOM.MetricTons
                .AnnualCO2EmissionsMonitoredLocationShortTons.CalculatedValue = 0
                .AnnualCO2EmissionsMonitoredLocationShortTons.massUOM = massUOM.ShortTons

                ' Only AppendixGEquationG4 and CEMS are accepted. Any other methodology returns
                ' Nothing before the document is touched, so no empty unit is added.
                If part75Method = Part75MethodologyList.AppendixGEquationG4 Then
                    .AppendixGEquationG4 = New AppendixGEquationG4DataType
                    .AppendixGEquationG4.OperatingHoursFuelFlowRate.Value = 0
                    .AppendixGEquationG4.OperatingHoursHHVSubstituted.Value = 0

                ElseIf part75Method = Part75MethodologyList.CEMS Then
                    .CEMSDetails = New OperatingHoursDetailsDataType
                    .CEMSDetails.OperatingHoursCO2ConcentrationSubstituted.Value = 0
                    .CEMSDetails.OperatingHoursStackGasFlowRateSubstituted.Value = 0
                    .CEMSDetails.OperatingHoursStackGasMoistureContentSubstituted.Value = Nothing
                Else
                    Return Nothing
                End If

            End With

            ' The subpart D container is created only when it is missing, so existing units and
            ' gas totals are kept.
            Dim subPartDObj As DUnitDataType = ghgField.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartD
            If subPartDObj Is Nothing Then
                subPartDObj = New DUnitDataType
                ghgField.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartD = subPartDObj
            End If
            ' The gas list is seeded before the unit is added. If seeding throws, the new unit is
            ' never attached.
            SetupGHGasInfoDetails(subPartDObj.GHGasInfoDetails)

            ' These methods do not check for duplicate names; DoesUnitExist can be called first.
            ' Adding the same name twice leaves two entries.
            subPartDObj.UnitDDetails.Add(newUnit)

            Return newUnit

        Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0020", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Add to the passed GHG file a new SubPartCUnit of type 6.
    ''' </summary>
    ''' <param name="unitName">Requested ID for this unit.</param>
    ''' <param name="unitDescription">Text we can pass in as part of the Unit Description.</param>
    ''' <returns>Data structure object for the new utility.</returns>
    Public Function AddNewSubpartCType6Unit_AppendixDAndG(unitName As String, unitDescription As String, plantCode As String) As UnitsCDetailsDataType
        ' This sets up a subpart C unit that uses Appendix D heat input and the Appendix D and G
        ' CO2 method. All calculated values start at 0 metric tons, and the dates are taken from
        ' site 0.
        Try
            Dim newUnit As New UnitsCDetailsDataType
            With newUnit
                .UnitIdentification.UnitName = unitName
                .UnitIdentification.UnitDescription = unitDescription
                .UnitIdentification.UnitType.Value = SubpartCUnitType.PCWDPulverizedcoalwallfireddrybottom
                .PlantCode = plantCode
                .CO2EmissionsAllBiomassFuelsCombined = New UnitsCDetailsDataTypeCO2EmissionsAllBiomassFuelsCombined
                .CO2EmissionsAllBiomassFuelsCombined.CalculatedValue_ = 0D
                .Part75Details = New Part75DetailsDataType
                .Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.CalculatedValue_ = 0D
                .Part75Details.Part75HeatInputMethod.Value = Part75HeatInputMethodList.AppendixD
                .Part75Details.PartCO2Method.Value = PartCO2MethodList.AppendixDandGcalculationmethod9833a5i
                .Part75Details.TierMethodologyStartDate.Value = ghgField.FacilitySiteInformation(0).StartDate
                .Part75Details.TierMethodologyEndDate.Value = ghgField.FacilitySiteInformation(0).EndDate
                .Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.CalculatedValue_ = 0D
                .Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.massUOM = massUOM.MetricTons
                .Part75Details.AppendixDGMethodDetails = New AppendixDGMethodDetailsDataType
                .Part75Details.AppendixDGMethodDetails.OperatingHoursFuelFlowRate.Value = 0
                .Part75Details.AppendixDGMethodDetails.OperatingHoursHHVSubstituted.Value = 0
            End With

            Dim subPartCObj As CUnitDataType = ghgField.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartC
            If subPartCObj Is Nothing Then
                subPartCObj = New CUnitDataType
                ghgField.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartC = subPartCObj
            End If
            SetupGHGasInfoDetails(subPartCObj.GHGasInfoDetails)

            subPartCObj.UnitsCDetails.Add(newUnit)

            Return newUnit
        Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0111", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' This does the same as the Appendix D and G variant, but with CEMS heat input and CEMS CO2
    ''' detail. The moisture-content count is left as Nothing instead of 0.
    ''' </summary>
    Public Function AddNewSubpartCType6Unit_CEMS(unitName As String, unitDescription As String, plantCode As String) As UnitsCDetailsDataType
        Try
            Dim newUnit As New UnitsCDetailsDataType
            With newUnit
                .UnitIdentification.UnitName = unitName
                .UnitIdentification.UnitDescription = unitDescription
                .UnitIdentification.UnitType.Value = SubpartCUnitType.PCWDPulverizedcoalwallfireddrybottom
                .PlantCode = plantCode
                .CO2EmissionsAllBiomassFuelsCombined = New UnitsCDetailsDataTypeCO2EmissionsAllBiomassFuelsCombined
                .CO2EmissionsAllBiomassFuelsCombined.CalculatedValue_ = 0D
                .Part75Details = New Part75DetailsDataType
                .Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.CalculatedValue_ = 0D
                .Part75Details.Part75HeatInputMethod.Value = Part75HeatInputMethodList.CEMS
                .Part75Details.PartCO2Method.Value = PartCO2MethodList.CEMScalculationmethod9833a5iii
                .Part75Details.TierMethodologyStartDate.Value = ghgField.FacilitySiteInformation(0).StartDate
                .Part75Details.TierMethodologyEndDate.Value = ghgField.FacilitySiteInformation(0).EndDate
                .Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.CalculatedValue_ = 0D
                .Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.massUOM = massUOM.MetricTons
                .Part75Details.CEMSDetails = New OperatingHoursDetailsDataType
                .Part75Details.CEMSDetails.OperatingHoursCO2ConcentrationSubstituted.Value = 0
                .Part75Details.CEMSDetails.OperatingHoursStackGasFlowRateSubstituted.Value = 0
                .Part75Details.CEMSDetails.OperatingHoursStackGasMoistureContentSubstituted.Value = Nothing
            End With

            Dim subPartCObj As CUnitDataType = ghgField.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartC
            If subPartCObj Is Nothing Then
                subPartCObj = New CUnitDataType
                ghgField.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartC = subPartCObj
            End If
            SetupGHGasInfoDetails(subPartCObj.GHGasInfoDetails)

            subPartCObj.UnitsCDetails.Add(newUnit)

            Return newUnit
        Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0118", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Add to the passed GHG file a new SubPartCUnit using Tier 2 equation C-2a.
    ''' </summary>
    ''' <param name="unitName">Requested ID for this unit.</param>
    ''' <param name="unitDescription">Text we can pass in as part of the Unit Description.</param>
    ''' <returns>Data structure object for the new utility.</returns>
    Public Function AddNewSubpartCUnit_Tier2EqC2a(unitName As String, unitDescription As String, plantCode As String) As UnitsCDetailsDataType
        Try
            Dim newUnit As New UnitsCDetailsDataType
            With newUnit
                .UnitIdentification.UnitName = unitName
                .UnitIdentification.UnitDescription = unitDescription
                .UnitIdentification.UnitType.Value = SubpartCUnitType.RICEReciprocatinginternalcombustionengine
                .PlantCode = plantCode

                .IndividualUnitDetails_ = New IndividualUnitDetailsDataType
                .IndividualUnitDetails_.MaxRatedheatInputCapacity = New IndividualUnitDetailsDataTypeMaxRatedheatInputCapacity
                .IndividualUnitDetails_.MaxRatedheatInputCapacity.MeasureValue = 0
                .IndividualUnitDetails_.MaxRatedheatInputCapacity.heatUOM = heatUOM2.mmBtuhr

                .SorbentCO2EmissionsQuantity = New UnitsCDetailsDataTypeSorbentCO2EmissionsQuantity
                .SorbentCO2EmissionsQuantity.CalculatedValue = 0
                .SorbentCO2EmissionsQuantity.massUOM = massUOM.MetricTons

                .CO2EmissionsAllBiomassFuelsCombined = New UnitsCDetailsDataTypeCO2EmissionsAllBiomassFuelsCombined
                .CO2EmissionsAllBiomassFuelsCombined.CalculatedValue = 0
                .CO2EmissionsAllBiomassFuelsCombined.massUOM = massUOM.MetricTons

                'Tier2
                Dim tier = New TierFuelDetailsDataType

                tier.FuelType_NotNothing_().Value = SPCFuelList.DistillateFuelOilNo2
                ' The tier is added to the list before its details are filled. It is the same
                ' object, so the values set below still end up in the unit.
                .TierFuelDetails.Add(tier)

                tier.Tier2FuelDetails = New Tier2FuelDetailsDataType
                tier.Tier2FuelDetails.TierName = SPCTierNamesList.Tier2EquationC2a

                tier.Tier2FuelDetails.TierMethodologyStartDate = New TierMethodologyStartDate
                tier.Tier2FuelDetails.TierMethodologyEndDate = New TierMethodologyEndDate
                tier.Tier2FuelDetails.TierMethodologyStartDate.Value = ghgField.FacilitySiteInformation(0).StartDate
                tier.Tier2FuelDetails.TierMethodologyEndDate.Value = ghgField.FacilitySiteInformation(0).EndDate
                tier.Tier2FuelDetails.FrequencyofHighHeatValueDetermination.Value = SPCFrequencyList.Uponadditionofoiltothestoragetank

                tier.Tier2FuelDetails.EmissionsDetailsNode.TotalCO2CombustionEmissions = New EmissionsDetailsNodeDataTypeTotalCO2CombustionEmissions
                tier.Tier2FuelDetails.EmissionsDetailsNode.TotalCO2CombustionEmissions.CalculatedValue = 0
                tier.Tier2FuelDetails.EmissionsDetailsNode.TotalCO2CombustionEmissions.massUOM = massUOM.MetricTons

                tier.Tier2FuelDetails.EmissionsDetailsNode.TotalCH4CombustionEmissions = New EmissionsDetailsNodeDataTypeTotalCH4CombustionEmissions
                tier.Tier2FuelDetails.EmissionsDetailsNode.TotalCH4CombustionEmissions.CalculatedValue = 0
                tier.Tier2FuelDetails.EmissionsDetailsNode.TotalCH4CombustionEmissions.massUOM = massUOM.MetricTons

                tier.Tier2FuelDetails.EmissionsDetailsNode.TotalN2OCombustionEmissions = New EmissionsDetailsNodeDataTypeTotalN2OCombustionEmissions
                tier.Tier2FuelDetails.EmissionsDetailsNode.TotalN2OCombustionEmissions.CalculatedValue = 0
                tier.Tier2FuelDetails.EmissionsDetailsNode.TotalN2OCombustionEmissions.massUOM = massUOM.MetricTons

                tier.Tier2FuelDetails.EmissionsDetailsNode.CH4EmissionsCO2Equivalent = New EmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent
                tier.Tier2FuelDetails.EmissionsDetailsNode.CH4EmissionsCO2Equivalent.CalculatedValue = 0
                tier.Tier2FuelDetails.EmissionsDetailsNode.CH4EmissionsCO2Equivalent.massUOM = massUOM.MetricTons

                tier.Tier2FuelDetails.EmissionsDetailsNode.N2OEmissionsCO2Equivalent = New EmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent
                tier.Tier2FuelDetails.EmissionsDetailsNode.N2OEmissionsCO2Equivalent.CalculatedValue = 0
                tier.Tier2FuelDetails.EmissionsDetailsNode.N2OEmissionsCO2Equivalent.massUOM = massUOM.MetricTons

                'Finally
                Dim subPartCObj As CUnitDataType = ghgField.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartC
                If subPartCObj Is Nothing Then
                    subPartCObj = New CUnitDataType
                    ghgField.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartC = subPartCObj
                End If

                ' Here the unit is added before the gas list is seeded. If seeding throws, the
                ' unit stays in the list even though the method returns Nothing.
                subPartCObj.UnitsCDetails.Add(newUnit)
                SetupGHGasInfoDetails(subPartCObj.GHGasInfoDetails)
            End With

            Return newUnit
        Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorSevereModerate, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0021", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' The list is filled only when it is empty, so gas quantities already present are never reset.
    ''' On first use it receives CO2, biogenic CO2, methane and nitrous oxide, each at 0 metric
    ''' tons. A list that is Nothing throws, and the calling Add method reports the error.
    ''' </summary>
    Private Sub SetupGHGasInfoDetails(ghgGasInfoList As List(Of GHGasInfoDetailsDataType))
        If ghgGasInfoList.Count = 0 Then
            Dim ghgInfo As New GHGasInfoDetailsDataType
            ghgInfo.GHGasName.Value = GHGasNameList.CarbonDioxide
            ghgInfo.GHGasQuantity.CalculatedValue = 0
            ghgInfo.GHGasQuantity.massUOM = massUOM.MetricTons
            ghgGasInfoList.Add(ghgInfo)

            ghgInfo = New GHGasInfoDetailsDataType
            ghgInfo.GHGasName.Value = GHGasNameList.BiogenicCarbondioxide
            ghgInfo.GHGasQuantity.CalculatedValue = 0
            ghgInfo.GHGasQuantity.massUOM = massUOM.MetricTons
            ghgGasInfoList.Add(ghgInfo)

            ghgInfo = New GHGasInfoDetailsDataType
            ghgInfo.GHGasName.Value = GHGasNameList.Methane
            ghgInfo.GHGasQuantity.CalculatedValue = 0
            ghgInfo.GHGasQuantity.massUOM = massUOM.MetricTons
            ghgGasInfoList.Add(ghgInfo)

            ghgInfo = New GHGasInfoDetailsDataType
            ghgInfo.GHGasName.Value = GHGasNameList.NitrousOxide
            ghgInfo.GHGasQuantity.CalculatedValue = 0
            ghgInfo.GHGasQuantity.massUOM = massUOM.MetricTons
            ghgGasInfoList.Add(ghgInfo)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Every site is updated, not just the first one. This throws if no report is loaded.
    ''' </summary>
    Public Sub UpdatePlantCodesFromORISCodes()
        For Each site In ghgField.FacilitySiteInformation
            '-------------------------------------------------------------------
            ' Make sure the Plant ID value displayed is consistent with the
            ' non-zero, non-empty ORIS code.
            '-------------------------------------------------------------------
            site.FacilitySiteDetails.UpdatePlantCodeFromORISCode_()
        Next
    End Sub

    ''' <summary>
    ''' Change the report year for an existing GHG document.
    ''' </summary>
    ''' <param name="newReportYear">four-digits year value.</param>
    Public Sub ChangeReportYear(newReportYear As Integer)
        ' Every site is moved to the new year. A year outside 1 to 9999 makes the Date constructor
        ' throw, and the exception reaches the caller because it is not caught here.
        For Each site In ghgField.FacilitySiteInformation
            ' Change report year.
            site.ReportingYear = newReportYear

            ' Change start and end dates to match first and last day of the new report year.
            site.StartDate = New Date(newReportYear, 1, 1)
            site.EndDate = New Date(newReportYear, 12, 31)

            ' Clear the date the report was generated and submitted, and reset the
            ' methodology dates and calculated values of every unit.
            site.DateTimeReportGenerated = Nothing
            site.DateSubmitted = Nothing
            If site.FacilitySiteDetails.SubPartInformation.SubPartC IsNot Nothing Then
                For Each unit In site.FacilitySiteDetails.SubPartInformation.SubPartC.UnitsCDetails
                    If unit.Part75Details IsNot Nothing Then
                        ' Unit methodology periods follow the report period, so each one becomes
                        ' the full new year.
                        unit.Part75Details.TierMethodologyStartDate.Value = site.StartDate
                        unit.Part75Details.TierMethodologyEndDate.Value = site.EndDate
                        ' Results are cleared to Nothing instead of 0. This differs from a newly
                        ' added unit, which starts at 0.
                        unit.Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.CalculatedValue_ = Nothing
                        If unit.Part75Details.AppendixDGMethodDetails IsNot Nothing Then
                            unit.Part75Details.AppendixDGMethodDetails.OperatingHoursFuelFlowRate.Value = Nothing
                            unit.Part75Details.AppendixDGMethodDetails.OperatingHoursHHVSubstituted.Value = Nothing
                        End If
                        If unit.Part75Details.CEMSDetails IsNot Nothing Then
                            unit.Part75Details.CEMSDetails.OperatingHoursCO2ConcentrationSubstituted.Value = Nothing
                            unit.Part75Details.CEMSDetails.OperatingHoursStackGasFlowRateSubstituted.Value = Nothing
                            unit.Part75Details.CEMSDetails.OperatingHoursStackGasMoistureContentSubstituted.Value = Nothing
                        End If
                        ' Text shown on screen for the unit is emptied so that no figures from the
                        ' previous year remain visible.
                        unit.Part75Details.UIAnnualBiogenicCO2ShortTons_ = ""
                        unit.Part75Details.UIAnnualCO2EmissionsMonitoredLocationShortTons_ = ""
                        unit.Part75Details.UITotalAnnualHeatInput_ = ""
                    End If
                    ' For Tier 4 units, only the dates are moved; their values are left as they
                    ' are.
                    If unit.Tier4Details IsNot Nothing Then
                        unit.Tier4Details.TierMethodologyStartDate.Value = site.StartDate
                        unit.Tier4Details.TierMethodologyEndDate.Value = site.EndDate
                    End If
                Next
                ' Gas totals are cleared, but the gas entries themselves are kept.
                ' SetupGHGasInfoDetails will therefore not add them again.
                For Each gas As GHGasInfoDetailsDataType In site.FacilitySiteDetails.SubPartInformation.SubPartC.GHGasInfoDetails
                    gas.GHGasQuantity.CalculatedValue_ = Nothing
                Next
            End If

            If site.FacilitySiteDetails.SubPartInformation.SubPartD IsNot Nothing Then
                For Each unit In site.FacilitySiteDetails.SubPartInformation.SubPartD.UnitDDetails
                    ' Subpart D dates are reset for every unit, whichever methodology detail it
                    ' has.
                    unit.TierMethodologyStartDate.Value = site.StartDate
                    unit.TierMethodologyEndDate.Value = site.EndDate
                    If unit.CEMSDetails IsNot Nothing Then
                        unit.CEMSDetails.OperatingHoursCO2ConcentrationSubstituted.Value = Nothing
                        unit.CEMSDetails.OperatingHoursStackGasFlowRateSubstituted.Value = Nothing
                        unit.CEMSDetails.OperatingHoursStackGasMoistureContentSubstituted.Value = Nothing
                    End If
                    unit.AnnualCO2EmissionsAllBiomassFuelsCombined.CalculatedValue_ = Nothing
                    unit.AnnualCO2EmissionsMonitoredLocationMetricTons.CalculatedValue_ = Nothing
                    unit.AnnualCO2EmissionsMonitoredLocationShortTons.CalculatedValue_ = Nothing
                    If unit.AppendixGEquationG4 IsNot Nothing Then
                        unit.AppendixGEquationG4.OperatingHoursFuelFlowRate.Value = Nothing
                        unit.AppendixGEquationG4.OperatingHoursHHVSubstituted.Value = Nothing
                    End If
                    ' Fuel results are emptied to "" rather than Nothing.
                    If unit.ElectricityFuelDetails IsNot Nothing Then
                        For Each fuel In unit.ElectricityFuelDetails
                            fuel.P75AnnualCO2Tons_ = ""
                            fuel.CH4EmissionsCO2Equivalent.CalculatedValue = ""
                            fuel.N2OEmissionsCO2Equivalent.CalculatedValue = ""
                            fuel.P75AnnualCO2Tons_ = ""

                            fuel.TotalHeatCombustionInput = ""
                            fuel.UIAnnualCO2MetricTons_ = ""
                            fuel.UICH4AnnualTons_ = ""
                            fuel.UIN2OAnnualTons_ = ""
                        Next
                    End If
                Next
                For Each gas As GHGasInfoDetailsDataType In site.FacilitySiteDetails.SubPartInformation.SubPartD.GHGasInfoDetails
                    gas.GHGasQuantity.CalculatedValue_ = Nothing
                Next
            End If

            ' Clear the facility totals.
            site.FacilitySiteDetails.TotalBiogenicCO2FacilitySubpartsCtoJJ.Value_ = Nothing
            site.FacilitySiteDetails.TotalCO2eSupplierSubpartsKKtoPP.Value_ = Nothing
            site.FacilitySiteDetails.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_ = Nothing
        Next

    End Sub

#End Region

End Class
